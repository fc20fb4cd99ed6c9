' Copies trigger definitions from a remote SQL Server database into a local one and reports
' progress in the main form's grid row and status bar. A first pass walks each table name in
' Vetor_Tabela, reads that table's triggers from the remote catalog views, and runs each
' definition locally as ALTER when Busca_Count finds the name in the local catalog, or as CREATE
' otherwise. A second pass reads every remote trigger, enables the local ones that exist, and
' re-applies them with ALTER. Errors go into Ds_Erros. The shared Nr_Posicao_Atual_DB counter is
' advanced first, so the grid must already have a row at the next position.
Imports System.Reflection

Module Update_Triggers
    Public Sub Atualiza_Triggers(ByVal pUpdate_Opcoes As Update_Opcoes)

        Dim vErros As String = ""
        Dim vSql As String
        Dim vTriggers As ADODB.Recordset

        Try

            Dim vTrigger_Nome As String = ""
            Dim vTrigger_Script As String = ""

            ' The shared row index moves forward before any use, and every later grid update
            ' writes to that row; if no such row exists, the indexer throws and the outer Catch
            ' handles it.
            Nr_Posicao_Atual_DB += 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download


            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Gatilhos - " & pUpdate_Opcoes.Banco.ToString & "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando Gatilhos - " & pUpdate_Opcoes.Banco.ToString & "."
            ' All work runs on the UI thread, so DoEvents is what lets the label and status text
            ' repaint before the long queries start.
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            vTriggers = New ADODB.Recordset
            vSql = ""

            With vTriggers
                .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                ' A client-side cursor makes RecordCount return the real row count tested at both
                ' RecordCount checks; a server-side cursor may report -1, which would skip every
                ' trigger.
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient


                For Nr As Integer = 0 To Vetor_Tabela.Count - 1
                    ' Percent of tables reached: with 3 tables, Nr = 0 gives CInt(33.33) = 33, and
                    ' the last pass always gives 100.
                    frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((Nr + 1) / Vetor_Tabela.Count) * 100)
                    ' Each table has its own Try, so one failing table adds its message to vErros
                    ' and the loop continues with the next name.
                    Try
                        frm_Principal.st_Status.Text = "Aguarde ... Buscando Gatilhos  - " & Vetor_Tabela(Nr)
                        Application.DoEvents()

                        ' The one recordset is reused for every table, so it has to be closed
                        ' before it can be opened again.
                        If .State = ADODB.ObjectStateEnum.adStateOpen Then
                            .Close()
                        End If

                        ' Doubling single quotes keeps a table name containing one inside the SQL
                        ' literal.
                        vSql = "SELECT OBJ.NAME AS NOME_TRIGGER, TRG.DEFINITION, TBL.NAME FROM SYS.SQL_MODULES TRG, SYS.TRIGGERS OBJ, SYS.TABLES TBL WHERE TRG.OBJECT_ID = OBJ.OBJECT_ID AND OBJ.PARENT_ID = TBL.OBJECT_ID AND TBL.NAME = '" & Replace(Vetor_Tabela(Nr), "'", "''") & "'"
                        .Open(vSql, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, LockType:=ADODB.LockTypeEnum.adLockReadOnly)
                        vSql = String.Empty

                        Dim vTotal_Trigger As Long = 0

                        If vTriggers.RecordCount > 0 Then
                            frm_Principal.st_Status.Text = "Aguarde... Verificando se Gatilho Existe."

                            Application.DoEvents()
                            While Not .EOF
                                ' The local lookup matches on trigger name alone, not on the
                                ' parent table, and any count above zero selects ALTER.
                                vTotal_Trigger = Busca_Count("SYS.TRIGGERS", "NAME = '" & Replace(Convert.ToString(.Fields("NOME_TRIGGER").Value), "'", "''") & "'", pUpdate_Opcoes.Conexao_Local)
                                vTrigger_Script = CStr(.Fields("DEFINITION").Value)
                                frm_Principal.st_Status.Text = "Aguarde ... Atualizando Gatilhos  - " & Vetor_Tabela(Nr)
                                If vTotal_Trigger > 0 Then
                                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Gatilho."
                                    Application.DoEvents()
                                    ' Mid is 1-based and returns the rest of the string, so start
                                    ' 7 drops 6 characters and start 9 drops 8; if a definition
                                    ' begins "CREATE TRIGGER T", start 7 leaves " TRIGGER T",
                                    ' giving "ALTER  TRIGGER T".
                                    If Vetor_Tabela(Nr) = "TBL_NOTAS_EMITIDAS_ITENS" Then
                                        pUpdate_Opcoes.Conexao_Local.Execute("ALTER " & Microsoft.VisualBasic.Mid(vTrigger_Script, 9, Len(vTrigger_Script)))
                                    Else
                                        pUpdate_Opcoes.Conexao_Local.Execute("ALTER " & Microsoft.VisualBasic.Mid(vTrigger_Script, 7, Len(vTrigger_Script)))
                                    End If
                                Else
                                    frm_Principal.st_Status.Text = "Aguarde... Criando Gatilho."
                                    Application.DoEvents()
                                    If Vetor_Tabela(Nr) = "TBL_NOTAS_EMITIDAS_ITENS" Then
                                        pUpdate_Opcoes.Conexao_Local.Execute("CREATE " & Microsoft.VisualBasic.Mid(vTrigger_Script, 9, Len(vTrigger_Script)))
                                    Else
                                        pUpdate_Opcoes.Conexao_Local.Execute("CREATE " & Microsoft.VisualBasic.Mid(vTrigger_Script, 7, Len(vTrigger_Script)))
                                    End If
                                End If
                                .MoveNext()
                            End While
                        End If

                    Catch ex As Exception
                        vErros += "MÉTODO TRIGGER: " & MethodBase.GetCurrentMethod().Name & vbNewLine & ex.Message & vbNewLine
                    End Try

                Next

                ' Unlike the first pass, one Try wraps this whole loop, so the first failure ends
                ' the pass for all remaining triggers.
                Try
                    frm_Principal.st_Status.Text = "Aguarde ... Buscando Gatilhos - Habilitar"

                    Application.DoEvents()

                    If vTriggers.State = ADODB.ObjectStateEnum.adStateOpen Then
                        .Close()
                    End If

                    ' No table filter here: every remote trigger is visited, including those on
                    ' tables absent from Vetor_Tabela.
                    vSql = "SELECT OBJ.NAME AS NOME_TRIGGER, TRG.DEFINITION, TBL.NAME FROM SYS.SQL_MODULES TRG, SYS.TRIGGERS OBJ, SYS.TABLES TBL WHERE TRG.OBJECT_ID = OBJ.OBJECT_ID AND OBJ.PARENT_ID = TBL.OBJECT_ID"
                    .Open(vSql, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, LockType:=ADODB.LockTypeEnum.adLockReadOnly)
                    vSql = String.Empty

                    If vTriggers.RecordCount > 0 Then
                        While Not .EOF
                            vTrigger_Nome = CStr(.Fields("NOME_TRIGGER").Value)
                            frm_Principal.st_Status.Text = "Aguarde... Verificando se Gatilho Existe."

                            Application.DoEvents()
                            Dim vTotal_Trigger As Long = Busca_Count("SYS.TRIGGERS", "NAME = '" & Replace(vTrigger_Nome, "'", "''") & "'", pUpdate_Opcoes.Conexao_Local)
                            vTrigger_Script = CStr(.Fields("DEFINITION").Value)

                            If vTotal_Trigger > 0 Then
                                frm_Principal.st_Status.Text = "Aguarde ... Habilitando Gatilho  - " & vTrigger_Nome
                                Application.DoEvents()
                                ' The trigger is enabled before its definition is re-applied; the
                                ' table and trigger names are joined into the statement as
                                ' returned, without brackets.
                                pUpdate_Opcoes.Conexao_Local.Execute("ALTER TABLE " & vTriggers.Fields("NAME").Value & " ENABLE TRIGGER " & vTrigger_Nome)
                                frm_Principal.st_Status.Text = "Aguarde... Atualizando Gatilho."
                                Application.DoEvents()
                                ' In this pass the 8-character offset is picked by trigger name
                                ' rather than by table name, so only these two names use start 9.
                                If vTrigger_Nome = "TRG_TBL_NOTAS_EMITIDAS_ITENS_REG_ATUALIZAR" Or vTrigger_Nome = "TRG_TBL_NOTAS_EMITIDAS_ITENS_REG_INSERIR" Then
                                    pUpdate_Opcoes.Conexao_Local.Execute("ALTER " & Microsoft.VisualBasic.Mid(vTrigger_Script, 9, Len(vTrigger_Script)))
                                Else
                                    pUpdate_Opcoes.Conexao_Local.Execute("ALTER " & Microsoft.VisualBasic.Mid(vTrigger_Script, 7, Len(vTrigger_Script)))
                                End If
                            End If
                            .MoveNext()
                        End While
                    End If
                Catch ex As Exception
                    ' Goes straight to Ds_Erros, while per-table errors wait in vErros until the end.
                    ' In the report, they therefore appear after errors from this phase.
                    Ds_Erros += "MÉTODO HABILITAR TRIGGER: " & MethodBase.GetCurrentMethod().Name & vbNewLine & ex.Message & vbNewLine
                End Try
                ' The recordset may still be open after the last loop or after an error in the
                ' second pass, so it is closed before the reference is dropped.
                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
                vTriggers = Nothing
            End With

            ' Per-table errors are appended only here, and a newline is added even when vErros is
            ' empty.
            Ds_Erros += vErros & vbNewLine

            ' The row is marked complete whenever this line is reached, even if vErros or the
            ' second pass recorded errors.
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Gatilhos - " & pUpdate_Opcoes.Banco.ToString & "."

            Cursor.Current = Cursors.Default

            frm_Principal.st_Status.Text = "Pronto."

        Catch ex As Exception
            ' vErros is added here too, so per-table errors collected before the failure are kept.
            Ds_Erros += "MÉTODO: " & MethodBase.GetCurrentMethod().Name & vbNewLine & ex.Message & vbNewLine & vErros

            ' The failure also goes to Trata_Erros; the row keeps its download color, because the
            ' lines that mark it complete were skipped.
            Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
End Module
