' Brings a few local tables in line with fixed values or with tables read through another
' connection, using ADO recordsets for reading and CnBanco.Execute for every write. Set_MD5 keeps
' two constants in row CD_ID = 1 of the PAF-ECF configuration table, and Atualiza_Tabela_Frete
' upserts four fixed freight rows. The two PEFIN methods read the same table through CnBanco_Limpa
' and through CnBanco, then insert into CnBanco only the rows missing there, never updating or
' deleting. Each step writes progress to frm_Principal's status bar and calls DoEvents so the form
' can repaint between blocking database calls.
Partial Module Gerar_Dados_Padrao

    ''' <summary>
    ''' Makes row 1 hold the two constants below. When the row exists, each column is updated only
    ''' if it is null or differs. When there is no row 1, one insert writes both columns.
    ''' </summary>
    Public Sub Set_MD5()
        Try
            With frm_Principal
                .st_Status.Text = "Aguarde... Verificando MD5 PAF-ECF."
                System.Windows.Forms.Application.DoEvents()
            End With

            ' The recordset is only read for comparison. Writes go through CnBanco.Execute, so the
            ' open recordset does not reflect them.
            Dim d_Recordset As New ADODB.RecordsetClass
            Dim Ds_SQL As String = ""

            Dim Ds_MD5 As String = "d1e792f7dd16d63499178498c9fc5d04"
            Dim Ds_Laudo As String = "UNO2352016"

            With d_Recordset
                .ActiveConnection = CnBanco
                ' A client-side cursor makes ADO use a static cursor whatever type Open requests,
                ' which is why RecordCount below is an exact count rather than -1.
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                Ds_SQL = "SELECT DS_MD5, DS_LAUDO FROM DBO.TBL_CONFIGURACOES_PAF_ECF WHERE (CD_ID = 1)"

                .Open(Ds_SQL, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                Ds_SQL = String.Empty

                ' The WHERE clause limits the result to CD_ID = 1. A count of zero takes the
                ' insert branch, and any positive count compares against the current row.
                If .RecordCount > 0 Then
                    If Not IsDBNull(.Fields("DS_MD5").Value) Then
                        ' A stored value equal to Ds_MD5 skips the write, and any other stored
                        ' text is replaced.
                        If Ds_MD5 <> .Fields("DS_MD5").Value Then

                            With frm_Principal
                                .st_Status.Text = "Aguarde... Atualizando MD5 PAF-ECF."
                                System.Windows.Forms.Application.DoEvents()
                            End With

                            CnBanco.Execute("UPDATE DBO.TBL_CONFIGURACOES_PAF_ECF SET DS_MD5 = '" & Ds_MD5 & "' WHERE CD_ID = 1")
                        End If
                    Else

                        ' A null DS_MD5 cannot be compared, so it is always overwritten.
                        With frm_Principal
                            .st_Status.Text = "Aguarde... Atualizando MD5 PAF-ECF."
                            System.Windows.Forms.Application.DoEvents()
                        End With

                        CnBanco.Execute("UPDATE DBO.TBL_CONFIGURACOES_PAF_ECF SET DS_MD5 = '" & Ds_MD5 & "' WHERE CD_ID = 1")
                    End If

                    ' DS_LAUDO is checked independently of DS_MD5, so one call may rewrite either
                    ' column, both, or neither.
                    If Not IsDBNull(.Fields("DS_LAUDO").Value) Then
                        If Ds_Laudo <> .Fields("DS_LAUDO").Value Then

                            With frm_Principal
                                .st_Status.Text = "Aguarde... Atualizando MD5 PAF-ECF."
                                System.Windows.Forms.Application.DoEvents()
                            End With

                            CnBanco.Execute("UPDATE DBO.TBL_CONFIGURACOES_PAF_ECF SET DS_LAUDO = '" & Ds_Laudo & "' WHERE CD_ID = 1")
                        End If
                    Else

                        With frm_Principal
                            .st_Status.Text = "Aguarde... Atualizando MD5 PAF-ECF."
                            System.Windows.Forms.Application.DoEvents()
                        End With

                        CnBanco.Execute("UPDATE DBO.TBL_CONFIGURACOES_PAF_ECF SET DS_LAUDO = '" & Ds_Laudo & "' WHERE CD_ID = 1")
                    End If
                Else

                    With frm_Principal
                        .st_Status.Text = "Gravando MD5 PAF-ECF."
                        System.Windows.Forms.Application.DoEvents()
                    End With

                    ' Both constants go into one statement, so a newly created row never has one
                    ' column without the other.
                    CnBanco.Execute("INSERT INTO DBO.TBL_CONFIGURACOES_PAF_ECF (CD_ID, DS_MD5, DS_LAUDO) VALUES (1, '" & Ds_MD5 & "', '" & Ds_Laudo & "')")
                End If

                .Close()
            End With

            With frm_Principal
                ' Reached only when every step above completed without an exception.
                .st_Status.Text = "Pronto."
            End With

        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts the freight rows with codes 0, 1, 2 and 9, each carrying that same number in
    ''' NR_MODALIDADE_NFE and NR_MODALIDADE_FRETE_SPED. Running it again yields the same four rows,
    ''' and rows with other codes are left untouched.
    ''' </summary>
    Private Sub Atualiza_Tabela_Frete()
        Try
            With frm_Principal
                .st_Status.Text = "Aguarde... Verificando Tabela de Frete."
                System.Windows.Forms.Application.DoEvents()
            End With

            ' A Busca_Count result of zero or less is taken as the row being absent. Otherwise the
            ' UPDATE path also restores locally edited values; for example, code 0 goes back to
            ' 'Por Conta do Emitente' with both modalities set to 0.
            If Busca_Count("TBL_FRETES", "CD_FRETE = 0", Nothing) <= 0 Then
                CnBanco.Execute("INSERT INTO DBO.TBL_FRETES (CD_FRETE, DS_FRETE, NR_MODALIDADE_NFE, NR_MODALIDADE_FRETE_SPED) VALUES (0, 'Por Conta do Emitente', 0, 0)")
            Else
                CnBanco.Execute("UPDATE DBO.TBL_FRETES SET DS_FRETE = 'Por Conta do Emitente', NR_MODALIDADE_NFE = 0, NR_MODALIDADE_FRETE_SPED = 0 WHERE CD_FRETE = 0")
            End If

            If Busca_Count("TBL_FRETES", "CD_FRETE = 1", Nothing) <= 0 Then
                CnBanco.Execute("INSERT INTO DBO.TBL_FRETES (CD_FRETE, DS_FRETE, NR_MODALIDADE_NFE, NR_MODALIDADE_FRETE_SPED) VALUES (1, 'Por Conta do Destinatário', 1, 1)")
            Else
                CnBanco.Execute("UPDATE DBO.TBL_FRETES SET DS_FRETE = 'Por Conta do Destinatário', NR_MODALIDADE_NFE = 1, NR_MODALIDADE_FRETE_SPED = 1 WHERE CD_FRETE = 1")
            End If

            If Busca_Count("TBL_FRETES", "CD_FRETE = 2", Nothing) <= 0 Then
                CnBanco.Execute("INSERT INTO DBO.TBL_FRETES (CD_FRETE, DS_FRETE, NR_MODALIDADE_NFE, NR_MODALIDADE_FRETE_SPED) VALUES (2, 'Por Conta de Terceiros', 2, 2)")
            Else
                CnBanco.Execute("UPDATE DBO.TBL_FRETES SET DS_FRETE = 'Por Conta de Terceiros', NR_MODALIDADE_NFE = 2, NR_MODALIDADE_FRETE_SPED = 2 WHERE CD_FRETE = 2")
            End If

            If Busca_Count("TBL_FRETES", "CD_FRETE = 9", Nothing) <= 0 Then
                CnBanco.Execute("INSERT INTO DBO.TBL_FRETES (CD_FRETE, DS_FRETE, NR_MODALIDADE_NFE, NR_MODALIDADE_FRETE_SPED) VALUES (9, 'Sem Frete', 9, 9)")
            Else
                CnBanco.Execute("UPDATE DBO.TBL_FRETES SET DS_FRETE = 'Sem Frete', NR_MODALIDADE_NFE = 9, NR_MODALIDADE_FRETE_SPED = 9 WHERE CD_FRETE = 9")
            End If

        Catch ex As Exception
            ' An exception stops the sequence at the failing code. Statements already executed
            ' stay, because no transaction is opened here.
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each row read through CnBanco_Limpa whose CD_MOTIVO_BAIXA is absent locally,
    ''' inserting the code as read so copied rows share their code on both sides. Local rows that
    ''' already exist are not updated, even when their texts differ.
    ''' </summary>
    Private Sub Gerar_PEFIN_Baixas()
        Try
            Dim d_Recordset As ADODB.Recordset = New ADODB.RecordsetClass
            Dim Ds_SQL As String = ""

            With d_Recordset
                .ActiveConnection = CnBanco_Limpa
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                frm_Principal.st_Status.Text = "Aguarde... Buscando Códigos PEFIN - Baixas [Remoto]."
                System.Windows.Forms.Application.DoEvents()

                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

                Ds_SQL = "SELECT CD_MOTIVO_BAIXA, DS_MOTIVO_BAIXA, DS_OBS FROM DBO.TBL_FINANCEIRO_PEFIN_MOTIVO_BAIXAS"

                .Open(Ds_SQL, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                Ds_SQL = String.Empty

                ' The local table is loaded once and then filtered in memory for each remote row,
                ' instead of running one query per code.
                Dim l_Recordset As ADODB.Recordset = New ADODB.RecordsetClass

                With l_Recordset
                    .ActiveConnection = CnBanco
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                    frm_Principal.st_Status.Text = "Aguarde... Buscando Códigos PEFIN - Baixas [Local]."
                    System.Windows.Forms.Application.DoEvents()

                    If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

                    Ds_SQL = "SELECT CD_MOTIVO_BAIXA, DS_MOTIVO_BAIXA, DS_OBS FROM DBO.TBL_FINANCEIRO_PEFIN_MOTIVO_BAIXAS"

                    .Open(Ds_SQL, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Ds_SQL = String.Empty
                End With

                ' With a client cursor RecordCount is exact, so an empty remote table skips the
                ' loop and goes straight to closing both recordsets.
                If .RecordCount > 0 Then
                    While .EOF = False

                        frm_Principal.st_Status.Text = "Aguarde... Verificando se Código PEFIN - Baixas " & .Fields("CD_MOTIVO_BAIXA").Value & " Existe."
                        System.Windows.Forms.Application.DoEvents()

                        ' Setting Filter replaces the previous filter and makes RecordCount report
                        ' only the matching local rows. For example, remote code 3 gives
                        ' CD_MOTIVO_BAIXA = 3, and a count of 0 means the code is missing locally.
                        ' The value is unquoted, so the filter expects a numeric code.
                        l_Recordset.Filter = "CD_MOTIVO_BAIXA = " & .Fields("CD_MOTIVO_BAIXA").Value

                        If l_Recordset.RecordCount <= 0 Then

                            frm_Principal.st_Status.Text = "Aguarde... Gravando Código PEFIN - Baixas " & .Fields("CD_MOTIVO_BAIXA").Value & "."
                            System.Windows.Forms.Application.DoEvents()

                            ' Appending "" turns a DBNull field into an empty string, so a null
                            ' DS_OBS is written as ''. Replace doubles apostrophes, so Cx d'água
                            ' is sent as 'Cx d''água'. The code is inserted unquoted, as read.
                            CnBanco.Execute("INSERT INTO DBO.TBL_FINANCEIRO_PEFIN_MOTIVO_BAIXAS (CD_MOTIVO_BAIXA, DS_MOTIVO_BAIXA, DS_OBS) VALUES (" & .Fields("CD_MOTIVO_BAIXA").Value & ", '" & Replace(.Fields("DS_MOTIVO_BAIXA").Value & "", "'", "''") & "', '" & Replace(.Fields("DS_OBS").Value & "", "'", "''") & "')")
                        End If

                        .MoveNext()
                    End While
                End If

                d_Recordset.Close()
                d_Recordset = Nothing
                l_Recordset.Close()
            End With
        Catch ex As Exception
            ' The error is appended to Ds_Erros with the method name and does not propagate to the
            ' caller. Rows inserted before the failure remain.
            Ds_Erros &= "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine & "Falha ao Atualizar Códigos PEFIN - Baixas " & ex.Message & vbNewLine
        End Try
    End Sub

    ''' <summary>
    ''' Copies remote nature entries whose description is missing locally. The code column is not
    ''' written in the insert, so the local code can differ from the remote one.
    ''' </summary>
    Private Sub Gerar_PEFIN_Naturezas()
        Try
            Dim d_Recordset As ADODB.Recordset = New ADODB.RecordsetClass
            Dim Ds_SQL As String = ""

            With d_Recordset
                .ActiveConnection = CnBanco_Limpa
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                frm_Principal.st_Status.Text = "Aguarde... Buscando Códigos PEFIN - Naturezas [Remoto]."
                System.Windows.Forms.Application.DoEvents()

                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

                Ds_SQL = "SELECT CD_PEFIN_NATUREZA, DS_NATUREZA, DS_ABREVIACAO, DS_ABREVIACAO_CURTA FROM DBO.TBL_FINANCEIRO_PEFIN_NATUREZAS"

                .Open(Ds_SQL, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                Ds_SQL = String.Empty

                Dim l_Recordset As ADODB.Recordset = New ADODB.RecordsetClass

                With l_Recordset
                    .ActiveConnection = CnBanco
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                    frm_Principal.st_Status.Text = "Aguarde... Buscando Códigos PEFIN - Naturezas [Local]."
                    System.Windows.Forms.Application.DoEvents()

                    If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

                    Ds_SQL = "SELECT CD_PEFIN_NATUREZA, DS_NATUREZA, DS_ABREVIACAO, DS_ABREVIACAO_CURTA FROM DBO.TBL_FINANCEIRO_PEFIN_NATUREZAS"

                    .Open(Ds_SQL, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Ds_SQL = String.Empty
                End With

                ' The remote query has no ORDER BY, so rows are inserted in whatever order it
                ' returns them. Any locally generated codes follow that order.
                If .RecordCount > 0 Then
                    While .EOF = False

                        frm_Principal.st_Status.Text = "Aguarde... Verificando se Código PEFIN - Naturezas " & .Fields("CD_PEFIN_NATUREZA").Value & " Existe."
                        System.Windows.Forms.Application.DoEvents()

                        ' Matched by description, since the insert below lets the local code be
                        ' generated. The local recordset is a snapshot taken before the loop, so
                        ' rows added here never count as existing. A remote description that
                        ' appears twice is inserted twice.
                        l_Recordset.Filter = "DS_NATUREZA = '" & Replace(.Fields("DS_NATUREZA").Value & "", "'", "''") & "'"

                        If l_Recordset.RecordCount <= 0 Then

                            frm_Principal.st_Status.Text = "Aguarde... Gravando Código PEFIN - Naturezas " & .Fields("CD_PEFIN_NATUREZA").Value & "."
                            System.Windows.Forms.Application.DoEvents()

                            ' All three text values have their apostrophes doubled, and a null
                            ' remote abbreviation is written as an empty string rather than NULL.
                            CnBanco.Execute("INSERT INTO DBO.TBL_FINANCEIRO_PEFIN_NATUREZAS (DS_NATUREZA, DS_ABREVIACAO, DS_ABREVIACAO_CURTA) VALUES ('" & Replace(.Fields("DS_NATUREZA").Value & "", "'", "''") & "', '" & Replace(.Fields("DS_ABREVIACAO").Value & "", "'", "''") & "', '" & Replace(.Fields("DS_ABREVIACAO_CURTA").Value & "", "'", "''") & "')")
                        End If

                        .MoveNext()
                    End While
                End If

                d_Recordset.Close()
                d_Recordset = Nothing
                l_Recordset.Close()
            End With
        Catch ex As Exception
            ' As in the Baixas method, the failure is appended to Ds_Erros instead of propagating.
            ' Natures inserted before it remain in the local table.
            Ds_Erros &= "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine & "Falha ao Atualizar Códigos PEFIN - Naturezas " & ex.Message & vbNewLine
        End Try
    End Sub
End Module
