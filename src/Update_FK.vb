''' <summary>
''' Copies foreign keys from the remote database to the local one, table by table over Vetor_Tabela.
''' For each table it reads the remote keys in which that table is the child. For each key whose
''' name is not yet a local constraint, it runs an ALTER TABLE on the local connection. Failed
''' statements are collected and added to Ds_Erros at the end, so one bad key does not stop the
''' rest. Any other failure ends the whole step through the outer catch.
''' </summary>
Module Update_FK
    ''' <summary>
    ''' pUpdate_Opcoes supplies Conexao_Remota, from which the keys are read, Conexao_Local, where
    ''' they are created, and Banco, which is shown in the messages.
    ''' </summary>
    Public Sub Atualiza_FK(pUpdate_Opcoes As Update_Opcoes)

        Dim ls_retorno_sql_aux As String = ""

        Try

            Dim sql As String = ""
            Dim ls_Fk As String = ""

            Nr_Posicao_Atual_DB += 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando FK - " & pUpdate_Opcoes.Banco.ToString & "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando FK - " & pUpdate_Opcoes.Banco.ToString & "."
            Application.DoEvents()

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' FKs DO BANCO DE DADOS
            Dim qrData_FK As ADODB.Recordset = New ADODB.RecordsetClass
            Dim ds_SQL_FK As String = ""

            With qrData_FK
                .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End With

            ' An empty Vetor_Tabela skips the loop, and the row is still marked concluded. The
            ' remote query has no per-table catch, so a failure there stops all later tables and
            ' leaves the row in Cor_Download.
            For i As Integer = 0 To Vetor_Tabela.Count - 1

                ' Progress is set before the table is worked on: with 4 tables it reads 25, 50,
                ' 75, 100.
                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((i + 1) / Vetor_Tabela.Count) * 100)

                frm_Principal.st_Status.Text = "Aguarde ... Buscando Chaves [FKs]  - " & Vetor_Tabela(i)
                Application.DoEvents()

                If qrData_FK.State = ADODB.ObjectStateEnum.adStateOpen Then qrData_FK.Close()
                ' The query returns one row per key column, pairing child and parent columns by
                ' ORDINAL_POSITION. A key over two columns therefore returns two rows with the
                ' same FK_NOME. Each row also carries the key's whole column lists, in order, so
                ' the first row creates the whole key and the existence check skips the others.
                ' Quotes are doubled to keep the table name inside the literal.
                ds_SQL_FK = "SELECT TBL_FILHO.CONSTRAINT_NAME AS 'FK_NOME', TBL_FILHO.TABLE_NAME AS 'TBL_FILHO', TBL_PAI.TABLE_NAME AS 'TBL_PAI', TBL_FILHO.COLUMN_NAME AS 'TBL_FILHO_COLUNA', TBL_PAI.COLUMN_NAME AS 'TBL_PAI_COLUNA', " &
                    "STUFF((SELECT ', [' + K.COLUMN_NAME + ']' FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE K WHERE K.CONSTRAINT_SCHEMA = TBL_FILHO.CONSTRAINT_SCHEMA AND K.CONSTRAINT_NAME = TBL_FILHO.CONSTRAINT_NAME ORDER BY K.ORDINAL_POSITION FOR XML PATH('')), 1, 2, '') AS 'TBL_FILHO_COLUNAS', " &
                    "STUFF((SELECT ', [' + K.COLUMN_NAME + ']' FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE K WHERE K.CONSTRAINT_SCHEMA = TBL_PAI.CONSTRAINT_SCHEMA AND K.CONSTRAINT_NAME = TBL_PAI.CONSTRAINT_NAME ORDER BY K.ORDINAL_POSITION FOR XML PATH('')), 1, 2, '') AS 'TBL_PAI_COLUNAS' FROM INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS CHAVE JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE TBL_FILHO ON TBL_FILHO.CONSTRAINT_CATALOG = CHAVE.CONSTRAINT_CATALOG AND TBL_FILHO.CONSTRAINT_SCHEMA = CHAVE.CONSTRAINT_SCHEMA AND TBL_FILHO.CONSTRAINT_NAME = CHAVE.CONSTRAINT_NAME JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE TBL_PAI ON TBL_PAI.CONSTRAINT_CATALOG = CHAVE.UNIQUE_CONSTRAINT_CATALOG AND TBL_PAI.CONSTRAINT_SCHEMA = CHAVE.UNIQUE_CONSTRAINT_SCHEMA AND TBL_PAI.CONSTRAINT_NAME = CHAVE.UNIQUE_CONSTRAINT_NAME AND TBL_PAI.ORDINAL_POSITION = TBL_FILHO.ORDINAL_POSITION WHERE TBL_FILHO.TABLE_NAME = '" & Replace(Vetor_Tabela(i), "'", "''") & "'"
                qrData_FK.Open(ds_SQL_FK, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ds_SQL_FK = String.Empty

                If qrData_FK.RecordCount > 0 Then

                    With qrData_FK
                        Do While .EOF = False

                            ls_Fk = .Fields("FK_NOME").Value

                            ' The check uses the constraint name alone, across every local
                            ' constraint type and table. A primary key, check or other constraint
                            ' of the same name anywhere therefore makes this key be skipped.
                            If Busca_Count("INFORMATION_SCHEMA.TABLE_CONSTRAINTS", "INFORMATION_SCHEMA.TABLE_CONSTRAINTS.CONSTRAINT_NAME = '" & Replace(ls_Fk, "'", "''") & "'", pUpdate_Opcoes.Conexao_Local) <= 0 Then

                                frm_Principal.st_Status.Text = "Aguarde ... Criando Chaves [FKs]  - " & Vetor_Tabela(i)
                                Application.DoEvents()

                                sql = String.Empty
                                ' Both tables are written under dbo, whatever schema the remote
                                ' key had. WITH CHECK makes SQL Server validate the existing local
                                ' rows, so rows that break the key make the statement fail and be
                                ' logged.
                                sql += "ALTER TABLE [dbo].[" & Vetor_Tabela(i) & "] WITH CHECK " & vbCrLf
                                sql += "ADD CONSTRAINT [" & ls_Fk & "] FOREIGN KEY (" & .Fields("TBL_FILHO_COLUNAS").Value & ") REFERENCES [dbo].[" & .Fields("TBL_PAI").Value & "] (" & .Fields("TBL_PAI_COLUNAS").Value & ") ON UPDATE NO ACTION ON DELETE NO ACTION" & vbCrLf

                                Try

                                    pUpdate_Opcoes.Conexao_Local.Execute(sql)
                                    ' MoveNext runs on success, on failure and in the Else, so
                                    ' every row is visited once whatever happens to its statement.
                                    .MoveNext()

                                Catch ex_sql As Exception

                                    ls_retorno_sql_aux += "MÉTODO FK: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf _
                                     & ex_sql.Message & vbCrLf _
                                     & "SQL: " & sql & vbCrLf

                                    .MoveNext()

                                End Try

                            Else

                                .MoveNext()

                            End If

                        Loop

                    End With

                End If

            Next

            ' One recordset is reused for every table. It is closed before each reopen and
            ' released here.
            If qrData_FK.State = ADODB.ObjectStateEnum.adStateOpen Then qrData_FK.Close()
            qrData_FK = Nothing

            ' Collected SQL errors are appended to Ds_Erros once, after all tables.
            Ds_Erros += ls_retorno_sql_aux & vbCrLf

            ' This point is reached whenever no exception escaped. A step with failed statements
            ' still ends here as concluded, with their text left in Ds_Erros.
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. FK - " & pUpdate_Opcoes.Banco.ToString & "."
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
