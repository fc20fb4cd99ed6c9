' Fills derived data in the database: the last purchase and last sale date and amount for each
' entity that has none yet, and the tax rates of NCM and NBS codes taken from a
' semicolon-separated text resource embedded in the assembly. Every step works through the shared
' ADO connection CnBanco and shows progress on frm_Principal's status bar, calling DoEvents so the
' text repaints during long work. On failure, most steps append a message to the shared Ds_Erros
' text instead of rethrowing. The rate loaders run only when their table has rows and none of them
' already has a rate, so running them again does not overwrite values. Verifica_DateFormat stores
' the session's SQL Server date format in the shared Ds_DateFormat and reports errors through
' Trata_Erros.
Partial Module Gerar_Dados_Padrao

    ''' <summary>
    ''' Sets DT_ULTIMA_COMPRA and VL_ULTIMA_COMPRA from the newest purchase entry, and
    ''' DT_ULTIMA_VENDA and VL_ULTIMA_VENDA from the newest billing note. Only entities whose date
    ''' column is still null are touched. Each half runs only when both of its columns exist in
    ''' TBL_ENTIDADES.
    ''' </summary>
    Private Sub Atualiza_Data_Compra_Venda_Entidades()
        Try
            Dim Ds_Cmd As String = ""
            Dim rst1 As ADODB.Recordset
            ' The INFORMATION_SCHEMA lookup skips this half on databases where the columns are
            ' absent, where the generated UPDATE text would otherwise fail.
            If Busca_Count("INFORMATION_SCHEMA.COLUMNS", "TABLE_NAME = 'TBL_ENTIDADES' AND COLUMN_NAME = 'DT_ULTIMA_COMPRA'", Nothing) > 0 And Busca_Count("INFORMATION_SCHEMA.COLUMNS", "TABLE_NAME = 'TBL_ENTIDADES' AND COLUMN_NAME = 'VL_ULTIMA_COMPRA'", Nothing) > 0 Then
                frm_Principal.st_Status.Text = "Aguarde... Pesquisando Entradas/Compras."
                Application.DoEvents()
                rst1 = New ADODB.Recordset
                With rst1
                    .ActiveConnection = CnBanco
                    ' A client-side cursor makes RecordCount report the real row count, which the
                    ' test below relies on. A server-side cursor can report -1 instead.
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                End With
                ' The rows are sorted by entity and then by entry date, newest first. This keeps
                ' each supplier's rows together and puts its latest entry at the head of the
                ' group, which the loop below depends on.
                Ds_Cmd = "SELECT DBO.TBL_COMPRAS_NOTAFISCAL_ENTRADA.CD_FORNECEDOR, DBO.TBL_COMPRAS_NOTAFISCAL_ENTRADA.DT_ENTRADA, DBO.TBL_COMPRAS_NOTAFISCAL_ENTRADA.VL_TOTAL, " +
                         "DBO.TBL_ENTIDADES.DT_ULTIMA_COMPRA " +
                         "FROM DBO.TBL_ENTIDADES INNER JOIN " +
                         "DBO.TBL_COMPRAS_NOTAFISCAL_ENTRADA ON DBO.TBL_ENTIDADES.CD_ENTIDADE = DBO.TBL_COMPRAS_NOTAFISCAL_ENTRADA.CD_FORNECEDOR " +
                         "WHERE (DBO.TBL_ENTIDADES.DT_ULTIMA_COMPRA IS NULL) " +
                         "ORDER BY DBO.TBL_ENTIDADES.CD_ENTIDADE, DBO.TBL_COMPRAS_NOTAFISCAL_ENTRADA.DT_ENTRADA DESC"
                rst1.Open(Ds_Cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Ds_Cmd = String.Empty
                If rst1.RecordCount > 0 Then
                    Dim Cd_Fornecedor As Long = 0
                    Dim Ds_Script As String = ""
                    frm_Principal.st_Status.Text = "Aguarde... Gerando Script Data/Valor Última Compra."
                    Application.DoEvents()
                    ' Builds one UPDATE per supplier from the first row of its group. Later rows
                    ' of the same supplier are older and are skipped.
                    Do While Not rst1.EOF
                        ' Cd_Fornecedor starts at 0, so the first row differs from it unless that
                        ' row's supplier code is itself 0.
                        If Cd_Fornecedor <> rst1!CD_FORNECEDOR.Value Then
                            ' The Double is turned into a string using the current culture, so
                            ' replacing the comma gives a SQL decimal literal: 1500,25 becomes
                            ' 1500.25. The date is written as six digits (two-digit year, month,
                            ' day), which SQL Server reads as an unseparated year-month-day string
                            ' whatever the session DATEFORMAT is.
                            Ds_Script = Ds_Script & " " & "UPDATE DBO.TBL_ENTIDADES SET VL_ULTIMA_COMPRA = " & Replace(CDbl(rst1!VL_TOTAL.Value), ",", ".") & ", DT_ULTIMA_COMPRA = '" & Format(CDate(rst1!DT_ENTRADA.Value), "yyMMdd") & "' WHERE CD_ENTIDADE = " & rst1!CD_FORNECEDOR.Value & " " & vbNewLine
                        End If
                        ' This is assigned on every row, so all further rows of the same supplier
                        ' fail the test above.
                        Cd_Fornecedor = rst1!CD_FORNECEDOR.Value
                        rst1.MoveNext()
                    Loop
                    If Not Ds_Script = "" Then
                        frm_Principal.st_Status.Text = "Aguarde... Atualizando Data/Valor Última Compra."
                        Application.DoEvents()
                        ' All accumulated statements go to the server as a single batch in one
                        ' call. If it raises an error, control jumps to the Catch and the sales
                        ' half does not run.
                        CnBanco.Execute(Ds_Script, Reflection.Missing.Value)
                    End If
                End If
                rst1.Close()
                rst1 = Nothing
            End If
            ' These are the same steps as the purchase half, but they use billing notes keyed by
            ' CD_CLIENTE and dated by DT_EMISSAO.
            If Busca_Count("INFORMATION_SCHEMA.COLUMNS", "TABLE_NAME = 'TBL_ENTIDADES' AND COLUMN_NAME = 'DT_ULTIMA_VENDA'", Nothing) > 0 And Busca_Count("INFORMATION_SCHEMA.COLUMNS", "TABLE_NAME = 'TBL_ENTIDADES' AND COLUMN_NAME = 'VL_ULTIMA_VENDA'", Nothing) > 0 Then
                frm_Principal.st_Status.Text = "Aguarde... Pesquisando Saídas/Vendas."
                Application.DoEvents()
                Dim rst2 As New ADODB.Recordset
                With rst2
                    .ActiveConnection = CnBanco
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                End With
                Ds_Cmd = "SELECT DBO.TBL_NOTAS_FATURAMENTO.CD_CLIENTE, DBO.TBL_NOTAS_FATURAMENTO.DT_EMISSAO, DBO.TBL_NOTAS_FATURAMENTO.VL_TOTAL, " +
                         "DBO.TBL_ENTIDADES.DT_ULTIMA_VENDA " +
                         "FROM DBO.TBL_ENTIDADES INNER JOIN " +
                         "DBO.TBL_NOTAS_FATURAMENTO ON DBO.TBL_ENTIDADES.CD_ENTIDADE = DBO.TBL_NOTAS_FATURAMENTO.CD_CLIENTE " +
                         "WHERE (DBO.TBL_ENTIDADES.DT_ULTIMA_VENDA IS NULL) " +
                         "ORDER BY DBO.TBL_ENTIDADES.CD_ENTIDADE, DBO.TBL_NOTAS_FATURAMENTO.DT_EMISSAO DESC"
                rst2.Open(Ds_Cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Ds_Cmd = String.Empty
                If rst2.RecordCount > 0 Then
                    Dim Cd_Cliente As Long = 0
                    Dim Ds_Script As String = ""
                    frm_Principal.st_Status.Text = "Aguarde... Gerando Script Data Última/Valor Venda."
                    Application.DoEvents()
                    Do While Not rst2.EOF
                        ' The grouping works because of the ORDER BY on entity and then DT_EMISSAO
                        ' descending: only the newest note of each client produces an UPDATE.
                        If Cd_Cliente <> rst2!CD_CLIENTE.Value Then
                            Ds_Script = Ds_Script & " " & "UPDATE DBO.TBL_ENTIDADES SET VL_ULTIMA_VENDA = " & Replace(CDbl(rst2!VL_TOTAL.Value), ",", ".") & ", DT_ULTIMA_VENDA = '" & Format(CDate(rst2!DT_EMISSAO.Value), "yyMMdd") & "' WHERE CD_ENTIDADE = " & rst2!CD_CLIENTE.Value & " " & vbNewLine
                        End If
                        Cd_Cliente = rst2!CD_CLIENTE.Value
                        rst2.MoveNext()
                    Loop
                    If Not Ds_Script = "" Then
                        frm_Principal.st_Status.Text = "Aguarde... Atualizando Data/Valor Última Venda."
                        Application.DoEvents()
                        CnBanco.Execute(Ds_Script, Reflection.Missing.Value)
                    End If
                End If
                rst2.Close()
                rst2 = Nothing
            End If
        Catch ex As Exception
            ' The method name and the exception message are appended to the shared Ds_Erros text,
            ' and the caller receives no exception.
            Ds_Erros += "MÉTODO: " + Reflection.MethodBase.GetCurrentMethod().Name + vbCrLf + "Falha ao Atualizar Data Compras Venda Entidades " + ex.Message & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Loads the two tax-rate columns of TBL_MATERIAIS_NCM from the embedded resource
    ''' nAtualizador.IBPT.txt, using only the lines whose third field is "0".
    ''' </summary>
    Public Sub Set_IBPT_NCM()
        Try
            Dim Ds_Arquivo_IBPT_NCM As String
            Dim Rq_Arquivo_IBPT_NCM As System.IO.Stream
            Dim Lnh_Arquivo_IBPT_NCM As System.IO.StreamReader
            Dim Ds_Linha_Arquivo_IBPT_NCM As String
            Dim Qt_Linhas_Arquivo_IBPT_NCM As Long
            Dim Qt_Regs_Local As Long = 0
            Dim Valores() As String
            frm_Principal.st_Status.Text = "Aguarde... Verificando se Existe Configuração NCM/IBPT."
            Application.DoEvents()
            Qt_Regs_Local = Busca_Count("TBL_MATERIAIS_NCM", "", Nothing)
            ' With no NCM rows there is nothing to fill. If any row already has a nonzero rate,
            ' the rates count as loaded and are left untouched.
            If Qt_Regs_Local <= 0 Then
                Exit Sub
            Else
                Qt_Regs_Local = Busca_Count("TBL_MATERIAIS_NCM", "NR_ALIQUOTA_TRIBUTOS_NF > 0 OR NR_ALIQUOTA_TRIBUTOS_NF_IMPORTACAO > 0", Nothing)
                If Qt_Regs_Local > 0 Then
                    Exit Sub
                End If
            End If
            Rq_Arquivo_IBPT_NCM = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("nAtualizador.IBPT.txt")
            Lnh_Arquivo_IBPT_NCM = New System.IO.StreamReader(Rq_Arquivo_IBPT_NCM)
            Ds_Arquivo_IBPT_NCM = Lnh_Arquivo_IBPT_NCM.ReadToEnd()
            Qt_Linhas_Arquivo_IBPT_NCM = Ds_Arquivo_IBPT_NCM.Split(CType(vbCr, Char)).Length
            ' The resource is opened again so that ReadLine starts from the first line. The first
            ' reader, and its stream, are closed.
            Lnh_Arquivo_IBPT_NCM.Close()
            Rq_Arquivo_IBPT_NCM = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("nAtualizador.IBPT.txt")
            Lnh_Arquivo_IBPT_NCM = New System.IO.StreamReader(Rq_Arquivo_IBPT_NCM)
            ' A blank first line skips all processing. An empty resource does the same, because
            ' ReadLine returns Nothing and Trim of Nothing gives an empty string.
            Ds_Linha_Arquivo_IBPT_NCM = Lnh_Arquivo_IBPT_NCM.ReadLine
            If Not Trim(Ds_Linha_Arquivo_IBPT_NCM) = "" Then
                Dim Ds_Cmd_Local As String = ""
                Dim Rst_Local As New ADODB.Recordset
                With Rst_Local
                    .ActiveConnection = CnBanco
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                End With
                ' ReadLine returns Nothing at the end of the stream, which ends the loop.
                Do While Not Ds_Linha_Arquivo_IBPT_NCM Is Nothing
                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Configuração NCM/IBPT."
                    Application.DoEvents()
                    With Rst_Local
                        ' Field 0 is the code matched against NR_NCM, field 2 is the selector, and
                        ' fields 3 and 4 are the two rates with comma decimals. A line with fewer
                        ' fields than are indexed throws here, and the Catch then ends the whole
                        ' load.
                        Valores = Split(Ds_Linha_Arquivo_IBPT_NCM, ";")
                        If Valores(2) = "0" Then
                            ' The recordset may still be open from the previous line. It
                            ' must be closed before Open is called again.
                            Select Case .State
                                Case ADODB.ObjectStateEnum.adStateOpen
                                    .Close()
                            End Select
                            ' Single quotes in the code are doubled so the SQL literal stays
                            ' well-formed.
                            Ds_Cmd_Local = "SELECT NR_ALIQUOTA_TRIBUTOS_NF, NR_ALIQUOTA_TRIBUTOS_NF_IMPORTACAO FROM DBO.TBL_MATERIAIS_NCM WHERE NR_NCM = '" & Replace(Valores(0), "'", "''") & "'"
                            .Open(Ds_Cmd_Local, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
                            Ds_Cmd_Local = String.Empty
                            If Rst_Local.RecordCount > 0 Then
                                Do While Not .EOF
                                    CnBanco.Execute("UPDATE DBO.TBL_MATERIAIS_NCM SET NR_ALIQUOTA_TRIBUTOS_NF = " & Replace(Valores(3), ",", ".") & ", NR_ALIQUOTA_TRIBUTOS_NF_IMPORTACAO = " & Replace(Valores(4), ",", ".") & " WHERE NR_NCM = '" & Replace(Valores(0), "'", "''") & "'", , -1)
                                    .MoveNext()
                                Loop
                            End If
                        End If
                    End With
                    Ds_Linha_Arquivo_IBPT_NCM = Lnh_Arquivo_IBPT_NCM.ReadLine
                Loop
                ' The recordset is left open after the last matching line, so it is closed here.
                If Rst_Local.State = ADODB.ObjectStateEnum.adStateOpen Then Rst_Local.Close()
            End If
            Lnh_Arquivo_IBPT_NCM.Close()
            Lnh_Arquivo_IBPT_NCM = Nothing
        Catch ex As System.Exception
            ' Unlike the entity update, the message added to Ds_Erros does not include ex.Message.
            frm_Principal.st_Status.Text = "Falha ao Atualizar Configuração NCM/IBPT"
            Ds_Erros += "MÉTODO: " + Reflection.MethodBase.GetCurrentMethod().Name + vbCrLf + "Falha ao Atualizar Configuração NCM/IBPT" + vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors Set_IBPT_NCM against TBL_MATERIAIS_NBS and NR_NBS, reading the same resource. The
    ''' guards, field positions and error handling are the same; only the selector value is "1"
    ''' instead of "0".
    ''' </summary>
    Public Sub Set_IBPT_NBS()
        Try
            Dim Ds_Arquivo_IBPT_NBS As String
            Dim Rq_Arquivo_IBPT_NBS As System.IO.Stream
            Dim Lnh_Arquivo_IBPT_NBS As System.IO.StreamReader
            Dim Ds_Linha_Arquivo_IBPT_NBS As String
            Dim Qt_Linhas_Arquivo_IBPT_NBS As Long
            Dim Qt_Regs_Local As Long = 0
            Dim Valores() As String
            frm_Principal.st_Status.Text = "Aguarde... Verificando se Existe Configuração NBS/IBPT."
            Application.DoEvents()
            Qt_Regs_Local = Busca_Count("TBL_MATERIAIS_NBS", "", Nothing)
            If Qt_Regs_Local <= 0 Then
                Exit Sub
            Else
                Qt_Regs_Local = Busca_Count("TBL_MATERIAIS_NBS", "NR_ALIQUOTA_TRIBUTOS_NF > 0 OR NR_ALIQUOTA_TRIBUTOS_NF_IMPORTACAO > 0", Nothing)
                If Qt_Regs_Local > 0 Then
                    Exit Sub
                End If
            End If
            Rq_Arquivo_IBPT_NBS = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("nAtualizador.IBPT.txt")
            Lnh_Arquivo_IBPT_NBS = New System.IO.StreamReader(Rq_Arquivo_IBPT_NBS)
            Ds_Arquivo_IBPT_NBS = Lnh_Arquivo_IBPT_NBS.ReadToEnd()
            Qt_Linhas_Arquivo_IBPT_NBS = Ds_Arquivo_IBPT_NBS.Split(CType(vbCr, Char)).Length
            Lnh_Arquivo_IBPT_NBS.Close()
            Rq_Arquivo_IBPT_NBS = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("nAtualizador.IBPT.txt")
            Lnh_Arquivo_IBPT_NBS = New System.IO.StreamReader(Rq_Arquivo_IBPT_NBS)
            Ds_Linha_Arquivo_IBPT_NBS = Lnh_Arquivo_IBPT_NBS.ReadLine
            If Not Trim(Ds_Linha_Arquivo_IBPT_NBS) = "" Then
                Dim Ds_Cmd_Local As String = ""
                Dim Rst_Local As New ADODB.Recordset
                With Rst_Local
                    .ActiveConnection = CnBanco
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                End With
                Do While Not Ds_Linha_Arquivo_IBPT_NBS Is Nothing
                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Configuração NBS/IBPT."
                    Application.DoEvents()
                    With Rst_Local
                        Valores = Split(Ds_Linha_Arquivo_IBPT_NBS, ";")
                        ' Only lines whose third field is "1" are used for NBS. Lines marked "0"
                        ' belong to the NCM load and are skipped here.
                        If Valores(2) = "1" Then
                            ' As in the NCM load, the recordset may still be open from an earlier
                            ' line and must be closed before Open is called again.
                            Select Case .State
                                Case ADODB.ObjectStateEnum.adStateOpen
                                    .Close()
                            End Select
                            Ds_Cmd_Local = "SELECT NR_ALIQUOTA_TRIBUTOS_NF, NR_ALIQUOTA_TRIBUTOS_NF_IMPORTACAO FROM DBO.TBL_MATERIAIS_NBS WHERE NR_NBS = '" & Replace(Valores(0), "'", "''") & "'"
                            .Open(Ds_Cmd_Local, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
                            Ds_Cmd_Local = String.Empty
                            If Rst_Local.RecordCount > 0 Then
                                Do While Not .EOF
                                    CnBanco.Execute("UPDATE DBO.TBL_MATERIAIS_NBS SET NR_ALIQUOTA_TRIBUTOS_NF = " & Replace(Valores(3), ",", ".") & ", NR_ALIQUOTA_TRIBUTOS_NF_IMPORTACAO = " & Replace(Valores(4), ",", ".") & " WHERE NR_NBS = '" & Replace(Valores(0), "'", "''") & "'", , -1)
                                    .MoveNext()
                                Loop
                            End If
                        End If
                    End With
                    Ds_Linha_Arquivo_IBPT_NBS = Lnh_Arquivo_IBPT_NBS.ReadLine
                Loop
                If Rst_Local.State = ADODB.ObjectStateEnum.adStateOpen Then Rst_Local.Close()
            End If
            Lnh_Arquivo_IBPT_NBS.Close()
            Lnh_Arquivo_IBPT_NBS = Nothing
        Catch ex As System.Exception
            frm_Principal.st_Status.Text = "Falha ao Atualizar Configuração NBS/IBPT"
            Ds_Erros += "MÉTODO: " + Reflection.MethodBase.GetCurrentMethod().Name + vbCrLf + "Falha ao Atualizar Configuração NBS/IBPT" + vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Asks SQL Server for the current session's SET options with DBCC USEROPTIONS, which returns
    ''' rows with 'Set Option' and 'Value' columns. The dateformat value, such as mdy or dmy, is
    ''' copied into the shared Ds_DateFormat. If no such row comes back, Ds_DateFormat keeps its
    ''' earlier value.
    ''' </summary>
    Private Sub Verifica_DateFormat()
        Dim Ds_CMD_Local As String = String.Empty
        Try
            Dim Rst_Local As New ADODB.Recordset
            With Rst_Local
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End With
            Ds_CMD_Local = "dbcc useroptions"
            Rst_Local.Open(Ds_CMD_Local, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
            Ds_CMD_Local = String.Empty
            ' A client-side cursor makes RecordCount reliable, so an empty result skips the
            ' search.
            If Rst_Local.RecordCount > 0 Then
                Rst_Local.MoveFirst()
                Do While Not Rst_Local.EOF
                    If Rst_Local.Fields("Set Option").Value = "dateformat" Then
                        Ds_DateFormat = Rst_Local.Fields("Value").Value
                        ' The recordset is closed here because Exit Sub bypasses the closing lines
                        ' after the loop.
                        Rst_Local.Close()
                        Exit Sub
                    End If
                    Rst_Local.MoveNext()
                Loop
            End If
            Rst_Local.Close()
            Rst_Local = Nothing
        Catch ex As Exception
            ' Errors here go to Trata_Erros rather than being appended to Ds_Erros.
            Trata_Erros(ex.Message, True)
        End Try
    End Sub

End Module
