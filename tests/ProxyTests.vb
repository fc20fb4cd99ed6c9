Imports nAtualizador

''' <summary>
''' Checks that proxy settings are saved, shown again on reopening, and removed by cancelling.
''' </summary>
Public Class ProxyTests
    Private Sub Abrir_Proxy(Pasta As String, Acao As Action(Of frm_Proxy))
        ' Nested handlers: when the settings window opens, the proxy handler is registered and
        ' btn_Proxy clicked, so Acao runs inside the proxy window; Cancelar then closes the
        ' settings window.
        Ui.Ao_Abrir("frm_Configuracao") = Sub(Tela)
                                              Ui.Ao_Abrir("frm_Proxy") = Sub(Proxy) Acao(CType(Proxy, frm_Proxy))
                                              CType(Tela, frm_Configuracao).btn_Proxy.PerformClick()
                                              CType(Tela, frm_Configuracao).cmd_Cancelar.PerformClick()
                                          End Sub
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Testes.Nova_Principal()
                        Form.Show()
                        ' config_proxy.xml is expected in this folder, which is why Arquivo is
                        ' built from the same path.
                        Variaveis.Diretorio_nMivorio = Pasta
                        Form.btn_Configurar.PerformClick()
                        Form.Close()
                    End Sub)
    End Sub

    <Fact>
    Public Sub Proxy_grava_a_senha_cifrada_e_Cancelar_remove_o_arquivo()
        Dim Pasta As String = Testes.Pasta_Temporaria()
        Dim Arquivo As String = Path.Combine(Pasta, "config_proxy.xml")
        Dim Mostrados As String = ""
        Ui.Mensagens.Clear()
        ' The first pass saves all fields with authentication on.
        Abrir_Proxy(Pasta, Sub(Proxy)
                        Proxy.txt_Servidor.Text = "proxy.local"
                        Proxy.txt_Porta.Text = "3128"
                        Proxy.txt_Usuario.Text = "joao"
                        Proxy.txt_Senha.Text = "segredo"
                        Proxy.X_Autenticar.Checked = True
                        Proxy.btn_Gravar.PerformClick()
                    End Sub)
        Dim Gravado As New Xml.XmlDocument
        Gravado.Load(Arquivo)
        ' Read only after the first pass has closed both windows.
        Dim Senha As String = Gravado.SelectSingleNode("//config_proxy/password").InnerText
        ' The second pass must show the saved fields, with the password back in plain text, and
        ' Cancela must delete the file.
        Abrir_Proxy(Pasta, Sub(Proxy)
                        Mostrados = String.Join("|", Proxy.txt_Servidor.Text, Proxy.txt_Porta.Text, Proxy.txt_Usuario.Text, Proxy.txt_Senha.Text, Proxy.X_Autenticar.Checked)
                        Proxy.btn_Cancela_Proxy.PerformClick()
                    End Sub)
        Assert.NotEqual("segredo", Senha)
        ' clsCrypto with False is expected to turn the stored value back into the typed password.
        Assert.Equal("segredo", New Cryptografia().clsCrypto(Senha, False))
        Assert.Equal("proxy.local|3128|joao|segredo|True", Mostrados)
        Assert.False(File.Exists(Arquivo))
        ' Neither pass may show any message.
        Assert.Empty(Ui.Mensagens)
    End Sub
End Class
