Imports nAtualizador

''' <summary>What the tests share: a new main form as the program creates it, a call to one of
''' its private steps, and a scratch folder.</summary>
Friend Module Testes
    Public Function Nova_Principal() As frm_Principal
        nAtualizador.My.MyProject.Forms.frm_Principal = Nothing
        Return nAtualizador.My.MyProject.Forms.frm_Principal
    End Function

    Public Function Chamar(Alvo As Object, Nome As String, ParamArray Argumentos() As Object) As Object
        Try
            Return Alvo.GetType().GetMethod(Nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(Alvo, Argumentos)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Function Pasta_Temporaria() As String
        Dim Pasta As String = Path.Combine(Path.GetTempPath(), "nAtualizador_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Pasta)
        Return Pasta
    End Function
End Module
