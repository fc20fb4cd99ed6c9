Imports nAtualizador

''' <summary>What the tests share: a new main form as the program creates it, a call to one of
''' its private steps or fields, files and a scratch folder.</summary>
Friend Module Testes
    ''' <summary>A new main form, with the shared values as the program starts.</summary>
    Public Function Nova_Principal() As frm_Principal
        ' Every public static field of Variaveis is cleared to its default: 0 or False for value
        ' types through Activator, Nothing for references.
        For Each Campo As Reflection.FieldInfo In GetType(Variaveis).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            Campo.SetValue(Nothing, If(Campo.FieldType.IsValueType, Activator.CreateInstance(Campo.FieldType), Nothing))
        Next
        ' Running the static initializer again after the clear restores the declared starting
        ' values, so a test does not inherit what an earlier test left.
        GetType(Variaveis).TypeInitializer.Invoke(Nothing, Nothing)
        ' Assigning Nothing to the default form instance disposes it, so the read on the next line
        ' builds a new form.
        nAtualizador.My.MyProject.Forms.frm_Principal = Nothing
        Return nAtualizador.My.MyProject.Forms.frm_Principal
    End Function

    Public Function Chamar(Alvo As Object, Nome As String, ParamArray Argumentos() As Object) As Object
        Try
            ' Public or private instance methods only; an overloaded name makes GetMethod throw
            ' AmbiguousMatchException. TargetInvocationException is unwrapped so tests see the
            ' method's own exception.
            Return Alvo.GetType().GetMethod(Nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(Alvo, Argumentos)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Definir(Alvo As Object, Campo As String, Valor As Object)
        ' Only non-public instance fields are found, by exact name.
        Alvo.GetType().GetField(Campo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Alvo, Valor)
    End Sub

    ''' <summary>Writes a zip holding each name with its text.</summary>
    Public Sub Criar_Zip(Arquivo As String, ParamArray Nomes_Textos() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Arquivo))
        Using Zip As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(Arquivo))
            ' Arguments come in name/text pairs, so ("a.txt", "um", "b.txt", "dois") writes two
            ' entries; an odd count leaves the last name without text and the i + 1 index fails.
            For i As Integer = 0 To Nomes_Textos.Length - 1 Step 2
                Zip.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry(Nomes_Textos(i)))
                Dim Conteudo As Byte() = Text.Encoding.UTF8.GetBytes(Nomes_Textos(i + 1))
                Zip.Write(Conteudo, 0, Conteudo.Length)
            Next
        End Using
    End Sub

    Public Function Pasta_Temporaria() As String
        ' The GUID in "N" format gives 32 hex digits without hyphens, so each call gets a new
        ' folder; nothing here deletes it.
        Dim Pasta As String = Path.Combine(Path.GetTempPath(), "nAtualizador_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Pasta)
        Return Pasta
    End Function
End Module

''' <summary>A web server on this machine serving the files of a folder, as the update site does.</summary>
Friend Class Servidor_Http
    Implements IDisposable
    ''' <summary>
    ''' The listener is read by the serving thread and stopped by Dispose.
    ''' </summary>
    Private ReadOnly Ouvinte As New Net.HttpListener
    Private ReadOnly Linha As Threading.Thread
    Public ReadOnly Endereco As String

    Public Sub New(Pasta As String)
        ' Port 0 lets the system pick a free port; the port is read and released, then reused as
        ' the listener prefix.
        Dim Livre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Livre.Start()
        Endereco = "http://127.0.0.1:" & CType(Livre.LocalEndpoint, Net.IPEndPoint).Port & "/"
        Livre.Stop()
        Ouvinte.Prefixes.Add(Endereco)
        Ouvinte.Start()
        Linha = New Threading.Thread(
            Sub()
                While Ouvinte.IsListening
                    ' Any exception is swallowed so one bad request does not end the loop; after
                    ' Dispose closes the listener, IsListening turns False and the loop ends.
                    Try
                        Dim Pedido = Ouvinte.GetContext()
                        ' The path is unescaped and its leading slashes trimmed so Path.Combine
                        ' stays under Pasta; "/versoes/a%20b.zip" becomes Pasta combined with
                        ' "versoes/a b.zip".
                        Dim Arquivo As String = Path.Combine(Pasta, Uri.UnescapeDataString(Pedido.Request.Url.AbsolutePath).TrimStart("/"c))
                        If File.Exists(Arquivo) Then
                            Dim Conteudo As Byte() = File.ReadAllBytes(Arquivo)
                            Pedido.Response.ContentLength64 = Conteudo.Length
                            Pedido.Response.OutputStream.Write(Conteudo, 0, Conteudo.Length)
                        Else
                            ' A missing file gets a 404 with an empty body.
                            Pedido.Response.StatusCode = 404
                        End If
                        Pedido.Response.Close()
                    Catch
                    End Try
                End While
            End Sub)
        ' As a background thread it cannot keep the test process alive.
        Linha.IsBackground = True
        Linha.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the listener releases the blocked GetContext, and Join then waits up to 10
        ' seconds for the thread to end.
        Ouvinte.Close()
        Linha.Join(10000)
    End Sub
End Class
