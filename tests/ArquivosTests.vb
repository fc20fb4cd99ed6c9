Imports nAtualizador

''' <summary>
''' The tests drive the updater's main form through Ui.Executar, and the zip helper directly,
''' against fresh temporary folders.
''' </summary>
Public Class ArquivosTests
    <Fact>
    Public Sub Confirmar_baixa_guarda_o_anterior_e_descompacta_o_pacote()
        Dim Pasta As String = Testes.Pasta_Temporaria()
        Dim Site As String = Testes.Pasta_Temporaria()
        ' The packages sit under the served folder as versoes/<version>/<package>.zip, matching
        ' Url_Remota plus the version chosen in cmb_Versoes.
        Testes.Criar_Zip(Path.Combine(Site, "versoes", "26.4.0.0", "nMivorioEmpresarial.zip"), "nMivorioEmpresarial.exe", "nova")
        Testes.Criar_Zip(Path.Combine(Site, "versoes", "26.4.0.0", "relatorios.zip"), "Vendas.rpt", "novo")
        File.WriteAllText(Path.Combine(Pasta, "nMivorioEmpresarial.exe"), "anterior")
        ' Livro.rpt is not in the report package, yet the last assertion expects its old copy
        ' under Backup. So choosing the graphic reports backs up existing files there, not only
        ' the ones the package replaces.
        Directory.CreateDirectory(Path.Combine(Pasta, "rpt", "Grafico", "Fiscal"))
        File.WriteAllText(Path.Combine(Pasta, "rpt", "Grafico", "Fiscal", "Livro.rpt"), "anterior")
        Dim Concluiu As Boolean
        Using Servidor As New Servidor_Http(Site)
            Ui.Executar(Sub()
                            Dim Form As frm_Principal = Testes.Nova_Principal()
                            Form.Show()
                            Variaveis.Diretorio_nMivorio = Pasta
                            Variaveis.Diretorio_Backup = Path.Combine(Pasta, "Backup")
                            Variaveis.Url_Remota = Servidor.Endereco & "versoes/"
                            Variaveis.Dt_Atual_Servidor = "15122026120000"
                            ' Configura_Grids fills clb_Opcoes, so it must run first. Otherwise
                            ' IndexOf gives -1 and SetItemChecked throws.
                            Chamar(Form, "Configura_Grids")
                            Form.clb_Opcoes.SetItemChecked(Form.clb_Opcoes.Items.IndexOf("Mivorio Empresarial"), True)
                            Form.clb_Opcoes.SetItemChecked(Form.clb_Opcoes.Items.IndexOf("Relatórios - Gráfico"), True)
                            Form.cmb_Versoes.Items.Add("26.4.0.0")
                            Form.cmb_Versoes.SelectedIndex = 0
                            ' PerformClick does nothing unless the button can be selected, so the
                            ' tab holding it must be shown first.
                            Form.tab_Principal.SelectTab(Form.tab_Opcoes)
                            Form.btn_Proximo_Arquivos_Sistema.PerformClick()
                            ' Concluiu stays false if Esperar gives up before Atualizou_Arquivos
                            ' turns true. The messages shown are printed to help explain such a
                            ' failure.
                            Concluiu = Ui.Esperar(Function() Variaveis.Atualizou_Arquivos)
                            Console.WriteLine(String.Join(vbLf, Ui.Mensagens))
                            Form.Close()
                        End Sub)
        End Using
        Assert.True(Concluiu)
        Assert.Equal("nova", File.ReadAllText(Path.Combine(Pasta, "nMivorioEmpresarial.exe")))
        ' Single fails unless exactly one backup of the program exists anywhere under Backup.
        Assert.Equal("anterior", File.ReadAllText(Directory.GetFiles(Path.Combine(Pasta, "Backup"), "nMivorioEmpresarial.exe", SearchOption.AllDirectories).Single()))
        ' The downloaded package is kept under Atualizacao\Versoes\<version>, while the next
        ' assertion checks that no copy is left beside the program.
        Assert.True(File.Exists(Path.Combine(Pasta, "Atualizacao", "Versoes", "26.4.0.0", "nMivorioEmpresarial.zip")))
        Assert.False(File.Exists(Path.Combine(Pasta, "nMivorioEmpresarial.zip")))
        Assert.Equal("novo", File.ReadAllText(Path.Combine(Pasta, "rpt", "Grafico", "Vendas.rpt")))
        Assert.Equal("anterior", File.ReadAllText(Directory.GetFiles(Path.Combine(Pasta, "Backup"), "Livro.rpt", SearchOption.AllDirectories).Single()))
    End Sub

    <Fact>
    Public Sub Descompactar_so_repete_com_outro_nome_o_que_nao_comecou_a_ler()
        Dim Pasta As String = Testes.Pasta_Temporaria()
        Dim Pacote As String = Path.Combine(Pasta, "pacote.zip")
        ' A folder where the program's file stands keeps it from being replaced, as a file in use does.
        Testes.Criar_Zip(Pacote, "Programa.exe", "novo")
        Directory.CreateDirectory(Path.Combine(Pasta, "Programa.exe"))
        ' With the name blocked, the single entry is written as Programa_Novo.exe instead, and the
        ' call returns 1.
        Assert.Equal(1, ZipFileExample.Zip.ExtractAll(Pacote, Pasta))
        Assert.Equal("novo", File.ReadAllText(Path.Combine(Pasta, "Programa_Novo.exe")))

        ' An entry whose checksum fails is read before the failure: no second copy, the error goes on.
        Dim Corrompido As String = Path.Combine(Pasta, "corrompido.zip")
        Using Zip As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(Corrompido))
            ' Stored leaves the bytes uncompressed, so the content can be found and altered in the
            ' file while the recorded checksum stays that of "conteudo".
            Zip.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("Biblioteca.dll") With {.CompressionMethod = ICSharpCode.SharpZipLib.Zip.CompressionMethod.Stored})
            Zip.Write(Text.Encoding.UTF8.GetBytes("conteudo"), 0, 8)
        End Using
        Dim Bytes As Byte() = File.ReadAllBytes(Corrompido)
        ' ASCII decoding maps each byte to one character, so the character index is also the byte
        ' offset.
        Dim Inicio As Integer = Text.Encoding.ASCII.GetString(Bytes).IndexOf("conteudo")
        Bytes(Inicio) = AscW("X"c)
        File.WriteAllBytes(Corrompido, Bytes)
        Assert.ThrowsAny(Of Exception)(Function() ZipFileExample.Zip.ExtractAll(Corrompido, Pasta))
        Assert.False(File.Exists(Path.Combine(Pasta, "Biblioteca_Novo.dll")))
    End Sub
End Class
