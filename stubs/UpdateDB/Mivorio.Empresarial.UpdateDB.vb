' Stand-in for the maker's update library, Mivorio.Empresarial.UpdateDB.dll (not served
' anywhere; the updater keeps this file at its own version): the version rule and a runner for
' the SQL scripts an update brings, over System.Data.SqlClient.
Imports System.Data.SqlClient

Namespace Mivorio.Empresarial.UpdateDB.Services
    ''' <summary>Runs the SQL scripts an update brings, in name order, each split into batches on
    ''' its GO lines, and reports progress, failures and the end through its events.</summary>
    Public Class Update
        Public Event PercentualAlterado(percentual As Integer)
        Public Event Erro(mensagem As String)
        Public Event Concluido()

        Private ReadOnly _connectionString As String

        Public Sub New(connectionString As String)
            _connectionString = connectionString
        End Sub

        ''' <summary>Each part padded to two digits: "1.2.19.13" gives "01021913", and "1_2_19_13"
        ''' gives "01.02.19.13".</summary>
        Public Shared Function RetornarVersaoCorrigida(versao As String) As String
            Dim separador As Char = If(versao.Contains("_"), "_"c, "."c)
            Dim partes As String() = versao.Split(separador).Select(Function(p) p.Trim().PadLeft(2, "0"c)).ToArray()
            Return String.Join(If(separador = "_"c, ".", ""), partes)
        End Function

        ''' <summary>Each failed batch is reported through Erro and the run goes on.</summary>
        Public Sub ExecutarScripts(pastaScripts As String)
            Dim scripts As String() = IO.Directory.GetFiles(pastaScripts, "*.sql").OrderBy(Function(s) s, StringComparer.OrdinalIgnoreCase).ToArray()
            Using conexao As New SqlConnection(_connectionString)
                conexao.Open()
                For i As Integer = 0 To scripts.Length - 1
                    For Each lote As String In Text.RegularExpressions.Regex.Split(IO.File.ReadAllText(scripts(i)), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
                        If lote.Trim() = "" Then Continue For
                        Try
                            Using comando As New SqlCommand(lote, conexao) With {.CommandTimeout = 0}
                                comando.ExecuteNonQuery()
                            End Using
                        Catch ex As SqlException
                            RaiseEvent Erro(IO.Path.GetFileName(scripts(i)) & ": " & ex.Message)
                        End Try
                    Next
                    RaiseEvent PercentualAlterado(CInt((i + 1) * 100 / scripts.Length))
                Next
            End Using
            RaiseEvent Concluido()
        End Sub
    End Class
End Namespace
