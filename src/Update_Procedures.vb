' Copies stored routine definitions from a remote server into a local database. For each name in
' the shared Vetor_Procedure list, Atualiza_Procedures reads the definition text from
' Conexao_Remota with OBJECT_DEFINITION. It uses Busca_Count on Conexao_Local to see whether the
' routine already exists there, then runs the text locally as ALTER or CREATE. Progress is shown
' in the dgv_Banco_Dados row at the shared Nr_Posicao_Atual_DB index, which the method advances by
' one on entry. Errors for each routine are collected and appended to Ds_Erros at the end, so one
' failure does not stop the others.
Imports ADODB
Module Update_Procedures

    Public Sub Atualiza_Procedures(ByVal pUpdate_Opcoes As Update_Opcoes)

        Dim Erro As String = ""

        Try
            Dim Rotina As String = ""
            ' Incremented before use, so the caller must leave it on the row before this step's
            ' row, and that grid row must exist or the outer Catch takes over.
            Nr_Posicao_Atual_DB += 1

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Procedures - " & pUpdate_Opcoes.Banco.ToString & "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando Procedures - " & pUpdate_Opcoes.Banco.ToString & "."
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Dim mSql As String = ""
            Dim mRecordset As New ADODB.Recordset
            mRecordset.ActiveConnection = pUpdate_Opcoes.Conexao_Remota
            ' The client-side cursor lets RecordCount give the true row count for the check below.
            mRecordset.CursorLocation = CursorLocationEnum.adUseClient

            For v_Cont As Integer = 0 To Vetor_Procedure.Count - 1
                ' Example with 4 routines: v_Cont 0 gives 25 and v_Cont 3 gives 100; with 3
                ' routines the first step is 33.33, which CInt rounds to 33. An empty list skips
                ' the loop.
                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((v_Cont + 1) / Vetor_Procedure.Count) * 100)
                Try
                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Procedure " & Vetor_Procedure(v_Cont) & "."
                    Application.DoEvents()

                    If mRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then mRecordset.Close()
                    mSql = "SELECT OBJECT_DEFINITION(OBJECT_ID('" & Replace(Vetor_Procedure(v_Cont), "'", "''") & "')) AS 'ROUTINE_DEFINITION'"
                    mRecordset.Open(mSql, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    mSql = String.Empty

                    Dim Qtd_Regs As Long = 0
                    If mRecordset.RecordCount > 0 Then
                        Qtd_Regs = Busca_Count("INFORMATION_SCHEMA.ROUTINES", "INFORMATION_SCHEMA.ROUTINES.SPECIFIC_NAME = '" & Replace(Vetor_Procedure(v_Cont), "'", "''") & "'", pUpdate_Opcoes.Conexao_Local)

                        ' The replace turns a commented-out "--WITH ENCRYPTION" marker into an
                        ' active clause, so such routines are created with encryption locally.
                        Rotina = Replace(mRecordset.Fields("ROUTINE_DEFINITION").Value, "--WITH ENCRYPTION", "WITH ENCRYPTION")
                        ' Removes leading CR and LF characters one at a time; the regular
                        ' expression below also strips spaces, tabs and comments that may come
                        ' before CREATE.
                        While Rotina(0) = ControlChars.Cr Or Rotina(0) = ControlChars.Lf
                            Rotina = Rotina.Substring(1, Rotina.Length - 1)
                        End While
                        ' Blanks and comments before CREATE are dropped too, so the Mid below cuts
                        ' the keyword itself.
                        Rotina = System.Text.RegularExpressions.Regex.Replace(Rotina, "^(\s|--[^\n]*|/\*[\s\S]*?\*/)+", "")

                        ' A count above zero means the routine already exists locally, where
                        ' CREATE would fail on the existing name, so ALTER is used instead.
                        If Qtd_Regs > 0 Then
                            ' Mid is 1-based, so starting at 7 drops the six letters of "CREATE":
                            ' "CREATE PROCEDURE dbo.X AS ..." becomes "ALTER  PROCEDURE dbo.X AS
                            ' ...".
                            pUpdate_Opcoes.Conexao_Local.Execute("ALTER " & Mid(Rotina, 7, Len(Rotina)))
                        Else
                            pUpdate_Opcoes.Conexao_Local.Execute("CREATE " & Mid(Rotina, 7, Len(Rotina)))
                        End If

                    End If

                Catch ex As Exception
                    ' Only this routine's failure is recorded; the loop moves on to the next name.
                    Erro = Erro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf
                End Try
            Next

            If mRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then mRecordset.Close()
            mRecordset = Nothing

            frm_Principal.st_Status.Text = "Aguarde... Atualizando Status de Novidades."
            Application.DoEvents()
            ' Every row in the local TBL_USUARIOS is flagged with X_ATUALIZACAO = 1, even if some
            ' routines failed above.
            pUpdate_Opcoes.Conexao_Local.Execute("UPDATE DBO.TBL_USUARIOS SET X_ATUALIZACAO = 1")
            Rotina = String.Empty
            ' Erro is appended here on success, or in the outer Catch on failure, so it reaches
            ' Ds_Erros once either way.
            Ds_Erros = Ds_Erros & Erro & vbCrLf


            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Procedures - " & pUpdate_Opcoes.Banco.ToString & "."
            Cursor.Current = Cursors.Default
            frm_Principal.st_Status.Text = "Pronto."

        Catch ex As Exception
            Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf & Erro
            ' On this path the grid row keeps Cor_Download and its "Aguarde" text, because the
            ' completion lines above are skipped.
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)
        End Try


    End Sub

End Module
