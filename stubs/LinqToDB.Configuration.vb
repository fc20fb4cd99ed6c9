' Shim for linq2db 3.x/4.x's LinqToDB.Configuration.LinqToDbConnectionOptionsBuilder, which the
' served linq2db 6 no longer has. It hands on to linq2db 6's DataOptions and its SQL Server
' provider (the framework's System.Data.SqlClient).
Imports LinqToDB
Imports LinqToDB.DataProvider.SqlServer

Namespace LinqToDB.Configuration

    Public Class LinqToDbConnectionOptionsBuilder
        Private _opcoes As New DataOptions()

        Public Function UseSqlServer(connectionString As String) As LinqToDbConnectionOptionsBuilder
            _opcoes = _opcoes.UseSqlServer(connectionString, SqlServerVersion.AutoDetect, SqlServerProvider.SystemDataSqlClient)
            Return Me
        End Function

        Public Function Build() As DataOptions
            Return _opcoes
        End Function
    End Class

End Namespace
