Imports nAtualizador.Procedures
Imports ADODB
Module Compara_Tabelas
    ''' <summary>
    ''' Walks every table of the database behind CnBanco_Limpa and looks up the same name in the
    ''' database behind CnBanco. A table is recorded when it is absent there, or when its column
    ''' count, its summed column metadata or its index count differ. The names found are merged into
    ''' the shared Vetor_Tabela, so results from earlier calls stay in it.
    ''' </summary>
    Public Sub Comparar_Tabelas()
        Dim rs_Ajuste_Limpa As New Recordset
        Dim rs_Ajuste As New Recordset
        Try
            Cursor.Current = Cursors.WaitCursor

            ' Each comparison step owns the next grid row, so the counter is advanced first; that
            ' row must already exist in dgv_Banco_Dados or the indexer throws and the Catch
            ' reports it.
            Nr_Posicao_Atual_DB += 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Carregando Tabelas Gerais do Banco de Dados."
            frm_Principal.st_Status.Text = "Aguarde... Verificando Estruturas Gerais das Tabelas."
            ' DoEvents lets the grid and status bar repaint while this work runs on the UI thread.
            Application.DoEvents()

            Dim ds_comando As String = ""
            rs_Ajuste_Limpa.ActiveConnection = CnBanco_Limpa
            ' A client-side cursor makes RecordCount hold the real row count, which the emptiness
            ' checks and the progress percentage below depend on.
            rs_Ajuste_Limpa.CursorLocation = CursorLocationEnum.adUseClient

            rs_Ajuste.ActiveConnection = CnBanco
            rs_Ajuste.CursorLocation = CursorLocationEnum.adUseClient

            With rs_Ajuste_Limpa
                ' Each column row is paired with every sys.indexes row of its table, so the count
                ' and the sum are taken over column-index pairs: 3 columns and 2 named indexes
                ' give QTDE_COLUNA 6 and QTDE_INDICES 6. COUNT skips NULL index names, so an
                ' unnamed sys.indexes entry adds pairs to QTDE_COLUNA and NR_DATA_TYPE without
                ' adding to QTDE_INDICES.
                ds_comando = "SELECT " &
                                    "SYS.TABLES.NAME AS NOME_TABELA, " &
                                    "SUM(SYS.COLUMNS.COLUMN_ID + SYS.COLUMNS.SYSTEM_TYPE_ID + SYS.COLUMNS.USER_TYPE_ID + SYS.COLUMNS.MAX_LENGTH + SYS.COLUMNS.PRECISION + SYS.COLUMNS.SCALE) AS NR_DATA_TYPE, " &
                                    "COUNT(SYS.COLUMNS.NAME) AS QTDE_COLUNA, " &
                                    "COUNT(SYS.INDEXES.NAME) AS QTDE_INDICES " &
                                "FROM SYS.COLUMNS " &
                                    "JOIN SYS.TYPES ON SYS.COLUMNS.USER_TYPE_ID = SYS.TYPES.USER_TYPE_ID " &
                                    "JOIN SYS.TABLES ON SYS.COLUMNS.OBJECT_ID = SYS.TABLES.OBJECT_ID " &
                                    "JOIN SYS.INDEXES ON SYS.INDEXES.OBJECT_ID = SYS.COLUMNS.OBJECT_ID " &
                                "WHERE SYS.TABLES.NAME <> 'DTPROPERTIES' " &
                            "GROUP BY SYS.TABLES.NAME " &
                            "ORDER BY SYS.TABLES.NAME"
                .Open(ds_comando, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ds_comando = String.Empty
                ' With no rows in the reference database nothing is compared and Vetor_Tabela is
                ' left as it was.
                If .RecordCount > 0 Then
                    Dim i As Long = 1
                    Dim NM_Tabela As String = ""
                    Dim Nr_Total_Tabelas As Long = .RecordCount
                    Dim Vetor_Aux_Tabela As New List(Of String)
                    ' The two result sets come from different connections, so each reference table
                    ' is looked up on its own in the target database.
                    Do While Not rs_Ajuste_Limpa.EOF

                        NM_Tabela = .Fields("NOME_TABELA").Value

                        ' Progress is the 1-based position over the total, rounded by CInt half to
                        ' even: table 1 of 8 gives 12.5, shown as 12, and the last table gives
                        ' 100.
                        frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(i / Nr_Total_Tabelas * 100)

                        frm_Principal.st_Status.Text = "Aguarde... Pesquisando [" & NM_Tabela & "]."
                        Application.DoEvents()

                        i += 1

                        With rs_Ajuste
                            ' The target recordset is reused for every table and Open fails on one
                            ' that is already open, so it is closed first.
                            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
                            ' Doubling single quotes keeps a name containing an apostrophe inside
                            ' the string literal. Grouping on one name returns at most one row, so
                            ' the fields read below belong to that row.
                            ds_comando = "SELECT " &
                                                "SYS.TABLES.NAME AS NOME_TABELA, " &
                                                "SUM(SYS.COLUMNS.COLUMN_ID + SYS.COLUMNS.SYSTEM_TYPE_ID + SYS.COLUMNS.USER_TYPE_ID + SYS.COLUMNS.MAX_LENGTH + SYS.COLUMNS.PRECISION + SYS.COLUMNS.SCALE) AS NR_DATA_TYPE, " &
                                                "COUNT(SYS.COLUMNS.NAME) AS QTDE_COLUNA, " &
                                                "COUNT(SYS.INDEXES.NAME) AS QTDE_INDICES " &
                                            "FROM SYS.COLUMNS " &
                                                "JOIN SYS.TYPES ON SYS.COLUMNS.USER_TYPE_ID = SYS.TYPES.USER_TYPE_ID " &
                                                "JOIN SYS.TABLES ON SYS.COLUMNS.OBJECT_ID = SYS.TABLES.OBJECT_ID " &
                                                "JOIN SYS.INDEXES ON SYS.INDEXES.OBJECT_ID = SYS.COLUMNS.OBJECT_ID " &
                                            "WHERE SYS.TABLES.NAME = '" & Replace(NM_Tabela, "'", "''") & "' " &
                                            "GROUP BY SYS.TABLES.NAME"
                            .Open(ds_comando, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            ds_comando = String.Empty
                            ' No row means the table is missing from the target or has no
                            ' column-index pairs there; the Else then records the reference name.
                            If .RecordCount > 0 Then

                                frm_Principal.st_Status.Text = "Aguarde... Colunas [" & NM_Tabela & "]."
                                Application.DoEvents()

                                ' The checks run as columns, then metadata sum, then indexes, and
                                ' stop at the first difference, so each table is added at most
                                ' once per pass.
                                If rs_Ajuste_Limpa.Fields("QTDE_COLUNA").Value <> rs_Ajuste.Fields("QTDE_COLUNA").Value Then

                                    frm_Principal.st_Status.Text = "Aguarde... Adicionando Tabela [" & NM_Tabela & "]."
                                    Application.DoEvents()
                                    Vetor_Aux_Tabela.Add(rs_Ajuste.Fields("NOME_TABELA").Value)

                                Else

                                    frm_Principal.st_Status.Text = "Aguarde... Tipo Dados Colunas [" & NM_Tabela & "]."
                                    Application.DoEvents()

                                    If rs_Ajuste_Limpa.Fields("NR_DATA_TYPE").Value <> rs_Ajuste.Fields("NR_DATA_TYPE").Value Then

                                        frm_Principal.st_Status.Text = "Aguarde... Adicionando Tabela [" & NM_Tabela & "]."
                                        Application.DoEvents()
                                        Vetor_Aux_Tabela.Add(rs_Ajuste.Fields("NOME_TABELA").Value)

                                    Else

                                        frm_Principal.st_Status.Text = "Aguarde... IndíceS [" & NM_Tabela & "]."
                                        Application.DoEvents()

                                        If rs_Ajuste_Limpa.Fields("QTDE_INDICES").Value <> rs_Ajuste.Fields("QTDE_INDICES").Value Then

                                            frm_Principal.st_Status.Text = "Aguarde... Adicionando Tabela [" & NM_Tabela & "]."
                                            Application.DoEvents()
                                            Vetor_Aux_Tabela.Add(rs_Ajuste.Fields("NOME_TABELA").Value)

                                        End If


                                    End If

                                End If

                            Else

                                frm_Principal.st_Status.Text = "Aguarde... Adicionando Tabela [" & NM_Tabela & "]."
                                Application.DoEvents()
                                Vetor_Aux_Tabela.Add(NM_Tabela)

                            End If

                        End With

                        rs_Ajuste_Limpa.MoveNext()

                    Loop

                    ' Names are added only when not already present. Vetor_Tabela is never cleared
                    ' here, so it keeps names from earlier calls. Reusing i as the index is
                    ' harmless because the loop above is finished with it.
                    If Vetor_Aux_Tabela.Count > 0 Then
                        For i = 0 To Vetor_Aux_Tabela.Count - 1
                            If Not Vetor_Tabela.Contains(Vetor_Aux_Tabela(i)) Then
                                Vetor_Tabela.Add(Vetor_Aux_Tabela(i))
                            End If
                        Next
                    End If

                End If

            End With
            ' Both recordsets are closed and released before the row is marked finished.
            If rs_Ajuste_Limpa.State = ADODB.ObjectStateEnum.adStateOpen Then rs_Ajuste_Limpa.Close()
            rs_Ajuste_Limpa = Nothing
            If rs_Ajuste.State = ADODB.ObjectStateEnum.adStateOpen Then rs_Ajuste.Close()
            rs_Ajuste = Nothing

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Carregando Tabelas Gerais do Banco de Dados."
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            ' The recordsets and the wait cursor are released on failure too.
            If rs_Ajuste_Limpa IsNot Nothing AndAlso rs_Ajuste_Limpa.State = ADODB.ObjectStateEnum.adStateOpen Then rs_Ajuste_Limpa.Close()
            If rs_Ajuste IsNot Nothing AndAlso rs_Ajuste.State = ADODB.ObjectStateEnum.adStateOpen Then rs_Ajuste.Close()
            Cursor.Current = Cursors.Default
            ' Trata_Erros receives the message plus this method's name. The completion lines were
            ' skipped, so the grid row keeps its download colour.
            Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

End Module
