''' <summary>
''' Where the versions are downloaded from, numbered as frm_Configuracao stores it (the index of
''' its origin combo).
''' </summary>
Public Enum OrigemVersaoEnum
    OficialProducao = 0
    TesteHomologacao = 1
End Enum

''' <summary>
''' The values the whole updater shares: connections, folders and addresses, versions, the lists
''' behind the grids and the state of the update.
''' </summary>
Public Module Variaveis

#Region "Conexões"
    Public CnBanco As New ADODB.Connection
    Public CnBanco_Log As New ADODB.Connection
    Public CnBanco_Arquivos_BD As New ADODB.Connection
    Public CnBanco_CRM As New ADODB.Connection
    Public CnBanco_Limpa As New ADODB.Connection
    Public CnBanco_Limpa_CRM As New ADODB.Connection
    Public CnServidor As String
    Public CnDatabase As String
    Public Endereco_Conexao As String
    Public User_DB As String
    Public Senha_DB As String
#End Region

#Region "Pastas e Endereços"
    Public Diretorio_nMivorio As String
    Public Diretorio_Backup As String
    Public Diretorio_Versoes As String
    Public Url_Remota As String
    Public Url_Rede_Local As String
    Public Url_Baixar As String
    Public Servidor_Proxy As String
    Public Porta_Proxy As String
    Public Usuario_Proxy As String
    Public Senha_Proxy As String
    Public X_Autenticar_Proxy As Boolean
#End Region

#Region "Versões"
    Public Ds_Versao_Atual_Database As String
    ''' <summary>The first four digits of the database's version without its dots; 0 when unknown.</summary>
    Public versaoAtualDatabase As Integer
    Public Ds_Versao_Disponivel_FTP As String
    Public Ds_Versao_Atualizador_FTP As String
    Public Ds_Versao_Atualizador_Local As String
    Public Ds_Versao_Anterior_Principal_EXE As String
    Public Ds_Versao_Anterior_EXE As String
    Public Dt_Atual_Servidor As String
    Public Origem_Versoes As OrigemVersaoEnum
    Public InstacaoPDVStandaloneClient As Integer
#End Region

#Region "Listas"
    Public Lista_Download As New List(Of Arquivos_Atualizacao)
    Public Lista_Grid_Arquivos As New List(Of Arquivos_Atualizacao)
    Public Lista_Grid_Banco_Dados As New List(Of Arquivos_Atualizacao)
    Public Vetor_Tabela As New List(Of String)
    Public Vetor_Tabela_Log As New List(Of String)
    Public Vetor_View As New List(Of String)
    Public Vetor_View_Log As New List(Of String)
    Public Vetor_View_Full_Text As New List(Of String)
    Public Vetor_View_Cryptografa As New List(Of String)
    Public Vetor_Procedure As New List(Of String)
#End Region

#Region "Progresso"
    Public Nr_Atualizacao_Atual As Integer
    ''' <summary>Each database step adds 1 before it uses its row of dgv_Banco_Dados, so the first lands on row 0.</summary>
    Public Nr_Posicao_Atual_DB As Integer = -1
    Public Cor_Download As Color = Color.LightYellow
    Public Cor_Concluido As Color = Color.LightGreen
    Public Cor_Falha As Color = Color.LightCoral
#End Region

#Region "Estado"
    Public Ds_Erros As String
    Public Ds_Erros_Database_Log As String
    Public Configuracoes As Configuracao_Ultima_Atualizacao
    Public X_Teste As Boolean
    Public NovaVersao As Boolean
    Public X_Contrato_Cancelado As Boolean
    Public X_Atualizar_Database As Boolean
    Public X_Base_Cliente_Atualizar As Boolean
    Public Atualizou_Arquivos As Boolean
    Public Atualizou_Banco_Dados As Boolean
    Public Status_Download As Boolean
    Public X_CEREAIS As Boolean
    Public X_CTE As Boolean
    Public X_PDV As Boolean
    Public X_HUBCOUNT As Boolean
    Public X_PDVSTANDALONE As Boolean
    Public X_SERVIDOR_STANDALONE As String
    Public Senha_Secreta As String
    Public txt_DescCampo As String
    Public Ds_DateFormat As String
    Public Atualizar_TBL_SAT_ATIVACAO As Boolean
    Public Atualizar_TBL_SAT_ASSINATURA As Boolean
    Public Atualizar_TBL_NFE_WEBSERVICE As Boolean
    Public Atualizar_TBL_MDFE_CONFIGURACOES As Boolean
    Public Atualizar_TBL_AVALIACAO_MERCADO As Boolean
#End Region

End Module
