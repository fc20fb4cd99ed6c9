Imports nAtualizador

''' <summary>
''' Checks that the settings window shows config_atualizador.xml and writes each field back to a
''' fixed position under config_padrao.
''' </summary>
Public Class ConfiguracaoTelaTests
    ''' <summary>Opens Configurações from the main window, runs Acao in it and returns what the file then holds.</summary>
    Private Function Gravar_Pela_Tela(Acao As Action(Of frm_Configuracao)) As Xml.XmlNode
        ' The handler is registered before btn_Configurar is clicked, since that click is what
        ' opens frm_Configuracao.
        Ui.Ao_Abrir("frm_Configuracao") = Sub(Tela) Acao(CType(Tela, frm_Configuracao))
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Testes.Nova_Principal()
                        Form.Show()
                        Form.btn_Configurar.PerformClick()
                        Form.Close()
                    End Sub)
        Dim Gravado As New Xml.XmlDocument
        ' Loaded from the working folder only after the main form is closed, so it holds what the
        ' Gravar click wrote.
        Gravado.Load("config_atualizador.xml")
        Return Gravado.SelectSingleNode("//config_padrao")
    End Function

    <Fact>
    Public Sub Configuracoes_mostra_e_grava_o_arquivo_por_posicao()
        ' The shared sample file is kept and restored in Finally, so tests that read it later are
        ' not affected by this write.
        Dim Original As String = File.ReadAllText("config_atualizador.xml")
        Dim Lidos As String = ""
        Dim Compilacao As String = ""
        Try
            Dim Padrao = Gravar_Pela_Tela(Sub(Configuracao)
                                              Lidos = String.Join("|", Configuracao.txt_URL.Text, Configuracao.txt_DirMivorio.Text, Configuracao.txt_DirBackup_Mivorio.Text, Configuracao.txt_URL_Rede_Local.Text, Configuracao.cmb_VersaoDownload.SelectedIndex)
                                              Compilacao = Configuracao.lblUltimaCompilação.Text
                                              Configuracao.txt_URL_Rede_Local.Text = "\\servidor\versoes\"
                                              Configuracao.cmb_VersaoDownload.SelectedIndex = 1
                                              Configuracao.cmd_Gravar.PerformClick()
                                          End Sub)
            ' Expected order: remote URL, install folder, backup folder, local-network path, then
            ' the origin combo index.
            Assert.Equal("http://127.0.0.1:8000|.|Backup|Atualizacao\Versoes\|0", Lidos)
            Assert.InRange(CDate(Compilacao), DateTime.Now.AddDays(-1), DateTime.Now.AddMinutes(1))
            ' Positions follow config_padrao's child order: url 0, dir 1, dir_backup 2,
            ' versao_atual 3, dir_versoes 4, url_rede 5, origemversao 6, pdv 7; reordering the
            ' elements would break these reads.
            Assert.Equal("\\servidor\versoes\", Padrao.ChildNodes(5).InnerText)
            Assert.Equal("1", Padrao.ChildNodes(6).InnerText)
            ' Combo index 1 is expected to map to OrigemVersaoEnum.TesteHomologacao.
            Assert.Equal(OrigemVersaoEnum.TesteHomologacao, Variaveis.Origem_Versoes)
        Finally
            File.WriteAllText("config_atualizador.xml", Original)
        End Try
    End Sub

    <Fact>
    Public Sub Primeira_gravacao_cria_um_arquivo_legivel()
        Dim Original As String = File.ReadAllText("config_atualizador.xml")
        Try
            ' Deleting the file forces the first-write route, where no file exists to be edited.
            File.Delete("config_atualizador.xml")
            Dim Padrao = Gravar_Pela_Tela(Sub(Configuracao)
                                              ' The ampersand and angle bracket must be escaped
                                              ' when written, or XmlDocument.Load in
                                              ' Gravar_Pela_Tela throws instead of reading the URL
                                              ' back.
                                              Configuracao.txt_URL.Text = "http://127.0.0.1:8000/?canal=1&tipo=<web>"
                                              Configuracao.cmd_Gravar.PerformClick()
                                          End Sub)
            Assert.Equal("http://127.0.0.1:8000/?canal=1&tipo=<web>", Padrao.ChildNodes(0).InnerText)
        Finally
            File.WriteAllText("config_atualizador.xml", Original)
        End Try
    End Sub
End Class
