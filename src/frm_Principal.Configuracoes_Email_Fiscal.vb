' Keeps the settings form of an updater in step with its saved settings, mails update details to
' support, and brings fiscal reference data in the database up to date.
' Carregar_Configuracao_Ultima_Atualizacao reads the saved settings into Variaveis.Configuracoes
' and copies one group of them onto the controls, chosen by a command code. Enviar_Email_Detalhes
' gathers machine facts and log files into one message sent over SMTP. AtualizarPercentualBanco,
' ConcluirBanco and AtualizarBancoErro report database update progress into row 0 of
' dgv_Banco_Dados and the shared Ds_Erros text. The CEST and fiscal operation routines write
' straight through CnBanco, so that connection must be open first.
Imports ADODB
Imports System.Net.Mail
Imports System.Threading

Partial Public Class frm_Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Comando picks which group of controls is filled: 0 for the general settings, 1 for the
    ''' update option checklist; any other value changes no control.
    ''' </summary>
    Private Sub Carregar_Configuracao_Ultima_Atualizacao(ByVal Comando As Int64)
        Try

            ' Without the settings file nothing is loaded and the controls keep their current
            ' values.
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\configuracoes_atualizacao.xml") Then
                Call Recuperar_Configuracoes_Atualizacao()

                ' Guards against a load that leaves Variaveis.Configuracoes unset, which would
                ' otherwise raise on the first property read.
                If Variaveis.Configuracoes IsNot Nothing Then
                    Select Case Comando
                        Case 0
                            'CONFIGURACOES GERAIS
                            X_Atualizacao_Via_Banco_Dados.Checked = Variaveis.Configuracoes.Atualizacao_Via_Banco_Dados
                            X_Rede_Local.Checked = Variaveis.Configuracoes.Rede_Local
                            X_Link_Alernativo.Checked = Variaveis.Configuracoes.Link_Alternativo
                            cmb_Conexao.Text = Variaveis.Configuracoes.Conexao
                            X_Teste = Variaveis.Configuracoes.Teste

                        Case 1
                            'CONFIGURACOES DAS OPCOES DE ATUALIZACAO
                            For i = 0 To clb_Opcoes.Items.Count - 1
                                ' Items are matched by their exact display text, so an item whose
                                ' text is renamed, or a new item with no branch here, keeps its
                                ' current check state.
                                If (clb_Opcoes.Items.Item(i).ToString() = "Atualizar Base de Dados") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Atualizar_Base_Dados)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Mivorio Empresarial") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Mivorio_Empresarial)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Mivorio Empresarial - Cereais") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Mivorio_Empresarial_Cereais)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Mivorio Empresarial - CTe") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Mivorio_Empresarial_CTe)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Mivorio Empresarial - PDV") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Mivorio_Empresarial_PDV)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Relatórios - Gráfico") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Relatorios_Grafico)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Relatórios - Texto") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Relatorios_Texto)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Servidor de Aplicação") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Servidor_Aplicacao)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Schemas XSD") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.Schemas_XSD)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "PDV Standalone Server") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.pdvStandAloneServer)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "PDV Standalone Client") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.pdvStandAlondeClient)
                                End If

                                If (clb_Opcoes.Items.Item(i).ToString() = "Interface de Dados Mivorio") Then
                                    clb_Opcoes.SetItemChecked(i, Variaveis.Configuracoes.apiEmpresarial)
                                End If
                            Next
                    End Select

                    ' Lets the form repaint the new control values before the caller continues.
                    Application.DoEvents()
                End If
            End If
        Catch ex As Exception
            ' Any failure is passed to Trata_Erros with the method name added, so the caller never
            ' sees the exception.
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    Private Sub lkb_Enviar_Email_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lkb_Enviar_Email.LinkClicked
        ' With no license selected the details go without a CNPJ.
        Call Enviar_Email_Detalhes(CStr(Me.lb_Licencas.SelectedItem))
    End Sub

    ''' <summary>
    ''' The CNPJ text appears in both the sender display name and the body, so the recipient can
    ''' tell which company sent the details.
    ''' </summary>
    Public Sub Enviar_Email_Detalhes(Nr_CNPJ As String)
        Try
            Cursor.Current = Cursors.WaitCursor

            ' Arquivo_Log_Database is called with False and then True as its first argument, and a
            ' 500 ms pause follows before the directory is searched for the files attached below.
            Call Arquivo_Log_Database(False, False)
            Call Arquivo_Log_Database(True, False)
            Thread.Sleep(500)

            Dim SMTP_UserName As String = "updates.support@mail.example"
            Dim SMTP_Password As String = "SMTP_PASSWORD_PLACEHOLDER"
            Dim SMTP_Server As String = "smtp.gmail.com"
            Dim SMTP_Port = 587
            Dim Destinatario_UserName As String = "support@vendor.example"

            ' On port 587 EnableSsl makes SmtpClient upgrade the connection with STARTTLS before
            ' it sends credentials.
            Dim client As New SmtpClient(SMTP_Server, SMTP_Port)
            client.EnableSsl = True

            ' DoEvents after the status text lets the label repaint before the blocking Send call.
            st_Status.Text = "Aguarde... Enviando Detalhes da Atualização."
            Application.DoEvents()

            Dim from As MailAddress = New MailAddress(SMTP_UserName, "Empresa CNPJ Nr.: " & Nr_CNPJ)
            Dim [to] As MailAddress = New MailAddress(Destinatario_UserName, Destinatario_UserName)
            Dim msg As New MailMessage(from, [to])

            Dim Sistema_Operacional As String = My.Computer.Info.OSFullName
            Dim Versao_SO As String = My.Computer.Info.OSVersion
            Dim Plataforma_SO As String = My.Computer.Info.OSPlatform
            Dim Nome_PC As String = My.Computer.Name
            Dim Nome_Usuario_PC As String = My.User.Name
            Dim Versao_SQL As String = Me.ed_Versao_SQL.Text

            msg.Body = "DETALHES ATUALIZAÇÃO - " & Me.lbl_Versao_Atualizador.Text
            ' The database version is read live through Busca_Campo_Tabela, so a lookup failure
            ' lands in the outer Catch and no mail is sent.
            msg.Body += vbNewLine & "Versão Database: " & Busca_Campo_Tabela("DS_VERSAO", "TBL_CONFIGURACOES_SERVER_APP", "", Nothing)
            msg.Body += vbNewLine & "CNPJ Empresa: " & Nr_CNPJ
            msg.Body += vbNewLine & "Data   : " & Date.Now & vbNewLine
            msg.Body += vbNewLine & "Sistema Operacional: " & Sistema_Operacional & vbNewLine
            msg.Body += vbNewLine & "Versão SO: " & Versao_SO & vbNewLine
            msg.Body += vbNewLine & "Plataforma SO: " & Plataforma_SO & vbNewLine
            msg.Body += vbNewLine & "Nome PC: " & Nome_PC & vbNewLine
            msg.Body += vbNewLine & "Nome Usuário PC: " & Nome_Usuario_PC & vbNewLine
            msg.Body += vbNewLine & "Versão SQL: " & Versao_SQL & vbNewLine
            msg.Body += vbNewLine & "Software - Mivorio Empresarial." & vbLf & "Fone (00)5555-0100"
            msg.Subject = "DETALHES ATUALIZAÇÃO"

            ' Each of the three files is attached only if present; a missing file is skipped with
            ' no notice, and the mail still goes out.
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Atualizacao_Database.txt") Then
                msg.Attachments.Add(New Attachment(My.Application.Info.DirectoryPath & "\Atualizacao_Database.txt"))
            End If

            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Atualizacao_Database_Log.txt") Then
                msg.Attachments.Add(New Attachment(My.Application.Info.DirectoryPath & "\Atualizacao_Database_Log.txt"))
            End If

            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Opcoes_Atualizacao.txt") Then
                msg.Attachments.Add(New Attachment(My.Application.Info.DirectoryPath & "\Opcoes_Atualizacao.txt"))
            End If

            client.Credentials = New System.Net.NetworkCredential(SMTP_UserName, SMTP_Password, "")

            ' The inner Try handles send failures on their own: it disposes the message and
            ' client, resets the status text and exits, so the success box is never shown.
            Try
                client.Send(msg)
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                MsgBox(ex.Message, vbCritical + vbOKOnly, My.Application.Info.Title)
                msg.Dispose()
                client.Dispose()
                st_Status.Text = "Pronto."
                Exit Sub
            End Try

            Cursor.Current = Cursors.Default

            msg.Dispose()
            msg = Nothing
            client.Dispose()
            client = Nothing

            MsgBox("EMAIL ENVIADO COM SUCESSO!", vbInformation + vbOKOnly, My.Application.Info.Title)
            st_Status.Text = "Pronto."

        Catch ex As Exception
            ' Failures before sending land here; unlike the send path, this branch leaves the
            ' status text on "Aguarde..." and does not dispose the message or client.
            Cursor.Current = Cursors.Default
            MsgBox(ex.Message, vbCritical + vbOKOnly, My.Application.Info.Title)
        End Try
    End Sub

    ''' <summary>
    ''' Always writes to row 0 of dgv_Banco_Dados; if the grid has no rows, Rows(0) throws and the
    ''' empty Catch drops the update, so progress simply stops showing.
    ''' </summary>
    Public Sub AtualizarPercentualBanco(percentual As Integer)
        Try
            dgv_Banco_Dados.Rows(0).Selected = False
            dgv_Banco_Dados.Rows(0).DefaultCellStyle.BackColor = Cor_Download
            dgv_Banco_Dados.Rows(0).Cells("Descricao_DB").Value = "Aguarde... Atualizando Banco de Dados."
            dgv_Banco_Dados.Rows(0).Cells("Percentual_DB").Value = percentual

            st_Status.Text = "Aguarde... Atualizando Banco de Dados."
            ' DoEvents repaints the grid and status bar between progress calls made on the UI
            ' thread.
            Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Marks row 0 with the finished colour and a fixed 100 percent, whatever the last value
    ''' AtualizarPercentualBanco wrote.
    ''' </summary>
    Public Sub ConcluirBanco()
        Try
            dgv_Banco_Dados.Rows(0).Selected = False
            dgv_Banco_Dados.Rows(0).DefaultCellStyle.BackColor = Cor_Concluido
            dgv_Banco_Dados.Rows(0).Cells("Descricao_DB").Value = "OK... Atualizando Banco de Dados."
            dgv_Banco_Dados.Rows(0).Cells("Percentual_DB").Value = 100

            Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AtualizarBancoErro(ex As String)
        ' Appends rather than replaces, so messages pile up in Ds_Erros: with "A" already stored
        ' and ex "B", the result is "A MÉTODO: Atualizar Banco de Dados." followed by a newline,
        ' "B" and another newline.
        Ds_Erros = String.Format("{0} MÉTODO: Atualizar Banco de Dados.{1}{2}{3}", Ds_Erros, vbNewLine, ex, vbNewLine)
    End Sub

    Private Sub AtualizarCodigosCEST()
        ' Declared outside the Try so the Catch can report the code of the line that failed.
        Dim codigoCest As String = ""
        Try
            If IO.File.Exists(My.Application.Info.DirectoryPath & "\tabela_CEST.csv") Then
                ' Reads the CSV in the system default code page, so accented descriptions depend
                ' on the file being saved in that encoding.
                Using sr As New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\tabela_CEST.csv", System.Text.Encoding.Default)
                    While Not sr.EndOfStream
                        ' Each line must hold at least three semicolon-separated fields; a shorter
                        ' line throws, and the Catch ends the whole import with the rows before it
                        ' already written.
                        Dim SLinha() As String = sr.ReadLine().Split(";"c)

                        codigoCest = SLinha(0)
                        ' Spaces between NCM codes become slashes, so "1234 5678" is stored as
                        ' "1234/5678".
                        Dim ncm As String = SLinha(1).Replace(" ", "/")
                        Dim descricao As String = SLinha(2)

                        Dim recordSet As New ADODB.Recordset
                        recordSet.ActiveConnection = CnBanco
                        recordSet.CursorLocation = CursorLocationEnum.adUseClient
                        ' Single quotes are doubled so each value fits inside its SQL string
                        ' literal.
                        recordSet.Open(String.Format("SELECT CD_CEST FROM TBL_MATERIAIS_CEST WHERE CD_CEST = '{0}'", codigoCest.Replace("'", "''")), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        ' The lookup turns each line into an upsert: an existing CEST row has its
                        ' NCM and note overwritten, and a new code is inserted.
                        If recordSet.RecordCount > 0 Then
                            CnBanco.Execute(String.Format("UPDATE TBL_MATERIAIS_CEST SET DS_NCM = '{0}', DS_OBS = '{1}' WHERE CD_CEST = '{2}' ", ncm.Replace("'", "''"), descricao.Replace("'", "''"), codigoCest.Replace("'", "''")))
                        Else
                            CnBanco.Execute(String.Format("INSERT INTO TBL_MATERIAIS_CEST (CD_CEST, DS_NCM, DS_OBS) VALUES ('{0}', '{1}', '{2}') ", codigoCest.Replace("'", "''"), ncm.Replace("'", "''"), descricao.Replace("'", "''")))
                        End If
                        recordSet.Close()
                    End While
                End Using
            End If
        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbNewLine &
                             "Codigo CEST: " & codigoCest & vbNewLine &
                             "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    Private Sub AtualizarCodigoOperacaoFiscal()
        Try
            ' The three adjustment codes serve as a marker: if even one of them is already
            ' present, no operation is inserted, so the block is added at most once.
            Dim quantidadeCodigosAjuste As Integer = retornarValorConsulta(Of Integer)("SELECT COUNT(*) FROM TBL_OPERACAO_FISCAL WHERE DS_CODIGO_AJUSTE_OPERACAO IN ('PR800000', 'PR810051', 'PR840014')", 0, False)

            If quantidadeCodigosAjuste = 0 Then
                Call AtualizarDadosOperacaoFiscal()
            End If

        Catch ex As Exception
            Call Trata_Erros(ex.Message & " Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    Private Sub AtualizarDadosOperacaoFiscal()
        Try
            Dim query As String = "INSERT INTO TBL_OPERACAO_FISCAL(CD_OPERACAO_FISCAL, DS_OPERACAO_FISCAL, DS_GRUPO, CD_ESTADO, DS_CODIGO_AJUSTE_OPERACAO, CD_USUARIO, CD_USUARIOAT, DT_CADASTRO, DT_ATUALIZACAO) VALUES "
            ' Each element of RetornaVetorOperacao must hold the remaining column values and the
            ' closing parenthesis, since only the opening parenthesis and the code are added here.
            Dim vetorOperacoes() As String = RetornaVetorOperacao()
            Dim queryAlterada As String
            ' New codes continue from the current highest one: with a maximum of 40, the first
            ' element gets 41 and the second 42.
            Dim maxCodigoOperacaoFiscal As Integer = retornarValorConsulta(Of Integer)("SELECT MAX(CD_OPERACAO_FISCAL) FROM TBL_OPERACAO_FISCAL", 0, False)
            For i As Integer = 1 To vetorOperacoes.Length
                queryAlterada = query & " ( " & maxCodigoOperacaoFiscal + i & "," & vetorOperacoes(i - 1)

                ' Rows are inserted one statement at a time; if one fails, the loop stops in the
                ' Catch and the rows already inserted stay in the table.
                CnBanco.Execute(queryAlterada)
            Next

        Catch ex As Exception
            Call Trata_Erros(ex.Message & " Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

End Class
