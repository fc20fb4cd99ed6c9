' Stand-ins for the maker's Mivorio.Empresarial libraries (not served anywhere; UpdateDB/ holds
' the update library): only the members the updater calls, written from its callers. Queries go
' to SQL Server through System.Data.SqlClient; the context is a real linq2db DataConnection and the IoC kernel a real
' Ninject kernel. The application server (nServerApp) is another program: its control service
' only asks the nServerApp processes of this machine to close and tells whether one still runs.
Imports System.Data.SqlClient
Imports LinqToDB
Imports LinqToDB.Data
Imports Ninject

Namespace Mivorio.Empresarial.DBO.Enumeradoes
    Public Enum TipoBanco
        SqlServer
    End Enum
End Namespace

Namespace Mivorio.Empresarial.BD
    Public Class BancoContexto
        Inherits DataConnection

        Public Sub New(opcoes As DataOptions)
            MyBase.New(opcoes)
        End Sub
    End Class
End Namespace

Namespace Mivorio.Empresarial.Repositorio
    Public Class RepositorioBase
        Private ReadOnly _connectionString As String

        Public Sub New(connectionString As String, tipoBanco As DBO.Enumeradoes.TipoBanco)
            _connectionString = connectionString
        End Sub

        ''' <summary>The first column of the first row, or T's default when there is none.</summary>
        Public Function BuscarPorQuery(Of T)(sql As String) As T
            Dim lista As List(Of T) = BuscarTodosPorQuery(Of T)(sql)
            Return If(lista.Count > 0, lista(0), Nothing)
        End Function

        ''' <summary>The first column of every row.</summary>
        Public Function BuscarTodosPorQuery(Of T)(sql As String) As List(Of T)
            Dim lista As New List(Of T)
            Using conexao As New SqlConnection(_connectionString), comando As New SqlCommand(sql, conexao)
                conexao.Open()
                Using leitor As SqlDataReader = comando.ExecuteReader()
                    While leitor.Read()
                        lista.Add(If(leitor.IsDBNull(0), Nothing, CType(leitor.GetValue(0), T)))
                    End While
                End Using
            End Using
            Return lista
        End Function

        Public Sub Inserir(sql As String)
            ExecutarComando(sql)
        End Sub

        Public Sub ExecutarComando(sql As String)
            Using conexao As New SqlConnection(_connectionString), comando As New SqlCommand(sql, conexao)
                conexao.Open()
                comando.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace

Namespace Mivorio.Empresarial.Negocios
    Public Class IoC
        Public Shared ReadOnly Property Kernel As IKernel = New StandardKernel()
    End Class

    ''' <summary>Compares the version the updater read with the one the application server records.</summary>
    Public Class BuscarServerAppServico
        Private ReadOnly _contexto As BD.BancoContexto
        Private _versaoEsperada As String

        Public Sub New(contexto As BD.BancoContexto)
            _contexto = contexto
        End Sub

        ''' <summary>True when DS_VERSAO of TBL_CONFIGURACOES_SERVER_APP is a version of the same
        ''' base (major and minor) as versao; a test application accepts any version.</summary>
        Public Function VersaoEstaConsistente(versao As String, itAplicacaoTeste As Boolean) As Boolean
            _versaoEsperada = versao
            Dim gravada As Version = Nothing
            If Not Version.TryParse(_contexto.Execute(Of String)("SELECT TOP 1 DS_VERSAO FROM TBL_CONFIGURACOES_SERVER_APP"), gravada) Then Return False
            If itAplicacaoTeste Then Return True
            Dim esperada As Version = Nothing
            Return Version.TryParse(versao, esperada) AndAlso gravada.Major = esperada.Major AndAlso gravada.Minor = esperada.Minor
        End Function

        ''' <summary>Records the version last checked as the application server's version.</summary>
        Public Sub CorrigirVersao()
            _contexto.Execute("UPDATE TBL_CONFIGURACOES_SERVER_APP SET DS_VERSAO = @versao", New DataParameter("versao", _versaoEsperada))
        End Sub
    End Class

    Public Class ControleServerAppAtualizacaoServico
        Private Const NomeProcesso As String = "nServerApp"

        ''' <summary>The repository is the caller's; processes are asked directly.</summary>
        Public Sub New(repositorio As Repositorio.RepositorioBase)
        End Sub

        Public Sub SolicitarFechamentoApp()
            For Each processo As Process In Process.GetProcessesByName(NomeProcesso)
                processo.CloseMainWindow()
            Next
        End Sub

        Public Function VerificarExistenciaApp() As Boolean
            Return Process.GetProcessesByName(NomeProcesso).Length > 0
        End Function
    End Class
End Namespace
