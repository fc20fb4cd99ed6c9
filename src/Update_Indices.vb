''' <summary>
''' Copies nonclustered, non-primary-key indexes from the remote database to the local one for each
''' table in Vetor_Tabela. For each table it reads the remote index definitions, with key columns,
''' included columns and filter already joined into text. It rebuilds the key list with brackets and
''' runs CREATE INDEX on the local connection, using DROP_EXISTING when the local table already has
''' an index of that name. Failures of single statements and of whole tables are both collected into
''' Ds_Erros at the end, so the loop carries on past them.
''' </summary>
Module Update_Indices
    ''' <summary>
    ''' pUpdate_Opcoes supplies Conexao_Remota for reading, Conexao_Local for the CREATE statements,
    ''' and Banco for the messages.
    ''' </summary>
    Public Sub Atualiza_Indices(pUpdate_Opcoes As Update_Opcoes)

        Dim ls_retorno_sql_aux As String = ""

        Try

            Nr_Posicao_Atual_DB += 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Indices - " & pUpdate_Opcoes.Banco.ToString & "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando Indices - " & pUpdate_Opcoes.Banco.ToString & "."
            Application.DoEvents()

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' INDICES DO BANCO DE DADOS
            Dim qrData_Indice As ADODB.Recordset = New ADODB.RecordsetClass
            Dim ds_SQL_Indice As String = ""

            ' One recordset serves every table. It is closed before each reopen and released after
            ' the loop.
            With qrData_Indice
                .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End With

            For j As Integer = 0 To Vetor_Tabela.Count - 1

                ' Progress is set before the table is worked on: with 3 tables CInt gives 33, 67,
                ' 100.
                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((j + 1) / Vetor_Tabela.Count) * 100)

                ' Unlike the foreign key step, a failure of the remote query or of reading its
                ' fields is caught per table. It is logged without the SQL text, and the next
                ' table is tried.
                Try

                    frm_Principal.st_Status.Text = "Aguarde ... Buscando Indíces  - " & Vetor_Tabela(j)
                    Application.DoEvents()

                    If qrData_Indice.State = ADODB.ObjectStateEnum.adStateOpen Then qrData_Indice.Close()
                    ' This returns the table's nonclustered indexes except primary keys; indexes
                    ' behind unique constraints are included. FOR XML PATH('') joins the key
                    ' columns with their direction as "a] ASC, b] DESC, " and the included ones as
                    ' "a, b, ". LEN ignores the trailing space, so SUBSTRING from 0 drops the last
                    ' ", ". ISNULL turns an index with no such columns into ''.
                    ds_SQL_Indice = "SELECT ESQUEMA.NAME AS [SCHEMA], TABELA.NAME AS [TABLE], INDICE.[TYPE_DESC], INDICE.[IS_PRIMARY_KEY], INDICE.[IS_UNIQUE], INDICE.[IS_UNIQUE_CONSTRAINT], ISNULL(INDICE.NAME, '') AS [INDEX], ISNULL(SUBSTRING(COLUNA.[INDEXED], 0, LEN(COLUNA.[INDEXED])), '') AS [INDEXED], ISNULL(SUBSTRING(COLUNA.[INCLUDED], 0, LEN(COLUNA.[INCLUDED])), '') AS [INCLUDED], ISNULL(INDICE.FILTER_DEFINITION, '') AS [FILTERED] " & vbCrLf &
                     "FROM SYS.SCHEMAS ESQUEMA INNER JOIN SYS.TABLES TABELA ON ESQUEMA.[SCHEMA_ID] = TABELA.[SCHEMA_ID] INNER JOIN SYS.INDEXES INDICE ON TABELA.[OBJECT_ID] = INDICE.[OBJECT_ID] " & vbCrLf &
                     "CROSS APPLY ( " & vbCrLf &
                         "SELECT ( " & vbCrLf &
                             "SELECT COLUNA.NAME + CASE WHEN INDICE_COLUNA.[IS_DESCENDING_KEY] = 1 THEN '] DESC' ELSE '] ASC' END + ', ' " & vbCrLf &
                             "FROM SYS.COLUMNS COLUNA " & vbCrLf &
                             "INNER JOIN SYS.INDEX_COLUMNS INDICE_COLUNA " & vbCrLf &
                             "ON COLUNA.[OBJECT_ID] = INDICE_COLUNA.[OBJECT_ID] " & vbCrLf &
                             "AND COLUNA.[COLUMN_ID] = INDICE_COLUNA.[COLUMN_ID] " & vbCrLf &
                             "WHERE " & vbCrLf &
                             "TABELA.[OBJECT_ID] = COLUNA.[OBJECT_ID] " & vbCrLf &
                             "AND INDICE_COLUNA.[INDEX_ID] = INDICE.[INDEX_ID] " & vbCrLf &
                             "AND INDICE_COLUNA.[IS_INCLUDED_COLUMN] = 0 " & vbCrLf &
                             "ORDER BY [KEY_ORDINAL] " & vbCrLf &
                             "FOR XML PATH('') " & vbCrLf &
                     ") AS [INDEXED], " & vbCrLf &
                     "( " & vbCrLf &
                         "SELECT COLUNA.NAME + ', ' FROM SYS.COLUMNS COLUNA INNER JOIN SYS.INDEX_COLUMNS INDICE_COLUNA ON COLUNA.[OBJECT_ID] = INDICE_COLUNA.[OBJECT_ID] AND COLUNA.[COLUMN_ID] = INDICE_COLUNA.[COLUMN_ID] " & vbCrLf &
                         "WHERE(TABELA.[OBJECT_ID] = COLUNA.[OBJECT_ID]) " & vbCrLf &
                         "AND INDICE_COLUNA.[INDEX_ID] = INDICE.[INDEX_ID] " & vbCrLf &
                         "AND INDICE_COLUNA.[IS_INCLUDED_COLUMN] = 1 " & vbCrLf &
                         "ORDER BY [KEY_ORDINAL] " & vbCrLf &
                         "FOR XML PATH('') " & vbCrLf &
                     ") AS [INCLUDED] " & vbCrLf &
                     ") AS COLUNA  " & vbCrLf &
                     "WHERE TABELA.NAME = '" & Replace(Vetor_Tabela(j), "'", "''") & "' AND INDICE.[IS_PRIMARY_KEY] = 0 AND INDICE.[TYPE_DESC] = 'NONCLUSTERED' ORDER BY [SCHEMA], [TABLE]"
                    qrData_Indice.Open(ds_SQL_Indice, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    ds_SQL_Indice = String.Empty

                    ' qt_Indice, sql_aux and ls_Indice are assigned afresh for each row, so
                    ' nothing carries over from one index to the next.
                    If qrData_Indice.RecordCount > 0 Then

                        Dim qt_Indice As Long = 0
                        Dim sql_aux As String = ""
                        Dim ls_Indice As String = ""

                        With qrData_Indice

                            Do While .EOF = False

                                ls_Indice = .Fields("INDEX").Value

                                frm_Principal.st_Status.Text = "Aguarde... Verificando se Indíce [" & ls_Indice & "] Existe."
                                Application.DoEvents()
                                ' The count is scoped to the local table through OBJECT_ID, so a
                                ' same-named index on another table is not counted. A result above
                                ' 0 turns the statement into a rebuild below.
                                qt_Indice = Busca_Count("SYS.INDEXES", "SYS.INDEXES.NAME = '" & Replace(ls_Indice, "'", "''") & "' AND OBJECT_ID('" & Replace(Vetor_Tabela(j), "'", "''") & "') = OBJECT_ID", pUpdate_Opcoes.Conexao_Local)

                                Dim indexed As String = qrData_Indice.Fields("INDEXED").Value
                                ' "a] ASC, b] DESC" splits into "a] ASC" and " b] DESC". These are
                                ' trimmed and rebuilt as "[a] ASC,[b] DESC" once Mid drops the last
                                ' comma. A single column becomes "[a] ASC ". Each key column keeps
                                ' its remote direction.
                                Dim array As String() = Split(indexed, ",")
                                If array.Length > 1 Then
                                    indexed = ""
                                    For k As Long = 0 To (array.Length - 1)
                                        indexed = indexed & "[" & Trim(array(k)) & ","
                                    Next
                                    indexed = Mid(indexed, 1, Len(indexed) - 1)
                                Else
                                    indexed = "[" & qrData_Indice.Fields("INDEXED").Value & " "
                                End If

                                frm_Principal.st_Status.Text = "Aguarde... Criando Indíces [" & ls_Indice & "]."
                                Application.DoEvents()
                                ' IS_UNIQUE is also true for indexes behind unique constraints, so
                                ' those are recreated as unique indexes, not as constraints.
                                If .Fields("IS_UNIQUE").Value = True Then
                                    ' The table is always named under dbo, and the remote SCHEMA
                                    ' column is not used.
                                    sql_aux = "CREATE UNIQUE NONCLUSTERED INDEX [" & ls_Indice & "] ON [DBO].[" & Vetor_Tabela(j) & "] "
                                Else
                                    sql_aux = "CREATE NONCLUSTERED INDEX [" & ls_Indice & "] ON [DBO].[" & Vetor_Tabela(j) & "] "
                                End If
                                sql_aux = sql_aux & "( "
                                sql_aux = sql_aux & indexed
                                sql_aux = sql_aux & ") "

                                ' Included names are inserted as the query joined them, for
                                ' example "a, b". Trim keeps a blank value from producing an empty
                                ' INCLUDE.
                                If Trim(.Fields("INCLUDED").Value) <> "" Then
                                    sql_aux = sql_aux & vbCrLf & "INCLUDE (" & .Fields("INCLUDED").Value & ")"
                                End If

                                ' FILTER_DEFINITION is passed through as text and wrapped in
                                ' parentheses after WHERE.
                                If Trim(.Fields("FILTERED").Value) <> "" Then
                                    sql_aux = sql_aux & vbCrLf & "WHERE (" & .Fields("FILTERED").Value & ")"
                                End If

                                ' The clauses are appended in the order SQL Server requires: key
                                ' list, INCLUDE, WHERE, then WITH, so DROP_EXISTING must stay
                                ' last. For example, an existing unique index ix on x including y
                                ' gives CREATE UNIQUE NONCLUSTERED INDEX [ix] ON [DBO].[t] ( [x]
                                ' ASC ) INCLUDE (y) WITH DROP_EXISTING.
                                If qt_Indice > 0 Then
                                    sql_aux += " WITH DROP_EXISTING"
                                End If

                                Try
                                    ' Filtered indexes and indexes on computed columns need
                                    ' ARITHABORT ON in the session, so it is set in the same
                                    ' batch. The SQL logged on failure includes this prefix.
                                    sql_aux = "SET ARITHABORT ON;" & vbCrLf & sql_aux
                                    pUpdate_Opcoes.Conexao_Local.Execute(sql_aux)
                                Catch ex_sql As Exception
                                    ls_retorno_sql_aux += "MÉTODO INDICES: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf _
                                    & ex_sql.Message & vbCrLf _
                                    & "SQL: " & sql_aux & vbCrLf
                                End Try

                                .MoveNext()

                            Loop

                        End With

                    End If

                Catch ex As Exception
                    ls_retorno_sql_aux += "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf _
                    & ex.Message & vbCrLf
                End Try

            Next

            If qrData_Indice.State = ADODB.ObjectStateEnum.adStateOpen Then qrData_Indice.Close()
            qrData_Indice = Nothing

            ' Collected SQL errors are appended to Ds_Erros once, after all tables.
            Ds_Erros += ls_retorno_sql_aux & vbCrLf

            ' This point is reached even when every table failed, since those failures were caught
            ' inside the loop. Only the outer catch leaves the row in Cor_Download.
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Indices - " & pUpdate_Opcoes.Banco.ToString & "."
            System.Windows.Forms.Cursor.Current = Cursors.Default
            frm_Principal.st_Status.Text = "Pronto."

        Catch ex As Exception
            ' The partial log is kept here so that statements which failed before the fatal error
            ' still reach Ds_Erros.
            Ds_Erros += "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf _
            & ex.Message & vbCrLf & ls_retorno_sql_aux
            Call Trata_Erros(ex.Message & vbCrLf _
               & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try

    End Sub

End Module
