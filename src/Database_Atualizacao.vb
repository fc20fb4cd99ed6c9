Imports System.IO

''' <summary>
''' The steps of the database update: the database's version, its backup, the update of its
''' structure (the reference database for a database older than 1216, the update's own scripts
''' otherwise) and the version it ends at.
''' </summary>
Module Database_Atualizacao

    ''' <summary>
    ''' Reads DS_VERSAO of TBL_CONFIGURACOES_SERVER_APP and keeps it as the database's version.
    ''' </summary>
    Public Sub Get_Versao_Database()
        Try
            Definir_Versao_Database(Busca_Campo_Tabela("DS_VERSAO", "DBO.TBL_CONFIGURACOES_SERVER_APP", "", CnBanco))
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Ds_Versao_Atual_Database gets the base version, its last two parts zero ("1.2.19.13" gives
    ''' "1.2.0.0"), and versaoAtualDatabase the first four digits of the version without its dots
    ''' (1219); an empty or unreadable version gives 0.
    ''' </summary>
    Public Sub Definir_Versao_Database(ByVal Ds_Versao As String)
        Dim Versao As Version = Nothing
        If Version.TryParse(Trim(Ds_Versao), Versao) Then
            Ds_Versao_Atual_Database = New Version(Versao.Major, Versao.Minor, 0, 0).ToString()
            versaoAtualDatabase = CInt(Left(Replace(Trim(Ds_Versao), ".", ""), 4))
        Else
            Ds_Versao_Atual_Database = ""
            versaoAtualDatabase = 0
        End If
    End Sub

    ''' <summary>
    ''' Records the version chosen for the update as the database's version.
    ''' </summary>
    Public Sub Atualiza_Versao(ByVal Versao As String)
        Try
            frm_Principal.st_Status.Text = "Aguarde... Gravando Versão do Banco de Dados."
            Application.DoEvents()

            Executar_Comando(CnBanco, "UPDATE DBO.TBL_CONFIGURACOES_SERVER_APP SET DS_VERSAO = ?", Versao)

            frm_Principal.st_Status.Text = "Pronto."
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Backs the main database up into the backup folder, under the database's version and the
    ''' server's date, as Backup_Arquivos names its folders: Backup\1.2.0.0\15122026203735\Banco.bak.
    ''' A failure is not caught here: it ends the update in ExecutarAtualizacao, so the structure
    ''' is never changed without a backup.
    ''' </summary>
    Public Sub Backup_Database()
        frm_Principal.st_Status.Text = "Aguarde... Realizando Backup do Banco de Dados."
        Application.DoEvents()

        Dim Pasta As String = Diretorio_Backup & "\" & Ds_Versao_Atual_Database & "\" & Dt_Atual_Servidor
        If Not Directory.Exists(Pasta) Then
            Directory.CreateDirectory(Pasta)
        End If

        Executar_Comando(CnBanco, "DECLARE @BANCO SYSNAME = ?, @ARQUIVO NVARCHAR(4000) = ?; BACKUP DATABASE @BANCO TO DISK = @ARQUIVO WITH INIT", CnBanco.DefaultDatabase, Pasta & "\" & CnBanco.DefaultDatabase & ".bak")

        frm_Principal.st_Status.Text = "Pronto."
    End Sub

    ''' <summary>
    ''' Deletes from the install folder the Daruma DLLs that the update no longer brings:
    ''' Compartilhar_Pastas_Alternativo removes them from the share and never copies them back.
    ''' </summary>
    Public Sub Deletar_Arquivos_Daruma()
        Try
            For Each Arquivo As String In {"Daruma32.dll", "Daruma32 FS600.dll"}
                If File.Exists(Diretorio_nMivorio & "\" & Arquivo) Then
                    File.Delete(Diretorio_nMivorio & "\" & Arquivo)
                End If
            Next
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the database's structure to Versao. A database older than 1216 is brought to the
    ''' reference database (CnBanco_Limpa, version 1.2.19.13) step by step, one row of
    ''' dgv_Banco_Dados each, with the tables of each version that _cfg.nia_update.XML lists
    ''' above the database's recorded one; any other runs the SQL scripts the update brings in
    ''' Scripts\&lt;Versao&gt; of the install folder. Returns "" when it ran clean, "error" when it
    ''' could not run, or else the path of the file that lists what failed.
    ''' </summary>
    Public Function Atualiza_Scripts(ByVal X_Trigger As Boolean, ByVal Versao As String, ByVal Reatualizar As Boolean) As String
        Dim Inicio_Erros As Integer = Len(Ds_Erros)

        Try
            If versaoAtualDatabase > 0 AndAlso versaoAtualDatabase < 1216 Then

                If CnBanco_Limpa.State <> ADODB.ObjectStateEnum.adStateOpen Then
                    Trata_Erros("BANCO DE DADOS DE REFERÊNCIA NÃO CONECTADO!" & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, False)
                    Return "error"
                End If

                Dim Versao_Database As New Version(Trim(Busca_Campo_Tabela("DS_VERSAO", "DBO.TBL_CONFIGURACOES_SERVER_APP", "", CnBanco)))
                Dim Versao_Conversao As New Version("1.2.19.13")
                Dim Xml_Versoes As New Xml.XmlDocument
                Xml_Versoes.Load(Diretorio_nMivorio & "\_cfg.nia_update.XML")
                Dim Versoes = From No As Xml.XmlNode In Xml_Versoes.SelectNodes("//versoes_disponiveis/versao")
                              Let Versao_Item = New Version(Trim(No.InnerText))
                              Where Versao_Item > Versao_Database AndAlso Versao_Item <= Versao_Conversao
                              Order By Versao_Item
                              Select Nome = Versao_Item.ToString()
                For Each Versao_Item As String In Versoes
                    Load_Tabelas.Pegar_Tabelas(Versao_Item)
                Next
                Load_Views.Pegar_Views(Versao_Conversao.ToString())
                Load_Procedures.Pegar_Procedures()

                Dim Opcoes As New Update_Opcoes(CnBanco, CnBanco_Limpa, Tipos.TDatabase.EMPRESARIAL, X_Trigger)
                Compara_Tabelas.Comparar_Tabelas()
                Atualiza_Tabelas(Opcoes)
                Atualiza_PK(Opcoes)
                Atualiza_FK(Opcoes)
                Atualiza_Indices(Opcoes)
                Atualiza_Triggers(Opcoes)
                Atualiza_Properties(Opcoes)
                Atualiza_Views(Opcoes)
                Atualiza_Views_Criptografadas(Opcoes)
                Atualiza_Procedures(Opcoes)

            Else

                Dim Pasta_Scripts As String = Diretorio_nMivorio & "\Scripts\" & Versao
                If Not Directory.Exists(Pasta_Scripts) Then
                    Trata_Erros("NENHUM SCRIPT DE ATUALIZAÇÃO PARA A VERSÃO " & Versao & "." & vbCrLf & "Pasta: " & Pasta_Scripts, False)
                    Return ""
                End If

                Dim Atualizacao As New Mivorio.Empresarial.UpdateDB.Services.Update(GetConnectionString())
                AddHandler Atualizacao.PercentualAlterado, AddressOf frm_Principal.AtualizarPercentualBanco
                AddHandler Atualizacao.Erro, AddressOf frm_Principal.AtualizarBancoErro
                AddHandler Atualizacao.Concluido, AddressOf frm_Principal.ConcluirBanco
                Atualizacao.ExecutarScripts(Pasta_Scripts)

            End If

            Dim Falhas As String = Mid(Ds_Erros, Inicio_Erros + 1)
            If Trim(Replace(Falhas, vbCrLf, "")) = "" Then
                Return ""
            End If

            Dim Arquivo_Falhas As String = My.Application.Info.DirectoryPath & "\Inconsistencias_Banco_Dados.txt"
            File.WriteAllText(Arquivo_Falhas, Falhas)
            Return Arquivo_Falhas

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return "error"
        End Try
    End Function

    ''' <summary>
    ''' Runs Sql on Conexao with Valores for its "?" markers, in order.
    ''' </summary>
    Public Function Executar_Comando(ByVal Conexao As ADODB.Connection, ByVal Sql As String, ParamArray Valores() As Object) As ADODB.Recordset
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = Conexao
        Cmd.CommandTimeout = Conexao.CommandTimeout
        Cmd.CommandText = Sql
        For Each Valor As Object In Valores
            Cmd.Parameters.Append(Cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 4000, Valor))
        Next
        Return Cmd.Execute()
    End Function

End Module
