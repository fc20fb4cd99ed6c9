Imports nAtualizador

''' <summary>What the tests share: a new main form as the program creates it.</summary>
Friend Module Testes
    Public Function Nova_Principal() As frm_Principal
        nAtualizador.My.MyProject.Forms.frm_Principal = Nothing
        Return nAtualizador.My.MyProject.Forms.frm_Principal
    End Function
End Module
