''' <summary>
''' Dialog that edits the proxy settings stored in config_proxy.xml under Diretorio_nMivorio. On
''' load it calls Configuracao_Proxy and copies the module-level proxy values into the fields.
''' Saving writes the fields back to the file. If the file is missing, it creates a
''' config/config_proxy element with servidor, porta, user, password and x_autentica children;
''' otherwise it overwrites those children by position. The password goes through clsCrypto in both
''' paths. Cancel deletes the file, while Escape only closes the form. Errors in the key, load,
''' cancel and save handlers go to Trata_Erros with the handler's name appended.
''' </summary>
Public Class frm_Proxy

    Private Sub frm_Proxy_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try

            ' Keys.Enter and Keys.Escape equal the character codes 13 and 27, so comparing them
            ' with Asc works.
            Select Case Asc(e.KeyChar)
                Case Keys.Enter
                    ' Enter is marked handled so it is not processed further.
                    e.Handled = True
                Case Keys.Escape
                    Me.Close()
            End Select
        Catch Excecao As Exception
            Call Trata_Erros(Excecao.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    Private Sub frm_Proxy_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try

            ' Runs before the copies below, which read Servidor_Proxy and the other proxy values
            ' as they stand after this call.
            Call Configuracao_Proxy()

            txt_Servidor.Text = Servidor_Proxy

            txt_Porta.Text = Porta_Proxy

            txt_Usuario.Text = Usuario_Proxy

            txt_Senha.Text = Senha_Proxy

            X_Autenticar.Checked = X_Autenticar_Proxy

        Catch Excecao As Exception
            Call Trata_Erros(Excecao.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    Private Sub txt_Servidor_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Servidor.GotFocus
            ' Each text field calls ComFocus with its hint text when it gains focus and SemFocus
            ' when it loses it.
            Call ComFocus(Me.txt_Servidor, "Nome do Servidor.", 0)
    End Sub

    Private Sub txt_Servidor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Servidor.LostFocus
            Call SemFocus(Me.txt_Servidor, 1)
    End Sub

    Private Sub txt_Porta_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Porta.GotFocus
        Call ComFocus(Me.txt_Porta, "Número da Porta.", 0)
    End Sub

    Private Sub txt_Porta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Porta.LostFocus
        Call SemFocus(Me.txt_Porta, 1)
    End Sub

    Private Sub txt_Usuario_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Usuario.GotFocus
            Call ComFocus(Me.txt_Usuario, "Nome de Usuário.", 0)
    End Sub

    Private Sub txt_Usuario_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Usuario.LostFocus
            Call SemFocus(Me.txt_Usuario, 1)
    End Sub

    Private Sub txt_Senha_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Senha.GotFocus
            Call ComFocus(Me.txt_Senha, "Senha de Usuário.", 0)
    End Sub

    Private Sub txt_Senha_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Senha.LostFocus
            Call SemFocus(Me.txt_Senha, 1)
    End Sub

    Private Sub btn_Cancela_Proxy_Click(sender As System.Object, e As System.EventArgs) Handles btn_Cancela_Proxy.Click
        Try
            ' Cancel deletes the saved settings entirely rather than just discarding the edits.
            If System.IO.File.Exists(Diretorio_nMivorio + "\config_proxy.xml") Then
                System.IO.File.Delete(Diretorio_nMivorio + "\config_proxy.xml")
            End If

            Me.Close()
        Catch Excecao As Exception
            Call Trata_Erros(Excecao.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    Private Sub btn_Gravar_Click(sender As System.Object, e As System.EventArgs) Handles btn_Gravar.Click
        Try
            Dim oCriptografia As New Cryptografia

            ' Nothing is written unless both server and port are non-blank after trimming; the
            ' form still closes at the end.
            If Trim(txt_Servidor.Text) <> "" And Trim(txt_Porta.Text) <> "" Then

                If Not System.IO.File.Exists(Diretorio_nMivorio + "\config_proxy.xml") Then
                    Dim Arquivo As System.IO.StreamWriter
                    ' The server, port and user are escaped for XML. The password is stored as
                    ' clsCrypto returns it with True.
                    Arquivo = System.IO.File.CreateText(Diretorio_nMivorio + "\config_proxy.xml")
                    Arquivo.WriteLine("<?xml version=" + Chr(34) + "1.0" + Chr(34) + " encoding=" + Chr(34) + "utf-8" + Chr(34) + "?>")
                    Arquivo.WriteLine("<config>")
                    Arquivo.WriteLine("<config_proxy>")
                    Arquivo.WriteLine("<servidor>" + Security.SecurityElement.Escape(txt_Servidor.Text) + "</servidor>")
                    Arquivo.WriteLine("<porta>" + Security.SecurityElement.Escape(txt_Porta.Text) + "</porta>")
                    Arquivo.WriteLine("<user>" + Security.SecurityElement.Escape(txt_Usuario.Text) + "</user>")
                    Arquivo.WriteLine("<password>" + oCriptografia.clsCrypto(txt_Senha.Text, True) + "</password>")
                    ' The checkbox is stored as 1 or 0.
                    If X_Autenticar.Checked Then
                         Arquivo.WriteLine("<x_autentica>1</x_autentica>")
                     Else
                         Arquivo.WriteLine("<x_autentica>0</x_autentica>")
                    End If
                    Arquivo.WriteLine("</config_proxy>")
                    Arquivo.WriteLine("</config>")
                    Arquivo.Close()


                Else

                        'Alterar config_proxy

                        Dim xml_arq As String = Diretorio_nMivorio + "\config_proxy.xml"

                        Dim xdoc As New System.Xml.XmlDocument

                    xdoc.Load(xml_arq)


                    ' Takes the first config_proxy element anywhere in the document.
                    Dim xmlnode As System.Xml.XmlNode = xdoc.SelectSingleNode("//config_proxy")

                    ' Without that element nothing is saved, but the form still closes.
                    If Not xmlnode Is Nothing Then

                        ' Children are addressed by position, which relies on the order written
                        ' above: servidor, porta, user, password, x_autentica. Load drops the
                        ' whitespace between lines by default, so the indexes land on the
                        ' elements. Setting InnerText escapes markup itself.
                        xmlnode.ChildNodes.Item(0).InnerText = txt_Servidor.Text

                        xmlnode.ChildNodes.Item(1).InnerText = txt_Porta.Text

                        xmlnode.ChildNodes.Item(2).InnerText = txt_Usuario.Text

                        xmlnode.ChildNodes.Item(3).InnerText = oCriptografia.clsCrypto(txt_Senha.Text, True)

                        If Not X_Autenticar.Checked Then
                            ' The number converts to the text "0" or "1", the same as in the
                            ' create path.
                            xmlnode.ChildNodes.Item(4).InnerText = 0
                        Else
                            xmlnode.ChildNodes.Item(4).InnerText = 1
                        End If


                        xdoc.Save(xml_arq)

                    End If

                End If
            End If

            ' Reached only if no exception occurred; on an error the form stays open after
            ' Trata_Erros.
            Me.Close()
        Catch Excecao As Exception
            Call Trata_Erros(Excecao.Message + vbCrLf + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub
End Class
