''' <summary>
''' Copies column descriptions, stored as MS_Description extended properties, from the remote
''' database to the local one for each table in Variaveis.Vetor_Tabela, and shows progress in the
''' next row of the database grid. For each table, one reused client-side recordset reads the remote
''' columns that have a description. Each description is checked against the local database and
''' added with sp_addextendedproperty only when that exact text is not already on that column.
''' Failures are caught per column and per table, collected in Str_Erros, and added to
''' Variaveis.Ds_Erros once the loop ends.
''' </summary>
Module Update_Properties
    Public Sub Atualiza_Properties(pUpdate_Opcoes As Update_Opcoes)
        Dim Str_Erros As String = ""

        Try
            ' Moves the shared grid position to the next row, which this call then owns for its
            ' status and progress.
            Variaveis.Nr_Posicao_Atual_DB += 1

            frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Variaveis.Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Propriedades - " + pUpdate_Opcoes.Banco.ToString + "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando Propriedades - " + pUpdate_Opcoes.Banco.ToString + "."
            Application.DoEvents()

            Cursor.Current = Cursors.WaitCursor

            Dim rs As New ADODB.Recordset

            Dim Ds_Select_DB As String = ""
            Dim vCount As Integer = 0

            With rs
                .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                For Nr_Pos As Integer = 0 To Variaveis.Vetor_Tabela.Count - 1
                    ' Progress is the share of tables reached so far; with 4 tables the cell shows
                    ' 25, 50, 75 and 100.
                    frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((Nr_Pos + 1) / Variaveis.Vetor_Tabela.Count) * 100)

                    ' Because each table has its own handler, a failing query or read skips only
                    ' that table, and the loop goes on to the next name.
                    Try
                        frm_Principal.st_Status.Text = "Aguarde ... Buscando Properties  - " & Variaveis.Vetor_Tabela(Nr_Pos)
                        Application.DoEvents()

                        If .State = ADODB.ObjectStateEnum.adStateOpen Then
                            .Close()
                        End If

                        ' The LEFT JOIN combined with the IS NOT NULL filter keeps only columns
                        ' that carry a description; OBJECTPROPERTY leaves out system-shipped
                        ' objects, and rows follow column_id order.
                        Ds_Select_DB = "SELECT" &
                                        " OBJECT_NAME(SYS.COLUMNS.OBJECT_ID) AS NOME_TABELA," &
                                        " SYS.COLUMNS.NAME AS NOME_COLUNA," &
                                        " SYS.EXTENDED_PROPERTIES.VALUE AS DESCRICAO" &
                                        " FROM SYS.COLUMNS" &
                                        " LEFT OUTER JOIN SYS.EXTENDED_PROPERTIES ON SYS.EXTENDED_PROPERTIES.MAJOR_ID = SYS.COLUMNS.OBJECT_ID AND SYS.EXTENDED_PROPERTIES.MINOR_ID = SYS.COLUMNS.COLUMN_ID AND SYS.EXTENDED_PROPERTIES.NAME = 'MS_DESCRIPTION'" &
                                        " WHERE OBJECTPROPERTY(SYS.COLUMNS.OBJECT_ID, 'ISMSSHIPPED')=0 AND" &
                                        " OBJECT_NAME(SYS.COLUMNS.OBJECT_ID) = '" & Replace(Variaveis.Vetor_Tabela(Nr_Pos), "'", "''") & "' AND SYS.EXTENDED_PROPERTIES.VALUE IS NOT NULL" &
                                        " ORDER BY OBJECT_NAME(SYS.COLUMNS.OBJECT_ID), SYS.COLUMNS.COLUMN_ID"

                        .Open(Ds_Select_DB, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        Ds_Select_DB = String.Empty

                        ' With the client-side cursor, RecordCount is exact, so a table with no
                        ' described columns is skipped entirely.
                        If .RecordCount > 0 Then

                            While Not .EOF
                                frm_Principal.st_Status.Text = "Aguarde ... Atualizando Properties  - " + Variaveis.Vetor_Tabela(Nr_Pos)
                                Application.DoEvents()

                                ' The check matches the description text on this table's column, so
                                ' a column is skipped only when it already holds that text locally.
                                vCount = Busca_Count("SYS.EXTENDED_PROPERTIES", "VALUE = '" & Replace(CStr(.Fields("DESCRICAO").Value), "'", "''") & "' AND OBJECT_NAME(MAJOR_ID) = '" & Replace(Variaveis.Vetor_Tabela(Nr_Pos), "'", "''") & "' AND MINOR_ID = COLUMNPROPERTY(MAJOR_ID, '" & Replace(CStr(.Fields("NOME_COLUNA").Value), "'", "''") & "', 'ColumnId')", pUpdate_Opcoes.Conexao_Local)

                                frm_Principal.st_Status.Text = "Aguarde... Criando Propriedades ."
                                Application.DoEvents()

                                Try
                                    If vCount <= 0 Then
                                        ' The description is stored under schema dbo at table and
                                        ' column level; single quotes in the text and names are
                                        ' doubled so they stay inside the N'...' literals, for
                                        ' example O'Neil becomes O''Neil.
                                        pUpdate_Opcoes.Conexao_Local.Execute("EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'" & Replace(CStr(.Fields("DESCRICAO").Value), "'", "''") & "' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'" & Replace(Variaveis.Vetor_Tabela(Nr_Pos), "'", "''") & "', @level2type=N'COLUMN',@level2name=N'" & Replace(CStr(.Fields("NOME_COLUNA").Value), "'", "''") & "'")
                                    End If

                                    ' MoveNext appears in both the Try and the Catch so the cursor
                                    ' advances whether or not the add succeeds; otherwise a
                                    ' failing row would be retried forever.
                                    .MoveNext()
                                Catch ex As Exception
                                    Str_Erros &= "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & ex.Message & vbCrLf
                                    .MoveNext()
                                End Try

                                vCount = 0

                            End While

                        End If
                    Catch ex As Exception
                        ' Table-level errors are labelled MÉTODO PROPERTIES, which sets them apart
                        ' from the per-column errors labelled MÉTODO.
                        Str_Erros &= "MÉTODO PROPERTIES: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & ex.Message & vbCrLf
                    End Try

                Next

                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
                rs = Nothing

                ' Errors are published only after every table has been tried, and the row is
                ' marked finished even if some columns failed.
                Variaveis.Ds_Erros &= Str_Erros & vbCrLf

                frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Variaveis.Cor_Concluido
                frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Propriedades - " + pUpdate_Opcoes.Banco.ToString + "."
                Cursor.Current = Cursors.Default
                frm_Principal.st_Status.Text = "Pronto."
            End With

        Catch ex As Exception
            ' Errors already gathered in Str_Erros are kept by appending them after the exception
            ' message, and the grid row keeps its in-progress colour.
            Variaveis.Ds_Erros &= "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & ex.Message & vbCrLf & Str_Erros
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
End Module
