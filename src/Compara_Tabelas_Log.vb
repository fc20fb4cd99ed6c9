Imports nAtualizador.Procedures
Imports ADODB
Module Compara_Tabelas_Log
    ''' <summary>
    ''' Checks every table of the database behind CnBanco, except names starting with TMP_, against
    ''' the same-named table in the database behind CnBanco_Log. Vetor_Tabela_Log is replaced with
    ''' the names that are missing there or whose column count or summed column metadata differ.
    ''' CD_LOG_HISTORICO_DB is left out on both sides, so a log table carrying that column still
    ''' matches. Errors go to Ds_Erros_Database_Log instead of being shown.
    ''' </summary>
    Public Sub Comparar_Tabelas_Log()

        Dim ds_erros As String = ""
        Dim ds_comando As String = ""

        Try
            Cursor.Current = Cursors.WaitCursor

            ' Advances to this step's own grid row, which must already exist.
            Nr_Posicao_Atual_DB += 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Carregando Tabelas LOG do Banco de Dados."
            frm_Principal.st_Status.Text = "Aguarde... Pesquisando Tabelas Local LOG."
            Application.DoEvents()

            Dim rs_Ajuste As New Recordset
            rs_Ajuste.ActiveConnection = CnBanco
            ' Client-side cursors make RecordCount exact for the emptiness check and the progress
            ' division.
            rs_Ajuste.CursorLocation = CursorLocationEnum.adUseClient

            Dim rs_Ajuste_Log As New Recordset
            rs_Ajuste_Log.ActiveConnection = CnBanco_Log
            rs_Ajuste_Log.CursorLocation = CursorLocationEnum.adUseClient

            With rs_Ajuste

                ' sys.indexes is not joined here, so QTDE_COLUNA is the plain column count and
                ' NR_DATA_TYPE adds each column's values once. SUBSTRING(name, 1, 4) drops tables
                ' whose first four characters are TMP_.
                ds_comando = "SELECT " &
                                    "SYS.TABLES.NAME AS NOME_TABELA, " &
                                    "SUM(SYS.COLUMNS.COLUMN_ID + SYS.COLUMNS.SYSTEM_TYPE_ID + SYS.COLUMNS.USER_TYPE_ID + SYS.COLUMNS.MAX_LENGTH + SYS.COLUMNS.PRECISION + SYS.COLUMNS.SCALE) AS NR_DATA_TYPE, " &
                                    "COUNT(SYS.COLUMNS.NAME) AS QTDE_COLUNA " &
                                "FROM SYS.COLUMNS " &
                                    "JOIN SYS.TYPES ON SYS.COLUMNS.USER_TYPE_ID = SYS.TYPES.USER_TYPE_ID " &
                                    "JOIN SYS.TABLES ON SYS.COLUMNS.OBJECT_ID = SYS.TABLES.OBJECT_ID " &
                                "WHERE SYS.TABLES.NAME <> 'DTPROPERTIES' " &
                                    "AND SUBSTRING(SYS.TABLES.NAME, 1, 4) <> 'TMP_' " &
                                    "AND SYS.COLUMNS.NAME <> 'CD_LOG_HISTORICO_DB' " &
                                "GROUP BY SYS.TABLES.NAME " &
                                "ORDER BY SYS.TABLES.NAME"

                .Open(ds_comando, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ds_comando = String.Empty
                ' When no source table qualifies, neither list is cleared and both keep the
                ' results of an earlier call.
                If .RecordCount > 0 Then

                    Dim Vetor_Aux_Tabela_Log As New List(Of String)

                    Dim Nr_Total_Tabelas As Long = .RecordCount

                    ' Both shared lists are emptied before comparing, so a non-empty source gives
                    ' results from this pass only. Vetor_View_Log is cleared here and is not
                    ' refilled by this method.
                    Vetor_Tabela_Log.Clear() : Vetor_View_Log.Clear()

                    Dim ds_tabela As String = ""

                    Dim i As Long = 1
                    Do While Not rs_Ajuste.EOF

                        ds_tabela = .Fields("NOME_TABELA").Value

                        ' Same progress formula as the general comparison: table 3 of 4 gives 75.
                        frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(i / Nr_Total_Tabelas * 100)

                        frm_Principal.st_Status.Text = "Aguarde... Pesquisando [" & ds_tabela & "] LOG."
                        Application.DoEvents()

                        i += 1

                        With rs_Ajuste_Log
                            ' Reused for every table, so it is closed before reopening.
                            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
                            ds_comando = "SELECT " &
                                                "SYS.TABLES.NAME AS NOME_TABELA, " &
                                                "SUM(SYS.COLUMNS.COLUMN_ID + SYS.COLUMNS.SYSTEM_TYPE_ID + SYS.COLUMNS.USER_TYPE_ID + SYS.COLUMNS.MAX_LENGTH + SYS.COLUMNS.PRECISION + SYS.COLUMNS.SCALE) AS NR_DATA_TYPE, " &
                                                "COUNT(SYS.COLUMNS.NAME) AS QTDE_COLUNA " &
                                            "FROM SYS.COLUMNS " &
                                                "JOIN SYS.TYPES ON SYS.COLUMNS.USER_TYPE_ID = SYS.TYPES.USER_TYPE_ID " &
                                                "JOIN SYS.TABLES ON SYS.COLUMNS.OBJECT_ID = SYS.TABLES.OBJECT_ID " &
                                            "WHERE SYS.TABLES.NAME = '" & Replace(ds_tabela, "'", "''") & "' " &
                                                "AND SYS.COLUMNS.NAME <> 'CD_LOG_HISTORICO_DB' " &
                                            "GROUP BY SYS.TABLES.NAME"
                            .Open(ds_comando, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            ds_comando = String.Empty
                            ' No row means the table is absent from the log database or has only
                            ' the excluded column; either way the source name is recorded.
                            If .RecordCount > 0 Then

                                frm_Principal.st_Status.Text = "Aguarde... Colunas [" & ds_tabela & "] LOG."
                                Application.DoEvents()


                                ' The metadata sum is compared only when the column counts match,
                                ' so a table is added at most once. Log tables get no index
                                ' comparison.
                                If rs_Ajuste.Fields("QTDE_COLUNA").Value <> rs_Ajuste_Log.Fields("QTDE_COLUNA").Value Then

                                    frm_Principal.st_Status.Text = "Aguarde... Adicionando Tabela [" & ds_tabela & "]."
                                    Application.DoEvents()
                                    Vetor_Aux_Tabela_Log.Add(rs_Ajuste_Log.Fields("NOME_TABELA").Value)

                                Else

                                    frm_Principal.st_Status.Text = "Aguarde... Tipo Dados Colunas [" & ds_tabela & "] LOG."
                                    Application.DoEvents()

                                    If rs_Ajuste.Fields("NR_DATA_TYPE").Value <> rs_Ajuste_Log.Fields("NR_DATA_TYPE").Value Then

                                        frm_Principal.st_Status.Text = "Aguarde... Adicionando Tabela [" & ds_tabela & "] LOG."
                                        Application.DoEvents()
                                        Vetor_Aux_Tabela_Log.Add(rs_Ajuste_Log.Fields("NOME_TABELA").Value)
                                    End If

                                End If

                            Else

                                frm_Principal.st_Status.Text = "Aguarde... Adicionando Tabela [" & ds_tabela & "] LOG."
                                Application.DoEvents()

                                Vetor_Aux_Tabela_Log.Add(ds_tabela)

                            End If

                        End With

                        rs_Ajuste.MoveNext()

                    Loop

                    ' The list was already cleared above, so this copy leaves Vetor_Tabela_Log
                    ' holding exactly this pass's names, in the alphabetical order of the source
                    ' query.
                    If Vetor_Aux_Tabela_Log.Count > 0 Then
                        Vetor_Tabela_Log.Clear()
                        For i = 0 To Vetor_Aux_Tabela_Log.Count - 1
                            Vetor_Tabela_Log.Add(Vetor_Aux_Tabela_Log(i))
                        Next
                    End If

                End If

            End With
            If rs_Ajuste.State = ADODB.ObjectStateEnum.adStateOpen Then rs_Ajuste.Close()
            rs_Ajuste = Nothing

            If rs_Ajuste_Log.State = ADODB.ObjectStateEnum.adStateOpen Then rs_Ajuste_Log.Close()
            rs_Ajuste_Log = Nothing

            ' The covering index on DS_TABELA and DS_CAMPO is created only when no index of that
            ' name exists in the log database. Any failure, such as TBL_LOG being absent, is
            ' ignored so the step still completes.
            Try
                CnBanco_Log.Execute("IF NOT EXISTS (SELECT * FROM SYS.INDEXES  WHERE NAME = 'IDQ_TBL_LOG_DS_TABELA_DS_CAMPO') " &
                    "CREATE NONCLUSTERED INDEX [IDQ_TBL_LOG_DS_TABELA_DS_CAMPO] ON [dbo].[TBL_LOG] " &
                    "([DS_TABELA],[DS_CAMPO]) " &
                    "INCLUDE ([CD_CHAVE_TABELA])")
            Catch ex As Exception
            End Try

            Ds_Erros_Database_Log &= ds_erros & vbNewLine

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Tabelas LOG do Banco de Dados."
            Cursor.Current = Cursors.Default

            frm_Principal.st_Status.Text = "Pronto."
        Catch ex As Exception
            ' On failure the message is appended with the method name. The grid row is not marked
            ' finished, and the cursor and status text stay as they were.
            Ds_Erros_Database_Log &= "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbNewLine & "Falha ao Comparar Tabelas LOG - " & ex.Message & vbNewLine
        End Try
    End Sub

End Module
