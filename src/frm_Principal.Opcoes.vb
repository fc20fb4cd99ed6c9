Imports System.IO

Partial Public Class frm_Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the two shared lists that drive the update wizard. Lista_Download holds the program
    ''' packages offered for download, and Lista_Grid_Banco_Dados holds the database steps. The
    ''' position of each entry in Lista_Download is the position of its checkbox in clb_Opcoes, so
    ''' the order in which entries are added here is the order the user sees.
    ''' </summary>
    Private Sub Configura_Grids()
        Try
            dgv_Arquivos.AutoGenerateColumns = False
            dgv_Banco_Dados.AutoGenerateColumns = False
            ' Both lists and the checklist are cleared before being filled, so calling this again
            ' rebuilds them instead of appending duplicates.
            clb_Opcoes.Items.Clear()

            Variaveis.Lista_Download.Clear()
            Variaveis.Lista_Grid_Banco_Dados.Clear()

            ' The machine counts as the server only when the marker file named by
            ' _nomeArquivoVerificacaoAtualizacaoBase sits next to the executable. Every
            ' server-only entry below depends on this one check.
            Dim maquinaServidor = File.Exists(My.Application.Info.DirectoryPath + String.Format("\{0}", _nomeArquivoVerificacaoAtualizacaoBase))

            If maquinaServidor Then
                ' This entry is built with a description and True, and no file name. The loop in
                ' btn_Proximo_Arquivos_Sistema_Click_1 therefore sends it to the Database branch
                ' instead of queuing a download.
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Atualizar Base de Dados", True))
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Servidor de Aplicação", "ServerApp.zip", Tipos.TBackup.Arquivo))

                pnl_Somente_Database.Visible = True
                ' The Tag marks the machine's role for Bloqueia_Versao_Superior: an empty string
                ' for the server, "Terminal" for any other machine.
                pnl_Somente_Database.Tag = ""
            Else
                pnl_Somente_Database.Tag = "Terminal"
            End If

            Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Mivorio Empresarial", "nMivorioEmpresarial.zip", Tipos.TBackup.Arquivo))

            ' Each optional module package is offered only when its X_ flag is on, so the length
            ' of the checklist changes from one installation to another.
            If Variaveis.X_CEREAIS Then
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Mivorio Empresarial - Cereais", "nMivorioEmpresarialCereais.zip", Tipos.TBackup.Arquivo))
            End If

            If Variaveis.X_CTE Then
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Mivorio Empresarial - CTe", "nMivorioEmpresarialCTE.zip", Tipos.TBackup.Arquivo))
            End If

            If Variaveis.X_PDV Then
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Mivorio Empresarial - PDV", "prj_PDV.zip", Tipos.TBackup.Arquivo))
            End If

            If Variaveis.X_HUBCOUNT Then
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Mivorio HubCount", "nMivorioHubCount.zip", Tipos.TBackup.Arquivo))
            End If

            ' Report packages are of the Diretorio kind and carry a target subfolder. The XSD
            ' package has no subfolder here, because it is split into one entry per schema folder
            ' when the downloads are queued.
            Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Relatórios - Gráfico", "relatorios.zip", Tipos.TBackup.Diretorio, "rpt\Grafico\"))
            Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Relatórios - Texto", "relatorios_texto.zip", Tipos.TBackup.Diretorio, "rpt\Texto\"))
            Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Schemas XSD", "xsd.zip", Tipos.TBackup.Diretorio))

            ' The two general rows are always present. For example, versaoAtualDatabase = 1200
            ' falls in 1..1215 and yields 13 rows, while 0 or 1216 yields only these 2.
            Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Views Gerais Banco de Dados", 0L))
            Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Tabelas Gerais Banco de Dados", 0L))
            If Variaveis.versaoAtualDatabase > 0 AndAlso Variaveis.versaoAtualDatabase < 1216 Then
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Tabelas do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("PK do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("FK do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Indíces do Banco d e Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Gatilhos do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Propriedades do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Views do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Views Gerais do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Procedimentos do Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Tabelas LOG Banco de Dados", 0L))
                Variaveis.Lista_Grid_Banco_Dados.Add(New Arquivos_Atualizacao("Tabelas LOG do Banco de Dados", 0L))
            End If

            If Variaveis.X_PDVSTANDALONE = True Then

                ' X_SERVIDOR_STANDALONE is compared as text. Exactly "True" adds the server
                ' package, exactly "False" adds the client package, and any other value, such as
                ' an empty string, adds both.
                If Variaveis.X_SERVIDOR_STANDALONE = "True" Then
                    Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("PDV Standalone Server", "nMivorioEmpresarialPDVStandaloneServer.zip", Tipos.TBackup.Arquivo))
                ElseIf Variaveis.X_SERVIDOR_STANDALONE = "False" Then
                    Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("PDV Standalone Client", "nMivorioEmpresarialPDVStandaloneClient.zip", Tipos.TBackup.Arquivo))
                Else
                    Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("PDV Standalone Server", "nMivorioEmpresarialPDVStandaloneServer.zip", Tipos.TBackup.Arquivo))
                    Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("PDV Standalone Client", "nMivorioEmpresarialPDVStandaloneClient.zip", Tipos.TBackup.Arquivo))
                End If
            End If

            ' A machine without the standalone flag still gets the client package when
            ' InstacaoPDVStandaloneClient is 1.
            If Variaveis.X_PDVSTANDALONE = False AndAlso Variaveis.InstacaoPDVStandaloneClient = 1 Then
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("PDV Standalone Client", "nMivorioEmpresarialPDVStandaloneClient.zip", Tipos.TBackup.Arquivo))
            End If

            dgv_Banco_Dados.DataSource = Variaveis.Lista_Grid_Banco_Dados
            If maquinaServidor Then
                ' The data interface package is added last and only on the server. It still
                ' receives a checkbox, because the checklist is filled only after this point.
                Variaveis.Lista_Download.Add(New Arquivos_Atualizacao("Interface de Dados Mivorio", "ApiEmpresarial.zip", Tipos.TBackup.Arquivo))
            End If

            ' The checklist is filled from Lista_Download by index.
            ' btn_Proximo_Arquivos_Sistema_Click_1 reads the checks back using the same indexes,
            ' so nothing may be added to one list without the other.
            For i As Integer = 0 To Variaveis.Lista_Download.Count - 1

                clb_Opcoes.Items.Add(Variaveis.Lista_Download.Item(i).Descricao)

            Next

            st_Status.Text = "Pronto."
            ' Lets the form repaint the status text before control returns.
            Application.DoEvents()

        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    ''' <summary>
    ''' On a terminal, the version combo is reduced to the single current database version. A
    ''' terminal therefore cannot select any other version, while the server keeps the full list.
    ''' </summary>
    Private Sub Bloqueia_Versao_Superior()
        Try
            If pnl_Somente_Database.Tag = "Terminal" Then
                cmb_Versoes.Items.Clear()
                cmb_Versoes.Items.Add(Variaveis.Ds_Versao_Atual_Database)
                cmb_Versoes.SelectedIndex = 0
            End If
        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    Private Sub Download_Atualizador()
        Try
            Dim Proxy As System.Net.WebProxy
            Dim Credenciais As System.Net.NetworkCredential
            ' A WebClient with a proxy is created only when a proxy server is configured. If the
            ' port is empty or not numeric, the user is warned and no proxy is attached.
            If Variaveis.Servidor_Proxy <> "" Then
                WC = New System.Net.WebClient
                If Trim(Variaveis.Servidor_Proxy) = "" Or Trim(Variaveis.Porta_Proxy) = "" Or Not IsNumeric(Variaveis.Porta_Proxy) Then
                    MsgBox("Proxy não está Configurado.", MsgBoxStyle.Critical, My.Application.Info.Title)
                Else
                    Credenciais = New System.Net.NetworkCredential(Variaveis.Usuario_Proxy, Variaveis.Senha_Proxy, "")
                    Proxy = New System.Net.WebProxy(Variaveis.Servidor_Proxy, Convert.ToInt32(Variaveis.Porta_Proxy))
                    Proxy.Credentials = Credenciais
                    Me.WC.Proxy = Proxy
                End If
            End If

            ' In network mode, the version available for download is read from the shared
            ' nAtualizador.exe. If that file is missing, the version known locally is used, so the
            ' comparison below does not trigger a download.
            If X_Rede_Local.Checked Then
                If File.Exists(Variaveis.Url_Rede_Local & "nAtualizador.exe") Then
                    Variaveis.Ds_Versao_Atualizador_FTP = FileVersionInfo.GetVersionInfo(Variaveis.Url_Rede_Local & "nAtualizador.exe").FileVersion
                Else
                    Variaveis.Ds_Versao_Atualizador_FTP = Variaveis.Ds_Versao_Atualizador_Local
                End If
            End If

            If File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe") Then
                Variaveis.Ds_Versao_Atualizador_Local = FileVersionInfo.GetVersionInfo(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe").FileVersion
            Else
                ' With no local updater present, the local version is "0". Any available version
                ' that parses above zero then triggers the download.
                Variaveis.Ds_Versao_Atualizador_Local = "0"
            End If

            ' Both version strings go through RetornarVersaoCorrigida and are compared as
            ' integers. Only a strictly higher available version starts BaixarArquivosAtualizacao.
            ' Anything thrown while parsing ends up in Trata_Erros.
            If Integer.Parse(Mivorio.Empresarial.UpdateDB.Services.Update.RetornarVersaoCorrigida(Variaveis.Ds_Versao_Atualizador_FTP)) > Integer.Parse(Mivorio.Empresarial.UpdateDB.Services.Update.RetornarVersaoCorrigida(Variaveis.Ds_Versao_Atualizador_Local)) Then
                BaixarArquivosAtualizacao()
            End If
        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the updater itself. It downloads nAtualizador.zip from the share or the remote URL,
    ''' extracts it over the program folder, and then closes the application so that the user starts
    ''' the new updater.
    ''' </summary>
    Private Sub BaixarArquivosAtualizacao()
        Try

            ' A leftover _OLD copy is removed before CriarArquivosOlds runs again. If the delete
            ' fails, the error is ignored and the update carries on.
            If File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador_OLD.exe") Then
                File.Delete(Variaveis.Diretorio_nMivorio & "\nAtualizador_OLD.exe")
            End If
        Catch ex As Exception

        End Try

        ' From this point on, every exit path calls RestaurarArquivosOld(True): the missing share
        ' file, a download exception and a missing zip. This keeps the program from being left
        ' without its files.
        Call CriarArquivosOlds(True)

        Try
            If X_Rede_Local.Checked Then
                If File.Exists(Variaveis.Url_Rede_Local & "nAtualizador.zip") Then
                    WC.DownloadFile(Variaveis.Url_Rede_Local & "nAtualizador.zip", (Variaveis.Diretorio_nMivorio & "\nAtualizador.zip"))
                Else
                    MsgBox("ARQUIVO COMPARTILHADO NÃO LOCALIZADO!" & vbNewLine & "Arquivo: " & Variaveis.Url_Rede_Local & "nAtualizador.zip" & vbNewLine & vbNewLine & "ATUALIZAÇÃO NÃO DE SER REALIZADA..." & vbNewLine & "VERIFIQUE AS CONFIGURAÇÕES DE ATUALIZAÇÃO VIA REDE!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Call RestaurarArquivosOld(True)
                    Exit Sub
                End If
            Else
                WC.DownloadFile(Variaveis.Url_Remota & "nAtualizador.zip", (Variaveis.Diretorio_nMivorio & "\nAtualizador.zip"))
            End If
        Catch
            ' Nothing was downloaded: the program files renamed to _OLD take their names back.
            Call RestaurarArquivosOld(True)
            ' The exception is rethrown after restoring, so Download_Atualizador's handler reports
            ' it.
            Throw
        End Try

        If File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador.zip") Then
            ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\nAtualizador.zip", Variaveis.Diretorio_nMivorio)

            ' The _OLD copies are restored only after extraction has written the new files.
            Call RestaurarArquivosOld(True)

            Call Compartilhar_Pastas()
            Call Compartilhar_Pastas_Alternativo()
            Call Excluir_Arquivos_ZIP()
            Call SubstituirDllsPendentes()
            MsgBox("UMA NOVA VERSÃO DO ATUALIZADOR DE VERSÕES FOI BAIXADA!" & vbNewLine & "EXECUTE NOVAMENTE O ATUALIZADOR PARA ATUALIZAR O SISTEMA." & vbNewLine & vbNewLine & "O ATUALIZADOR SERÁ FECHADO.", MsgBoxStyle.Information, My.Application.Info.Title)
            ' NovaVersao is set before Application.Exit so that shutdown code can tell the updater
            ' was replaced.
            Variaveis.NovaVersao = True
            Application.Exit()
        Else
            Call RestaurarArquivosOld(True)
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when _cfg.nia_update.XML was actually copied. In remote mode with no
    ''' network, it returns False without a message. In network mode with the file missing from the
    ''' share, it shows a warning and returns False.
    ''' </summary>
    Private Function Download_Arquivos_Configuracao() As Boolean
        Download_Arquivos_Configuracao = False
        Try
            Dim Contador As Long = 0
            ' A WebException gets one retry. The first failure raises Contador from 0 to 1 and
            ' loops. A second failure ends the loop with a message.
            While True
                Try
                    If X_Rede_Local.Checked = False Then
                        If My.Computer.Network.IsAvailable Then
                            WC.DownloadFile(Variaveis.Url_Remota & "_cfg.nia_update.XML", Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML")
                            Download_Arquivos_Configuracao = True
                        End If
                    Else
                        If File.Exists(Variaveis.Url_Rede_Local & "_cfg.nia_update.XML") Then
                            WC.DownloadFile(Variaveis.Url_Rede_Local & "_cfg.nia_update.XML", (Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML"))
                            Download_Arquivos_Configuracao = True
                        Else
                            MsgBox("ARQUIVO COMPARTILHADO VIA REDE NÃO LOCALIZADO!" & vbNewLine & "Arquivo: " & Variaveis.Url_Rede_Local & "_cfg.nia_update.XML" & vbNewLine & vbNewLine & "ATUALIZAÇÃO NÃO DE SER REALIZADA..." & vbNewLine & "VERIFIQUE AS CONFIGURAÇÕES DE ATUALIZAÇÃO VIA REDE!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                        End If
                    End If
                    ' Leaves the loop whether or not anything was downloaded. Only a WebException
                    ' reaches the retry logic.
                    Exit While
                Catch ex As System.Net.WebException
                    If Contador = 1 Then
                        ' A "404" anywhere in the message is shown as maintenance. Any other web
                        ' error goes to Trata_Erros.
                        If ex.Message.ToUpper.IndexOf("404") >= 0 Then
                            MsgBox("SISTEMA DE ATUALIZAÇÃO TEMPORARIAMENTE EM MANUTENÇÃO!" & vbNewLine & "TENTE NOVAMENTE MAIS TARDE.", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                        Else
                            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
                        End If
                        Exit While
                    End If
                    Contador += 1
                End Try

            End While
        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Function

    Private Sub btn_Proximo_Opcoes_Click(sender As Object, e As EventArgs) Handles btn_Proximo_Opcoes.Click
        Call Configura_Tab(tab_Opcoes)
    End Sub

    Private Sub btn_Voltar_Bem_Vindo_Click(sender As Object, e As EventArgs) Handles btn_Voltar_Bem_Vindo.Click
        Call Configura_Tab(tab_Bem_Vindo)
    End Sub

    ''' <summary>
    ''' Turns the user's choices into the download queue and starts either the file downloads or the
    ''' database update. The order of steps matters: the version and URL must be settled before
    ''' Download_Assincrono receives the first file.
    ''' </summary>
    Private Sub btn_Proximo_Arquivos_Sistema_Click_1(sender As Object, e As EventArgs) Handles btn_Proximo_Arquivos_Sistema.Click
        Call FecharServeApp()

        ' When only the database is being updated again, the current program files are not set
        ' aside as _OLD copies.
        If cbReatualizarBaseDados.Checked = False Then Call CriarArquivosOlds(False)

        If cmb_Versoes.Items.Count > 0 Then
            ' Index 0 is treated as the normal choice. Any other index asks for confirmation, and
            ' only a Yes replaces Ds_Versao_Disponivel_FTP with the chosen text. A No leaves the
            ' handler immediately.
            If cmb_Versoes.SelectedIndex <> 0 Then
                MsgBox("VOCÊ SELECIONOU PARA BAIXAR UMA VERSÃO ANTERIOR!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                If MsgBox("CONFIRMA BAIXAR VERSÃO ANTERIOR?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Application.Info.Title) = vbYes Then
                    Variaveis.Ds_Versao_Disponivel_FTP = cmb_Versoes.Text
                Else
                    Exit Sub
                End If
            End If
        End If

        If X_Rede_Local.Checked = False Then
            Dim VersaoDatabase As Versao
            Dim VersaoAtualizador As Versao
            ' In remote mode, the version stored in TBL_CONFIGURACOES_SERVER_APP is compared with
            ' the version selected in the combo to decide whether the client database needs
            ' updating.
            VersaoDatabase = Obter_Versao(Busca_Campo_Tabela("DS_VERSAO", "TBL_CONFIGURACOES_SERVER_APP", "", Variaveis.CnBanco))
            VersaoAtualizador = Obter_Versao(cmb_Versoes.SelectedItem.ToString)
            If X_Versao_Banco_Cliente_Desatualizada(VersaoDatabase, VersaoAtualizador) Then
                Variaveis.X_Base_Cliente_Atualizar = True

                ' Databases in the range 1..1215 also need Conectar_Limpa to succeed. Otherwise
                ' the handler stops before any downloads are queued.
                If Variaveis.versaoAtualDatabase > 0 AndAlso Variaveis.versaoAtualDatabase < 1216 Then
                    If Not Conectar_Limpa(Pegar_Sufixo_Banco_Limpo()) Then
                        Exit Sub
                    End If
                End If
            Else
                ' When the database is already current, the reason is recorded in both error texts
                ' instead of being shown now.
                Variaveis.Ds_Erros_Database_Log = "Base de dados já está atualizada, Versão: " & Variaveis.Ds_Versao_Atual_Database & ". Na necessidade de nova atualização, deve ser alterada informação da Versão do Banco de Dados"
                Variaveis.Ds_Erros = "Base de dados já está atualizada, Versão: " & Variaveis.Ds_Versao_Atual_Database & ". Na necessidade de nova atualização, deve ser alterada informação da Versão do Banco de Dados"
            End If
        End If

        For i As Integer = 0 To clb_Opcoes.Items.Count - 1

            ' Copies each checkbox state into the Lista_Download entry at the same index, relying
            ' on the order set up in Configura_Grids.
            Variaveis.Lista_Download(i).Atualizar = clb_Opcoes.GetItemChecked(i)

        Next

        ' Lista_Grid_Arquivos is rebuilt on every click, so returning to this step and pressing
        ' Next again does not duplicate downloads.
        Variaveis.Lista_Grid_Arquivos.Clear()
        Call CriarPastasMDFe()
        Call CriarPastasNFCom()

        ' The engine_chrome folder is created ahead of the downloads if it is missing.
        If Directory.Exists(Variaveis.Diretorio_nMivorio & "\engine_chrome") = False Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\engine_chrome")
        End If

        For i As Integer = 0 To Variaveis.Lista_Download.Count - 1
            If Variaveis.Lista_Download.Item(i).Atualizar Then
                ' Entries with a file name become download rows. An entry with an empty Arquivo
                ' but the Database flag only switches on X_Atualizar_Database.
                If Variaveis.Lista_Download.Item(i).Arquivo <> "" Then
                    Select Case Variaveis.Lista_Download.Item(i).Arquivo
                        ' The single XSD choice expands into eight packages, each with its own
                        ' Schemas folder. NF-e and NFC-e both come from nfe.zip but are unpacked
                        ' into different folders.
                        Case "xsd.zip"
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas NF-e", "nfe.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "NFe\Schemas\", True))
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas NFC-e", "nfe.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "NFCe\Schemas\", True))
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas CT-e", "cte.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "CTe\Schemas\", True))
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas CC-e", "cce.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "CCe\Schemas\", True))
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas MD-e", "mde.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "MDe\Schemas\", True))
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas NFS-e", "nfse.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "NFSe\Schemas\", True))
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas MDF-e", "mdfe.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "MDFe\Schemas\", True))
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Schemas NFCom", "nfcom.zip", Nothing, Variaveis.Lista_Download.Item(i).Backup, "NFCom\Schemas\", True))
                        Case Else
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao(Variaveis.Lista_Download.Item(i).Descricao, Variaveis.Lista_Download.Item(i).Arquivo, Nothing, Variaveis.Lista_Download.Item(i).Backup, Variaveis.Lista_Download.Item(i).Pasta_Backup, True))
                    End Select
                ElseIf Variaveis.Lista_Download.Item(i).Database Then
                    Variaveis.X_Atualizar_Database = True
                End If
            End If
        Next

        ' The source URL is adjusted only outside test mode.
        If Variaveis.X_Teste = False Then

            If X_Rede_Local.Checked Then
                If Trim(Variaveis.Url_Rede_Local) = "" Then
                    MsgBox("INFORME O CAMINHO DA ATUALIZAÇÃO DA REDE.", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Exit Sub
                End If
                ' In network mode, a share path containing "Versoes" gets the selected version as
                ' a subfolder. For example, "\\srv\Versoes\" with version "1.2.3" becomes
                ' "\\srv\Versoes\1.2.3\". Any other share path is used as it is.
                If Trim(cmb_Versoes.Text) <> "" And Variaveis.Url_Rede_Local.Contains("Versoes") Then
                    Variaveis.Url_Remota = Variaveis.Url_Rede_Local & cmb_Versoes.Text & "\"
                Else
                    Variaveis.Url_Remota = Variaveis.Url_Rede_Local
                End If
            ElseIf Variaveis.Origem_Versoes = OrigemVersaoEnum.OficialProducao AndAlso Not Variaveis.Url_Remota.Contains("/Versao") Then
                Variaveis.Url_Remota = Variaveis.Url_Remota & cmb_Versoes.Text & "/"
            End If

        End If

        ' The index is reset to 0 because the first download below always takes entry 0 of
        ' Lista_Grid_Arquivos.
        Variaveis.Nr_Atualizacao_Atual = 0

        dgv_Arquivos.DataSource = Variaveis.Lista_Grid_Arquivos

        If cbReatualizarBaseDados.Checked = False Then

            ' When nothing was selected for download, a database update alone runs only if
            ' X_Base_Cliente_Atualizar was set by the version comparison. Otherwise the wizard
            ' goes straight to completion.
            Call Deletar_Arquivos_Daruma()

            If Variaveis.Lista_Grid_Arquivos.Count <= 0 Then
                If Not Variaveis.X_Atualizar_Database Then
                    MsgBox("NENHUMA OPÇÃO DE ATUALIZAÇÃO FOI SELECIONADA!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                Else
                    If Variaveis.X_Base_Cliente_Atualizar Then
                        Call Atualizar_Banco_Dados(False)
                    Else
                        Call Atualizacao_Concluida()
                    End If
                End If
            Else
                Call Configura_Tab(tab_Arquivos_Sistema)

                ' Url_Baixar is read only after Verifica_Arquivo_Download has run.
                Call Verifica_Arquivo_Download()

                Call Download_Assincrono(Variaveis.Url_Baixar & Variaveis.Lista_Grid_Arquivos.Item(Variaveis.Nr_Atualizacao_Atual).Arquivo, Variaveis.Diretorio_nMivorio & "\" & Variaveis.Lista_Grid_Arquivos.Item(Variaveis.Nr_Atualizacao_Atual).Arquivo, Variaveis.Lista_Grid_Arquivos.Item(Variaveis.Nr_Atualizacao_Atual).Arquivo)
            End If
        Else

            ' Updating the database again skips all file handling and forces the database update
            ' path.
            Variaveis.X_Atualizar_Database = True

            Call Atualizar_Banco_Dados(True)

        End If
    End Sub

    ''' <summary>
    ''' Ensures the MDFe working folders exist. Directory.CreateDirectory also creates the parent
    ''' MDFe folder on the first call, and existing folders are left untouched.
    ''' </summary>
    Private Sub CriarPastasMDFe()
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Assinadas") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Assinadas")
        End If
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Canceladas") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Canceladas")
        End If
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Distribuicao") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Distribuicao")
        End If
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Encerramento") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Encerramento")
        End If
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Enviadas") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Enviadas")
        End If
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Geradas") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Geradas")
        End If
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Lotes") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Lotes")
        End If
        If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\MDFe\Validacao") Then
            Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\MDFe\Validacao")
        End If
    End Sub

End Class
