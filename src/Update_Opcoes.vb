''' <summary>
''' Holds the settings for one procedure update run: the local and remote ADO connections, the
''' target database as a Tipos.TDatabase, and an X_Trigger flag that defaults to False. The
''' four-argument constructor fills all of them; the empty one leaves them to the properties.
''' Atualiza_Procedures reads Conexao_Remota as the source of the definitions, Conexao_Local as the
''' target, and Banco for its status text.
''' </summary>
Public Class Update_Opcoes

    Public Sub New()

    End Sub

    Public Sub New(ByVal pConexao_Local As ADODB.Connection, ByVal pConexao_Remota As ADODB.Connection, ByVal pBanco As Tipos.TDatabase, ByVal pX_Trigger As Boolean)
        _Conexao_Local = pConexao_Local
        _Conexao_Remota = pConexao_Remota
        _X_Trigger = pX_Trigger
        _Banco = pBanco
    End Sub


    Private _Conexao_Local As ADODB.Connection
    Public Property Conexao_Local() As ADODB.Connection
        Get
            Return _Conexao_Local
        End Get
        Set(ByVal value As ADODB.Connection)
            _Conexao_Local = value
        End Set
    End Property

    Private _Conexao_Remota As ADODB.Connection
    Public Property Conexao_Remota() As ADODB.Connection
        Get
            Return _Conexao_Remota
        End Get
        Set(ByVal value As ADODB.Connection)
            _Conexao_Remota = value
        End Set
    End Property

    Private _X_Trigger As Boolean = False
    Public Property X_Trigger() As Boolean
        Get
            Return _X_Trigger
        End Get
        Set(ByVal value As Boolean)
            _X_Trigger = value
        End Set
    End Property

    Private _Banco As Tipos.TDatabase
    Public Property Banco() As Tipos.TDatabase
        Get
            Return _Banco
        End Get
        Set(ByVal value As Tipos.TDatabase)
            _Banco = value
        End Set
    End Property

End Class
