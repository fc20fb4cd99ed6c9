''' <summary>
''' One update step. Each constructor fills only the fields it takes; the rest keep their defaults:
''' empty text, zero, False, or TBackup's default.
''' </summary>
Public Class Arquivos_Atualizacao
	Private _Atualizar As Boolean = False
	Private _Database As Boolean = False
	Private _Arquivo As String = ""
	''' <summary>
	''' No initializer, so this holds TBackup's default until one of the four constructors taking a
	''' TBackup, or the Backup setter, assigns it.
	''' </summary>
	Private _Backup As Tipos.TBackup
	Private _Descricao As String = ""
	Private _Pasta_Backup As String = ""
	''' <summary>
	''' This starts at Long's default of zero. Only the overloads with a Long parameter or the
	''' Percentual setter change it.
	''' </summary>
	Private _Percentual As Long
	Private _Dados_Padrao As Boolean = False
	''' <summary>
	''' Only the three-argument Dados_Padrao constructor or its property setter writes this field.
	''' </summary>
	Private _Descrisao_Dados_Padrao As String = ""
	''' <summary>
	''' Every field keeps its default here, so callers fill in whatever they need through the
	''' properties afterwards.
	''' </summary>
	Public Sub New()
	End Sub
	Public Sub New(pDescricao As String)
		_Descricao = pDescricao
	End Sub
	Public Sub New(pDescricao As String, pDatabase As Boolean)
		_Descricao = pDescricao
		_Database = pDatabase
	End Sub
	''' <summary>
	''' Here the Boolean sets Dados_Padrao, not Database as in the two-argument Boolean overload.
	''' </summary>
	Public Sub New(pDescricao As String, pDados_Padrao As Boolean, pDescrisao_Dados_Padrao As String)
		_Descricao = pDescricao
		_Dados_Padrao = pDados_Padrao
		_Descrisao_Dados_Padrao = pDescrisao_Dados_Padrao
	End Sub
	''' <summary>
	''' A three-argument call is resolved by the type of its third argument. New("x", True, False)
	''' lands here and sets Database and Atualizar. New("x", True, "y") goes to the Dados_Padrao
	''' overload above instead.
	''' </summary>
	Public Sub New(pDescricao As String, pDatabase As Boolean, _pAtualizar As Boolean)
		_Descricao = pDescricao
		_Database = pDatabase
		_Atualizar = _pAtualizar
	End Sub

	''' <summary>
	''' These overloads differ only by parameter type. A number in second place sets Percentual,
	''' text sets Arquivo, and a Boolean sets Database.
	''' </summary>
	Public Sub New(pDescricao As String, pPercentual As Long)
		_Descricao = pDescricao
		_Percentual = pPercentual
	End Sub
	Public Sub New(pDescricao As String, pArquivos As String)
		_Arquivo = pArquivos
		_Descricao = pDescricao
	End Sub
	Public Sub New(pDescricao As String, pArquivos As String, _pBackup As Tipos.TBackup)
		_Arquivo = pArquivos
		_Descricao = pDescricao
		_Backup = _pBackup
	End Sub
	Public Sub New(pDescricao As String, pArquivos As String, _pBackup As Tipos.TBackup, _pPasta_Backup As String)
		_Arquivo = pArquivos
		_Descricao = pDescricao
		_Backup = _pBackup
		_Pasta_Backup = _pPasta_Backup
	End Sub
	Public Sub New(_pDescricao As String, _pArquivos As String, _pPercentual As Long)
		_Arquivo = _pArquivos
		_Descricao = _pDescricao
		_Percentual = _pPercentual
	End Sub
	''' <summary>
	''' Text as the third argument sets Pasta_Backup. A number picks the Percentual overload
	''' instead.
	''' </summary>
	Public Sub New(_pDescricao As String, _pArquivos As String, _pPasta_Backup As String)
		_Arquivo = _pArquivos
		_Descricao = _pDescricao
		_Pasta_Backup = _pPasta_Backup
	End Sub
	''' <summary>
	''' Pasta_Backup stays empty and Atualizar stays False.
	''' </summary>
	Public Sub New(_pDescricao As String, _pArquivos As String, _pPercentual As Long, _
								 _pBackup As Tipos.TBackup)
		_Backup = _pBackup
		_Arquivo = _pArquivos
		_Descricao = _pDescricao
		_Percentual = _pPercentual
	End Sub
	''' <summary>
	''' This overload sets Arquivo, Percentual, Backup, Pasta_Backup and Atualizar in one call.
	''' Database and Dados_Padrao remain False.
	''' </summary>
	Public Sub New(_pDescricao As String, _pArquivos As String, _pPercentual As Long, _
			   _pBackup As Tipos.TBackup, _pPasta_Backup As String, _pAtualizar As Boolean)
		_Backup = _pBackup
		_Arquivo = _pArquivos
		_Descricao = _pDescricao
		_Percentual = _pPercentual
		_Pasta_Backup = _pPasta_Backup
		_Atualizar = _pAtualizar
	End Sub
	''' <summary>
	''' Each property passes straight through to its field without validation. Setting one after
	''' construction replaces whatever the constructor stored.
	''' </summary>
	Public Property Arquivo() As String
		Get
			Return _Arquivo
		End Get
		Set(ByVal value As String)
			_Arquivo = value
		End Set
	End Property
	Public Property Descrisao_Dados_Padrao() As String
		Get
			Return _Descrisao_Dados_Padrao
		End Get
		Set(ByVal value As String)
			_Descrisao_Dados_Padrao = value
		End Set
	End Property
	''' <summary>
	''' Outside this setter, only the constructors taking _pAtualizar make this True.
	''' </summary>
	Public Property Atualizar() As Boolean
		Get
			Return _Atualizar
		End Get
		Set(ByVal value As Boolean)
			_Atualizar = value
		End Set
	End Property

	Public Property Database() As Boolean
		Get
			Return _Database
		End Get
		Set(ByVal value As Boolean)
			_Database = value
		End Set
	End Property
	Public Property Dados_Padrao() As Boolean
		Get
			Return _Dados_Padrao
		End Get
		Set(ByVal value As Boolean)
			_Dados_Padrao = value
		End Set
	End Property
	Public Property Backup() As Tipos.TBackup
		Get
			Return _Backup
		End Get
		Set(ByVal value As Tipos.TBackup)
			_Backup = value
		End Set
	End Property
	Public Property Descricao() As String
		Get
			Return _Descricao
		End Get
		Set(ByVal value As String)
			_Descricao = value
		End Set
	End Property
	Public Property Pasta_Backup() As String
		Get
			Return _Pasta_Backup
		End Get
		Set(ByVal value As String)
			_Pasta_Backup = value
		End Set
	End Property
	''' <summary>
	''' There is no range check, so any Long is kept as given, including negative values.
	''' </summary>
	Public Property Percentual() As Long
		Get
			Return _Percentual
		End Get
		Set(ByVal value As Long)
			_Percentual = value
		End Set
	End Property
End Class
