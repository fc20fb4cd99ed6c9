' Startup and first-step logic of the updater's main form. On load it puts pending "_Novo.dll"
' files in place and reads config_atualizador.xml into the shared Variaveis module. It also sets
' up the proxy, combos and grids, and hides the tab headers so that only code moves the wizard
' between tabs. The personalisation "next" button connects to the chosen database and checks that
' the database version is consistent. It then loads the licence rows and calls the configuration
' download before moving to the options tab. Configura_Grids_BD is a second path that reads the
' file list for the current database version from TBL_ARQUIVOS and downloads each file in turn. In
' test mode (Variaveis.X_Teste) the load handler calls these button handlers itself, one after
' another.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Ninject
Imports Mivorio.Empresarial
Imports Mivorio.Empresarial.Negocios
Imports Mivorio.Empresarial.Repositorio
Partial Public Class frm_Principal
    Inherits Form
#Region "Variaveis"
    ''' <summary>
    ''' While False, its initial value, the personalisation step runs the whole file-download block;
    ''' when True that block is skipped and the step ends after the licence and server-date work.
    ''' </summary>
    Dim X_Atualizar_Via_BD As Boolean = False
    ''' <summary>
    ''' Child nodes of config_padrao are read by position, not by name: 0 remote URL, 1 system
    ''' folder, 2 backup folder, 4 versions folder, 5 local-network URL, 6 version origin, 7
    ''' standalone PDV flag. Reordering the XML changes which setting each value feeds. If the file
    ''' does not exist, the shared variables keep their current values and only the status text and
    ''' the file restore run.
    ''' </summary>
    Private Sub Carrega_Configuracoes()

        Try
            st_Status.Text = "Buscando Configurações Iniciais."
            ' Lets the status label repaint before the blocking XML read.
            Application.DoEvents()

            Dim Caminho As String
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\config_atualizador.xml") Then
                Caminho = My.Application.Info.DirectoryPath & "\config_atualizador.xml"
                Dim document As XmlDocument = New XmlDocument()
                document.Load(Caminho)
                Dim ConfigPadrao As XmlNode = document.SelectSingleNode("//config_padrao")
                If Not ConfigPadrao Is Nothing Then
                    Variaveis.Url_Remota = ConfigPadrao.ChildNodes.Item(0).InnerText
                    ' A remote URL that points at the legacy update host is swapped for the
                    ' current download address and written back to the XML, so later runs read the
                    ' new value directly.
                    If Variaveis.Url_Remota.ToLower.Contains("http://www.updates-legacy.example/mivorioempresarial") Then
                        Variaveis.Url_Remota = "http://www.downloads-central.example/download/windows/MivorioEmp/"
                        ConfigPadrao.ChildNodes.Item(0).InnerText = Variaveis.Url_Remota
                        document.Save(Caminho)
                    End If

                    ' The local-network URL defaults to the remote one. The block below replaces
                    ' it only when the node has at least six children.
                    Variaveis.Url_Rede_Local = Variaveis.Url_Remota
                    Variaveis.Diretorio_nMivorio = ConfigPadrao.ChildNodes.Item(1).InnerText
                    Variaveis.Diretorio_Backup = ConfigPadrao.ChildNodes.Item(2).InnerText
                    Variaveis.Diretorio_Versoes = ConfigPadrao.ChildNodes.Item(4).InnerText
                    Try
                        ' A missing node makes Item return Nothing, so InnerText throws;
                        ' non-numeric text makes the enum conversion throw. Both are caught and
                        ' fall back to OficialProducao.
                        Variaveis.Origem_Versoes = CType(ConfigPadrao.ChildNodes.Item(6).InnerText, OrigemVersaoEnum)
                    Catch ex As Exception
                        Variaveis.Origem_Versoes = OrigemVersaoEnum.OficialProducao
                    End Try

                    Try
                        ' The same fallback applies here: a missing node or non-integer text
                        ' leaves the standalone flag at 0.
                        Variaveis.InstacaoPDVStandaloneClient = CInt(ConfigPadrao.ChildNodes.Item(7).InnerText)
                    Catch ex As Exception
                        Variaveis.InstacaoPDVStandaloneClient = 0
                    End Try

                    If ConfigPadrao.ChildNodes.Count >= 6 Then

                        Variaveis.Url_Rede_Local = ConfigPadrao.ChildNodes.Item(5).InnerText
                        If Variaveis.Url_Rede_Local.ToLower.Contains("http://www.updates-legacy.example/mivorioempresarial") Then
                            Variaveis.Url_Rede_Local = "http://www.downloads-central.example/download/windows/MivorioEmp/"
                            ConfigPadrao.ChildNodes.Item(5).InnerText = Variaveis.Url_Rede_Local
                            document.Save(Caminho)
                        End If

                    End If

                    ' URL normalisation runs only outside test mode. A local URL still holding the
                    ' default download address is redirected to the remote URL plus "/versoes/".
                    If Variaveis.X_Teste = False Then

                        If Variaveis.Url_Rede_Local.Contains("http://www.downloads-central.example/download/windows/MivorioEmp/") Then
                            Variaveis.Url_Rede_Local = Variaveis.Url_Remota & "/versoes/"
                        End If
                        ' Separators are made consistent: a web-style URL with no trailing "/"
                        ' gets one, and a share path such as \\srv\pasta gets a trailing "\" and
                        ' becomes \\srv\pasta\.
                        If Variaveis.Url_Rede_Local.Contains("/") And Variaveis.Url_Rede_Local.EndsWith("/") = False Then
                            Variaveis.Url_Rede_Local = Variaveis.Url_Rede_Local & "/"
                        End If
                        If Variaveis.Url_Rede_Local.Contains("\") And Variaveis.Url_Rede_Local.EndsWith("\") = False Then
                            Variaveis.Url_Rede_Local = Variaveis.Url_Rede_Local & "\"
                        End If
                        ' Only URLs containing "/" are touched, and the "/Versao" check is
                        ' case-sensitive.
                        If Variaveis.Url_Remota.Contains("/") = True Then
                            If Variaveis.Url_Remota.Contains("/Versao") = False Then
                                Variaveis.Url_Remota = Variaveis.Url_Remota & "/versoes/"
                            End If
                        End If

                    End If

                End If
            End If

            st_Status.Text = "Pronto."

            ' Runs only when nothing above threw, including when the XML file was absent.
            RestaurarArquivosOld(False)

        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps only the characters Char.IsDigit accepts, in their original order. For example
    ''' "12.345.678/0001-90" becomes "12345678000190" and an empty string stays empty. A Nothing
    ''' argument throws on the Length read.
    ''' </summary>
    Public Function GetNumberFromStringUsingSB(ByVal theString As String) As String
        Dim sb As New System.Text.StringBuilder(theString.Length)
        For Each charValue As Char In theString
            If Char.IsDigit(charValue) Then
                sb.Append(charValue)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Shared by the licence loading below. clsCrypto is called with False on the stored CNPJ/CPF
    ''' value and with True on the digits-only result.
    ''' </summary>
    Dim crypto As New Cryptografia
    ''' <summary>
    ''' Reads the CNPJ/CPF of every personalisation row that has a matching company row and shows
    ''' each value in lb_Licencas. Only the first value goes to Get_Licenca. The method returns
    ''' False when there are no rows or when any step throws.
    ''' </summary>
    Private Function Carrega_Personalizacao() As Boolean
        Cursor.Current = Cursors.WaitCursor
        Dim trazer_correcao As Boolean = False

        Try
            st_Status.Text = "Aguarde... Verificando Personalização."
            Application.DoEvents()

            Dim Rst_Configuracao As New ADODB.Recordset
            Dim Cmd As String = ""
            With Rst_Configuracao
                .ActiveConnection = Variaveis.CnBanco ' CONEXÃO DO EXECUTAVEL
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                ' The inner join drops personalisation rows whose document number has no company
                ' in TBL_EMPRESAS.
                Cmd = "SELECT DBO.TBL_CONFIGURACOES_PERSONALIZACAO.NR_CNPJCPF " & _
                    "FROM DBO.TBL_CONFIGURACOES_PERSONALIZACAO INNER JOIN " & _
                    "DBO.TBL_EMPRESAS ON DBO.TBL_CONFIGURACOES_PERSONALIZACAO.NR_CNPJCPF = DBO.TBL_EMPRESAS.NR_CNPJCPF"

                .Open(Cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                Cmd = String.Empty
                If .RecordCount > 0 Then

                    lb_Licencas.Items.Clear()
                    Dim Lista_CNPJCPF As New List(Of String)
                    While Not .EOF
                        lb_Licencas.Items.Add(crypto.clsCrypto(.Fields("NR_CNPJCPF").Value, False))
                        ' Without the local network, the stored value is passed through
                        ' clsCrypto(False), stripped to digits, then passed through
                        ' clsCrypto(True), so punctuation in the number does not reach
                        ' Get_Licenca. On the local network the raw column value is used as read.
                        If X_Rede_Local.Checked = False Then
                            Lista_CNPJCPF.Add(crypto.clsCrypto(GetNumberFromStringUsingSB(crypto.clsCrypto(.Fields("NR_CNPJCPF").Value, False)), True))
                        Else
                            Lista_CNPJCPF.Add(.Fields("NR_CNPJCPF").Value)
                        End If
                        .MoveNext()
                    End While
                    ' RecordCount > 0 guarantees at least one list item, so index 0 here and
                    ' Lista_CNPJCPF(0) on the next line both exist.
                    lb_Licencas.SelectedIndex = 0
                    trazer_correcao = Get_Licenca(Lista_CNPJCPF(0))

                End If
                .Close()
            End With
            Rst_Configuracao = Nothing
        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
        ' Placed after the Try block, so the wait cursor is reset even when the query fails.
        Cursor.Current = Cursors.Default

        Return trazer_correcao
    End Function

    ''' <summary>
    ''' Returns True for any argument, so Carrega_Personalizacao yields True whenever at least one
    ''' licence row was read.
    ''' </summary>
    Private Function Get_Licenca(ByVal Cnpj As String) As Boolean

        Dim trazer_correcao As Boolean = True

        Return trazer_correcao

    End Function

#End Region

    ''' <summary>
    ''' A non-empty caminhoLogErros triggers the warning when the form closes. The log file is then
    ''' opened with its associated program if it still exists. The close itself is never cancelled.
    ''' </summary>
    Private Sub frm_Principal_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not caminhoLogErros = "" Then

            Dim mensagem As String = "Foram encontradas inconsistências na estrutura da base de dados, " &
                $"podendo causar transtornos em alguns procedimentos do sistema.{Environment.NewLine}" &
                "Recomendamos que entre em contato com o suporte para as devidas verificações."

            MsgBox(mensagem, vbOKOnly + vbCritical, "Atenção")

            If File.Exists(caminhoLogErros) Then
                Process.Start(caminhoLogErros)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ctrl plus a top-row or numeric-keypad digit appends that digit to Variaveis.Senha_Secreta,
    ''' and Ctrl+Backspace empties it. Because ModifierKeys is compared for equality, Ctrl+Shift or
    ''' Ctrl+Alt combinations append nothing. For example, Ctrl+1, Ctrl+NumPad2, Ctrl+3 builds
    ''' "123".
    ''' </summary>
    Private Sub frm_Principal_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If Control.ModifierKeys = Keys.Control Then
            Select Case e.KeyCode
                Case Keys.D0
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "0"
                Case Keys.NumPad0
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "0"
                Case Keys.D1
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "1"
                Case Keys.NumPad1
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "1"
                Case Keys.D2
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "2"
                Case Keys.NumPad2
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "2"
                Case Keys.D3
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "3"
                Case Keys.NumPad3
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "3"
                Case Keys.D4
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "4"
                Case Keys.NumPad4
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "4"
                Case Keys.D5
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "5"
                Case Keys.NumPad5
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "5"
                Case Keys.D6
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "6"
                Case Keys.NumPad6
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "6"
                Case Keys.D7
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "7"
                Case Keys.NumPad7
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "7"
                Case Keys.D8
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "8"
                Case Keys.NumPad8
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "8"
                Case Keys.D9
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "9"
                Case Keys.NumPad9
                    Variaveis.Senha_Secreta = Variaveis.Senha_Secreta & "9"
                Case Keys.Back
                    Variaveis.Senha_Secreta = ""
            End Select
        End If

    End Sub

    ''' <summary>
    ''' The machine counts as the server only when conexao_gerenciador.xml sits beside the
    ''' executable. The function has no declared return type, so the Boolean comes back as Object.
    ''' </summary>
    Private Function VerificarMaquinaServidor()
        Return IO.File.Exists(My.Application.Info.DirectoryPath & $"\{_nomeArquivoVerificacaoAtualizacaoBase}")
    End Function

    Dim erroAtualizarScripts As Boolean = False
    ''' <summary>
    ''' On machines that are not the server, re-updating the database is disabled. The "Atualizar
    ''' Base de Dados" and "Servidor de Aplicação" options are set to Indeterminate, matched by
    ''' their exact display text, so renaming either item stops this match.
    ''' </summary>
    Private Sub Verifica_SQL_Server_Existe()
        Try
            '---> Localiza e Verifica Opções da Instalação
            If (Not VerificarMaquinaServidor()) Then
                cbReatualizarBaseDados.Enabled = False
                For i As Integer = 0 To clb_Opcoes.Items.Count - 1

                    If Me.clb_Opcoes.Items(i).ToString = "Atualizar Base de Dados" Then
                        Me.clb_Opcoes.SetItemCheckState(i, CheckState.Indeterminate)

                    Else
                        If Me.clb_Opcoes.Items(i).ToString = "Servidor de Aplicação" Then
                            Me.clb_Opcoes.SetItemCheckState(i, CheckState.Indeterminate)

                        End If

                    End If

                Next

            End If

        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)

        End Try

    End Sub

    ''' <summary>
    ''' Columns are looked up by name; if "Percentual" or "Percentual_DB" is missing, the lookup
    ''' returns Nothing and the line throws. No Try surrounds it here or in the load handler.
    ''' </summary>
    Private Sub Alinha_Grid()

        dgv_Arquivos.Columns("Percentual").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        dgv_Banco_Dados.Columns("Percentual_DB").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Dim nomeBaseConexao As String = ""
    ''' <summary>
    ''' Path of the database-inconsistency log. FormClosing treats any non-empty value as an error
    ''' report to show.
    ''' </summary>
    Dim caminhoLogErros As String = ""
    ''' <summary>
    ''' Marker file name checked by VerificarMaquinaServidor.
    ''' </summary>
    Dim _nomeArquivoVerificacaoAtualizacaoBase As String = "conexao_gerenciador.xml"

    Private Sub frm_Principal_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Each "X_Novo.dll" replaces X.dll: the old file is renamed to X.dll.bak, the new one
        ' moved into place, then the backup deleted. If moving the new file fails, the backup is
        ' moved back. Failures for one file are swallowed so the remaining files are still
        ' processed. When X.dll does not exist, the new file is simply renamed.
        Dim fileEntries As String() = Directory.GetFiles(My.Application.Info.DirectoryPath, "*_Novo.dll")
        For Each nomeArquivoNovo As String In fileEntries
            Dim nomeArquivoAntigo As String = nomeArquivoNovo.Replace("_Novo.dll", ".dll")
            Try
                If File.Exists(nomeArquivoAntigo) Then
                    Dim nomeArquivoAntigoBak As String = nomeArquivoAntigo & ".bak"
                    If File.Exists(nomeArquivoAntigoBak) Then
                        File.Delete(nomeArquivoAntigoBak)
                    End If
                    File.Move(nomeArquivoAntigo, nomeArquivoAntigoBak)
                    Try
                        File.Move(nomeArquivoNovo, nomeArquivoAntigo)
                        File.Delete(nomeArquivoAntigoBak)
                    Catch
                        File.Move(nomeArquivoAntigoBak, nomeArquivoAntigo)
                    End Try
                Else
                    File.Move(nomeArquivoNovo, nomeArquivoAntigo)
                End If
            Catch ex As Exception
            End Try
        Next

        ' Shows all four parts of the assembly version, e.g. major 2, minor 1, build 0, revision 7
        ' displays as 2.1.0.7.
        Me.lbl_Versao_Atualizador.Text = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision
        Call Configura_Tab(tab_Bem_Vindo)

        Call Carregar_Configuracao_Ultima_Atualizacao(0)

        Call Carrega_Configuracoes()
        ' The handler is called directly so a checked alternative-link option takes effect on the
        ' freshly loaded URLs without a user click. It must run after Carrega_Configuracoes for
        ' that reason.
        If X_Link_Alernativo.Checked Then X_Link_Alernativo_CheckedChanged(X_Link_Alernativo, EventArgs.Empty)
        Call Configuracao_Proxy()
        Call Carrega_Combo()
        Call Alinha_Grid()

        tab_Principal.Appearance = TabAppearance.FlatButtons
        ' Fixed sizing with a 1-pixel item height and flat buttons hides the tab headers, leaving
        ' Configura_Tab as the only way to change pages.
        tab_Principal.ItemSize = New System.Drawing.Size(0, 1)
        tab_Principal.SizeMode = TabSizeMode.Fixed

        Call Carregar_Configuracao_Ultima_Atualizacao(0)
        ' Test mode skips user interaction: it runs the personalisation step, then the
        ' system-files step unless a new version was flagged.
        If Variaveis.X_Teste = True Then
            btn_Proximo_Dados_Personalizacao_Click(sender, e)
            If Variaveis.NovaVersao = False Then
                btn_Proximo_Arquivos_Sistema_Click_1(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts a row for the current year only when the lookup returns 0. For example, in year Y
    ''' with no row, it inserts (Y, 100, 0.00); when a row for Y exists, nothing is written.
    ''' </summary>
    Private Sub AtualizarGrupoTributacaoIcms()
        Dim repositorioBase As New Mivorio.Empresarial.Repositorio.RepositorioBase(Conexao.GetConnectionString, Mivorio.Empresarial.DBO.Enumeradoes.TipoBanco.SqlServer)
        Dim query As String = $"SELECT NR_ANO_EMISSAO FROM TBL_GRUPO_TRIBUTACAO_ICMS_UF_DESTINATARIO WHERE NR_ANO_EMISSAO = {DateTime.Now.Year}"
        Dim existeGrupo As Integer = repositorioBase.BuscarPorQuery(Of Integer)(query)
        If existeGrupo = 0 Then
            Dim sqlBuilder As New StringBuilder(130)
            sqlBuilder.AppendLine("INSERT INTO TBL_GRUPO_TRIBUTACAO_ICMS_UF_DESTINATARIO (NR_ANO_EMISSAO, PR_ICMS_DESTINO, PR_ICMS_REMETENTE)")
            sqlBuilder.AppendLine($"VALUES ({DateTime.Now.Year},100,0.00)")
            repositorioBase.Inserir(sqlBuilder.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Finds the elements named "conection_" plus the selected connection in conexao.xml and
    ''' returns the "bd" child text of the first one, or "" when none match. If the first match has
    ''' no "bd" child, the call throws.
    ''' </summary>
    Private Function BuscarNomeBaseConexao() As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Variaveis.Diretorio_nMivorio & "\conexao.xml")
        Dim Elementos_Conexao As XmlNodeList = xmlDoc.GetElementsByTagName("conection_" & cmb_Conexao.SelectedItem)
        For Each Elemento_Conexao As XmlElement In Elementos_Conexao
            Return Elemento_Conexao.Item("bd").InnerText
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Compares the two FileVersion strings as text, and any difference triggers
    ''' BaixarArquivosAtualizacao. If either file is missing, GetVersionInfo throws, and the
    ''' caller's Catch reports the error, which stops the personalisation step.
    ''' </summary>
    Private Sub VerificarVersaoDllAtualizacaoBanco()
        Dim versaoDllAtualizarSistema As String = FileVersionInfo.GetVersionInfo(Variaveis.Diretorio_nMivorio & "\Mivorio.Empresarial.UpdateDB.dll").FileVersion
        Dim versaoLocal As String = FileVersionInfo.GetVersionInfo(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe").FileVersion

        If versaoDllAtualizarSistema <> versaoLocal Then
            BaixarArquivosAtualizacao()
        End If

    End Sub

    ''' <summary>
    ''' The steps run in order, and each guard exits early: file versions, a selected connection, a
    ''' successful connection, the log database, a closed system, then version consistency. Only
    ''' after all of them pass are licences and files handled.
    ''' </summary>
    Private Sub btn_Proximo_Dados_Personalizacao_Click(sender As Object, e As EventArgs) Handles btn_Proximo_Dados_Personalizacao.Click
        Try

            VerificarVersaoDllAtualizacaoBanco()

            If cmb_Conexao.Text = "Nenhum" Then
                MsgBox("SELECIONE A CONEXÃO PARA EFETUAR A ATUALIZAÇÃO.", vbExclamation, My.Application.Info.Title)
                Exit Sub
            End If

            If Not Conexao.Conectar(cmb_Conexao.Text) Then
                Exit Sub
            End If

            'Verifica se a database de log já está atualizada
            Call Database_Log.Verifica_Database_Log()

            If Not Verifica_Sistema_Encerrado() Then
                Exit Sub
            End If

            Call Get_Versao_Database()

            Dim serverAppServico As New BuscarServerAppServico(IoC.Kernel.Get(Of BD.BancoContexto)())
            Dim itAplicacaoTeste As Boolean = Variaveis.Origem_Versoes = OrigemVersaoEnum.TesteHomologacao
            ' When the version does not match, the user may apply the correction. After it runs,
            ' the form is disposed and must be restarted; answering No simply stops the step.
            If (Not serverAppServico.VersaoEstaConsistente(Variaveis.Ds_Versao_Atual_Database, itAplicacaoTeste)) Then
                Dim executarCorrecao = MsgBox("Versão do banco de dados é diferente da versão da última atualização." &
                                              $"{vbNewLine}Favor realizar ajustes." &
                                              $"{vbNewLine}Deseja executar a correção de versão?",
                                              vbQuestion + vbYesNo + vbDefaultButton2, My.Application.Info.Title)
                If executarCorrecao = vbNo Then
                    Exit Sub
                End If
                serverAppServico.CorrigirVersao()
                MsgBox("Versão corrigida, o atualizador será fechado.", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                Dispose()
                Exit Sub
            End If

            Call Carrega_Personalizacao()

            ' Strips "/", ":" and spaces from the server date/time, so a value shaped "dd/mm/yyyy
            ' hh:mm:ss" becomes "ddmmyyyyhhmmss".
            Variaveis.Dt_Atual_Servidor = Busca_DataHora_Servidor(4)
            Variaveis.Dt_Atual_Servidor = Replace(Variaveis.Dt_Atual_Servidor, "/", "")
            Variaveis.Dt_Atual_Servidor = Replace(Variaveis.Dt_Atual_Servidor, ":", "")
            Variaveis.Dt_Atual_Servidor = Replace(Variaveis.Dt_Atual_Servidor, " ", "")
            Variaveis.Dt_Atual_Servidor = Trim(Variaveis.Dt_Atual_Servidor)

            If X_Atualizar_Via_BD = False Then

                ' Any copy from an earlier run is removed before the configuration download runs.
                If IO.File.Exists(Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML") Then
                    System.IO.File.Delete(Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML")
                End If

                If Not System.IO.Directory.Exists(Variaveis.Diretorio_Backup) Then
                    System.IO.Directory.CreateDirectory(Variaveis.Diretorio_Backup)
                End If

                ' A False result from the configuration download, or a contract flagged as
                ' cancelled by it, ends the step before any files are listed.
                If Download_Arquivos_Configuracao() = False Then
                    Exit Sub
                End If

                If Variaveis.X_Contrato_Cancelado = True Then
                    Exit Sub
                End If

                ' On the local network the version combo stays usable only when the local URL
                ' contains "\versoes"; the remote path always enables it.
                If X_Rede_Local.Checked = True Then
                    If Variaveis.Url_Rede_Local.Contains("\versoes") = False Then
                        cmb_Versoes.Enabled = False
                        lab_Versoes.Enabled = False
                    End If
                Else
                    cmb_Versoes.Enabled = True
                    lab_Versoes.Enabled = True
                End If

                Call Configuracao_Atualizacao()

                Call Download_Atualizador()
                Call Configura_Grids()

                ' Production origin applies Bloqueia_Versao_Superior; test origin shows the
                ' warning instead, except in automated test mode.
                If Variaveis.Origem_Versoes = OrigemVersaoEnum.OficialProducao Then
                    Bloqueia_Versao_Superior()
                ElseIf Variaveis.X_Teste = False Then
                    MsgBox("Atenção!" & vbNewLine & vbNewLine & vbNewLine & "O atualizador está configurado para baixar a versão de TESTE." & vbNewLine & "Sendo assim, em HIPÓTESE alguma deve ser utilizada em PRODUÇÃO!", vbInformation, My.Application.Info.Title)
                End If

                Call Configura_Tab(tab_Opcoes)
                Call Carregar_Configuracao_Ultima_Atualizacao(1)

                ' The current main executable version is recorded before any files are replaced.
                If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe") Then
                    Variaveis.Ds_Versao_Anterior_Principal_EXE = FileVersionInfo.GetVersionInfo(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe").FileVersion
                End If

                If Variaveis.X_Teste = True And Variaveis.NovaVersao = False Then
                    btn_Proximo_Opcoes_Click(sender, e)
                End If

            End If

        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)

        End Try
    End Sub

    ''' <summary>
    ''' Uses the CnBanco_Arquivos_BD connection and the version read by Get_Versao_Database. It
    ''' first checks the updater's own row for that version; a different updater version downloads
    ''' the updater and quits the application. Otherwise it lists the files flagged X_ATUALIZAR = 1
    ''' and downloads them one by one.
    ''' </summary>
    Private Sub Configura_Grids_BD()
        Try
            dgv_Arquivos.AutoGenerateColumns = False
            dgv_Banco_Dados.AutoGenerateColumns = False

            Me.clb_Opcoes.Items.Clear()
            Variaveis.Lista_Download.Clear()
            Variaveis.Lista_Grid_Banco_Dados.Clear()

            pnl_Somente_Database.Tag = "Terminal"

            st_Status.Text = "Aguarde... Pesquisando Arquivos BD."
            Application.DoEvents()

            Dim Rst_Cont As New ADODB.Recordset
            Dim CMD As String = ""
            With Rst_Cont
                .ActiveConnection = Variaveis.CnBanco_Arquivos_BD ' CONEXÃO DO EXECUTAVEL
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' ADO raises an error when Open is called on a recordset that is already open.
                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

                ' Doubling each apostrophe keeps a version string containing one inside the SQL
                ' literal.
                CMD = "SELECT * FROM DBO.TBL_ARQUIVOS WHERE (DS_NOME_ARQUIVO_FULL = 'nAtualizador.exe') AND (DS_VERSAO = '" & Replace(Variaveis.Ds_Versao_Atual_Database, "'", "''") & "')"
                .Open(CMD, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
                CMD = String.Empty

                If .RecordCount > 0 Then

                    If .Fields("DS_VERSAO_ATUALIZADOR").Value <> Variaveis.Ds_Versao_Atualizador_Local Then
                        Call Download_Arquivos_BD(True, "")

                        MsgBox("UMA NOVA VERSÃO DO ATUALIZADOR DE VERSÕES FOI BAIXADA!" & vbNewLine &
                                  "EXECUTE NOVAMENTE O ATUALIZADOR PARA ATUALIZAR O SISTEMA." & vbNewLine & vbNewLine &
                                  "O ATUALIZADOR SERÁ FECHADO.", vbInformation, My.Application.Info.Title)
                        ' Application.Exit closes the forms but returns to this code, so Exit Sub
                        ' is what stops the file list from being processed.
                        Application.Exit()

                        Exit Sub
                    End If

                    If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

                    CMD = "SELECT * FROM DBO.TBL_ARQUIVOS WHERE (DS_VERSAO = '" & Replace(Variaveis.Ds_Versao_Atual_Database, "'", "''") & "') AND (X_ATUALIZAR = 1)"
                    .Open(CMD, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
                    CMD = String.Empty

                    If .RecordCount > 0 Then
                        Do While .EOF = False
                            ' Lista_Download keeps the raw rows. Lista_Grid_Arquivos is rebuilt
                            ' from them with progress 0 and the final flag True, and that rebuilt
                            ' list is what the grid and the download loop use.
                            Variaveis.Lista_Download.Add(New Arquivos_Atualizacao(.Fields("DS_NOME_ARQUIVO").Value.ToString, .Fields("DS_NOME_ARQUIVO_FULL").Value.ToString, CType(.Fields("NR_TIPO_BACKUP").Value, Tipos.TBackup), .Fields("DS_PASTA_BACKUP").Value.ToString))
                            .MoveNext()
                        Loop

                        Variaveis.Lista_Grid_Arquivos.Clear()
                        For i As Integer = 0 To Variaveis.Lista_Download.Count - 1
                            Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao(Variaveis.Lista_Download.Item(i).Descricao, Variaveis.Lista_Download.Item(i).Arquivo, 0, Variaveis.Lista_Download.Item(i).Backup, Variaveis.Lista_Download.Item(i).Pasta_Backup, True))
                        Next

                        ' Reset before the tab switch so any code reading the counter sees the
                        ' first file.
                        Variaveis.Nr_Atualizacao_Atual = 0

                        dgv_Arquivos.DataSource = Variaveis.Lista_Grid_Arquivos

                        .Close()

                        Bloqueia_Versao_Superior()
                        Call Configura_Tab(tab_Arquivos_Sistema)

                        ' The shared counter Variaveis.Nr_Atualizacao_Atual drives the loop. With
                        ' 3 files Nr_Ultimo_Indice is 2, so indices 0, 1 and 2 are downloaded.
                        Dim Nr_Ultimo_Indice As Long = Variaveis.Lista_Grid_Arquivos.Count - 1
                        Variaveis.Nr_Atualizacao_Atual = 0
                        Do While Variaveis.Nr_Atualizacao_Atual <= Nr_Ultimo_Indice
                            Call Download_Arquivos_BD(False, Variaveis.Lista_Grid_Arquivos.Item(Variaveis.Nr_Atualizacao_Atual).Arquivo)
                            Variaveis.Nr_Atualizacao_Atual = Variaveis.Nr_Atualizacao_Atual + 1
                        Loop

                        Variaveis.Atualizou_Arquivos = True
                        Call Configura_Tab(tab_Concluido)
                        btn_Avancar_Arquivos.Enabled = True
                    End If
                Else
                    ' No updater row exists for the current database version, so nothing is listed
                    ' or downloaded.
                    MsgBox("VERSÃO NÃO DISPONÍVEL NO BANCO DE DADOS!" & vbNewLine & "Versão Solicitada: " & Variaveis.Ds_Versao_Atual_Database, vbExclamation, My.Application.Info.Title)
                End If
                ' Closes the recordset on the paths that did not already close it, such as an
                ' empty file list or the missing-version case.
                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            End With
            Rst_Cont = Nothing

        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)

        End Try
    End Sub

End Class
