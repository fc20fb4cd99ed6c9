Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.ApplicationServices
Imports nAtualizador.Procedures

Partial Public Class frm_Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Whether the box is being checked or unchecked, every option in clb_Opcoes is unchecked, and
    ''' so are the local-network and alternative-link boxes; the list is then disabled only while
    ''' the box is checked. The two boxes are cleared inside the loop, so with an empty option list
    ''' they keep their state.
    ''' </summary>
    Private Sub cbReatualizarBaseDados_CheckedChanged(sender As Object, e As EventArgs) Handles cbReatualizarBaseDados.CheckedChanged
        Try
            For iIndex = 0 To clb_Opcoes.Items.Count - 1
                clb_Opcoes.SetItemChecked(iIndex, False)
                X_Rede_Local.Checked = False
                X_Link_Alernativo.Checked = False
            Next

            clb_Opcoes.Enabled = Not cbReatualizarBaseDados.Checked
        Catch ex As Exception
            ' Every handler in this file sends its errors to Trata_Erros this way, with the
            ' running method's name added under "Natureza do Evento" so the message shows where it
            ' came from.
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    ''' <summary>
    ''' Checking the box replaces Url_Remota with a fixed alternative address, and the previous
    ''' value is not kept. Unchecking calls Carrega_Configuracoes instead. Clearing this box from
    ''' cbReatualizarBaseDados_CheckedChanged also lands here, because CheckedChanged fires only
    ''' when the value actually changes.
    ''' </summary>
    Private Sub X_Link_Alernativo_CheckedChanged(sender As Object, e As EventArgs) Handles X_Link_Alernativo.CheckedChanged
        If X_Link_Alernativo.Checked Then
            Url_Remota = "http://updates.example/download/windows/ProdutoEmp/"
        Else
            Carrega_Configuracoes()
        End If
    End Sub

    ''' <summary>
    ''' The later Configura_Tab call wins, so with both flags set the wizard ends on
    ''' tab_Banco_Dados. Both branches of the X_Atualizar_Database test act the same, so the result
    ''' depends only on Atualizou_Arquivos and Atualizou_Banco_Dados.
    ''' </summary>
    Private Sub btn_Avancar_Arquivos_Click(sender As Object, e As EventArgs) Handles btn_Avancar_Arquivos.Click
        If Atualizou_Arquivos = True Then
            Configura_Tab(tab_Concluido)
        End If
        If X_Atualizar_Database = True Then
            If Atualizou_Banco_Dados = True Then
                Call Configura_Tab(tab_Banco_Dados)
            End If
        Else
            If Atualizou_Banco_Dados = True Then
                Call Configura_Tab(tab_Banco_Dados)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The user leaves the database tab only after Atualizou_Banco_Dados is set. Until then a click
    ''' just shows the "in progress" warning.
    ''' </summary>
    Private Sub btn_Avancar_Banco_Dados_Click(sender As Object, e As EventArgs) Handles btn_Avancar_Banco_Dados.Click
        If Atualizou_Banco_Dados = True Then
            Configura_Tab(tab_Concluido)
        Else
            MsgBox("AGUARDE! Atualizando em Andamento...", MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End If
    End Sub

    ''' <summary>
    ''' Going back is allowed only once the file update has finished, so the files tab cannot be
    ''' revisited in the middle of a run.
    ''' </summary>
    Private Sub btn_Voltar_Banco_Dados_Click(sender As Object, e As EventArgs) Handles btn_Voltar_Banco_Dados.Click
        If Atualizou_Arquivos = True Then
            Configura_Tab(tab_Arquivos_Sistema)
        End If
    End Sub

    ''' <summary>
    ''' The three tests run in order and each may switch tabs, so the last true one decides. For
    ''' example, files and database both updated gives tab_Banco_Dados, while X_Atualizar_Via_BD set
    ''' always ends on tab_Arquivos_Sistema.
    ''' </summary>
    Private Sub btn_Voltar_Concluido_Click(sender As Object, e As EventArgs) Handles btn_Voltar_Concluido.Click
        If Atualizou_Arquivos = True Then
            Configura_Tab(tab_Arquivos_Sistema)
        End If
        If Atualizou_Banco_Dados = True Then
            Configura_Tab(tab_Banco_Dados)
        End If
        If X_Atualizar_Via_BD = True Then
            Configura_Tab(tab_Arquivos_Sistema)
        End If
    End Sub

    ''' <summary>
    ''' Both links open a report (X_Abrir True): this one for Ds_Erros, the other for
    ''' Ds_Erros_Database_Log.
    ''' </summary>
    Private Sub lkb_Detalhes_Atualizacao_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lkb_Detalhes_Atualizacao.LinkClicked
        Call Arquivo_Log_Database(False, True)
    End Sub

    Private Sub lkb_Detalhes_Atualizacao_Log_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lkb_Detalhes_Atualizacao_Log.LinkClicked
        Call Arquivo_Log_Database(True, True)
    End Sub

    ''' <summary>
    ''' The chosen error text is written to a file in the application folder and removed again when
    ''' the text is blank. Opcoes_Atualizacao.txt is then rebuilt with a snapshot of the current
    ''' options, and when X_Abrir is set the report is opened.
    ''' </summary>
    Private Sub Arquivo_Log_Database(X_Log As Boolean, X_Abrir As Boolean)
        Dim oArquivo As StreamWriter = Nothing
        Dim X_Nome_Arquivo As String
        X_Nome_Arquivo = "Atualizacao_Database.txt"
        If X_Log Then
            X_Nome_Arquivo = "Atualizacao_Database_Log.txt"
        End If
        Try
            st_Status.Text = "Aguarde... Gerando Arquivo"
            ' DoEvents lets the status label repaint before the file work blocks the UI thread.
            System.Windows.Forms.Application.DoEvents()
            ' Both files from any earlier run are removed first, so a failure later in this method
            ' leaves neither stale copy behind.
            If File.Exists(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo) = True Then
                System.IO.File.Delete(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo)
            End If
            If File.Exists(My.Application.Info.DirectoryPath & "\" & "Opcoes_Atualizacao.txt") = True Then
                System.IO.File.Delete(My.Application.Info.DirectoryPath & "\" & "Opcoes_Atualizacao.txt")
            End If
            oArquivo = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo)
            If X_Log = True Then
                oArquivo.Write(Ds_Erros_Database_Log)
            Else
                oArquivo.Write(Ds_Erros)
            End If
            oArquivo.Close()
            ' The file was just written, but it is deleted when its text is blank. VB's Trim turns
            ' Nothing into "", so an unset Ds_Erros counts as blank. Only the text that matches
            ' X_Log is checked.
            If Trim(Ds_Erros) = "" And Not X_Log Then
                If File.Exists(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo) = True Then
                    System.IO.File.Delete(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo)
                End If
            End If
            If Trim(Ds_Erros_Database_Log) = "" And X_Log Then
                If File.Exists(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo) = True Then
                    System.IO.File.Delete(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo)
                End If
            End If

            ' Concatenating the Booleans writes "True" or "False", so this file records the exact
            ' switches in use when the report was made.
            oArquivo = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & "Opcoes_Atualizacao.txt")
            oArquivo.WriteLine("Rede Local: " & X_Rede_Local.Checked)
            oArquivo.WriteLine("Link Alternativo: " & X_Link_Alernativo.Checked)
            oArquivo.WriteLine("Conexão: " & cmb_Conexao.Text)
            oArquivo.WriteLine("Versão: " & cmb_Versoes.Text)
            oArquivo.WriteLine("URL REMOTA: " & Url_Remota)
            oArquivo.WriteLine("URL REDE: " & Url_Rede_Local)
            oArquivo.WriteLine("Versão Disponivel FTP: " & Ds_Versao_Disponivel_FTP)
            oArquivo.WriteLine("Somente Database: " & cbReatualizarBaseDados.Checked)

            ' Each option is written as its item text, then " -----> ", then its checked state.
            For iIndex = 0 To clb_Opcoes.Items.Count - 1
                oArquivo.WriteLine(clb_Opcoes.Items(iIndex).ToString & " -----> " & clb_Opcoes.GetItemChecked(iIndex))
            Next

            oArquivo.Close()
            ' A blank text shows an information box and leaves before st_Status is set to
            ' "Pronto.", so in that case the label keeps the "Gerando Arquivo" text.
            If X_Abrir Then
                If Not X_Log Then
                    If Trim(Ds_Erros) = "" Then
                        MsgBox("NENHUM ERRO LOCALIZADO NA ATUALIZAÇÃO DE BANCO DE DADOS.", MsgBoxStyle.Information, My.Application.Info.Title)
                        Exit Sub
                    End If
                Else
                    If Trim(Ds_Erros_Database_Log) = "" Then
                        MsgBox("NENHUM ERRO LOCALIZADO NA ATUALIZAÇÃO DE BANCO DE DADOS LOG.", MsgBoxStyle.Information, My.Application.Info.Title)
                        Exit Sub
                    End If
                End If

                If File.Exists(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo) = True Then
                    ' Passing a .txt path to Process.Start has the shell open it with the program
                    ' associated with that extension.
                    Process.Start(My.Application.Info.DirectoryPath & "\" & X_Nome_Arquivo)
                End If
            End If

            st_Status.Text = "Pronto."
        Catch ex As Exception
            ' oArquivo may still be Nothing if the failure came before the first writer was
            ' created. The empty Catch absorbs whatever Close throws, so the original error is
            ' still the one reported.
            Try
                oArquivo.Close()
                oArquivo = Nothing
            Catch
            End Try
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    ''' <summary>
    ''' For example, ("Dapper", "dll") renames "\Dapper.dll" to "\Dapper_OLD.dll" inside
    ''' Diretorio_nMivorio. A missing original is skipped without error.
    ''' </summary>
    Private Sub CriarArquivoOld(nomeArquivo As String, extensao As String)
        If File.Exists(Diretorio_nMivorio + String.Format("\{0}.{1}", nomeArquivo, extensao)) Then
            File.Move(Diretorio_nMivorio + String.Format("\{0}.{1}", nomeArquivo, extensao), Diretorio_nMivorio + String.Format("\{0}_OLD.{1}", nomeArquivo, extensao))
        End If
    End Sub

    ''' <summary>
    ''' The _OLD copy is moved back only when nothing has taken the original name. Either way the
    ''' _OLD copy is then deleted, so a file that was already replaced keeps its new copy.
    ''' </summary>
    Private Sub RestaurarArquivoOld(nomeArquivo As String, extensao As String)
        If File.Exists(Diretorio_nMivorio + String.Format("\{0}_OLD.{1}", nomeArquivo, extensao)) Then
            If Not File.Exists(Diretorio_nMivorio + String.Format("\{0}.{1}", nomeArquivo, extensao)) Then
                File.Move(Diretorio_nMivorio + String.Format("\{0}_OLD.{1}", nomeArquivo, extensao), Diretorio_nMivorio + String.Format("\{0}.{1}", nomeArquivo, extensao))
            End If
            ExcluirArquivoOld(nomeArquivo, extensao)
        End If
    End Sub

    Private Sub ExcluirArquivoOld(nomeArquivo As String, extensao As String)
        If File.Exists(Diretorio_nMivorio + String.Format("\{0}_OLD.{1}", nomeArquivo, extensao)) Then
            File.Delete(Diretorio_nMivorio + String.Format("\{0}_OLD.{1}", nomeArquivo, extensao))
        End If
    End Sub

    ''' <summary>
    ''' Each of these three helpers applies its single-file step to every pair from
    ''' RetornarArquivos, in list order.
    ''' </summary>
    Private Sub ExcluirArquivosOld(adicionarExePrincipal As Boolean)
        RetornarArquivos(adicionarExePrincipal).ForEach(
            Sub(x)
                ExcluirArquivoOld(x.Item1, x.Item2)
            End Sub)
    End Sub

    Private Sub RestaurarArquivosOld(adicionarExePrincipal As Boolean)
        RetornarArquivos(adicionarExePrincipal).ForEach(
            Sub(x)
                RestaurarArquivoOld(x.Item1, x.Item2)
            End Sub)
    End Sub

    Private Sub CriarArquivosOlds(adicionarExePrincipal As Boolean)
        ' File.Move throws when the target exists, so leftover _OLD copies from an earlier run
        ' must be deleted before the renames.
        ExcluirArquivosOld(adicionarExePrincipal)
        RetornarArquivos(adicionarExePrincipal).ForEach(
            Sub(x)
                CriarArquivoOld(x.Item1, x.Item2)
            End Sub)
    End Sub

    ''' <summary>
    ''' Each call builds a fresh list of (name, extension) pairs. Backup, restore and cleanup all
    ''' act on this one list, so an entry added here is covered by all three.
    ''' </summary>
    Private Function RetornarArquivos(adicionarExePrincipal As Boolean) As List(Of Tuple(Of String, String))
        Dim arquivos = {
            New Tuple(Of String, String)("Mivorio.Empresarial.Design", "exe"),
            New Tuple(Of String, String)("Caliburn.Micro", "dll"),
            New Tuple(Of String, String)("Caliburn.Micro.Platform", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial.UpdateDB", "dll"),
            New Tuple(Of String, String)("Caliburn.Micro.Platform.Core", "dll"),
            New Tuple(Of String, String)("Mivorio.Mapper", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial.Design.Tecnologia", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial.Design.ViewModels", "dll"),
            New Tuple(Of String, String)("System.Windows.Interactivity", "dll"),
            New Tuple(Of String, String)("System.Reactive.PlatformServices", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial.Entities", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial.Negocios", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial.Repositorio", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresaria.DBO", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial.BD", "dll"),
            New Tuple(Of String, String)("linq2db", "dll"),
            New Tuple(Of String, String)("Mivorio.Empresarial", "dll"),
            New Tuple(Of String, String)("Dapper", "dll"),
            New Tuple(Of String, String)("DapperExtensions", "dll"),
            New Tuple(Of String, String)("MaterialDesignThemes.Wpf", "dll"),
            New Tuple(Of String, String)("ToastNotifications", "dll"),
            New Tuple(Of String, String)("FirebirdSql.Data.FirebirdClient", "dll"),
            New Tuple(Of String, String)("ToastNotifications.Messages", "dll"),
            New Tuple(Of String, String)("DevExpress.Data.v17.2", "dll"),
            New Tuple(Of String, String)("Microsoft.Web.WebView2.WinForms", "dll"),
            New Tuple(Of String, String)("Microsoft.Web.WebView2.Core", "dll")
        }.ToList()

        ' The updater's own executable joins the list only when asked. The self-update path passes
        ' True, so it is backed up and restored along with the rest.
        If adicionarExePrincipal Then
            arquivos.Add(New Tuple(Of String, String)("nAtualizador", "exe"))
        End If

        Return arquivos

    End Function

    ''' <summary>
    ''' The leftover files are not deleted here. Instead, one del command per file is scheduled in a
    ''' batch script that runs later: either appended to an existing swap_dlls.bat, or in a new
    ''' script that waits for the updater process to end.
    ''' </summary>
    Private Sub ExcluirDllsResiduais()
        Dim dllsResiduais As String() = {
            "Ninject.Extensions.Conventions.dll",
            "Ninject.Extensions.Factory.dll",
            "Castle.Core.dll",
            "AutoMapper.dll",
            "Mivorio.Empresarial.Design.ViewModels.dll.config"
        }

        ' Só executa a limpeza se alguma das dlls existir na pasta
        If Not dllsResiduais.Any(Function(dll) File.Exists(Path.Combine(Diretorio_nMivorio, dll))) Then
            Return
        End If

        ' Determina o comparador de versão usando a versão selecionada no ComboBox ou, na falta, a do FTP
        Dim versaoComparador As String = If(Trim(cmb_Versoes.Text) <> "", cmb_Versoes.Text, Ds_Versao_Disponivel_FTP)

        If String.IsNullOrEmpty(versaoComparador) Then Return
        Dim versao As Version = Nothing
        If Not Version.TryParse(versaoComparador, versao) Then Return
        If versao >= New Version(26, 4, 0, 0) Then Return

        Try
            Dim swapDllsBat As String = Path.Combine(Diretorio_nMivorio, "swap_dlls.bat")

            Dim sb As New StringBuilder()
            For Each dll In dllsResiduais
                Dim caminhoDll As String = Path.Combine(Diretorio_nMivorio, dll)
                ' Each file gets its own "if exist … del /f …" line. The path is quoted, so
                ' folders with spaces work, and a file that is already gone causes no error.
                sb.AppendLine("if exist """ & caminhoDll & """ del /f """ & caminhoDll & """")
            Next

            ' The new lines are inserted just before the script's self-deleting line del "%~f0",
            ' so they run before the script removes itself. If that exact text is not present,
            ' Replace changes nothing and no cleanup is added.
            If File.Exists(swapDllsBat) Then
                ' Appenda a limpeza no swap_dlls.bat existente
                Dim conteudo As String = File.ReadAllText(swapDllsBat, Encoding.Default)
                conteudo = conteudo.Replace("del ""%~f0""", sb.ToString() & "del ""%~f0""")
                File.WriteAllText(swapDllsBat, conteudo, Encoding.Default)
            Else
                ' Cria um bat separado que aguarda o atualizador fechar antes de limpar as dlls
                Dim limparBatPath As String = Path.Combine(Diretorio_nMivorio, "limpar_dlls_residuais.bat")
                ' The new script checks tasklist for the updater process. Once the process is
                ' gone, it deletes the files and then itself. If the process is still running, it
                ' waits 2 seconds and tries again. When the counter reaches 60 it deletes without
                ' a further wait, so it waits at most 59 × 2 ≈ 118 seconds.
                Dim batSb As New StringBuilder()
                batSb.AppendLine("@echo off")
                batSb.AppendLine("set /a tentativas=0")
                batSb.AppendLine(":loop")
                ' find sets errorlevel 0 only when the process name appears in the tasklist
                ' output, so a non-zero errorlevel means the updater has already closed.
                batSb.AppendLine("tasklist /fi ""imagename eq nAtualizador.exe"" | find /i ""nAtualizador"" >nul")
                batSb.AppendLine("if %errorlevel% neq 0 goto limpar")
                batSb.AppendLine("set /a tentativas+=1")
                batSb.AppendLine("if %tentativas% geq 60 goto limpar")
                batSb.AppendLine("timeout /t 2 /nobreak >nul")
                batSb.AppendLine("goto loop")
                batSb.AppendLine(":limpar")
                batSb.Append(sb.ToString())
                batSb.AppendLine("del ""%~f0""")

                File.WriteAllText(limparBatPath, batSb.ToString(), Encoding.Default)
                ' The script starts hidden and is not waited on. It keeps running after this
                ' method returns and after the updater exits.
                Dim startInfo As New ProcessStartInfo(limparBatPath) With {
                    .WindowStyle = ProcessWindowStyle.Hidden,
                    .CreateNoWindow = True
                }
                Process.Start(startInfo)
            End If
        Catch
            ' Falha silenciosa: não impedir o fluxo principal de atualização
        End Try
    End Sub

    ''' <summary>
    ''' The self-update path connects to the selected database and refreshes the versions and grids
    ''' before asking for confirmation. It then renames the current program files to _OLD, fetches
    ''' the updater zip from the network share or Url_Remota, and extracts it over the program
    ''' folder. On success it closes the application; when nothing arrives, the _OLD copies are
    ''' restored.
    ''' </summary>
    Private Sub btn_Ultima_Versao_Atualizador_Click(sender As Object, e As EventArgs) Handles btn_Ultima_Versao_Atualizador.Click
        Try
            If cmb_Conexao.Text = "Nenhum" Then
                MsgBox("SELECIONE A CONEXÃO PARA EFETUAR A ATUALIZAÇÃO.", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                Exit Sub
            End If
            ' If Conectar reports failure, the update stops here, before anything is renamed or
            ' downloaded.
            If Not Conectar(cmb_Conexao.Text) Then Exit Sub
            Call Get_Versao_Database()
            Configuracao_Atualizacao()
            Call Configura_Grids()
            Call Bloqueia_Versao_Superior()

            If MsgBox("CONFIRMA BAIXAR ÚLTIMA VERSÃO ATUALIZADOR?",
                   vbYesNo + vbQuestion + vbDefaultButton2,
                   My.Application.Info.Title
                      ) = vbNo Then
                Exit Sub
            End If

            Dim NomeArquivoZip = "nAtualizador.zip"
            FecharServeApp()
            Cursor.Current = Cursors.WaitCursor

            st_Status.Text = "Aguarde... Realizando Backup Atualizador."
            System.Windows.Forms.Application.DoEvents()

            ' The renames must happen before the download and extraction. They free the original
            ' names for the extracted files and keep the old ones for RestaurarArquivosOld.
            CriarArquivosOlds(True)

            st_Status.Text = "Aguarde... Baixando Última Versão Atualizador."
            System.Windows.Forms.Application.DoEvents()
            Try
                If X_Rede_Local.Checked Then
                    ' Url_Rede_Local is joined to the zip name without a separator, so it must
                    ' already end with one for this path check to find the file.
                    If File.Exists(Url_Rede_Local & NomeArquivoZip) Then
                        WC.DownloadFile(Url_Rede_Local & NomeArquivoZip, Diretorio_nMivorio & "\" & NomeArquivoZip)
                    Else
                        MsgBox("ARQUIVO COMPARTILHADO NÃO LOCALIZADO!" & vbNewLine &
                                "Arquivo: " & Url_Rede_Local & NomeArquivoZip & vbNewLine & vbNewLine &
                                "ATUALIZAÇÃO NÃO DE SER REALIZADA..." & vbNewLine &
                                "VERIFIQUE AS CONFIGURAÇÕES DE ATUALIZAÇÃO VIA REDE!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                        ' The renamed files are restored before leaving, so the installed program
                        ' stays as it was when the share has no zip.
                        RestaurarArquivosOld(True)
                        Exit Sub
                    End If
                Else
                    ' DOWNLOAD DO ARQUIVO.
                    WC.DownloadFile(Url_Remota & NomeArquivoZip, Diretorio_nMivorio & "\" & NomeArquivoZip)
                End If
            Catch
                ' Nothing was downloaded: the program files renamed to _OLD take their names back.
                RestaurarArquivosOld(True)
                ' The rethrow reaches the outer Catch, which reports the error through Trata_Erros
                ' after the restore.
                Throw
            End Try

            st_Status.Text = "Aguarde... Descompactando Atualizador.zip"
            System.Windows.Forms.Application.DoEvents()
            ' If no zip arrived, the _OLD copies are restored instead and the form stays open.
            If File.Exists(Diretorio_nMivorio & "\" & NomeArquivoZip) Then
                ' EXTRAI PARA A PASTA CORRENTE.
                ZipFileExample.Zip.ExtractAll(Diretorio_nMivorio & "\" & NomeArquivoZip, Diretorio_nMivorio)

                ' When the archive held an alternative zip, it takes the standard zip name. The
                ' delete comes first because File.Move fails when the target exists.
                If File.Exists(Diretorio_nMivorio & "\nAtualizador_Alternativo.zip") Then
                    If File.Exists(Diretorio_nMivorio & "\nAtualizador.zip") Then
                        File.Delete(Diretorio_nMivorio & "\nAtualizador.zip")
                    End If

                    File.Move(Diretorio_nMivorio & "\nAtualizador_Alternativo.zip", Diretorio_nMivorio & "\nAtualizador.zip")
                End If

                Cursor.Current = Cursors.Default
                Call Compartilhar_Pastas()
                Call Compartilhar_Pastas_Alternativo()
                Call Excluir_Arquivos_ZIP()

                ' ExcluirDllsResiduais runs after SubstituirDllsPendentes. It appends its
                ' deletions to swap_dlls.bat when that file exists at this moment, and otherwise
                ' starts its own waiting script.
                Call SubstituirDllsPendentes()

                ExcluirDllsResiduais()

                MsgBox("UMA NOVA VERSÃO DO ATUALIZADOR DE VERSÕES FOI BAIXADA!" & vbNewLine &
                       "EXECUTE NOVAMENTE O ATUALIZADOR PARA ATUALIZAR O SISTEMA." & vbNewLine & vbNewLine &
                       "O ATUALIZADOR SERÁ FECHADO.", MsgBoxStyle.Information, My.Application.Info.Title)
                ' The _OLD copies are left on disk. The next CriarArquivosOlds call deletes them
                ' before renaming again.
                Windows.Forms.Application.Exit()
            Else
                RestaurarArquivosOld(True)
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    Private Sub btn_Finalizar_Click(sender As Object, e As EventArgs) Handles btn_Finalizar.Click
        Windows.Forms.Application.Exit()
    End Sub

    Private Sub lkb_Salvar_Configuracoes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lkb_Salvar_Configuracoes.LinkClicked
        Salvar_Configuracao_Ultima_Atualizacao()
    End Sub

    ''' <summary>
    ''' A new Configuracao_Ultima_Atualizacao replaces the shared Configuracoes and is filled from
    ''' the boxes and from checklist items matched by exact text. Renaming an item in clb_Opcoes
    ''' silently stops it being saved, and any field with no matching item keeps its default. The
    ''' result is handed to Gravar_Configuracoes_Atualizacao.
    ''' </summary>
    Public Sub Salvar_Configuracao_Ultima_Atualizacao()
        Try
            Configuracoes = New nAtualizador.Configuracao_Ultima_Atualizacao
            Configuracoes.Rede_Local = X_Rede_Local.Checked
            Configuracoes.Link_Alternativo = X_Link_Alernativo.Checked
            Configuracoes.Conexao = cmb_Conexao.Text

            For iIndex = 0 To clb_Opcoes.Items.Count - 1
                If clb_Opcoes.Items(iIndex).ToString = "Atualizar Base de Dados" Then
                    Configuracoes.Atualizar_Base_Dados = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Mivorio Empresarial" Then
                    Configuracoes.Mivorio_Empresarial = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Mivorio Empresarial - Cereais" Then
                    Configuracoes.Mivorio_Empresarial_Cereais = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Mivorio Empresarial - CTe" Then
                    Configuracoes.Mivorio_Empresarial_CTe = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Mivorio Empresarial - PDV" Then
                    Configuracoes.Mivorio_Empresarial_PDV = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Relatórios - Gráfico" Then
                    Configuracoes.Relatorios_Grafico = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Relatórios - Texto" Then
                    Configuracoes.Relatorios_Texto = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Servidor de Aplicação" Then
                    Configuracoes.Servidor_Aplicacao = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Schemas XSD" Then
                    Configuracoes.Schemas_XSD = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "PDV Standalone Server" Then
                    Configuracoes.pdvStandAloneServer = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "PDV Standalone Client" Then
                    Configuracoes.pdvStandAlondeClient = clb_Opcoes.GetItemChecked(iIndex)
                End If
                If clb_Opcoes.Items(iIndex).ToString = "Interface de Dados Mivorio" Then
                    Configuracoes.apiEmpresarial = clb_Opcoes.GetItemChecked(iIndex)
                End If
            Next

            Call Gravar_Configuracoes_Atualizacao(Configuracoes)
        Catch ex As Exception
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

End Class
