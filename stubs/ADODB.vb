' Stand-in for the ADODB COM library (Microsoft ActiveX Data Objects), which has no COM host here.
' Only the members the updater calls. SQL goes to SQL Server through System.Data.SqlClient; the
' OLE DB "Provider" part of the connection string is dropped. A recordset reads all its rows on
' Open (a client-side snapshot), and AddNew/Update write the new row back to its table.
Imports System.Data
Imports System.Data.SqlClient

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenDynamic = 2
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
    End Enum

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum DataTypeEnum
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Private _conexao As SqlConnection

        Public Property ConnectionString As String = ""
        Public Property ConnectionTimeout As Integer = 15
        Public Property CommandTimeout As Integer = 30
        ''' <summary>
        ''' This stub never reads CursorLocation, here or on Recordset, whereas ADO uses it to
        ''' choose between server-side and client-side cursors.
        ''' </summary>
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        Public ReadOnly Property State As Integer
            Get
                If _conexao IsNot Nothing AndAlso _conexao.State = System.Data.ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        Public ReadOnly Property DefaultDatabase As String
            Get
                Return If(_conexao Is Nothing, "", _conexao.Database)
            End Get
        End Property

        ''' <summary>
        ''' ADO's Open also accepts a connection string, user and password as arguments; this one
        ''' takes none and uses only the ConnectionString property.
        ''' </summary>
        Public Sub Open()
            Dim builder As New SqlConnectionStringBuilder()
            For Each parte As String In ConnectionString.Split(";"c)
                Dim igual As Integer = parte.IndexOf("="c)
                If igual < 0 Then Continue For
                Dim chave As String = parte.Substring(0, igual).Trim()
                If chave.Equals("Provider", StringComparison.OrdinalIgnoreCase) Then Continue For
                builder(chave) = parte.Substring(igual + 1).Trim()
            Next
            builder.ConnectTimeout = ConnectionTimeout
            _conexao = New SqlConnection(builder.ConnectionString)
            _conexao.Open()
        End Sub

        Public Sub Close()
            _conexao.Close()
        End Sub

        ''' <summary>
        ''' In ADO, Execute is a function that returns a Recordset; here it returns nothing and
        ''' ignores Options, so rows a query selects are not handed back.
        ''' </summary>
        Public Sub Execute(CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional Options As Integer = -1)
            RecordsAffected = CriarComando(CommandText).ExecuteNonQuery()
        End Sub

        Friend Function CriarComando(sql As String) As SqlCommand
            If State <> ObjectStateEnum.adStateOpen Then Throw New InvalidOperationException("A conexão está fechada.")
            Return New SqlCommand(sql, _conexao) With {.CommandTimeout = CommandTimeout}
        End Function
    End Class

    Public Class Field
        Private ReadOnly _recordset As Recordset

        Public ReadOnly Property Name As String

        Friend Sub New(recordset As Recordset, nome As String)
            _recordset = recordset
            Name = nome
        End Sub

        Public Property Value As Object
            Get
                Return _recordset.LinhaAtual()(Name)
            End Get
            Set(valor As Object)
                _recordset.LinhaAtual()(Name) = If(valor, DBNull.Value)
            End Set
        End Property
    End Class

    Public Class Fields
        Private ReadOnly _recordset As Recordset

        Friend Sub New(recordset As Recordset)
            _recordset = recordset
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim coluna As DataColumn = If(TypeOf Index Is String, _recordset.Tabela.Columns(CStr(Index)), _recordset.Tabela.Columns(CInt(Index)))
                If coluna Is Nothing Then Throw New IndexOutOfRangeException("Item não encontrado na coleção: " & CStr(Index))
                Return New Field(_recordset, coluna.ColumnName)
            End Get
        End Property
    End Class

    Public Class Recordset
        Private _adaptador As SqlDataAdapter
        Private _visao As DataView
        Private _posicao As Integer
        Private _linhaNova As DataRow

        Friend Tabela As DataTable

        Public Property ActiveConnection As Connection
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Private _estado As Integer = ObjectStateEnum.adStateClosed

        Public ReadOnly Property State As Integer
            Get
                Return _estado
            End Get
        End Property

        ''' <summary>
        ''' CursorType, LockType and Options are ignored, so unlike ADO a read-only lock does not
        ''' stop AddNew and Update here.
        ''' </summary>
        Public Sub Open(Source As Object, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
            If ActiveConnection IsNot Nothing Then Me.ActiveConnection = ActiveConnection
            If State = ObjectStateEnum.adStateOpen Then Throw New InvalidOperationException("A operação não é permitida quando o objeto está aberto.")
            Abrir(Me.ActiveConnection.CriarComando(CStr(Source)))
        End Sub

        Friend Sub Abrir(comando As SqlCommand)
            _adaptador = New SqlDataAdapter(comando)
            Tabela = New DataTable()
            _adaptador.Fill(Tabela)
            _visao = New DataView(Tabela)
            _posicao = 0
            _linhaNova = Nothing
            _estado = ObjectStateEnum.adStateOpen
        End Sub

        Public Sub Close()
            If State <> ObjectStateEnum.adStateOpen Then Throw New InvalidOperationException("A operação não é permitida quando o objeto está fechado.")
            Tabela = Nothing
            _visao = Nothing
            _adaptador = Nothing
            _estado = ObjectStateEnum.adStateClosed
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        ''' <summary>The default member, so rst!CAMPO reads rst.Fields("CAMPO").</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property

        ''' <summary>
        ''' This is always the number of rows in the filtered view, whereas ADO gives -1 when it
        ''' cannot tell the count, as with forward-only cursors.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return _visao.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return _linhaNova Is Nothing AndAlso _posicao >= _visao.Count
            End Get
        End Property

        Public Property Filter As Object
            Get
                Return _visao.RowFilter
            End Get
            Set(valor As Object)
                _visao.RowFilter = CStr(valor)
                _posicao = 0
            End Set
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("BOF ou EOF é verdadeiro.")
            _posicao += 1
        End Sub

        Public Sub MoveFirst()
            _posicao = 0
        End Sub

        Public Sub AddNew()
            _linhaNova = Tabela.NewRow()
        End Sub

        ''' <summary>
        ''' Only a row begun by AddNew is written back. In ADO, Update also saves edits made through
        ''' Field.Value to the current row; here those edits stay in the local table.
        ''' </summary>
        Public Sub Update()
            If _linhaNova Is Nothing Then Return
            Tabela.Rows.Add(_linhaNova)
            Using construtor As New SqlCommandBuilder(_adaptador)
                _adaptador.Update(Tabela)
            End Using
            _linhaNova = Nothing
            _posicao = _visao.Count - 1
        End Sub

        Friend Function LinhaAtual() As DataRow
            If _linhaNova IsNot Nothing Then Return _linhaNova
            If _posicao >= _visao.Count Then Throw New InvalidOperationException("BOF ou EOF é verdadeiro.")
            Return _visao(_posicao).Row
        End Function
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Friend ReadOnly Lista As New List(Of Parameter)

        Public Sub Append(parametro As Parameter)
            Lista.Add(parametro)
        End Sub
    End Class

    ''' <summary>A command whose "?" markers take the appended parameters in order.</summary>
    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public Property CommandTimeout As Integer = 30
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Name As String, Type As DataTypeEnum, Direction As ParameterDirectionEnum, Size As Integer, Value As Object) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>
        ''' The Type, Direction and Size of each parameter are ignored, and AddWithValue infers the
        ''' SQL type from the value, whereas ADO sends the declared type and size.
        ''' </summary>
        Public Function Execute() As Recordset
            Dim sql As New Text.StringBuilder()
            Dim numero As Integer = 0
            Dim emTexto As Boolean = False
            For Each caractere As Char In CommandText
                If caractere = "'"c Then emTexto = Not emTexto
                If caractere = "?"c AndAlso Not emTexto Then
                    numero += 1
                    sql.Append("@P" & numero)
                Else
                    sql.Append(caractere)
                End If
            Next
            Dim comando As SqlCommand = ActiveConnection.CriarComando(sql.ToString())
            comando.CommandTimeout = CommandTimeout
            For i As Integer = 0 To Parameters.Lista.Count - 1
                comando.Parameters.AddWithValue("@P" & (i + 1), If(Parameters.Lista(i).Value, DBNull.Value))
            Next
            Dim resultado As New Recordset With {.ActiveConnection = ActiveConnection}
            resultado.Abrir(comando)
            Return resultado
        End Function
    End Class

    ''' <summary>The coclass of the type library; the code creates it as a Recordset.</summary>
    Public Class RecordsetClass
        Inherits Recordset
    End Class

End Namespace
