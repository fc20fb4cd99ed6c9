Imports System.Collections.Concurrent
Imports System.Threading

''' <summary>
''' Runs the tests' work on one UI thread, as the program runs, and answers the message boxes the
''' code shows: a timer on that thread presses the button of Resposta (or the first one) and keeps
''' the text of each box in Mensagens.
''' </summary>
Friend Module Ui
    Private ReadOnly Fila As New BlockingCollection(Of Action)
    Public ReadOnly Mensagens As New List(Of String)
    Public Resposta As DialogResult = DialogResult.OK
    ''' <summary>What to do, once, in a window of the program when it opens (by its type name).</summary>
    Public ReadOnly Ao_Abrir As New Dictionary(Of String, Action(Of Form))

    Sub New()
        Dim Linha As New Thread(
            Sub()
                ' The runner's own exe is the entry assembly here; the program's folder is that of
                ' nAtualizador.exe, as when it starts.
                GetType(ApplicationServices.ApplicationBase).GetField("m_AssemblyInfo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(
                    nAtualizador.My.MyProject.Application, New ApplicationServices.AssemblyInfo(GetType(nAtualizador.frm_Principal).Assembly))
                Dim Relogio As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler Relogio.Tick, AddressOf Responder
                Relogio.Start()
                For Each Acao As Action In Fila.GetConsumingEnumerable()
                    Acao()
                Next
            End Sub)
        Linha.SetApartmentState(ApartmentState.STA)
        Linha.IsBackground = True
        Linha.Start()
    End Sub

    ''' <summary>Runs Acao on the UI thread and waits for it; its exception is thrown here.</summary>
    Public Sub Executar(Acao As Action)
        Dim Erro As Exception = Nothing
        Using Fim As New ManualResetEventSlim()
            Fila.Add(Sub()
                         Try
                             Acao()
                         Catch ex As Exception
                             Erro = ex
                         Finally
                             Fim.Set()
                         End Try
                     End Sub)
            Fim.Wait()
        End Using
        If Erro IsNot Nothing Then Throw New Exception(Erro.Message, Erro)
    End Sub

    ''' <summary>On the UI thread: lets its messages run until Condicao holds or the time is up.</summary>
    Public Function Esperar(Condicao As Func(Of Boolean), Optional Segundos As Integer = 60) As Boolean
        Dim Limite As DateTime = DateTime.Now.AddSeconds(Segundos)
        While Not Condicao() AndAlso DateTime.Now < Limite
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return Condicao()
    End Function

    Private Sub Responder(sender As Object, e As EventArgs)
        For Each Caixa As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Ao_Abrir.ContainsKey(Caixa.GetType().Name) AndAlso Caixa.Visible Then
                Dim Acao As Action(Of Form) = Ao_Abrir(Caixa.GetType().Name)
                Ao_Abrir.Remove(Caixa.GetType().Name)
                Caixa.BeginInvoke(Sub() Acao(Caixa))
            End If
            If Not Caixa.GetType().Name.Contains("MessageBox") Then Continue For
            Dim Texto = Caixa.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Mensagens.Add(If(Texto Is Nothing, Caixa.Text, CStr(Texto.GetValue(Caixa))))
            Dim Botoes = Caixa.Controls.OfType(Of Button)().ToList()
            Dim Botao = If(Botoes.FirstOrDefault(Function(b) b.Text.Replace("&", "") = Resposta.ToString()), Botoes.FirstOrDefault())
            If Botao IsNot Nothing Then Botao.PerformClick() Else Caixa.Close()
        Next
    End Sub
End Module
