''' <summary>
''' Copies table structures from a remote SQL Server database into a local one, one table name at a
''' time from the shared Vetor_Tabela list. For each table it reads the remote identity column and
''' column metadata from INFORMATION_SCHEMA on Conexao_Remota. It checks whether the table and each
''' column exist on Conexao_Local, then builds and runs a CREATE TABLE, ALTER TABLE ADD or ALTER
''' COLUMN statement per column. Progress is shown on the grid row selected by the shared
''' Nr_Posicao_Atual_DB and in the status bar. Errors on single columns are gathered and appended to
''' the shared Ds_Erros, so later columns and tables still run.
''' </summary>
Module Update_Tabelas
    Public Sub Atualiza_Tabelas(pUpdate_Opcoes As Update_Opcoes)

        Dim ds_erro As String = ""

        Try

            Dim ds_coluna As String = ""
            Dim ds_default As String = ""
            Dim ds_tipo_dados As String = ""
            Dim ds_coluna_indentity As String = ""
            Dim ds_constraint As String = ""

            ' The shared row index is advanced before use, so the caller must leave it on the
            ' previous row; each call uses up exactly one grid row.
            Nr_Posicao_Atual_DB += 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Tabelas - " & pUpdate_Opcoes.Banco.ToString & "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabelas - " & pUpdate_Opcoes.Banco.ToString & "."

            ' The work runs on the UI thread, so DoEvents lets the grid and status bar repaint
            ' between slow database calls.
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' One recordset is reused for both queries of every table, which is why each Open is
            ' preceded by a State check and Close.
            Dim rsTABELA As ADODB.Recordset = New ADODB.Recordset

            Dim ds_sql As String = ""

            With rsTABELA
                .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                ' A client-side cursor makes RecordCount return the real row
                ' count; a server cursor can report -1, which would fail the > 0 checks below.
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End With

            For w_tabela As Integer = 0 To Vetor_Tabela.Count - 1

                ' With 3 tables the first pass shows CInt(1 / 3 * 100) = 33 and the last shows
                ' 100.
                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt((w_tabela + 1) / Vetor_Tabela.Count * 100)

                If rsTABELA.State = ADODB.ObjectStateEnum.adStateOpen Then rsTABELA.Close()

                ' Lists identity columns of tables with this name, matched by name only and not by
                ' schema; quotes in the name are doubled so it stays one SQL literal.
                ds_sql = "SELECT TABLE_NAME, COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE COLUMNPROPERTY(OBJECT_ID(QUOTENAME(TABLE_SCHEMA) + '.' + QUOTENAME(TABLE_NAME)), COLUMN_NAME, 'ISIDENTITY') = 1 " &
                    "AND TABLE_NAME ='" & Replace(Vetor_Tabela(w_tabela), "'", "''") & "'"

                rsTABELA.Open(ds_sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ds_sql = String.Empty

                ' Only the first identity row is kept. The value is reset to "" otherwise, so a
                ' previous table's identity column is never carried over.
                If rsTABELA.RecordCount > 0 Then
                    ds_coluna_indentity = rsTABELA.Fields("COLUMN_NAME").Value
                Else
                    ds_coluna_indentity = ""
                End If

                frm_Principal.st_Status.Text = "Aguarde ... Buscando Estrutura da Tabela - " & Vetor_Tabela(w_tabela)
                System.Windows.Forms.Application.DoEvents()

                If rsTABELA.State = ADODB.ObjectStateEnum.adStateOpen Then rsTABELA.Close()

                ' IS_NULLABLE is turned into the literal text NOT NULL or NULL so it can be pasted
                ' straight into the generated DDL.
                ds_sql = "SELECT COLUMN_NAME, DATA_TYPE, CASE WHEN IS_NULLABLE = 'NO' THEN 'NOT NULL' ELSE 'NULL' END AS IS_NULLABLE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, COLUMN_DEFAULT " &
                    "FROM INFORMATION_SCHEMA.COLUMNS " &
                    "WHERE INFORMATION_SCHEMA.COLUMNS.TABLE_NAME='" & Replace(Vetor_Tabela(w_tabela), "'", "''") & "'"

                rsTABELA.Open(ds_sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ds_sql = String.Empty

                Dim qt_linha As Long = 0

                If rsTABELA.RecordCount > 0 Then

                    frm_Principal.st_Status.Text = "Aguarde... Verificando se Tabela Existe."
                    System.Windows.Forms.Application.DoEvents()

                    ' A nonzero count of local tables with this name means the table already
                    ' exists locally, which selects the ALTER path below instead of CREATE.
                    qt_linha = Busca_Count("INFORMATION_SCHEMA.TABLES", "INFORMATION_SCHEMA.TABLES.TABLE_NAME = '" & Replace(Vetor_Tabela(w_tabela), "'", "''") & "'", pUpdate_Opcoes.Conexao_Local)

                    Do While Not rsTABELA.EOF

                        ds_constraint = ""
                        ds_coluna = rsTABELA.Fields("COLUMN_NAME").Value

                        ' A missing remote default becomes "", which the Trim checks below read as
                        ' "no DEFAULT clause".
                        If IsDBNull(rsTABELA.Fields("COLUMN_DEFAULT").Value) Then
                            ds_default = ""
                        Else
                            ds_default = rsTABELA.Fields("COLUMN_DEFAULT").Value
                        End If

                        ' Rebuilds a DDL type from the metadata, e.g. varchar with length 50 gives
                        ' varchar(50), and decimal with precision 18 and scale 2 gives decimal(18,
                        ' 2).
                        Select Case rsTABELA.Fields("DATA_TYPE").Value
                            Case "varchar", "char"
                                ds_tipo_dados = rsTABELA.Fields("DATA_TYPE").Value
                                ' A non-positive maximum length is written as (MAX).
                                If rsTABELA.Fields("CHARACTER_MAXIMUM_LENGTH").Value > 0 Then
                                    ds_tipo_dados = ds_tipo_dados & "(" & rsTABELA.Fields("CHARACTER_MAXIMUM_LENGTH").Value & ")"
                                Else
                                    ds_tipo_dados = ds_tipo_dados & "(MAX)"
                                End If

                            Case "varbinary"
                                ' varbinary is always declared as varbinary(MAX), whatever the
                                ' remote length.
                                ds_tipo_dados = rsTABELA.Fields("DATA_TYPE").Value & "(MAX)"
                            Case "decimal", "numeric"
                                ds_tipo_dados = rsTABELA.Fields("DATA_TYPE").Value & "(" & rsTABELA.Fields("NUMERIC_PRECISION").Value & ", " & rsTABELA.Fields("NUMERIC_SCALE").Value & ")"
                            Case Else
                                ' Other types, such as int or datetime, take the bare type name.
                                ds_tipo_dados = rsTABELA.Fields("DATA_TYPE").Value
                        End Select

                        ' Only the column found by the identity query gets the suffix, e.g. int
                        ' becomes "int IDENTITY(1,1) ".
                        If ds_coluna_indentity <> "" AndAlso ds_coluna_indentity = ds_coluna Then
                            ds_tipo_dados = ds_tipo_dados & " IDENTITY(1,1) "
                        End If

                        frm_Principal.st_Status.Text = "Aguarde... Montando Script de Atualização."
                        System.Windows.Forms.Application.DoEvents()

                        ds_sql = String.Empty

                        If qt_linha > 0 Then

                            frm_Principal.st_Status.Text = "Aguarde... Verificando Estrutura da Coluna de Dados."
                            System.Windows.Forms.Application.DoEvents()

                            ' A zero count means the column is absent locally, so it is added with
                            ' the remote type, nullability and, when present, the remote default
                            ' text inserted verbatim.
                            If Busca_Count("INFORMATION_SCHEMA.COLUMNS", "INFORMATION_SCHEMA.COLUMNS.TABLE_NAME = '" & Replace(Vetor_Tabela(w_tabela), "'", "''") & "' AND INFORMATION_SCHEMA.COLUMNS.COLUMN_NAME = '" & Replace(ds_coluna, "'", "''") & "'", pUpdate_Opcoes.Conexao_Local) <= 0 Then

                                ds_sql = ds_sql & "ALTER TABLE [dbo].[" & Vetor_Tabela(w_tabela) & "]" & vbCrLf
                                If Trim(ds_default) = "" Then
                                    ds_sql = ds_sql & "ADD [" & ds_coluna & "] " & ds_tipo_dados & " " & rsTABELA.Fields("IS_NULLABLE").Value & vbCrLf
                                Else
                                    ds_sql = ds_sql & "ADD [" & ds_coluna & "] " & ds_tipo_dados & " DEFAULT " & ds_default & " " & rsTABELA.Fields("IS_NULLABLE").Value & vbCrLf
                                End If

                            Else
                                ' When this check returns False, the local column is altered to
                                ' the remote type and nullability. ds_constraint, cleared for each
                                ' column, is tested afterwards.
                                If Get_Tipo_Dados_Coluna_Tabela_Local(ds_tipo_dados,
                                                                      rsTABELA.Fields("IS_NULLABLE").Value,
                                                                      IIf(Trim(ds_default) = "", "", ds_default),
                                                                      Vetor_Tabela(w_tabela),
                                                                      ds_coluna,
                                                                      ds_constraint,
                                                                      False,
                                                                      pUpdate_Opcoes.Conexao_Local) = False Then

                                    ds_sql = ds_sql & "ALTER TABLE [dbo].[" & Vetor_Tabela(w_tabela) & "]" & vbCrLf
                                    ds_sql = ds_sql & "ALTER COLUMN [" & ds_coluna & "] " & ds_tipo_dados & " " & rsTABELA.Fields("IS_NULLABLE").Value & vbCrLf

                                    ' A default constraint is added only when ds_constraint is
                                    ' non-empty after the check above, using the remote default
                                    ' text.
                                    If Trim(ds_constraint) <> "" Then
                                        ds_sql = ds_sql & "ALTER TABLE [dbo].[" & Vetor_Tabela(w_tabela) & "]" & vbCrLf
                                        ds_sql = ds_sql & "ADD CONSTRAINT " & ds_constraint & " DEFAULT " & ds_default & " FOR " & ds_coluna & vbCrLf
                                    End If
                                End If
                            End If
                        Else

                            frm_Principal.st_Status.Text = "Aguarde... Criando Script de Criação da Tabela."
                            System.Windows.Forms.Application.DoEvents()

                            ' The table does not exist locally yet, so the first remote column
                            ' found creates it with that single column.
                            If Busca_Count("INFORMATION_SCHEMA.COLUMNS", "INFORMATION_SCHEMA.COLUMNS.TABLE_NAME = '" & Replace(Vetor_Tabela(w_tabela), "'", "''") & "' AND INFORMATION_SCHEMA.COLUMNS.COLUMN_NAME = '" & Replace(ds_coluna, "'", "''") & "'", pUpdate_Opcoes.Conexao_Local) <= 0 Then
                                ds_sql = ds_sql & "CREATE TABLE [dbo].[" & Vetor_Tabela(w_tabela) & "]" & vbCrLf
                                ds_sql = ds_sql & "(" & vbCrLf
                                If Trim(ds_default) = "" Then
                                    ds_sql = ds_sql & "[" & ds_coluna & "] " & ds_tipo_dados & " " & rsTABELA.Fields("IS_NULLABLE").Value & vbCrLf
                                Else
                                    ds_sql = ds_sql & "[" & ds_coluna & "] " & ds_tipo_dados & " DEFAULT " & ds_default & " " & rsTABELA.Fields("IS_NULLABLE").Value & vbCrLf
                                End If
                                ds_sql = ds_sql & ")" & vbCrLf
                            End If
                            ' Marks the table as existing, so every later column of the same table
                            ' goes through the ALTER TABLE ADD path instead of CREATE.
                            qt_linha = 1
                        End If

                        ' Every branch must call MoveNext; otherwise the Do While would stay on
                        ' the same row forever.
                        If Trim(ds_sql) <> "" Then

                            Try
                                frm_Principal.st_Status.Text = "Aguarde... Atualizando - " & Vetor_Tabela(w_tabela)
                                System.Windows.Forms.Application.DoEvents()
                                pUpdate_Opcoes.Conexao_Local.Execute(ds_sql)
                                rsTABELA.MoveNext()
                            Catch ex As Exception
                                ' A failed statement is recorded with its SQL text and the loop
                                ' moves on, so one bad column does not stop the rest of the table.
                                ds_erro = ds_erro & "MÉTODO TABELAS: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & vbCrLf & ex.Message & vbCrLf & "SQL: " & ds_sql & vbCrLf
                                rsTABELA.MoveNext()
                            End Try
                        Else
                            rsTABELA.MoveNext()
                        End If
                    Loop

                End If

            Next

            If rsTABELA.State = ADODB.ObjectStateEnum.adStateOpen Then rsTABELA.Close()
            rsTABELA = Nothing

            ' The collected column errors go into the shared Ds_Erros followed by a line break,
            ' even when no error occurred.
            Ds_Erros = Ds_Erros & ds_erro & vbCrLf

            'Atualiza o Grid
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Tabelas - " & pUpdate_Opcoes.Banco.ToString & "."
            System.Windows.Forms.Cursor.Current = Cursors.Default
            frm_Principal.st_Status.Text = "Pronto."

        Catch ex As Exception
            ' Any exception that escapes the loop, such as a grid row index out of range or a
            ' failed metadata query, stops all remaining tables. Column errors gathered so far are
            ' still kept.
            Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod().Name & vbCrLf & ex.Message & vbCrLf & ds_erro

            ' GetCurrentMethod().Name yields Atualiza_Tabelas, so the reported message names this
            ' routine.
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod().Name, False)
        End Try
    End Sub

End Module
