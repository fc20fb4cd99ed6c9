' Stores files as binary rows in a SQL Server database named ArquivosBD and writes them back to
' disk, grouped by a version string. Verifica_Database makes sure the database and its
' TBL_ARQUIVOS table exist, creating them when missing. Grava_Arquivos_BD uploads the marked grid
' entries and three fixed files through Set_Arquivo_BD, which replaces any row with the same
' version and name. Download_Arquivos_BD writes the stored bytes for the current version to disk
' and runs a backup routine chosen by each row. All methods share the connection
' CnBanco_Arquivos_BD, the version in Ds_Versao_Atual_Database and the status bar of
' frm_Principal.
Imports ADODB
Imports System.IO
Imports Mivorio.Empresarial.UpdateDB
Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib.Zip


Module Database_Arquivos

    ''' <summary>
    ''' Checks in two stages: a server-level connection looks for the database, then a connection
    ''' into the database looks for the table. Each missing object is created. Errors are appended
    ''' to Ds_Erros and not rethrown, so the caller carries on.
    ''' </summary>
    Public Sub Verifica_Database()

        Dim TRs As New ADODB.Recordset
        Try

            frm_Principal.st_Status.Text = "Aguarde... Verificando Diretório Database Arquivos BD."
            Application.DoEvents()

            ' CREATE DATABASE below puts its data and log files in this folder, and it fails if
            ' the folder does not exist.
            If Not Directory.Exists(Diretorio_nMivorio + "\Database\ArquivosBD") Then
                Directory.CreateDirectory(Diretorio_nMivorio + "\Database\ArquivosBD")
            End If

            ' The empty database name opens a server-level connection, which is enough for the
            ' server-wide sys.sysdatabases lookup.
            Call Conectar_BD_Arquivos("", frm_Principal.cmb_Conexao.Text)

            frm_Principal.Cursor = Cursors.WaitCursor

            frm_Principal.st_Status.Text = "Aguarde... Verificando Database Arquivos BD."
            Application.DoEvents()

            Dim Sql As String = ""

            Dim ComandoSQL As String = ""
            Dim Database_Name As String = "ArquivosBD"

            ' Both files go in the ArquivosBD folder as ArquivosBD_Data.MDF and
            ' ArquivosBD_Log.LDF, with no size limit and 10% growth.
            ComandoSQL = "CREATE DATABASE [" & Database_Name & "] ON  PRIMARY " & vbCrLf & _
                    "( NAME = N'" & Database_Name & "_Data', FILENAME = N'" & Diretorio_nMivorio + "\Database\ArquivosBD\" & Database_Name & "_Data.MDF', MAXSIZE = UNLIMITED, FILEGROWTH = 10%) " & vbCrLf & _
                    " LOG ON  " & vbCrLf & _
                    "( NAME = N'" & Database_Name & "_Log', FILENAME = N'" & Diretorio_nMivorio + "\Database\ArquivosBD\" & Database_Name & "_Log.LDF', MAXSIZE = UNLIMITED, FILEGROWTH = 10%)"

            Dim ComandoSQL_Parametros As String = ""

            ' These options are applied only right after the database is created, so an existing
            ' database keeps whatever settings it has.
            ComandoSQL_Parametros = "ALTER DATABASE [" & Database_Name & "] SET COMPATIBILITY_LEVEL = 90 " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET ANSI_NULL_DEFAULT OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET ANSI_NULLS OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET ANSI_PADDING OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET ANSI_WARNINGS OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET ARITHABORT OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET AUTO_CLOSE ON  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET AUTO_CREATE_STATISTICS ON  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET AUTO_SHRINK OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET AUTO_UPDATE_STATISTICS ON  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET CURSOR_CLOSE_ON_COMMIT OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET CURSOR_DEFAULT  GLOBAL  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET CONCAT_NULL_YIELDS_NULL OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET NUMERIC_ROUNDABORT OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET QUOTED_IDENTIFIER OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET RECURSIVE_TRIGGERS OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET DISABLE_BROKER  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET AUTO_UPDATE_STATISTICS_ASYNC OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET DATE_CORRELATION_OPTIMIZATION OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET TRUSTWORTHY OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET ALLOW_SNAPSHOT_ISOLATION OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET PARAMETERIZATION SIMPLE  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET READ_COMMITTED_SNAPSHOT OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET HONOR_BROKER_PRIORITY OFF  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET READ_WRITE  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET RECOVERY SIMPLE " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET MULTI_USER  " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET PAGE_VERIFY TORN_PAGE_DETECTION   " & vbCrLf & _
            "ALTER DATABASE [" & Database_Name & "] SET DB_CHAINING OFF "

            Dim ComandoSQL_Tabela As String = ""

            ' The leading USE switches the server-level connection into the new database, so the
            ' table is not created in the default one. CD_ARQUIVO is an identity starting at 1,
            ' and X_ATUALIZAR defaults to 1.
            ComandoSQL_Tabela = "Use [" & Database_Name & "]  " & vbCrLf & _
            "CREATE TABLE [dbo].[TBL_ARQUIVOS](  " & vbCrLf & _
            "	[CD_ARQUIVO] [int] IDENTITY(1,1) NOT NULL,  " & vbCrLf & _
            "	[DS_NOME_ARQUIVO] [varchar](500) NOT NULL,  " & vbCrLf & _
            "	[DS_NOME_ARQUIVO_FULL] [varchar](500) NOT NULL,  " & vbCrLf & _
            "	[NR_TAMANHO_ARQUIVO] [decimal](18,2) NOT NULL DEFAULT 0,  " & vbCrLf & _
            "	[X_ATUALIZAR] [bit] NOT NULL DEFAULT 1,  " & vbCrLf & _
            "	[DS_EXTENSAO_ARQUIVO] [varchar](10) NOT NULL,  " & vbCrLf & _
            "	[IM_ARQUIVO] [varbinary](MAX) NOT NULL,  " & vbCrLf & _
            "	[DS_VERSAO] [varchar](50) NOT NULL,  " & vbCrLf & _
            "	[DS_VERSAO_ATUALIZADOR] [varchar](50) NOT NULL,  " & vbCrLf & _
            "	[DS_PASTA_BACKUP] [varchar](100) NOT NULL,  " & vbCrLf & _
            "	[NR_TIPO_BACKUP] [int] NOT NULL DEFAULT 0,  " & vbCrLf & _
            "	[DT_VERSAO] [datetime] NOT NULL,  " & vbCrLf & _
            "  CONSTRAINT [PK_TBL_ARQUIVOS] PRIMARY KEY CLUSTERED   " & vbCrLf & _
            "(  " & vbCrLf & _
            "	[CD_ARQUIVO] ASC  " & vbCrLf & _
            ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]  " & vbCrLf & _
            ") ON [PRIMARY]  "

            With TRs

                .ActiveConnection = CnBanco_Arquivos_BD
                ' A client-side cursor makes RecordCount return the real row count instead of -1,
                ' and both branch tests below depend on that count.
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                If .State = ADODB.ObjectStateEnum.adStateOpen Then
                    .Close()
                End If

                Sql = "SELECT * FROM SYS.SYSDATABASES WHERE NAME = '" + Database_Name + "'"

                .Open(Sql)

                Sql = String.Empty

                ' No matching row means the database is absent. The three batches must then run in
                ' this order: create the database, set its options, create the table.
                If .RecordCount <= 0 Then

                    frm_Principal.st_Status.Text = "Aguarde... Criando Database Arquivos BD."
                    Application.DoEvents()

                    CnBanco_Arquivos_BD.Execute(ComandoSQL)

                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Database Arquivos BD."
                    Application.DoEvents()

                    CnBanco_Arquivos_BD.Execute(ComandoSQL_Parametros)

                    frm_Principal.st_Status.Text = "Aguarde... Criando Tabela Arquivos BD."
                    Application.DoEvents()

                    CnBanco_Arquivos_BD.Execute(ComandoSQL_Tabela)

                Else

                    ' The connection is reopened inside ArquivosBD so that
                    ' INFORMATION_SCHEMA.TABLES lists that database's tables. The recordset is
                    ' then pointed at the new connection object.
                    Call Conectar_BD_Arquivos(Database_Name, frm_Principal.cmb_Conexao.Text)

                    .ActiveConnection = CnBanco_Arquivos_BD

                    frm_Principal.st_Status.Text = "Aguarde... Buscando Tabela Arquivos BD."
                    Application.DoEvents()

                    If .State = ADODB.ObjectStateEnum.adStateOpen Then
                        .Close()
                    End If

                    Sql = "SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'TBL_ARQUIVOS'"

                    .Open(Sql)

                    Sql = String.Empty

                    ' Only a missing table is created; an existing TBL_ARQUIVOS is left as it is,
                    ' whatever its columns.
                    If .RecordCount <= 0 Then

                        frm_Principal.st_Status.Text = "Aguarde... Criando Tabela Arquivos BD."
                        Application.DoEvents()

                        CnBanco_Arquivos_BD.Execute(ComandoSQL_Tabela)

                    End If

                End If

                .Close()

            End With

            TRs = Nothing
            frm_Principal.Cursor = Cursors.Default

        Catch ex As Exception

            ' The cursor is restored and the recordset closed before the error text is appended,
            ' so a failure does not leave the form in the wait state.
            frm_Principal.Cursor = Cursors.Default
            If TRs IsNot Nothing AndAlso TRs.State = ADODB.ObjectStateEnum.adStateOpen Then TRs.Close()
            Ds_Erros += "MÉTODO: " + System.Reflection.MethodBase.GetCurrentMethod().Name + vbCrLf & _
                        "Falha ao Gerar Database Arquivos BD - " + ex.Message + vbCrLf

        End Try

    End Sub

    ''' <summary>
    ''' Uses Get_Versao_Database to read the current version, then stores each grid entry flagged
    ''' Atualizar whose file exists in the base directory, with that entry's backup type and backup
    ''' folder. Entries whose file is missing are skipped silently.
    ''' </summary>
    Public Sub Grava_Arquivos_BD(ByVal Versao As String)

        Try

            ' This must run first: Set_Arquivo_BD tags rows and deletes old ones using
            ' Ds_Versao_Atual_Database, but it does not read the version itself.
            Call Get_Versao_Database()

            For i As Integer = 0 To Lista_Grid_Arquivos.Count - 1

                If Lista_Grid_Arquivos.Item(i).Atualizar = True Then

                    If File.Exists(Diretorio_nMivorio & "\" & Lista_Grid_Arquivos.Item(i).Arquivo) Then

                        Call Set_Arquivo_BD(Diretorio_nMivorio + "\" & Lista_Grid_Arquivos.Item(i).Arquivo, _
                                            Lista_Grid_Arquivos.Item(i).Arquivo, _
                                            Lista_Grid_Arquivos.Item(i).Backup, _
                                            Lista_Grid_Arquivos.Item(i).Pasta_Backup)

                    End If

                End If

            Next

            ' The three fixed files are stored after the grid entries. The zip gets backup type
            ' Arquivo; the XML and the exe get Nenhum.
            If File.Exists(Diretorio_nMivorio + "\_cfg.nia_update.XML") Then

                Call Set_Arquivo_BD(Diretorio_nMivorio + "\_cfg.nia_update.XML", _
                                   "_cfg.nia_update.XML", _
                                   Tipos.TBackup.Nenhum, "")

            End If

            If File.Exists(Diretorio_nMivorio + "\nAtualizador.zip") Then

                Call Set_Arquivo_BD(Diretorio_nMivorio + "\nAtualizador.zip", _
                                   "nAtualizador.zip", _
                                   Tipos.TBackup.Arquivo, "")

            End If

            If File.Exists(Diretorio_nMivorio + "\nAtualizador.exe") Then

                Call Set_Arquivo_BD(Diretorio_nMivorio + "\nAtualizador.exe", _
                                   "nAtualizador.exe", _
                                   Tipos.TBackup.Nenhum, "")

            End If

        Catch ex As Exception

            Call Trata_Erros(ex.Message + vbCrLf + _
                             "Natureza do Evento: " + Reflection.MethodBase.GetCurrentMethod().Name, True)

        End Try

    End Sub

    ''' <summary>
    ''' Stores a file with replace semantics: the existing row for the same version and full name is
    ''' deleted, then a new one is inserted. Storing "a.dll" twice under one version therefore
    ''' leaves a single row. Errors go to Ds_Erros, so a loop calling this continues with the next
    ''' file.
    ''' </summary>
    Public Sub Set_Arquivo_BD(ByVal Path_Arquivo As String, _
                                    ByVal Nome_Arquivo As String, _
                                    ByVal Tipo_Backup As Tipos.TBackup, _
                                    ByVal Pasta_Backup As String)

        Try

            frm_Principal.st_Status.Text = "Aguarde... Iniciando Gravação Arquivo BD."
            Application.DoEvents()

            Dim TRs As New ADODB.Recordset
            Dim Sql As String = ""

            Dim Arquivo As FileInfo = New FileInfo(Path_Arquivo)

            Dim X_Atualizar As Boolean = True

            Select Case Nome_Arquivo

                ' These three names are stored with X_ATUALIZAR = 0; every other name gets 1.
                Case "nServerApp.exe", "_cfg.nia_update.XML", "nAtualizador.exe"

                    X_Atualizar = False

            End Select

            ' Single quotes are doubled, so names such as "o'x.dll" stay inside the SQL string
            ' literal.
            Call CnBanco_Arquivos_BD.Execute("DELETE FROM " + _
                                             "DBO.TBL_ARQUIVOS " + _
                                             "WHERE DS_VERSAO = '" + Replace(Ds_Versao_Atual_Database, "'", "''") + "' " & _
                                             "AND DS_NOME_ARQUIVO_FULL = '" + Replace(Nome_Arquivo, "'", "''") + "'")

            With TRs

                .ActiveConnection = CnBanco_Arquivos_BD
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                ' CD_ARQUIVO starts at 1, so this query returns no rows. It still opens an
                ' updatable recordset with the table's columns, ready for AddNew.
                Sql = "SELECT * FROM DBO.TBL_ARQUIVOS WHERE (CD_ARQUIVO = 0)"
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                Sql = String.Empty

                .AddNew()

                If Not Trim(Path_Arquivo) = "" Then

                    Dim Str_Stream As FileStream = New FileStream(Path_Arquivo, FileMode.Open, FileAccess.Read)
                    ' VB declares an array by its upper bound, so Length - 1 gives exactly Length
                    ' bytes, and the whole file is read in one call.
                    Dim Bytes(Str_Stream.Length - 1) As Byte

                    Str_Stream.Read(Bytes, 0, Bytes.Length)
                    Str_Stream.Close()

                    .Fields("IM_ARQUIVO").Value = Bytes

                End If

                ' The extension is removed from the name, so "nAtualizador.exe" becomes
                ' "nAtualizador" while the full name goes in the next field.
                .Fields("DS_NOME_ARQUIVO").Value = Replace(Nome_Arquivo, System.IO.Path.GetExtension(Path_Arquivo), "")
                .Fields("DS_NOME_ARQUIVO_FULL").Value = Nome_Arquivo
                ' The size is stored in megabytes; for example, 3,145,728 bytes / 1024 / 1024 =
                ' 3.00, kept to two places by decimal(18,2).
                .Fields("NR_TAMANHO_ARQUIVO").Value = CDbl((Arquivo.Length / 1024.0F) / 1024.0F)
                .Fields("DS_EXTENSAO_ARQUIVO").Value = System.IO.Path.GetExtension(Path_Arquivo)
                .Fields("DS_VERSAO").Value = Ds_Versao_Atual_Database
                .Fields("DS_VERSAO_ATUALIZADOR").Value = Ds_Versao_Atualizador_Local
                .Fields("DS_PASTA_BACKUP").Value = Pasta_Backup
                .Fields("NR_TIPO_BACKUP").Value = Tipo_Backup
                .Fields("X_ATUALIZAR").Value = X_Atualizar
                ' DT_VERSAO comes from Busca_DataHora_Servidor rather than the local clock.
                .Fields("DT_VERSAO").Value = Busca_DataHora_Servidor(1)

                .Update()

            End With

            TRs = Nothing


        Catch ex As Exception

            Ds_Erros += "MÉTODO: " + System.Reflection.MethodBase.GetCurrentMethod().Name + vbCrLf & _
                        "Falha ao Gerar Database Arquivos BD - " + ex.Message + vbCrLf

        End Try

    End Sub

    ''' <summary>
    ''' Rows are filtered by the current version and, when a name is given, by that name too; an
    ''' empty name selects every file of the version. With X_Atualizador set, the existing copy is
    ''' first moved to nAtualizador_OLD.exe. Each step of that move ignores its own failure.
    ''' </summary>
    Public Sub Download_Arquivos_BD(ByVal X_Atualizador As Boolean, ByVal Nome_Arquivo As String)

        Try

            ' The version is read first, so the filter below uses the database's current one.
            Call Get_Versao_Database()

            Dim Sql_Complemento As String = "(DS_VERSAO = '" + Replace(Ds_Versao_Atual_Database, "'", "''") + "')"

            If Not Trim(Nome_Arquivo) = "" Then

                Sql_Complemento += " AND (DS_NOME_ARQUIVO_FULL = '" + Replace(Nome_Arquivo, "'", "''") + "')"

            End If

            If X_Atualizador Then

                Try

                    ' File.Move throws when the target already exists, so any earlier
                    ' nAtualizador_OLD.exe is deleted first.
                    If File.Exists(Diretorio_nMivorio + "\nAtualizador_OLD.exe") Then

                        File.Delete(Diretorio_nMivorio + "\nAtualizador_OLD.exe")

                    End If

                Catch

                End Try

                Try

                    If File.Exists(Diretorio_nMivorio + "\" + Nome_Arquivo) Then

                        File.Move(Diretorio_nMivorio + "\" + Nome_Arquivo, Diretorio_nMivorio + "\nAtualizador_OLD.exe")

                    End If

                Catch

                End Try

            End If

            ' When Nome_Arquivo is empty, this path is the directory plus a backslash. File.Exists
            ' returns false for a directory, so nothing is deleted.
            If File.Exists(Diretorio_nMivorio + "\" + Nome_Arquivo) Then

                File.Delete(Diretorio_nMivorio + "\" + Nome_Arquivo)

            End If

            frm_Principal.st_Status.Text = "Aguarde... Pesquisando Arquivos BD."
            Application.DoEvents()

            Dim TRs As New ADODB.RecordsetClass
            Dim Sql As String = ""

            With TRs

                .ActiveConnection = CnBanco_Arquivos_BD
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient

                Sql = "SELECT * FROM DBO.TBL_ARQUIVOS WHERE " + Sql_Complemento
                ' A client-side cursor again gives RecordCount its true value for the test below.
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                Sql = String.Empty

                '---------------------------------------------------------------------------
                'Se Existe Arquivo Atualizar no Database ArquivosBD

                If .RecordCount > 0 Then

                    Do While .EOF = False

                        ' Every row colors the same grid row, Nr_Atualizacao_Atual, which is not
                        ' changed in this loop. The download color is later replaced by the
                        ' completed color and 100 percent.
                        frm_Principal.dgv_Arquivos.Rows(Nr_Atualizacao_Atual).DefaultCellStyle.BackColor = Cor_Download

                        Dim Bytes As Byte() = .Fields("IM_ARQUIVO").Value

                        '---------------------------------------------------------------------------
                        'Exclui o Arquivo do Diretório

                        If File.Exists(Diretorio_nMivorio & "\" & .Fields("DS_NOME_ARQUIVO_FULL").Value) Then

                            File.Delete(Diretorio_nMivorio & "\" & .Fields("DS_NOME_ARQUIVO_FULL").Value)

                        End If

                        ' The old file is deleted first because OpenOrCreate does not truncate.
                        ' Without the delete, a shorter new file would keep trailing bytes of the
                        ' old one.
                        Dim Str_Stream As FileStream = New FileStream(Diretorio_nMivorio & "\" & .Fields("DS_NOME_ARQUIVO_FULL").Value, FileMode.OpenOrCreate, FileAccess.ReadWrite)

                        Str_Stream.Write(Bytes, 0, Bytes.Length)

                        Str_Stream.Close()

                        Bytes = Nothing

                        frm_Principal.dgv_Arquivos.Rows(Nr_Atualizacao_Atual).DefaultCellStyle.BackColor = Cor_Concluido
                        frm_Principal.dgv_Arquivos.Rows(Nr_Atualizacao_Atual).Cells("Percentual").Value = 100

                        Application.DoEvents()

                        ' The backup routine runs after the file is written and is chosen by the
                        ' row's NR_TIPO_BACKUP. A row with Nenhum matches none of the three
                        ' checks.
                        If CInt(.Fields("NR_TIPO_BACKUP").Value) = Tipos.TBackup.Arquivo Then

                            Call Backup_Arquivos()

                        End If

                        If CInt(.Fields("NR_TIPO_BACKUP").Value) = Tipos.TBackup.Diretorio Then

                            Call Backup_Diretorio()

                        End If

                        If CInt(.Fields("NR_TIPO_BACKUP").Value) = Tipos.TBackup.Pasta Then

                            Call Backup_Pasta()

                        End If

                        .MoveNext()

                    Loop

                End If

            End With

            TRs = Nothing

        Catch ex As Exception

            ' Unlike Set_Arquivo_BD, failures here go to Trata_Erros with the method name instead
            ' of being appended to Ds_Erros.
            Call Trata_Erros(ex.Message + vbCrLf + _
                             "Natureza do Evento: " + Reflection.MethodBase.GetCurrentMethod().Name, True)

        End Try

    End Sub

    Private Sub Descompactar_ZIP()

    End Sub


End Module
