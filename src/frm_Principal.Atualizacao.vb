Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports System.Net
Imports System.Text
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32
Imports nAtualizador.frm_Principal
Imports Mivorio.Empresarial
Imports Mivorio.Empresarial.DBO
Imports Mivorio.Empresarial.DBO.Enumeradoes
Imports Mivorio.Empresarial.Negocios
Imports Mivorio.Empresarial.Negocios.Configuracoes
Imports Mivorio.Empresarial.Repositorio
Imports Mivorio.Empresarial.UpdateDB.Services
Imports System.Threading

Partial Public Class frm_Principal
    Inherits System.Windows.Forms.Form

#Region "Declarações"
    ''' <summary>
    ''' Holds a version as two integers that are compared in order: VersaoInicio first, then
    ''' VersaoFim only when the VersaoInicio values are equal.
    ''' </summary>
    Private Structure Versao
        Public VersaoInicio As Integer
        Public VersaoFim As Integer
    End Structure
#End Region

#Region "Rotinas de Diretório"

    ''' <summary>
    ''' Builds the NFCom folder tree under Diretorio_nMivorio and skips any folder that already
    ''' exists, so repeated runs are harmless. Directory.CreateDirectory also creates missing
    ''' parents, so the order of the checks does not matter (for example, Download\Lotes would
    ''' create Download as well).
    ''' </summary>
    Private Sub CriarPastasNFCom()
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Assinadas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Assinadas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Canceladas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Canceladas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Distribuicao")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Distribuicao"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Destinadas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Destinadas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Download")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Download"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Download\Lotes")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Download\Lotes"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Download\Recepcao")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Download\Recepcao"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Download\Solicitacao")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Download\Solicitacao"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Enviadas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Enviadas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Geradas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Geradas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Inutilizadas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Inutilizadas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Lotes")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Lotes"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Inutilizadas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Inutilizadas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Schemas")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Schemas"))
        End If
        If Not Directory.Exists(String.Concat(Diretorio_nMivorio, "\NFCom\Validacao")) Then
            Directory.CreateDirectory(String.Concat(Diretorio_nMivorio, "\NFCom\Validacao"))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns True only when the client version is strictly older than the updater version. For
    ''' example, client {12, 1913} against updater {12, 2001} gives True, while client {13, 0}
    ''' against updater {12, 9999} gives False because VersaoInicio decides first.
    ''' </summary>
    Private Function X_Versao_Banco_Cliente_Desatualizada(ByVal versaoCliente As Versao, ByVal versaoAtualizador As Versao) As Boolean

        ' Equals on a structure compares field by field, so identical versions end the check here
        ' with False.
        If versaoCliente.Equals(versaoAtualizador) Then
            Return False
        End If

        If versaoCliente.VersaoInicio > versaoAtualizador.VersaoInicio Then
            Return False
        ElseIf versaoCliente.VersaoInicio < versaoAtualizador.VersaoInicio Then
            Return True
        End If

        If versaoCliente.VersaoFim < versaoAtualizador.VersaoFim Then
            Return True
        End If

        Return False
    End Function

    Private Function Obter_Versao(versao As String) As Versao

        Dim restante As String
        Dim pontosProcessados As Integer
        Dim versaoAtual As New Versao

        restante = ""
        pontosProcessados = 1

        ' The loop below works on whatever RetornarVersaoCorrigida returns and splits only on "."
        ' characters in that result.
        versao = Mivorio.Empresarial.UpdateDB.Services.Update.RetornarVersaoCorrigida(versao.Replace(".", "_"))

        For i = 0 To versao.Length - 1

            If versao(i) = "." Then

                If pontosProcessados = 2 Then

                    versaoAtual.VersaoInicio = CInt(restante)
                    restante = String.Empty

                End If

                pontosProcessados = pontosProcessados + 1

            Else

                restante &= versao(i)

            End If

        Next

        versaoAtual.VersaoFim = CInt(restante)

        Return versaoAtual

    End Function

    Private Function Pegar_Sufixo_Banco_Limpo() As String

        Dim versao As String = "1215"

        ' Throws if no item is selected, or if fewer than four characters remain after the dots
        ' are removed.
        Dim versaoAt As String = cmb_Versoes.SelectedItem.ToString().Replace(".", "").Substring(0, 4)

        Dim sufixo As String = String.Empty

        If versao < versaoAt Then

            sufixo = "_121913"

        End If

        Return sufixo

    End Function

#Region "Rotinas de Arquivo"

#Region "Chama aplicativos fora da Rotina"

#Region "Fechar Aplicações Abertas"

    ''' <summary>
    ''' Kills every process with the given name, which must be passed without the ".exe" extension.
    ''' It pauses two seconds after each kill before moving on.
    ''' </summary>
    Private Sub Fecha_Aplicacao_Ativas(Ds_Aplicacao As String)

        Try

            If Process.GetProcessesByName(Ds_Aplicacao).Length > 0 Then

                For Each Aplicacao As Process In Process.GetProcessesByName(Ds_Aplicacao)

                    Try

                        Aplicacao.Kill()

                        Thread.Sleep(2000)

                    Catch ex As Exception
                        ' A failure to kill one process is shown to the user, and the loop
                        ' continues with the next process. Failures outside the loop are ignored
                        ' silently.
                        MsgBox(ex.Message)
                    End Try

                Next Aplicacao

            End If

            Exit Sub

        Catch ex As Exception

        End Try

    End Sub

#End Region

#End Region

#Region "Backups"

#End Region

#End Region

#Region "Verificações de Arquivos para Download"

#Region "Verifica Arquivo Download"

#End Region

#End Region

#Region "Rotina Download de Arquivo"

    ''' <summary>
    ''' Asks the application server to close, then blocks on a modal progress form until the server
    ''' reports that the app is gone. It does nothing on machines that are not the server. Any
    ''' exception is swallowed so the update can go on.
    ''' </summary>
    Private Sub FecharServeApp()
        Try

            If (Not VerificarMaquinaServidor()) Then

                Exit Sub

            End If

            Dim controleServerApp As ControleServerAppAtualizacaoServico = _
                New ControleServerAppAtualizacaoServico(New Mivorio.Empresarial.Repositorio.RepositorioBase(GetConnectionString(),
                                                       Enumeradoes.TipoBanco.SqlServer))

            controleServerApp.SolicitarFechamentoApp()

            ' AQUI ESPERA FECHAR O APP
            Dim processamento As frmProcessamento = New frmProcessamento(New Task(
                Sub()
                    ' Runs inside the Task handed to frmProcessamento, so the polling happens
                    ' while that dialog is shown modally.
                    EsperarFechamentoServerApp(controleServerApp)
                End Sub))

            processamento.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Polls every 2.5 seconds, with no upper bound, until VerificarExistenciaApp returns False.
    ''' </summary>
    Private Sub EsperarFechamentoServerApp(controleServerApp As ControleServerAppAtualizacaoServico)

        While controleServerApp.VerificarExistenciaApp()

            Threading.Thread.Sleep(2500)

        End While

    End Sub
    ''' <summary>
    ''' Starts nServerApp.exe from Diretorio_nMivorio only when no copy is running, this machine's
    ''' name matches Busca_Nome_Servidor(), and the executable exists on disk.
    ''' </summary>
    Private Sub Abrir_Servidor_Aplicacao()

        Try

            Dim serverApp As String = "nServerApp.exe"

            ' GetProcessesByName matches names without an extension, so the lookup is repeated
            ' with "nServerApp" when the ".exe" form finds nothing.
            Dim processosNServerApp As Process() = Process.GetProcessesByName(serverApp)

            If processosNServerApp.Length <= 0 Then

                serverApp = "nServerApp"

                processosNServerApp = Process.GetProcessesByName(serverApp)

            End If

            Dim existeAplicacao As Boolean = True

            If processosNServerApp.Length > 0 Then

                ' Looks the processes up a second time, so a server that exited since the first
                ' lookup counts as not running.
                If Process.GetProcessesByName(serverApp).Count() <= 0 Then

                    existeAplicacao = False

                End If

            Else

                existeAplicacao = False

            End If

            If (existeAplicacao = False) AndAlso (My.Computer.Name = Busca_Nome_Servidor()) Then

                If File.Exists(Diretorio_nMivorio & "\" & "nServerApp.exe") Then

                    st_Status.Text = "Aguarde... Ativando Servidor de Aplicação."

                    ' Lets the form repaint so the status text is visible before the process
                    ' starts.
                    Application.DoEvents()

                    Process.Start(Diretorio_nMivorio & "\" & "nServerApp.exe")

                End If

            End If

            Exit Sub

        Catch ex As Exception

            ' Errors are passed to Trata_Erros with the method name appended, which is the same
            ' pattern used throughout this class.
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & MethodBase.GetCurrentMethod().Name, True)
            Exit Sub

        End Try

    End Sub

#Region "Verifica Download Arquivos"

    Private Sub Verifica_Arquivo_Download()

        Try
            Url_Baixar = Url_Remota

            Select Case Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo

                Case "InstaladorQE.zip"

                    If X_Rede_Local.Checked = True Then

                        Url_Baixar = Replace(Url_Baixar, "\" & cmb_Versoes.Text, "")

                    Else

                        Url_Baixar = Replace(Url_Baixar, "/" & cmb_Versoes.Text, "")

                    End If

                Case "nServerApp.exe"

                    ' Closes the running server before its executable is downloaded, because a
                    ' running copy would keep the file open.
                    Fecha_Aplicacao_Ativas("nServerApp")

                Case "CRRuntime.zip"

                    If X_Rede_Local.Checked = True Then

                        Url_Baixar = Replace(Url_Baixar, "versoes\" & cmb_Versoes.Text, "")

                    Else

                        Url_Baixar = Replace(Url_Baixar, "versoes/" & cmb_Versoes.Text & "/", "")

                    End If

            End Select

        Catch ex As Exception

            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & MethodBase.GetCurrentMethod().Name, True)
            Exit Sub

        End Try

    End Sub

#End Region

#Region "Download de Arquivos ASSINCRONO"

    ''' <summary>
    ''' Starts downloading one grid item into Ds_Pasta_Baixar, which is the full target file path,
    ''' and returns at once. The chain continues in WC_DownloadFileCompleted.
    ''' </summary>
    Private Sub Download_Assincrono(ByVal Ds_URL_Arquivo As String, _
                                    ByVal Ds_Pasta_Baixar As String, _
                                    ByVal Ds_Arquivo As String)

        Try

            Cursor.Current = Cursors.WaitCursor

            ' Deletes any old copy first, so a stale file is not left behind if the new download
            ' fails.
            If File.Exists(Ds_Pasta_Baixar) = True Then

                File.Delete(Ds_Pasta_Baixar)

            End If

            ' A new WebClient is assigned to the WithEvents field, so the Handles clauses below
            ' stay attached to the current download.
            WC = New WebClient

            If X_Rede_Local.Checked = True Then
                ' In local-network mode the address becomes a backslash path, which Uri treats as
                ' a file or UNC location.
                Ds_URL_Arquivo = Replace(Ds_URL_Arquivo, "/", "\")
            End If

            dgv_Arquivos.Rows(Nr_Atualizacao_Atual).Selected = False

            dgv_Arquivos.Rows(Nr_Atualizacao_Atual).DefaultCellStyle.BackColor = Cor_Download

            st_Status.Text = "Aguarde... Baixando " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."

            ' Lets the row colour and status text repaint before the asynchronous call starts.
            Application.DoEvents()

            WC.DownloadFileAsync(New Uri(Ds_URL_Arquivo), Ds_Pasta_Baixar)

        Catch Ex As Exception

            Trata_Erros(Ex.Message & vbCrLf & "Natureza do Evento: " & MethodBase.GetCurrentMethod().Name, True)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Shows the percentage in the current row. It also clears Status_Download so that only an
    ''' error-free completion sets it back to True.
    ''' </summary>
    Private Sub WC_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles WC.DownloadProgressChanged

        dgv_Arquivos.Rows(Nr_Atualizacao_Atual).Cells("Percentual").Value = e.ProgressPercentage

        Status_Download = False

    End Sub

#End Region

#Region "Contunuar Após Download"

    ''' <summary>
    ''' Drives the download chain. It marks the finished row, runs the backup kind configured for
    ''' that item, then either starts the next item or finishes the file phase. This relies on row i
    ''' of dgv_Arquivos matching item i of Lista_Grid_Arquivos.
    ''' </summary>
    Private Sub WC_DownloadFileCompleted(ByVal SENDER As Object, ByVal E As System.ComponentModel.AsyncCompletedEventArgs) Handles WC.DownloadFileCompleted

        Try

            Cursor.Current = Cursors.Default

            dgv_Arquivos.Rows(Nr_Atualizacao_Atual).DefaultCellStyle.BackColor = Cor_Concluido

            If Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Backup = Tipos.TBackup.Arquivo Then

                Backup_Arquivos()

            End If

            If Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Backup = Tipos.TBackup.Diretorio Then

                Backup_Diretorio()

            End If

            If Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Backup = Tipos.TBackup.Pasta Then

                Backup_Pasta()

            End If

            ' A failed download leaves Status_Download False, but the chain still moves on to the
            ' next item.
            If E.Error Is Nothing Then
                Status_Download = True
            End If

            WC = New WebClient

            Nr_Atualizacao_Atual = Nr_Atualizacao_Atual + 1

            ' For example, with three rows, finishing index 2 raises the counter to 3, which is
            ' past RowCount - 1 (2), so the else branch ends the file phase.
            If Nr_Atualizacao_Atual <= dgv_Arquivos.RowCount - 1 Then

                Verifica_Arquivo_Download()

                Download_Assincrono(Url_Baixar & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo, Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo, Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo)

            Else

                Atualizou_Arquivos = True

                btn_Avancar_Arquivos.Enabled = True

                ' The database path also reaches Atualizacao_Concluida, through
                ' ExecutarAtualizacao, so conclusion runs once on either branch.
                If X_Atualizar_Database And X_Base_Cliente_Atualizar Then

                    Atualizar_Banco_Dados()

                Else

                    Atualizacao_Concluida()

                End If

            End If

            Exit Sub

        Catch Ex As Exception

            Trata_Erros(Ex.Message & vbCrLf & "Natureza do Evento: " & MethodBase.GetCurrentMethod().Name, True)
            Exit Sub

        End Try

    End Sub

