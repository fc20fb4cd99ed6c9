Imports nAtualizador

''' <summary>
''' Checks saved options, the startup read of config_atualizador.xml and the database version
''' comparison.
''' </summary>
Public Class ConfiguracoesTests
    <Fact>
    Public Sub Opcoes_salvas_voltam_marcadas()
        Dim Marcadas As New List(Of String)
        Try
            Ui.Executar(Sub()
                            Dim Form As frm_Principal = Testes.Nova_Principal()
                            Form.Show()
                            Chamar(Form, "Configura_Grids")
                            For i As Integer = 0 To Form.clb_Opcoes.Items.Count - 1
                                ' Every option except "Schemas XSD" is checked; clearing them all
                                ' afterwards means anything checked after the load can come only
                                ' from the saved file.
                                Form.clb_Opcoes.SetItemChecked(i, Form.clb_Opcoes.Items(i).ToString() <> "Schemas XSD")
                            Next
                            ' The Finally block removes configuracoes_atualizacao.xml, which this
                            ' save leaves in the working folder.
                            Form.Salvar_Configuracao_Ultima_Atualizacao()
                            For i As Integer = 0 To Form.clb_Opcoes.Items.Count - 1
                                Form.clb_Opcoes.SetItemChecked(i, False)
                            Next
                            ' The private loader takes a Long, hence the 1L literal.
                            Chamar(Form, "Carregar_Configuracao_Ultima_Atualizacao", 1L)
                            Marcadas = Form.clb_Opcoes.CheckedItems.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
                            Form.Close()
                        End Sub)
        Finally
            File.Delete("configuracoes_atualizacao.xml")
        End Try
        ' Although more options were checked before saving, only these three are expected back
        ' after the reload.
        Assert.Equal({"Mivorio Empresarial", "Relatórios - Gráfico", "Relatórios - Texto"}, Marcadas)
    End Sub

    <Fact>
    Public Sub Load_le_config_atualizador_e_troca_o_endereco_antigo()
        Dim Original As String = File.ReadAllText("config_atualizador.xml")
        Try
            ' The file carries an old remote address; Load is expected to replace it in memory and
            ' also rewrite it in the file.
            File.WriteAllText("config_atualizador.xml", "<config><config_padrao><url>http://www.updates-legacy.example/mivorioempresarial/</url>" &
                              "<dir>/opt/mivorio</dir><dir_backup>/opt/backup</dir_backup><versao_atual>1.00</versao_atual><dir_versoes>versoes</dir_versoes>" &
                              "<url_rede>\\servidor\atualizacao\versoes</url_rede><origemversao>1</origemversao><pdv>1</pdv></config_padrao></config>")
            Ui.Executar(Sub()
                            Dim Form As frm_Principal = Testes.Nova_Principal()
                            Form.Show()
                            Form.Close()
                        End Sub)
            Assert.Equal("/opt/mivorio", Variaveis.Diretorio_nMivorio)
            Assert.Equal("/opt/backup", Variaveis.Diretorio_Backup)
            Assert.StartsWith("http://www.downloads-central.example/download/windows/MivorioEmp/", Variaveis.Url_Remota)
            Assert.EndsWith("/versoes/", Variaveis.Url_Remota)
            ' url_rede is stored without a trailing backslash and is expected back with one.
            Assert.Equal("\\servidor\atualizacao\versoes\", Variaveis.Url_Rede_Local)
            Assert.Equal(OrigemVersaoEnum.TesteHomologacao, Variaveis.Origem_Versoes)
            ' pdv 1 in the file is expected to become InstacaoPDVStandaloneClient.
            Assert.Equal(1, Variaveis.InstacaoPDVStandaloneClient)
            Assert.Contains("<url>http://www.downloads-central.example/download/windows/MivorioEmp/</url>", File.ReadAllText("config_atualizador.xml"))
        Finally
            File.WriteAllText("config_atualizador.xml", Original)
        End Try
    End Sub

    <Fact>
    Public Sub Base_desatualizada_so_quando_a_versao_e_menor()
        Dim Desatualizada, Mesma As Boolean
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Testes.Nova_Principal()
                        Dim Cliente = Chamar(Form, "Obter_Versao", "1.2.19.13")
                        Desatualizada = Chamar(Form, "X_Versao_Banco_Cliente_Desatualizada", Cliente, Chamar(Form, "Obter_Versao", "1.2.20.1"))
                        Mesma = Chamar(Form, "X_Versao_Banco_Cliente_Desatualizada", Cliente, Chamar(Form, "Obter_Versao", "1.2.19.13"))
                    End Sub)
        Assert.True(Desatualizada)
        Assert.False(Mesma)
    End Sub
End Class
