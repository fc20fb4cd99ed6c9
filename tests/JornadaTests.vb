Imports nAtualizador

''' <summary>
''' Walks the main window's wizard: startup, the two buttons that need a connection, the details
''' links, e-mail, completion and the options page.
''' </summary>
Public Class JornadaTests
    ''' <summary>
    ''' Show raises Load on the first call, so every startup step has run before the form is
    ''' returned.
    ''' </summary>
    Private Function Principal() As frm_Principal
        Dim Form As frm_Principal = Testes.Nova_Principal()
        Form.Show()
        Return Form
    End Function

    <Fact>
    Public Sub Load_troca_as_dlls_pendentes_e_mostra_a_versao()
        ' A X.dll and X_Novo.dll pair: Load is expected to copy the _Novo content over X.dll,
        ' remove X_Novo.dll and leave no .bak behind.
        File.WriteAllText("Pendente.dll", "antiga")
        File.WriteAllText("Pendente_Novo.dll", "nova")
        Dim Versao As String = ""
        Try
            Ui.Executar(Sub()
                            Dim Form As frm_Principal = Principal()
                            Versao = Form.lbl_Versao_Atualizador.Text
                            Form.Close()
                        End Sub)
            Assert.Equal("nova", File.ReadAllText("Pendente.dll"))
            Assert.False(File.Exists("Pendente_Novo.dll"))
            Assert.False(File.Exists("Pendente.dll.bak"))
            ' The label must show the assembly version of the program.
            Assert.Equal(GetType(frm_Principal).Assembly.GetName().Version.ToString(), Versao)
        Finally
            ' Only Pendente.dll is cleaned here; the test expects the other two files already to
            ' be gone.
            File.Delete("Pendente.dll")
        End Try
    End Sub

    <Fact>
    Public Sub Proximo_recusa_Nenhum_e_para_quando_o_servidor_nao_responde()
        Dim Aba_Nenhum As TabPage = Nothing, Aba_Matriz As TabPage = Nothing
        Dim Texto_Nenhum As String = "", Texto_Matriz As String = ""
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Principal()
                        Ui.Mensagens.Clear()
                        ' With the default "Nenhum" the click stays on tab_Bem_Vindo with a
                        ' prompt; with "Matriz" the database access fails and the wizard also
                        ' stays there.
                        Form.btn_Proximo_Dados_Personalizacao.PerformClick()
                        Aba_Nenhum = Form.tab_Principal.SelectedTab
                        Texto_Nenhum = String.Join("|", Ui.Mensagens)
                        Ui.Mensagens.Clear()
                        Form.cmb_Conexao.Text = "Matriz"
                        Form.btn_Proximo_Dados_Personalizacao.PerformClick()
                        Aba_Matriz = Form.tab_Principal.SelectedTab
                        Texto_Matriz = String.Join("|", Ui.Mensagens)
                        Assert.Same(Form.tab_Bem_Vindo, Aba_Nenhum)
                        Assert.Same(Form.tab_Bem_Vindo, Aba_Matriz)
                        Form.Close()
                    End Sub)
        Assert.Equal("SELECIONE A CONEXÃO PARA EFETUAR A ATUALIZAÇÃO.", Texto_Nenhum)
        Assert.StartsWith("OCORREU UMA FALHA: PROBLEMAS COM ACESSO AO SERVIDOR DE BANCO DE DADOS!", Texto_Matriz)
        ' The password is expected to be read from the connection configuration before the
        ' attempt, and the failed attempt leaves CnBanco in state 0.
        Assert.Equal("senha123", Variaveis.Senha_DB)
        Assert.Equal(0, Variaveis.CnBanco.State)
    End Sub

    <Fact>
    Public Sub Ultima_Versao_recusa_Nenhum_e_para_quando_o_servidor_nao_responde()
        Dim Texto_Nenhum As String = "", Texto_Matriz As String = ""
        Dim Arquivo_Baixado As Boolean
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Principal()
                        Ui.Mensagens.Clear()
                        Form.btn_Ultima_Versao_Atualizador.PerformClick()
                        Texto_Nenhum = String.Join("|", Ui.Mensagens)
                        Ui.Mensagens.Clear()
                        ' Filial goes through the same database check as Matriz, so the same
                        ' failure message is expected.
                        Form.cmb_Conexao.Text = "Filial"
                        Form.btn_Ultima_Versao_Atualizador.PerformClick()
                        Texto_Matriz = String.Join("|", Ui.Mensagens)
                        ' The failure stops the button before any download, so no nAtualizador.zip
                        ' may appear.
                        Arquivo_Baixado = File.Exists("nAtualizador.zip")
                        Form.Close()
                    End Sub)
        Assert.Equal("SELECIONE A CONEXÃO PARA EFETUAR A ATUALIZAÇÃO.", Texto_Nenhum)
        Assert.StartsWith("OCORREU UMA FALHA: PROBLEMAS COM ACESSO AO SERVIDOR DE BANCO DE DADOS!", Texto_Matriz)
        Assert.False(Arquivo_Baixado)
    End Sub

    <Fact>
    Public Sub Detalhes_gravam_cada_registro_e_dizem_quando_nao_ha_erro()
        ' Both files are deleted first, so their presence afterwards can only come from these
        ' clicks.
        File.Delete("Atualizacao_Database.txt")
        File.Delete("Atualizacao_Database_Log.txt")
        Ui.Mensagens.Clear()
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Principal()
                        ' An empty Ds_Erros means no Atualizacao_Database.txt and a "NENHUM ERRO"
                        ' message; a non-empty log text is written verbatim, without the log's own
                        ' no-error message.
                        Variaveis.Ds_Erros = ""
                        Variaveis.Ds_Erros_Database_Log = "erro do log"
                        Chamar(Form, "lkb_Detalhes_Atualizacao_LinkClicked", Form.lkb_Detalhes_Atualizacao, Nothing)
                        Chamar(Form, "lkb_Detalhes_Atualizacao_Log_LinkClicked", Form.lkb_Detalhes_Atualizacao_Log, Nothing)
                        Form.Close()
                    End Sub)
        Assert.False(File.Exists("Atualizacao_Database.txt"))
        Assert.Equal("erro do log", File.ReadAllText("Atualizacao_Database_Log.txt"))
        ' Either link is also expected to write Opcoes_Atualizacao.txt with the current
        ' connection, here "Nenhum".
        Assert.Contains("Conexão: Nenhum", File.ReadAllText("Opcoes_Atualizacao.txt"))
        Assert.Equal("NENHUM ERRO LOCALIZADO NA ATUALIZAÇÃO DE BANCO DE DADOS.", Ui.Mensagens.First())
        Assert.DoesNotContain("NENHUM ERRO LOCALIZADO NA ATUALIZAÇÃO DE BANCO DE DADOS LOG.", Ui.Mensagens)
    End Sub

    <Fact>
    Public Sub Enviar_Email_grava_os_registros_e_sem_rede_mostra_a_falha()
        File.Delete("Opcoes_Atualizacao.txt")
        Ui.Mensagens.Clear()
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Principal()
                        ' Sent once with a licence selected and once with none; with no mail
                        ' server reachable, both attempts must fail, giving exactly two "Message
                        ' could not be sent." messages.
                        Form.lb_Licencas.Items.Add("12.345.678/0001-90")
                        Form.lb_Licencas.SelectedIndex = 0
                        Chamar(Form, "lkb_Enviar_Email_LinkClicked", Form.lkb_Enviar_Email, Nothing)
                        Form.lb_Licencas.SelectedIndex = -1
                        Chamar(Form, "lkb_Enviar_Email_LinkClicked", Form.lkb_Enviar_Email, Nothing)
                        Form.Close()
                    End Sub)
        ' The options file is written even though sending failed.
        Assert.Contains("Conexão: Nenhum", File.ReadAllText("Opcoes_Atualizacao.txt"))
        Assert.DoesNotContain("EMAIL ENVIADO COM SUCESSO!", Ui.Mensagens)
        Assert.Equal(2, Ui.Mensagens.Where(Function(m) m = "Message could not be sent.").Count())
    End Sub

    <Fact>
    Public Sub Conclusao_compartilha_os_pacotes_apaga_os_zips_e_agenda_a_troca_de_dlls()
        Dim Pasta As String = Testes.Pasta_Temporaria()
        File.WriteAllText(Path.Combine(Pasta, "nMivorioEmpresarial.zip"), "pacote")
        File.WriteAllText(Path.Combine(Pasta, "Biblioteca_Novo.dll"), "nova")
        File.Delete("Opcoes_Atualizacao.txt")
        Dim Aba As TabPage = Nothing, Concluida As TabPage = Nothing
        Dim Status As String = ""
        Ui.Mensagens.Clear()
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Principal()
                        Variaveis.Diretorio_nMivorio = Pasta
                        Variaveis.Lista_Grid_Arquivos.Clear()
                        ' One grid row, marked True, points at the zip placed in the install
                        ' folder.
                        Variaveis.Lista_Grid_Arquivos.Add(New Arquivos_Atualizacao("Mivorio Empresarial", "nMivorioEmpresarial.zip", Nothing, Tipos.TBackup.Arquivo, "", True))
                        Form.dgv_Arquivos.DataSource = Variaveis.Lista_Grid_Arquivos
                        Form.cmb_Versoes.Items.Add("26.4.0.0")
                        Form.cmb_Versoes.SelectedIndex = 0
                        ' A shared static value, so it is set back to False on the test thread
                        ' after the run.
                        Variaveis.X_Atualizar_Database = True
                        Chamar(Form, "Atualizacao_Concluida")
                        Aba = Form.tab_Principal.SelectedTab
                        Concluida = Form.tab_Concluido
                        Status = Form.st_Status.Text
                        Form.Close()
                    End Sub)
        Variaveis.X_Atualizar_Database = False
        Assert.True(File.Exists(Path.Combine(Pasta, "Atualizacao", "Versoes", "26.4.0.0", "nMivorioEmpresarial.zip")))
        Assert.False(File.Exists(Path.Combine(Pasta, "nMivorioEmpresarial.zip")))
        ' DLLs named *_Novo.dll are expected to be listed in swap_dlls.bat for a later swap.
        Assert.Contains("Biblioteca_Novo.dll", File.ReadAllText(Path.Combine(Pasta, "swap_dlls.bat")))
        Assert.True(File.Exists("Opcoes_Atualizacao.txt"))
        ' Completion is expected to show an event message naming Atualiza_Versao.
        Assert.Contains(Ui.Mensagens, Function(m) m.Contains("Natureza do Evento: Atualiza_Versao"))
        Assert.Same(Concluida, Aba)
        Assert.Equal("Atualização Concluída.", Status)
    End Sub

    <Fact>
    Public Sub Opcoes_do_assistente_seguem_suas_regras()
        ' A minimal conexao_gerenciador.xml with an empty servidor element is written for the run
        ' and removed in Finally.
        File.WriteAllText("conexao_gerenciador.xml", "<servidor/>")
        Try
            Ui.Executar(Sub()
                            ' Link_Alternativo is saved before the form exists, so Load selects
                            ' the alternative URL; unchecking the box afterwards returns the
                            ' default.
                            Procedures.Gravar_Configuracoes_Atualizacao(New Configuracao_Ultima_Atualizacao With {.Link_Alternativo = True})
                            Dim Form As frm_Principal = Principal()
                            Assert.Equal("http://updates.example/download/windows/ProdutoEmp/", Variaveis.Url_Remota)
                            File.Delete("configuracoes_atualizacao.xml")
                            Form.X_Link_Alernativo.Checked = False
                            Assert.Equal("http://127.0.0.1:8000/versoes/", Variaveis.Url_Remota)

                            Form.X_Rede_Local.Checked = True
                            Form.tab_Principal.SelectTab(Form.tab_Opcoes)
                            ' Choosing the local-network source on the options tab shows the path
                            ' panel with the default relative path.
                            Assert.True(Form.pnl_Caminho_Rede.Visible)
                            Assert.Equal("Atualizacao\Versoes\", Form.txt_Caminho.Text)

                            Chamar(Form, "Configura_Grids")
                            ' The options are expected to exclude each other: checking re-update
                            ' clears the option list, unchecks local network and disables the
                            ' list, while checking "Atualizar Base de Dados" unchecks re-update.
                            Form.clb_Opcoes.SetItemChecked(1, True)
                            Form.cbReatualizarBaseDados.Checked = True
                            Assert.Empty(Form.clb_Opcoes.CheckedItems)
                            Assert.False(Form.X_Rede_Local.Checked)
                            Assert.False(Form.clb_Opcoes.Enabled)
                            Form.clb_Opcoes.SetItemChecked(Form.clb_Opcoes.Items.IndexOf("Atualizar Base de Dados"), True)
                            Assert.False(Form.cbReatualizarBaseDados.Checked)

                            Variaveis.Ds_Versao_Atual_Database = "1.2.0.0"
                            Form.cmb_Versoes.Items.AddRange({"26.4.0.0", "1.2.0.0"})
                            Form.cmb_Versoes.SelectedIndex = 1
                            Assert.True(Form.cbReatualizarBaseDados.Enabled)
                            Form.cbReatualizarBaseDados.Checked = True
                            Form.cmb_Versoes.SelectedIndex = 0
                            Assert.False(Form.cbReatualizarBaseDados.Enabled)
                            Assert.False(Form.cbReatualizarBaseDados.Checked)

                            ' Voltar returns to the welcome tab; with files and database both
                            ' marked as updated, Avançar is expected to jump to tab_Concluido.
                            Form.btn_Voltar_Dados_Personalizacao.PerformClick()
                            Assert.Same(Form.tab_Bem_Vindo, Form.tab_Principal.SelectedTab)
                            Variaveis.Atualizou_Arquivos = True
                            Variaveis.X_Atualizar_Database = True
                            Form.btn_Avancar_Arquivos.Enabled = True
                            Form.tab_Principal.SelectTab(Form.tab_Arquivos_Sistema)
                            Form.btn_Avancar_Arquivos.PerformClick()
                            Assert.Same(Form.tab_Concluido, Form.tab_Principal.SelectedTab)

                            Ui.Mensagens.Clear()
                            ' The private error-log path is set to a file that does not exist, and
                            ' closing is then expected to show exactly one message about
                            ' inconsistencies.
                            Testes.Definir(Form, "caminhoLogErros", Path.Combine(Testes.Pasta_Temporaria(), "nao_existe.txt"))
                            Form.Close()
                            Assert.StartsWith("Foram encontradas inconsistências na estrutura da base de dados", Ui.Mensagens.Single())
                        End Sub)
        Finally
            File.Delete("conexao_gerenciador.xml")
            File.Delete("configuracoes_atualizacao.xml")
        End Try
    End Sub
End Class
