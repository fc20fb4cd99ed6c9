' Edits the updater's settings file config_atualizador.xml in the application folder. Load copies
' the children of config_padrao into the text boxes and two combos by position, not by element
' name. Gravar either writes a new eight-element file or rewrites the existing one in place,
' adding elements that shorter files lack. Positions 0 to 7 hold the online URL, system directory,
' backup directory, a fixed version, a fixed versions folder, the local-network URL, the
' download-source index and the standalone-client index, so Load and Gravar must keep that order.
' Saving also copies both combo indexes into shared variables before closing.
Imports System
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms

Public Class frm_Configuracao

    Private Sub frm_Configuracao_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Try
            ' Asc gives the character code, which is compared with the Keys values 13 (Enter) and
            ' 27 (Escape); marking Enter as handled stops further handling of that key press.
            Select Case Asc(e.KeyChar)
                Case Keys.Enter
                    e.Handled = True
                Case Keys.Escape
                    Me.Close()
            End Select
        Catch ex As Exception
            ' Every handler in this form that catches an error reports it the same way, adding the
            ' name of the failing method to the message.
            Call Trata_Erros(ex.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub
    Private Sub frm_Configuracao_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' The build time is taken from the running assembly, so it matches the executable on
            ' disk and not this file.
            lblUltimaCompilação.Text = Data_Compilacao.GetLinkerTime(System.Reflection.Assembly.GetExecutingAssembly, Nothing)
            ' Both combos start on their first entry, so a first save, with no file yet, never
            ' writes -1.
            cmb_VersaoDownload.SelectedIndex = 0
            cmb_InstalacaoPDVStandaloneClient.SelectedIndex = 0
            ' With no settings file the boxes stay empty and the combos stay on index 0; the file
            ' is first created by Gravar.
            If File.Exists(My.Application.Info.DirectoryPath & "\config_atualizador.xml") = False Then Exit Sub
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(My.Application.Info.DirectoryPath & "\config_atualizador.xml")
            ' The "//" query finds config_padrao at any depth; when it is absent, nothing is
            ' loaded but the combo fallback below still runs.
            Dim Parent As XmlNode = xmlDoc.SelectSingleNode("//config_padrao")
            If Parent IsNot Nothing Then
                ' The first three children are read without a count check, so a config_padrao with
                ' fewer than three children raises an error and the remaining fields stay
                ' unloaded.
                txt_URL.Text = Parent.ChildNodes.Item(0).InnerText
                txt_DirMivorio.Text = Parent.ChildNodes.Item(1).InnerText
                txt_DirBackup_Mivorio.Text = Parent.ChildNodes.Item(2).InnerText
                ' Each optional element has its own Try, so a bad value in one of them still lets
                ' the later ones load.
                Try
                    If Parent.ChildNodes.Count >= 6 Then
                        txt_URL_Rede_Local.Text = Parent.ChildNodes.Item(5).InnerText
                    End If
                Catch ex As Exception
                End Try
                Try
                    If Parent.ChildNodes.Count >= 7 Then
                        ' The element text is converted implicitly to an integer, for example "1"
                        ' selects the second entry. Non-numeric text or an index past the list's
                        ' end throws, is ignored, and leaves index 0. The value -1 is accepted,
                        ' which is why the check after this block exists.
                        cmb_VersaoDownload.SelectedIndex = Parent.ChildNodes.Item(6).InnerText
                    End If
                Catch ex As Exception
                End Try
                Try
                    If Parent.ChildNodes.Count >= 8 Then
                        ' Works like the download-source read above, but this combo gets no
                        ' fallback from -1 afterwards.
                        cmb_InstalacaoPDVStandaloneClient.SelectedIndex = Parent.ChildNodes.Item(7).InnerText
                    End If
                Catch ex As Exception
                End Try
            End If
            ' This falls back to the first entry (Oficial/Produção) when the file held -1.
            If cmb_VersaoDownload.SelectedIndex = -1 Then
                cmb_VersaoDownload.SelectedIndex = 0
            End If

        Catch ex As Exception
            Call Trata_Erros(ex.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    Private Sub cmd_Cancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Cancelar.Click
        Try
            Me.Close()
        Catch ex As Exception
            Call Trata_Erros(ex.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    Private Sub cmd_Gravar_Click(sender As Object, e As EventArgs) Handles cmd_Gravar.Click
        Try
            ' A new file is written as plain text only when none exists; otherwise the existing
            ' document is edited so that its other content is kept.
            If File.Exists(My.Application.Info.DirectoryPath & "\config_atualizador.xml") = False Then
                ' This writes the full 8-element layout in the exact order Load reads by position.
                ' The texts are escaped, so "&" or "<" in an address stays readable XML.
                Dim wSW As StreamWriter = File.CreateText(My.Application.Info.DirectoryPath & "\config_atualizador.xml")
                wSW.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
                wSW.WriteLine("<config>")
                wSW.WriteLine("<config_padrao>")
                wSW.WriteLine("<url>" & Security.SecurityElement.Escape(TirarAcento(txt_URL.Text)) & "</url>")
                wSW.WriteLine("<dir_nMivorioEmpresarial>" & Security.SecurityElement.Escape(TirarAcento(txt_DirMivorio.Text)) & "</dir_nMivorioEmpresarial>")
                wSW.WriteLine("<dir_backup_nMivorioEmpresarial>" & Security.SecurityElement.Escape(TirarAcento(txt_DirBackup_Mivorio.Text)) & "</dir_backup_nMivorioEmpresarial>")
                ' The version and versions folder are always fixed values here and in the update
                ' branch, whatever the file held before.
                wSW.WriteLine("<versao_atual>1.00</versao_atual>")
                wSW.WriteLine("<dir_versoes>versoes</dir_versoes>")
                wSW.WriteLine("<url_rede>" & Security.SecurityElement.Escape(TirarAcento(txt_URL_Rede_Local.Text)) & "</url_rede>")
                ' The combos are stored as their numeric indexes, not their display text, because
                ' Load assigns the number straight back to SelectedIndex.
                wSW.WriteLine("<origemversao>" & cmb_VersaoDownload.SelectedIndex & "</origemversao>")
                wSW.WriteLine("<instacaoclientPDVStandalone>" & cmb_InstalacaoPDVStandaloneClient.SelectedIndex & "</instacaoclientPDVStandalone>")
                wSW.WriteLine("</config_padrao>")
                wSW.WriteLine("</config>")
                wSW.Close()
            Else
                Dim Path As String = My.Application.Info.DirectoryPath & "\config_atualizador.xml"
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(Path)
                Dim Parent As XmlNode = xmlDoc.SelectSingleNode("//config_padrao")
                ' The update branch assumes at least five children already exist; with fewer, the
                ' missing item raises an error, the catch reports it and nothing is saved.
                If Parent IsNot Nothing Then
                    ' Setting InnerText escapes the text itself, so unlike the new-file branch no
                    ' SecurityElement.Escape is needed.
                    Parent.ChildNodes.Item(0).InnerText = TirarAcento(txt_URL.Text)
                    Parent.ChildNodes.Item(1).InnerText = TirarAcento(txt_DirMivorio.Text)
                    Parent.ChildNodes.Item(2).InnerText = TirarAcento(txt_DirBackup_Mivorio.Text)
                    Parent.ChildNodes.Item(3).InnerText = "1.00"
                    Parent.ChildNodes.Item(4).InnerText = "versoes"
                    ' These three checks must run in this order because each append raises Count.
                    ' A file with 5 children gets url_rede (6), then origemversao (7), then
                    ' instacaoclientPDVStandalone (8), which leaves the layout Load expects.
                    If Parent.ChildNodes.Count <= 5 Then
                        Dim newElement As XmlElement = xmlDoc.CreateElement("url_rede")
                        newElement.InnerText = TirarAcento(txt_URL_Rede_Local.Text)
                        Parent.AppendChild(newElement)
                    Else
                        Parent.ChildNodes.Item(5).InnerText = TirarAcento(txt_URL_Rede_Local.Text)
                    End If
                    If Parent.ChildNodes.Count <= 6 Then
                        Dim newElement As XmlElement = xmlDoc.CreateElement("origemversao")
                        newElement.InnerText = cmb_VersaoDownload.SelectedIndex
                        Parent.AppendChild(newElement)
                    Else
                        ' Existing extra elements are overwritten by position, so whatever element
                        ' sits at index 6 receives the download-source index.
                        Parent.ChildNodes.Item(6).InnerText = cmb_VersaoDownload.SelectedIndex
                    End If

                    If Parent.ChildNodes.Count <= 7 Then
                        Dim newElement As XmlElement = xmlDoc.CreateElement("instacaoclientPDVStandalone")
                        newElement.InnerText = cmb_InstalacaoPDVStandaloneClient.SelectedIndex
                        Parent.AppendChild(newElement)
                    Else
                        Parent.ChildNodes.Item(7).InnerText = cmb_InstalacaoPDVStandaloneClient.SelectedIndex
                    End If
                    ' Save writes back to the same path and replaces the whole file.
                    xmlDoc.Save(Path)

                End If
            End If
            ' These publish the choices to the rest of the program without rereading the XML,
            ' whether the file was just created or updated.
            Origem_Versoes = cmb_VersaoDownload.SelectedIndex
            InstacaoPDVStandaloneClient = cmb_InstalacaoPDVStandaloneClient.SelectedIndex

            ' The form closes only after a successful save; when an error is caught, the form
            ' stays open with the user's input.
            Me.Close()

        Catch ex As Exception
            Call Trata_Erros(ex.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    Private Sub txt_URL_GotFocus(sender As Object, e As EventArgs) Handles txt_URL.GotFocus
        Call ComFocus(txt_URL, "URL/Endereço Atualização OnLine.", 0)

    End Sub

    Private Sub txt_URL_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_URL.KeyPress
        ' Space keys are discarded, so spaces cannot be typed into the online URL.
        If e.KeyChar = " " Then
            e.Handled = True
        End If

    End Sub

    Private Sub txt_URL_LostFocus(sender As Object, e As EventArgs) Handles txt_URL.LostFocus
        Call SemFocus(txt_URL, 1)
    End Sub

    Private Sub txt_URL_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txt_URL.Validating
        Try
            ' When the box holds the text in txt_DescCampo, validation is skipped and the error
            ' marker is neither set nor cleared.
            If txt_URL.Text = txt_DescCampo Then Exit Sub
            If Trim(txt_URL.Text) = "" Then
                ' Validation only shows a marker; e.Cancel is never set, so focus can still leave
                ' an empty box and Gravar saves it anyway.
                Call Provider_Erro(frm_Principal.ErrorProvider, txt_URL, "URL/Endereço Atualização OnLine é Obrigatório.")
            Else
                Call Provider_Erro(frm_Principal.ErrorProvider, txt_URL, "")
            End If
        Catch ex As Exception
            Call Trata_Erros(ex.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try

    End Sub

    Private Sub txt_DirMivorio_GotFocus(sender As Object, e As EventArgs) Handles txt_DirMivorio.GotFocus
        Call ComFocus(txt_DirMivorio, "Diretório do Sistema.", 0)

    End Sub

    Private Sub txt_DirMivorio_LostFocus(sender As Object, e As EventArgs) Handles txt_DirMivorio.LostFocus
        Call SemFocus(txt_DirMivorio, 1)
    End Sub

    Private Sub txt_DirMivorio_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txt_DirMivorio.Validating
        Try
            If txt_DirMivorio.Text = txt_DescCampo Then Exit Sub
            If Trim(txt_DirMivorio.Text) = "" Then
                Call Provider_Erro(frm_Principal.ErrorProvider, txt_DirMivorio, "Diretório do Sistema é Obrigatório.")
            Else
                Call Provider_Erro(frm_Principal.ErrorProvider, txt_DirMivorio, "")
            End If
        Catch ex As Exception
            Call Trata_Erros(ex.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    Private Sub txt_DirBackup_Mivorio_GotFocus(sender As Object, e As EventArgs) Handles txt_DirBackup_Mivorio.GotFocus
        Call ComFocus(txt_DirBackup_Mivorio, "Diretório de Backup.", 0)

    End Sub

    Private Sub txt_DirBackup_Mivorio_LostFocus(sender As Object, e As EventArgs) Handles txt_DirBackup_Mivorio.LostFocus
        Call SemFocus(txt_DirBackup_Mivorio, 1)
    End Sub

    Private Sub txt_DirBackup_Mivorio_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txt_DirBackup_Mivorio.Validating
        Try
            If txt_DirBackup_Mivorio.Text = txt_DescCampo Then Exit Sub
            If Trim(txt_DirBackup_Mivorio.Text) = "" Then
                Call Provider_Erro(frm_Principal.ErrorProvider, txt_DirBackup_Mivorio, "Diretório de Backup é Obrigatório.")
            Else
                Call Provider_Erro(frm_Principal.ErrorProvider, txt_DirBackup_Mivorio, "")
            End If
        Catch ex As Exception
            Call Trata_Erros(ex.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub

    Private Sub btn_Proxy_Click(sender As Object, e As EventArgs) Handles btn_Proxy.Click
        ' The proxy settings open modally in a separate form; nothing from that form is read or
        ' saved here.
        frm_Proxy.ShowDialog()
    End Sub

    Private Sub txt_URL_Rede_Local_GotFocus(sender As Object, e As EventArgs) Handles txt_URL_Rede_Local.GotFocus
        Call ComFocus(txt_URL_Rede_Local, "Endereço Atualização Rede Local.", 0)
    End Sub

    Private Sub txt_URL_Rede_Local_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_URL_Rede_Local.KeyPress
        If e.KeyChar = " " Then
            e.Handled = True
        End If

    End Sub
    Private Sub txt_URL_Rede_Local_LostFocus(sender As Object, e As EventArgs) Handles txt_URL_Rede_Local.LostFocus
        Call SemFocus(txt_URL_Rede_Local, 1)
    End Sub


    Private Sub frm_Configuracao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The comparison with Keys.Control requires Ctrl alone, so Ctrl+Shift+D or Ctrl+Alt+D does
        ' not reveal the build labels.
        If Control.ModifierKeys = Keys.Control Then
            Select Case e.KeyCode
                Case Keys.D
                    lblCompilacao.Visible = True
                    lblUltimaCompilação.Visible = True
            End Select
        End If

    End Sub
End Class