#End Region

#End Region

#Region "Rotina Atualizar banco de dados"
    ''' <summary>
    ''' Runs the database update and, if Atualizou_Banco_Dados ends up False, marks the row as
    ''' failed, warns the user and closes the form. ExecutarAtualizacao catches its own exceptions,
    ''' so on an exception the flag keeps the value it had before.
    ''' </summary>
    Private Sub Atualizar_Banco_Dados(Optional reatualizar As Boolean = False)

        Try

            ExecutarAtualizacao(reatualizar)

            If Atualizou_Banco_Dados = False Then

                dgv_Banco_Dados.Rows(0).DefaultCellStyle.BackColor = Cor_Falha

                MsgBox("Ocorreram falhas ao atualizar o banco de dados, por favor contate o suporte!", MsgBoxStyle.Critical, "Atenção")

                Close()

            End If

        Catch Ex As Exception

            Trata_Erros(Ex.Message & vbCrLf & "Natureza do Evento: " & MethodBase.GetCurrentMethod().Name, True)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Backs up the database, runs the version scripts, and then runs the post-update steps. A
    ''' script result of exactly "error" stops everything after the scripts. Any other non-empty
    ''' result is kept as the error log path, and the update continues.
    ''' </summary>
    Private Sub ExecutarAtualizacao(Optional reatualizar As Boolean = False)

        Try

            Configura_Tab(tab_Banco_Dados)

            Backup_Database()

            ' Databases at version 1 through 1215 first get the default data and the encrypted
            ' views loaded. A version of 0 skips this branch.
            If versaoAtualDatabase > 0 AndAlso versaoAtualDatabase < 1216 Then

                MessageBox.Show("A Base de dados será atualizada para a versão 1.2.19.13 para conversão Do método de atualização, após a atualização execute novamente o atualizador!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Carregar_Tabelas_Dados_Dados_Padrao()

                Load_Views_Criptografadas.Pegar_Views_Criptografadas()

            End If

            Dim caminho As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Npgsql.dll")

            If File.Exists(caminho) Then

                ' Loads Npgsql from the application folder, when present, before the scripts run.
                Assembly.LoadFrom(caminho)

            End If

            Dim errors As String = Atualiza_Scripts(True, cmb_Versoes.Text, reatualizar)

            If Not errors = "" Then

                If errors = "error" Then

                    Atualizou_Banco_Dados = False

                    Exit Sub

                End If


                erroAtualizarScripts = True

                caminhoLogErros = errors

            End If

            AtualizarGrupoTributacaoIcms()

            DesativaChangeTracking()

            ' Atualizou_Banco_Dados is set True only after the script log is written, and it stays
            ' unset if anything above throws.
            Atualiza_Scripts_Log()

            Atualizou_Banco_Dados = True

            Atualizacao_Concluida()

            ' The CEST and fiscal operation code updates run after the conclusion screen has
            ' already been configured.
            AtualizarCodigosCEST()

            AtualizarCodigoOperacaoFiscal()

            btn_Avancar_Banco_Dados.Enabled = True

        Catch Ex As Exception

            Trata_Erros(Ex.Message & vbCrLf & "Natureza Do Evento: " & MethodBase.GetCurrentMethod().Name, True)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Disables change tracking on all user tables, but only when no branch company matches the
    ''' state filter in the count query. Table names are escaped by doubling "]", so "a]b" becomes
    ''' "[a]]b]". Every failure is ignored so the update continues.
    ''' </summary>
    Private Sub DesativaChangeTracking()

        Try

            Dim repositorio As Mivorio.Empresarial.Repositorio.RepositorioBase = New Mivorio.Empresarial.Repositorio.RepositorioBase(GetConnectionString(), TipoBanco.SqlServer)
            Dim builderComum As StringBuilder = New StringBuilder()

            builderComum.AppendLine("SELECT COUNT(TEF.CD_FILIAL) FROM TBL_EMPRESAS_FILIAIS TEF ")
            builderComum.AppendLine("JOIN TBL_ENTIDADES TE ON TEF.CD_ENTIDADE = TE.CD_ENTIDADE ")
            builderComum.AppendLine("JOIN TBL_ENDERECO_CIDADES TEC ON TE.CD_CIDADE = TEC.CD_CIDADE ")
            builderComum.AppendLine("JOIN TBL_ENDERECO_ESTADOS TEE ON TEE.CD_ESTADO = TEC.CD_ESTADO ")
            builderComum.AppendLine("WHERE TEE.CD_ESTADO = 24 AND TEE.X_PAF_ECF = 1")

            Dim quantidadeEmpresas As Integer = repositorio.BuscarPorQuery(Of Integer)(builderComum.ToString())

            If quantidadeEmpresas = 0 Then

                Dim builder As StringBuilder = New StringBuilder

                builder.AppendLine("SELECT t.name")
                builder.AppendLine("FROM sys.tables t")
                builder.AppendLine("JOIN sys.change_tracking_tables ctt ON t.object_id = ctt.object_id")
                builder.AppendLine("WHERE t.is_ms_shipped = 0")

                Dim tabelas As List(Of String) = repositorio.BuscarTodosPorQuery(Of String)(builder.ToString())

                For Each tabela In tabelas

                    Dim comando As String = String.Format("ALTER TABLE [{0}] DISABLE CHANGE_TRACKING", tabela.Replace("]", "]]"))

                    repositorio.ExecutarComando(comando)

                Next

            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Rotinas de Conclusão"

    ''' <summary>
    ''' Finishes the run. It shares folders, removes ZIP files, stores the version, shows the
    ''' completion tab, and gathers download errors into Ds_Erros before the log files are written.
    ''' Then it queues the DLL swap and restarts the server, or in test mode triggers the finish
    ''' button.
    ''' </summary>
    Private Sub Atualizacao_Concluida()

        Try

            ' The buttons stay disabled while folders are shared and ZIP files are deleted, and
            ' are enabled again afterwards.
            btn_Avancar_Arquivos.Enabled = False

            btn_Avancar_Banco_Dados.Enabled = False

            Compartilhar_Pastas()

            Compartilhar_Pastas_Alternativo()

            Excluir_Arquivos_ZIP()

            btn_Avancar_Arquivos.Enabled = True

            btn_Avancar_Banco_Dados.Enabled = True

            If Trim(cmb_Versoes.Text) <> "" And X_Atualizar_Database = True Then

                Atualiza_Versao(cmb_Versoes.Text)

            End If

            Get_Versao_Database()

            ' Throws when no version is selected; the Catch below sends the error to Trata_Erros.
            lab_Versao_Atual_Sistema.Text = "VERSÃO ATUAL DO SISTEMA: " & cmb_Versoes.SelectedItem.ToString()

            Configura_Tab(tab_Concluido)

            Configura_Atalhos_Sistema()

            Dim erros_Download As String = ""

            For i As Integer = 0 To dgv_Arquivos.RowCount - 1

                ' Any non-empty tooltip on a Descricao cell counts as a missing file. The header
                ' is added once, and the repeated phrase is removed from each entry.
                If dgv_Arquivos.Rows(i).Cells("Descricao").ToolTipText <> "" Then

                    If Trim(erros_Download) = "" Then

                        erros_Download = "ARQUIVO NÃO LOCALIZADO!" & vbCrLf & vbCrLf

                    End If

                    erros_Download = erros_Download & Replace(dgv_Arquivos.Rows(i).Cells("Descricao").ToolTipText, "ARQUIVO NÃO LOCALIZADO!", "") & vbCrLf

                End If

            Next i

            If Trim(erros_Download) <> "" Then

                ' The errors are appended before Arquivo_Log_Database runs, so the log files
                ' include them.
                Ds_Erros = Ds_Erros & vbCrLf & erros_Download

            End If

            Arquivo_Log_Database(False, False)

            Arquivo_Log_Database(True, False)

            If Trim(erros_Download) <> "" Then

                MsgBox(erros_Download, MsgBoxStyle.Critical, My.Application.Info.Title)

            End If

            SubstituirDllsPendentes()

            ExcluirDllsResiduais()

            If X_Teste = False Then

                Abrir_Servidor_Aplicacao()

            Else

                btn_Finalizar_Click(New Object, New EventArgs)

            End If

            st_Status.Text = "Atualização Concluída."

            Exit Sub

        Catch Ex As Exception

            Trata_Erros(Ex.Message & vbCrLf & "Natureza do Evento: " & MethodBase.GetCurrentMethod().Name, True)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Finds "*_Novo.dll" files in the top folder only and writes a self-deleting batch file that
    ''' swaps them in after nAtualizador.exe exits. For example, "X_Novo.dll" replaces "X.dll", and
    ''' the old file is kept as "X.dll.bak" until the swap succeeds. Every error is swallowed.
    ''' </summary>
    Private Sub SubstituirDllsPendentes()
        Try
            Dim dllsPendentes As String() = Directory.GetFiles(Diretorio_nMivorio, "*_Novo.dll")
            If dllsPendentes.Length = 0 Then Return

            Dim batPath As String = Diretorio_nMivorio & "\swap_dlls.bat"

            ' Kills any earlier swap script still running, found through WMI by its command line,
            ' so two scripts do not rename the same files.
            If File.Exists(batPath) Then
                Try
                    Dim processosBat = GetObject("winmgmts:\\.\root\cimv2").ExecQuery("SELECT ProcessId FROM Win32_Process WHERE CommandLine LIKE '%swap_dlls.bat%'")

                    For Each proc In processosBat
                        Try
                            Process.GetProcessById(proc.ProcessId).Kill()
                        Catch

                        End Try
                    Next
                Catch

                End Try
            End If

            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("@echo off")
            ' The wait loop checks up to 60 times at 2-second intervals, roughly two minutes, and
            ' then swaps anyway.
            sb.AppendLine("set /a tentativas=0")
            sb.AppendLine(":loop")
            sb.AppendLine("tasklist /fi ""imagename eq nAtualizador.exe"" | find /i ""nAtualizador"" >nul")
            sb.AppendLine("if %errorlevel% neq 0 goto swap")
            sb.AppendLine("set /a tentativas+=1")
            sb.AppendLine("if %tentativas% geq 60 goto swap")
            sb.AppendLine("timeout /t 2 /nobreak >nul")
            sb.AppendLine("goto loop")
            sb.AppendLine(":swap")

            For Each dllNova In dllsPendentes
                Dim dllOriginal As String = dllNova.Replace("_Novo.dll", ".dll")
                Dim nomeOriginal As String = Path.GetFileName(dllOriginal)
                Dim nomeAntigo As String = Path.GetFileName(dllOriginal) & ".bak"

                sb.AppendLine("if exist """ & dllOriginal & """ ren """ & dllOriginal & """ """ & nomeAntigo & """")
                sb.AppendLine("ren """ & dllNova & """ """ & nomeOriginal & """")

                ' Se o renomear acima falhar (porque o antigo não está travado), tenta sem renomear o antigo
                sb.AppendLine("if errorlevel 1 (")
                sb.AppendLine("    if exist """ & Path.Combine(Path.GetDirectoryName(dllOriginal), nomeAntigo) & """ ren """ & Path.Combine(Path.GetDirectoryName(dllOriginal), nomeAntigo) & """ """ & nomeOriginal & """")
                sb.AppendLine(") else (")
                ' On success the backup copy is deleted.
                sb.AppendLine("    if exist """ & Path.Combine(Path.GetDirectoryName(dllOriginal), nomeAntigo) & """ del """ & Path.Combine(Path.GetDirectoryName(dllOriginal), nomeAntigo) & """")
                sb.AppendLine(")")
            Next
            ' The script deletes itself when it finishes.
            sb.AppendLine("del ""%~f0""")

            File.WriteAllText(batPath, sb.ToString(), System.Text.Encoding.Default)

            ' Started hidden. The script then waits for this process to exit before touching the
            ' DLLs.
            Process.Start(New ProcessStartInfo(batPath) With {.WindowStyle = ProcessWindowStyle.Hidden, .CreateNoWindow = True})
        Catch

        End Try
    End Sub

#End Region

#Region "Voltar Tela"

#End Region

#Region "Botões principais"
    Private Sub btn_Voltar_Dados_Personalizacao_Click(sender As Object, e As EventArgs) Handles btn_Voltar_Dados_Personalizacao.Click
        Configura_Tab(tab_Bem_Vindo)

    End Sub
#End Region

#Region "Configuração"

    Private Sub btn_Configurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Configurar.Click

        frm_Configuracao.ShowDialog()

    End Sub

#End Region

#Region "Informação de Licença"

    Private Sub lb_Licencas_Click(sender As Object, e As EventArgs) Handles lb_Licencas.Click

        ' The selected entry is reduced by GetNumberFromStringUsingSB and passed through
        ' crypto.clsCrypto before Get_Licenca receives it. With nothing selected, SelectedItem is
        ' Nothing and ToString throws, and this handler does not catch it.
        Get_Licenca(crypto.clsCrypto(GetNumberFromStringUsingSB(lb_Licencas.SelectedItem.ToString()), True))

    End Sub

#End Region

#Region "Checked Rede Local"

    ''' <summary>
    ''' The network-path panel is shown only in local-network mode. The same checkbox also switches
    ''' the slash handling used in the download methods.
    ''' </summary>
    Private Sub X_Rede_Local_CheckedChanged(sender As Object, e As EventArgs) Handles X_Rede_Local.CheckedChanged

        If X_Rede_Local.Checked = True Then

            pnl_Caminho_Rede.Visible = True

        Else

            pnl_Caminho_Rede.Visible = False

        End If

    End Sub

#End Region

End Class
