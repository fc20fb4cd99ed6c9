''' <summary>
''' Copies primary keys from the remote database to the local one, table by table, while showing
''' progress on the main form. Atualiza_PK takes the next row of the database grid. For each name in
''' Variaveis.Vetor_Tabela it reads the remote key columns and creates the same clustered primary
''' key locally, but only when no constraint with that name is found there. One recordset is reused
''' for all tables, and failed ALTER statements are collected and added to Variaveis.Ds_Erros after
''' the loop.
''' </summary>
Module Update_PK
    Public Sub Atualiza_PK(pUpdate_Opcoes As Update_Opcoes)
        Dim Str_Erros As String = ""

        Try
            Dim Ds_Sql_PK As String = ""
            Dim Ds_Constraint As String = ""
            Dim Ds_Select_DB As String

            ' Each update step moves the shared grid position forward, so this call owns the next
            ' row; if the grid has no such row, the indexing below throws and control goes to the
            ' outer Catch.
            Variaveis.Nr_Posicao_Atual_DB += 1

            frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Variaveis.Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando PK - " + pUpdate_Opcoes.Banco.ToString + "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando PK - " + pUpdate_Opcoes.Banco.ToString + "."
            Application.DoEvents()

            Cursor.Current = Cursors.WaitCursor
            Dim rs As New ADODB.Recordset

            Ds_Select_DB = ""

            With rs
                .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                ' A client-side cursor makes RecordCount report the real number of rows, which the
                ' check further down depends on.
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                For Nr_Pos As Integer = 0 To Variaveis.Vetor_Tabela.Count - 1
                    ' Progress is the share of tables reached so far. With 3 tables the cell shows
                    ' 33, 67 and 100, because CInt rounds each quotient times 100.
                    frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((Nr_Pos + 1) / Variaveis.Vetor_Tabela.Count) * 100)
                    frm_Principal.st_Status.Text = "Aguarde ... Buscando Chaves [PKs]  - " & Variaveis.Vetor_Tabela(Nr_Pos)
                    Application.DoEvents()

                    ' The same recordset is reopened for every table, so it must be closed first.
                    If .State = ADODB.ObjectStateEnum.adStateOpen Then
                        .Close()
                    End If

                    ' Rows come back sorted by ORDINAL_POSITION, so a composite key such as (Id,
                    ' Seq) is rebuilt with its columns in the same order.
                    Ds_Select_DB = " SELECT DISTINCT " &
                                   " INFORMATION_SCHEMA.TABLE_CONSTRAINTS.TABLE_NAME," &
                                   " INFORMATION_SCHEMA.TABLE_CONSTRAINTS.CONSTRAINT_NAME," &
                                   " INFORMATION_SCHEMA.TABLE_CONSTRAINTS.CONSTRAINT_TYPE," &
                                   " INFORMATION_SCHEMA.KEY_COLUMN_USAGE.COLUMN_NAME," &
                                   " INFORMATION_SCHEMA.KEY_COLUMN_USAGE.ORDINAL_POSITION" &
                                   " FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS" &
                                   " INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE ON INFORMATION_SCHEMA.TABLE_CONSTRAINTS.CONSTRAINT_NAME = INFORMATION_SCHEMA.KEY_COLUMN_USAGE.CONSTRAINT_NAME" &
                                   " WHERE INFORMATION_SCHEMA.TABLE_CONSTRAINTS.TABLE_NAME = '" & Replace(Variaveis.Vetor_Tabela(Nr_Pos), "'", "''") & "' AND" &
                                   " INFORMATION_SCHEMA.TABLE_CONSTRAINTS.CONSTRAINT_TYPE = 'PRIMARY KEY'" &
                                   " ORDER BY INFORMATION_SCHEMA.KEY_COLUMN_USAGE.ORDINAL_POSITION"

                    ' This open has no per-table handler, so a failing query stops the loop for
                    ' all remaining tables and goes to the outer Catch.
                    .Open(Ds_Select_DB, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Ds_Select_DB = String.Empty

                    If .RecordCount > 0 Then

                        ' All rows describe the same primary key, so the constraint name from the
                        ' first row serves for the whole table.
                        Ds_Constraint = CStr(.Fields("CONSTRAINT_NAME").Value)

                        ' The local lookup matches on constraint name only; when a match is found
                        ' the table is skipped, so repeated runs do not add the key twice.
                        If Busca_Count("INFORMATION_SCHEMA.TABLE_CONSTRAINTS", "INFORMATION_SCHEMA.TABLE_CONSTRAINTS.CONSTRAINT_NAME = '" & Replace(Ds_Constraint, "'", "''") & "'", pUpdate_Opcoes.Conexao_Local) <= 0 Then

                            frm_Principal.st_Status.Text = "Aguarde ... Criando Chaves [PKs]  - " & Variaveis.Vetor_Tabela(Nr_Pos)
                            Application.DoEvents()

                            Ds_Sql_PK = String.Empty
                            ' Closing brackets are doubled so a name that contains ] stays a
                            ' single bracketed identifier; the schema is always dbo.
                            Ds_Sql_PK &= "ALTER TABLE [dbo].[" & Replace(Variaveis.Vetor_Tabela(Nr_Pos), "]", "]]") & "]" & vbCrLf
                            Ds_Sql_PK &= "ADD CONSTRAINT [" & Replace(Ds_Constraint, "]", "]]") & "] PRIMARY KEY CLUSTERED " & vbCrLf
                            Ds_Sql_PK &= "(" & vbCrLf

                            ' The cursor has not moved since the first row was read, so every key
                            ' column is included, in the key's own column order.
                            While Not .EOF
                                Ds_Sql_PK &= "[" & Replace(CStr(.Fields("COLUMN_NAME").Value), "]", "]]") & "] ASC,"
                                .MoveNext()
                            End While

                            ' The loop leaves a trailing comma, as in "[Id] ASC,[Seq] ASC,", and
                            ' it is trimmed before the closing parenthesis is added.
                            If Right(Ds_Sql_PK, 1) = "," Then
                                Ds_Sql_PK = Mid(Ds_Sql_PK, 1, Len(Ds_Sql_PK) - 1)
                            End If

                            Ds_Sql_PK &= ")" & vbCrLf

                            Try
                                pUpdate_Opcoes.Conexao_Local.Execute(Ds_Sql_PK)
                            Catch ex As Exception
                                ' A failed ALTER is recorded together with its SQL text, and the
                                ' loop moves on to the next table.
                                Str_Erros &= "MÉTODO PK: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & ex.Message & vbCrLf & "SQL: " & Ds_Sql_PK & vbCrLf
                            End Try

                        End If

                    End If

                Next

                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
                rs = Nothing
                ' Collected errors are published only here, after all tables, and the row is then
                ' marked finished even if some ALTERs failed.
                Variaveis.Ds_Erros &= Str_Erros & vbCrLf

                frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Variaveis.Cor_Concluido
                frm_Principal.dgv_Banco_Dados.Rows(Variaveis.Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. PK - " + pUpdate_Opcoes.Banco.ToString + "."
                Cursor.Current = Cursors.Default
                frm_Principal.st_Status.Text = "Pronto."
            End With

        Catch ex As Exception
            ' Errors already gathered in Str_Erros are kept by appending them after the exception
            ' message; the row keeps its in-progress colour.
            Variaveis.Ds_Erros &= "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & ex.Message & vbCrLf & Str_Erros

            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
End Module
