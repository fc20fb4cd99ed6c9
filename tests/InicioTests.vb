Imports nAtualizador

''' <summary>
''' Checks the connection list filled when the main form loads.
''' </summary>
Public Class InicioTests
    Private Function Conexoes_Apos_Load() As List(Of String)
        Dim Itens As New List(Of String)
        Ui.Executar(Sub()
                        Dim Form As frm_Principal = Testes.Nova_Principal()
                        Form.Show()
                        Itens = Form.cmb_Conexao.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToList()
                        Form.Close()
                    End Sub)
        Return Itens
    End Function

    <Fact>
    Public Sub Load_lista_Nenhum_e_as_conexoes_do_exemplo()
        ' "Nenhum" always comes first, followed by the connections named in the sample
        ' conexao.xml.
        Assert.Equal({"Nenhum", "Matriz", "Filial"}, Conexoes_Apos_Load())
    End Sub

    <Fact>
    Public Sub Load_sem_conexao_xml_nao_lista_nada_nem_mostra_erro()
        ' conexao.xml is moved aside and restored in Finally even if an assertion fails; without
        ' it, Load must list nothing, show no message and leave Ds_Erros as Nothing, not even "".
        File.Move("conexao.xml", "conexao.xml.bak")
        Try
            Ui.Mensagens.Clear()
            Assert.Empty(Conexoes_Apos_Load())
            Assert.Empty(Ui.Mensagens)
            Assert.Null(Variaveis.Ds_Erros)
        Finally
            File.Move("conexao.xml.bak", "conexao.xml")
        End Try
    End Sub
End Class
