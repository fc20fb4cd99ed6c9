Imports nAtualizador

Public Class ArquivosTests
    <Fact>
    Public Sub Confirmar_baixa_guarda_o_anterior_e_descompacta_o_pacote()
        Dim Pasta As String = Testes.Pasta_Temporaria()
        Dim Site As String = Testes.Pasta_Temporaria()
        Testes.Criar_Zip(Path.Combine(Site, "versoes", "26.4.0.0", "nMivorioEmpresarial.zip"), "nMivorioEmpresarial.exe", "nova")
        File.WriteAllText(Path.Combine(Pasta, "nMivorioEmpresarial.exe"), "anterior")
        Dim Concluiu As Boolean
        Using Servidor As New Servidor_Http(Site)
            Ui.Executar(Sub()
                            Dim Form As frm_Principal = Testes.Nova_Principal()
                            Form.Show()
                            Variaveis.Diretorio_nMivorio = Pasta
                            Variaveis.Diretorio_Backup = Path.Combine(Pasta, "Backup")
                            Variaveis.Url_Remota = Servidor.Endereco & "versoes/"
                            Variaveis.Dt_Atual_Servidor = "15122026120000"
                            Chamar(Form, "Configura_Grids")
                            Form.clb_Opcoes.SetItemChecked(Form.clb_Opcoes.Items.IndexOf("Mivorio Empresarial"), True)
                            Form.cmb_Versoes.Items.Add("26.4.0.0")
                            Form.cmb_Versoes.SelectedIndex = 0
                            Form.tab_Principal.SelectTab(Form.tab_Opcoes)
                            Form.btn_Proximo_Arquivos_Sistema.PerformClick()
                            Concluiu = Ui.Esperar(Function() Variaveis.Atualizou_Arquivos)
                            Console.WriteLine(String.Join(vbLf, Ui.Mensagens))
                            Form.Close()
                        End Sub)
        End Using
        Assert.True(Concluiu)
        Assert.Equal("nova", File.ReadAllText(Path.Combine(Pasta, "nMivorioEmpresarial.exe")))
        Assert.Equal("anterior", File.ReadAllText(Directory.GetFiles(Path.Combine(Pasta, "Backup"), "nMivorioEmpresarial.exe", SearchOption.AllDirectories).Single()))
        Assert.True(File.Exists(Path.Combine(Pasta, "Atualizacao", "Versoes", "26.4.0.0", "nMivorioEmpresarial.zip")))
        Assert.False(File.Exists(Path.Combine(Pasta, "nMivorioEmpresarial.zip")))
    End Sub
End Class
