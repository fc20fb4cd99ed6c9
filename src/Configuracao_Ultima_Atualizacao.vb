' Stores one string and twenty-four Boolean options in private fields, each exposed through a
' get/set property with no validation, ordering or side effects, so an instance is a plain
' settings record. The Serializable attribute lets .NET formatters save and restore an instance.
' Those formatters record the private field names, not the property names, so renaming a field
' changes how data that is already saved maps back. The properties do not depend on each other,
' and any combination of flags is accepted.
Option Explicit On
<System.Serializable()> _
Public Class Configuracao_Ultima_Atualizacao
    ''' <summary>
    ''' Every Boolean field starts False, so a new instance reports every option as off until a
    ''' setter is called.
    ''' </summary>
    Private _Rede_Local As Boolean = False
    Private _Link_Alternativo As Boolean = False
    ''' <summary>
    ''' _Conexao starts as an empty string, so Conexao returns "" rather than Nothing on a new
    ''' instance; the setter accepts Nothing, and the getter would then return it.
    ''' </summary>
    Private _Conexao As String = ""
    Private _Programas_Instalacao As Boolean = False
    Private _Atualizar_Base_Dados As Boolean = False
    Private _Software_Suporte As Boolean = False
    Private _Mivorio_Empresarial As Boolean = False
    Private _Mivorio_Empresarial_Cereais As Boolean = False
    Private _Mivorio_Empresarial_CTe As Boolean = False
    Private _Mivorio_Empresarial_PDV As Boolean = False
    Private _Relatorios_Grafico As Boolean = False
    Private _Relatorios_Texto As Boolean = False
    Private _Servidor_Aplicacao As Boolean = False
    Private _Schemas_XSD As Boolean = False
    Private _Suporte_CQS As Boolean = False
    Private _Suporte_Direct As Boolean = False
    Private _Suporte_Movidesk As Boolean = False
    Private _Biblioteca_Funcoes As Boolean = False
    ''' <summary>
    ''' _Atualizacao_Via_Banco_Dados is declared apart from _Atualizar_Base_Dados, and nothing in
    ''' the class ties the two together.
    ''' </summary>
    Private _Atualizacao_Via_Banco_Dados As Boolean = False
    Private _Mivorio_Empresarial_CRM As Boolean = False
    Private _Cristal_Reports As Boolean = False
    Private _Teste As Boolean = False
    ''' <summary>
    ''' The field is spelled _pdvStandAlondeServer while its property is pdvStandAloneServer;
    ''' field-based serialization stores the field spelling.
    ''' </summary>
    Private _pdvStandAlondeServer As Boolean = False
    ''' <summary>
    ''' Here the spellings swap: _pdvStandAloneClient backs the property pdvStandAlondeClient, so
    ''' callers must use the property name exactly as written.
    ''' </summary>
    Private _pdvStandAloneClient As Boolean = False
    Private _apiEmpresarial As Boolean = False

    ''' <summary>
    ''' The setter stores the value as given, with no trimming or format check.
    ''' </summary>
    Public Property Conexao() As String
        Get
            Return _Conexao
        End Get
        Set(value As String)
            _Conexao = value
        End Set
    End Property

    Public Property Atualizacao_Via_Banco_Dados() As Boolean
        Get
            Return _Atualizacao_Via_Banco_Dados
        End Get
        Set(value As Boolean)
            _Atualizacao_Via_Banco_Dados = value
        End Set
    End Property
    ''' <summary>
    ''' Rede_Local and Link_Alternativo are separate flags, and the class lets both be True at once.
    ''' </summary>
    Public Property Rede_Local() As Boolean
        Get
            Return _Rede_Local
        End Get
        Set(value As Boolean)
            _Rede_Local = value
        End Set
    End Property

    Public Property Link_Alternativo() As Boolean
        Get
            Return _Link_Alternativo
        End Get
        Set(value As Boolean)
            _Link_Alternativo = value
        End Set
    End Property

    Public Property Atualizar_Base_Dados() As Boolean
        Get
            Return _Atualizar_Base_Dados
        End Get
        Set(value As Boolean)
            _Atualizar_Base_Dados = value
        End Set
    End Property

    Public Property Software_Suporte() As Boolean
        Get
            Return _Software_Suporte
        End Get
        Set(value As Boolean)
            _Software_Suporte = value
        End Set
    End Property

    Public Property Programas_Instalacao() As Boolean
        Get
            Return _Programas_Instalacao
        End Get
        Set(value As Boolean)
            _Programas_Instalacao = value
        End Set
    End Property

    ''' <summary>
    ''' Mivorio_Empresarial and its Cereais, CTe, PDV and CRM variants are stored independently;
    ''' setting one never changes another.
    ''' </summary>
    Public Property Mivorio_Empresarial() As Boolean
        Get
            Return _Mivorio_Empresarial
        End Get
        Set(value As Boolean)
            _Mivorio_Empresarial = value
        End Set
    End Property
    Public Property Mivorio_Empresarial_Cereais() As Boolean
        Get
            Return _Mivorio_Empresarial_Cereais
        End Get
        Set(value As Boolean)
            _Mivorio_Empresarial_Cereais = value
        End Set
    End Property
    Public Property Mivorio_Empresarial_CTe() As Boolean
        Get
            Return _Mivorio_Empresarial_CTe
        End Get
        Set(value As Boolean)
            _Mivorio_Empresarial_CTe = value
        End Set
    End Property

    Public Property Mivorio_Empresarial_PDV() As Boolean
        Get
            Return _Mivorio_Empresarial_PDV
        End Get
        Set(value As Boolean)
            _Mivorio_Empresarial_PDV = value
        End Set
    End Property

    Public Property Relatorios_Grafico() As Boolean
        Get
            Return _Relatorios_Grafico
        End Get
        Set(value As Boolean)
            _Relatorios_Grafico = value
        End Set
    End Property

    Public Property Relatorios_Texto() As Boolean
        Get
            Return _Relatorios_Texto
        End Get
        Set(value As Boolean)
            _Relatorios_Texto = value
        End Set
    End Property

    Public Property Servidor_Aplicacao() As Boolean
        Get
            Return _Servidor_Aplicacao
        End Get
        Set(value As Boolean)
            _Servidor_Aplicacao = value
        End Set
    End Property

    Public Property Schemas_XSD() As Boolean
        Get
            Return _Schemas_XSD
        End Get
        Set(value As Boolean)
            _Schemas_XSD = value
        End Set
    End Property

    Public Property Suporte_CQS() As Boolean
        Get
            Return _Suporte_CQS
        End Get
        Set(value As Boolean)
            _Suporte_CQS = value
        End Set
    End Property
    Public Property Suporte_Direct() As Boolean
        Get
            Return _Suporte_Direct
        End Get
        Set(value As Boolean)
            _Suporte_Direct = value
        End Set
    End Property
    Public Property Suporte_Movidesk() As Boolean
        Get
            Return _Suporte_Movidesk
        End Get
        Set(value As Boolean)
            _Suporte_Movidesk = value
        End Set
    End Property
    Public Property Biblioteca_Funcoes() As Boolean
        Get
            Return _Biblioteca_Funcoes
        End Get
        Set(value As Boolean)
            _Biblioteca_Funcoes = value
        End Set
    End Property

    Public Property Mivorio_Empresarial_CRM() As Boolean
        Get
            Return _Mivorio_Empresarial_CRM
        End Get
        Set(value As Boolean)
            _Mivorio_Empresarial_CRM = value
        End Set
    End Property

    Public Property Cristal_Reports() As Boolean
        Get
            Return _Cristal_Reports
        End Get
        Set(value As Boolean)
            _Cristal_Reports = value
        End Set
    End Property

    Public Property Teste() As Boolean
        Get
            Return _Teste
        End Get
        Set(value As Boolean)
            _Teste = value
        End Set
    End Property

    Public Property pdvStandAloneServer() As Boolean
        Get
            Return _pdvStandAlondeServer
        End Get
        Set(value As Boolean)
            _pdvStandAlondeServer = value
        End Set
    End Property

    Public Property pdvStandAlondeClient() As Boolean
        Get
            Return _pdvStandAloneClient
        End Get
        Set(value As Boolean)
            _pdvStandAloneClient = value
        End Set
    End Property

    Public Property apiEmpresarial() As Boolean
        Get
            Return _apiEmpresarial
        End Get
        Set(value As Boolean)
            _apiEmpresarial = value
        End Set
    End Property

End Class
