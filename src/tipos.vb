''' <summary>
''' Groups two nested enums: TDatabase, whose Description texts equal member names, and TBackup.
''' </summary>
Public Class Tipos

    Enum TDatabase
        <ComponentModel.Description("EMPRESARIAL")> EMPRESARIAL
        <ComponentModel.Description("CRM")> CRM
    End Enum
    Public Enum TBackup
        Nenhum
        Arquivo
        Diretorio
        Pasta
    End Enum
End Class
