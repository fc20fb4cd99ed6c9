Imports nAtualizador

''' <summary>
''' Covers four database-update behaviours: a failed update against a closed connection, how the
''' stored database version picks the script route, which versions the version list offers, and the
''' fiscal operation table.
''' </summary>
Public Class BancoDadosTests
    <Fact>
    Public Sub Atualizacao_com_servidor_inacessivel_termina_no_caminho_de_erro()
        ' A fresh scratch folder serves as install folder, backup parent and local-network source,
        ' so this run writes nowhere else.
        Dim Pasta As String = Testes.Pasta_Temporaria()
        Dim Fechou As Boolean
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Testes.Nova_Principal()
                        Form.Show()
                        Variaveis.Diretorio_nMivorio = Pasta
                        Variaveis.Diretorio_Backup = Path.Combine(Pasta, "Backup")
                        ' Configura_Grids is not public, so it is reached through Chamar by
                        ' reflection.
                        Chamar(Form, "Configura_Grids")
                        Form.cmb_Versoes.Items.Add("26.4.0.0")
                        Form.cmb_Versoes.SelectedIndex = 0
                        ' With one version selected, re-update of the database checked and the
                        ' local-network source chosen, the Próximo click is expected to reach the
                        ' database step and fail on a closed connection.
                        Form.cbReatualizarBaseDados.Checked = True
                        Form.X_Rede_Local.Checked = True
                        Variaveis.Url_Rede_Local = Pasta & "\"
                        ' Both shared values are reset first, so the assertions see only what this
                        ' click produced.
                        Variaveis.Ds_Erros = ""
                        Variaveis.Atualizou_Banco_Dados = False
                        Ui.Mensagens.Clear()
                        Form.tab_Principal.SelectTab(Form.tab_Opcoes)
                        Form.btn_Proximo_Arquivos_Sistema.PerformClick()
                        ' Read inside the lambda, where the form is in scope; the failure path is
                        ' expected to close the main window.
                        Fechou = Form.IsDisposed
                    End Sub)
        Assert.False(Variaveis.Atualizou_Banco_Dados)
        Assert.Contains("A conexão está fechada", Variaveis.Ds_Erros)
        Assert.Contains("Ocorreram falhas ao atualizar o banco de dados, por favor contate o suporte!", Ui.Mensagens)
        Assert.True(Fechou)
    End Sub

    <Fact>
    Public Sub Versao_do_banco_escolhe_o_caminho_da_atualizacao()
        Dim Pasta As String = Testes.Pasta_Temporaria()
        Dim Sem_Scripts As String = Nothing, Estrutura As String = Nothing
        Dim Erros_Sem_Scripts As String = ""
        Ui.Executar(Sub()
                        Testes.Nova_Principal()
                        Variaveis.Diretorio_nMivorio = Pasta
                        Database_Atualizacao.Definir_Versao_Database("1.2.19.13")
                        Sem_Scripts = Database_Atualizacao.Atualiza_Scripts(True, "26.4.0.0", False)
                        ' Captured before the second run, so each message is checked against the
                        ' call that produced it.
                        Erros_Sem_Scripts = Variaveis.Ds_Erros
                        Database_Atualizacao.Definir_Versao_Database("1.2.15.3")
                        Estrutura = Database_Atualizacao.Atualiza_Scripts(True, "26.4.0.0", False)
                    End Sub)
        Assert.Equal("", Sem_Scripts)
        Assert.Contains("NENHUM SCRIPT DE ATUALIZAÇÃO PARA A VERSÃO 26.4.0.0", Erros_Sem_Scripts)
        Assert.Equal("error", Estrutura)
        Assert.Contains("BANCO DE DADOS DE REFERÊNCIA NÃO CONECTADO", Variaveis.Ds_Erros)
    End Sub

    <Fact>
    Public Sub Versoes_oferecidas_partem_da_versao_base_do_banco()
        Dim Pasta As String = Testes.Pasta_Temporaria()
        File.WriteAllText(Path.Combine(Pasta, "_cfg.nia_update.XML"), "<versoes><versao_disponivel>26.4.0.0</versao_disponivel><versao_atualizador>1.0.0.0</versao_atualizador>" &
                          "<versoes_disponiveis><versao tipo=""0"">1.1.0.0</versao><versao tipo=""0"">1.2.0.0</versao><versao tipo=""0"">1.2.19.13</versao>" &
                          "<versao tipo=""0"">26.4.0.0</versao><versao tipo=""1"">27.1.0.0</versao></versoes_disponiveis></versoes>")
        Dim Versoes As New List(Of String)
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Testes.Nova_Principal()
                        Variaveis.Diretorio_nMivorio = Pasta
                        Variaveis.Url_Remota = "http://127.0.0.1:8000/versoes/"
                        Database_Atualizacao.Definir_Versao_Database("1.2.19.13")
                        Procedures.Configuracao_Atualizacao()
                        Versoes = Form.cmb_Versoes.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
                    End Sub)
        Assert.Equal({"1.2.0.0", "26.4.0.0"}, Versoes)
        ' The versao_disponivel element is expected to land in Ds_Versao_Disponivel_FTP.
        Assert.Equal("26.4.0.0", Variaveis.Ds_Versao_Disponivel_FTP)
    End Sub

    <Fact>
    Public Sub Codigos_da_operacao_fiscal_tem_cada_um_a_sua_base_legal()
        Dim Linhas As String() = Nothing
        ' RetornaVetorOperacao is private; its result is cast to String() so each row can be
        ' split.
        Ui.Executar(Sub() Linhas = CType(Chamar(Testes.Nova_Principal(), "RetornaVetorOperacao"), String()))
        ' Each row: 'category;legal basis','code',...
        Dim Bases = Linhas.Select(Function(l) New With {.Codigo = l.Split("'"c)(3), .Base = l.Split("'"c)(1).Split(";"c)(1)}).ToList()
        ' Splitting "'A;Base X','5102'" on the quote gives "", "A;Base X", ",", "5102", so index 1
        ' carries the basis and index 3 the code. Rows are grouped by basis and any basis with two
        ' or more distinct codes is collected; none may exist, while repeated rows of one code
        ' pass because of Distinct.
        Assert.Empty(Bases.GroupBy(Function(b) b.Base).Where(Function(g) g.Select(Function(b) b.Codigo).Distinct().Count() > 1).Select(Function(g) g.Key))
    End Sub
End Class
