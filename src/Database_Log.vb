' Makes sure a companion history database exists on the server, named after the main connection's
' database plus "_Historico_Dados" and holding a TBL_LOG table and a SEL_LOG view, then copies the
' main database's log rows into it once. Verifica_Database_Log first connects CnBanco_Log through
' Conectar_Log and looks the history database up in the server catalog. If it is absent, it
' creates the database, its options, the table and the DT_LOG default, then reconnects to the
' history database to add the column and the view. If it is present, it reconnects first and
' creates or refreshes only what it needs. Deleta_E_Recria_Tabelas_Ja_Existentes_De_Log and the
' import then run against the reconnected CnBanco_Log, and failures are appended to the shared
' Ds_Erros text instead of being raised.
Imports ADODB
Module Database_Log

    Public Sub Verifica_Database_Log()
        Dim mRecordset_DB As New ADODB.Recordset
        Try
            frm_Principal.st_Status.Text = "Aguarde... Verificando Diretório Database Log."
            Application.DoEvents()
            ' The FILENAME paths in the CREATE DATABASE text below point into this Database\Log
            ' folder.
            If Not IO.Directory.Exists(Diretorio_nMivorio & "\Database\Log") Then
                IO.Directory.CreateDirectory(Diretorio_nMivorio & "\Database\Log")
            End If
            Conectar_Log("", frm_Principal.cmb_Conexao.Text)


            frm_Principal.Cursor = Cursors.WaitCursor
            frm_Principal.st_Status.Text = "Aguarde... Verificando Database Log."
            Application.DoEvents()

            Dim Sql As String = ""
            ' Example: if CnBanco.DefaultDatabase is "Loja", the history database is
            ' "Loja_Historico_Dados", so CnBanco must already be open on the main database before
            ' this runs.
            Dim Nome_Database_Log As String = CnBanco.DefaultDatabase & "_Historico_Dados"

            Dim mSql As String = ""
            mSql = "CREATE DATABASE [" & Nome_Database_Log & "] ON  PRIMARY " & vbCrLf &
                    "( NAME = N'" & Nome_Database_Log & "_Data', FILENAME = N'" & Diretorio_nMivorio & "\Database\Log\" & Nome_Database_Log & "_Data.MDF', MAXSIZE = UNLIMITED, FILEGROWTH = 10%) " & vbCrLf &
                    " LOG ON  " & vbCrLf &
                    "( NAME = N'" & Nome_Database_Log & "_Log', FILENAME = N'" & Diretorio_nMivorio & "\Database\Log\" & Nome_Database_Log & "_Log.LDF', MAXSIZE = UNLIMITED, FILEGROWTH = 10%)"

            Dim Parametros_Database_Log As String = ""
            ' Each statement names the database explicitly, so the whole batch works while the
            ' connection is still not switched to the new database.
            Parametros_Database_Log = "ALTER DATABASE [" & Nome_Database_Log & "] SET COMPATIBILITY_LEVEL = 90 " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET ANSI_NULL_DEFAULT OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET ANSI_NULLS OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET ANSI_PADDING OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET ANSI_WARNINGS OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET ARITHABORT OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET AUTO_CLOSE ON  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET AUTO_CREATE_STATISTICS ON  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET AUTO_SHRINK OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET AUTO_UPDATE_STATISTICS ON  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET CURSOR_CLOSE_ON_COMMIT OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET CURSOR_DEFAULT  GLOBAL  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET CONCAT_NULL_YIELDS_NULL OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET NUMERIC_ROUNDABORT OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET QUOTED_IDENTIFIER OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET RECURSIVE_TRIGGERS OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET  DISABLE_BROKER  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET AUTO_UPDATE_STATISTICS_ASYNC OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET DATE_CORRELATION_OPTIMIZATION OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET TRUSTWORTHY OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET ALLOW_SNAPSHOT_ISOLATION OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET PARAMETERIZATION SIMPLE  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET READ_COMMITTED_SNAPSHOT OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET HONOR_BROKER_PRIORITY OFF  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET  READ_WRITE  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET RECOVERY FULL  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET  MULTI_USER  " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET PAGE_VERIFY TORN_PAGE_DETECTION   " & vbCrLf &
                   "ALTER  DATABASE [" & Nome_Database_Log & "] SET DB_CHAINING OFF "

            ' The leading Use switches the batch into the history database, which lets the table
            ' be created before Conectar_Log reconnects; DS_DATABASE_LOG records which source
            ' database a row came from.
            Dim TBL_LOG As String = "Use [" & Nome_Database_Log & "]  " & vbCrLf &
                                  "CREATE TABLE [dbo].[TBL_LOG](  " & vbCrLf &
                                  vbTab + "[CD_LOG] [int] IDENTITY(1,1) NOT NULL,  " & vbCrLf &
                                  vbTab + "[CD_USUARIO] [int] NOT NULL,  " & vbCrLf &
                                  vbTab + "[CD_LOG_EMPRESARIAL] [int] NULL,  " & vbCrLf &
                                  vbTab + "[CD_CHAVE_TABELA] [int] NOT NULL,  " & vbCrLf &
                                  vbTab + "[CD_FORMULARIO] [int] NOT NULL,  " & vbCrLf &
                                  vbTab + "[DS_FORMULARIO] [varchar](100) NOT NULL,  " & vbCrLf &
                                  vbTab + "[DS_NOMEFORM] [varchar](200) NOT NULL,  " & vbCrLf &
                                  vbTab + "[DT_LOG] [datetime] NOT NULL,  " & vbCrLf &
                                  vbTab + "[DS_CAMPO] [varchar](100) NOT NULL,  " & vbCrLf &
                                  vbTab + "[DS_LOGIN] [varchar](30) NULL,  " & vbCrLf &
                                  vbTab + "[DS_DADOS_ATUAIS] [varchar](5000) NOT NULL,  " & vbCrLf &
                                  vbTab + "[DS_DADOS_ANTERIORES] [varchar](5000) NOT NULL,  " & vbCrLf &
                                  vbTab + "[DS_TABELA] [varchar](100) NOT NULL,  " & vbCrLf &
                                  vbTab + "[DS_DATABASE_LOG] [varchar](100) NOT NULL DEFAULT 'nGestao',  " & vbCrLf &
                                  " CONSTRAINT [PK_TBL_LOG] PRIMARY KEY CLUSTERED   " & vbCrLf &
                                  "(  " & vbCrLf &
                                  vbTab + "[CD_LOG] ASC  " & vbCrLf &
                                  ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]  " & vbCrLf &
                                  ") ON [PRIMARY]  "

            Dim TBL_LOG_DT_LOG As String = ""
            ' Runs only right after TBL_LOG is created in either branch, so the named default is
            ' never added twice to the same table.
            TBL_LOG_DT_LOG = "Use [" & Nome_Database_Log & "]  " & vbCrLf &
                                "ALTER TABLE [dbo].[TBL_LOG] " & vbCrLf &
                                "ADD CONSTRAINT [DF_TBL_LOG_DT_LOG] DEFAULT (GETDATE()) FOR [DT_LOG] "

            ' Has no Use prefix, so it must run after CnBanco_Log points at the history database.
            ' DS_CAMPO_EXTENSO drops a prefix from DS_CAMPO: "TXT_NOME" does not start with X, so
            ' it is read from position 5 as "NOME"; "X_ATIVO" starts with X, so it is read from
            ' position 3 as "ATIVO".
            Dim VIEW_LOG As String = "CREATE VIEW dbo.SEL_LOG AS SELECT CD_LOG, CD_USUARIO, CD_LOG_EMPRESARIAL, CD_CHAVE_TABELA, CD_FORMULARIO, DS_FORMULARIO, DS_NOMEFORM, DT_LOG, DS_CAMPO, DS_DADOS_ATUAIS, DS_DADOS_ANTERIORES, DS_TABELA, DS_LOGIN, DS_DATABASE_LOG, CASE WHEN SUBSTRING(DS_CAMPO, 1, 1) <> 'X' THEN SUBSTRING(DS_CAMPO, 5, LEN(DS_CAMPO)) ELSE SUBSTRING(DS_CAMPO, 3, LEN(DS_CAMPO)) END AS DS_CAMPO_EXTENSO FROM dbo.TBL_LOG"

            ' Each entry runs in its own Try with errors ignored, so a statement that fails
            ' because the column already exists (the freshly created TBL_LOG already has
            ' DS_DATABASE_LOG) does not stop the rest.
            Dim TBL_LOG_DS_DATABASE_LOG() As String = {"ALTER TABLE [dbo].[TBL_LOG] " & vbCrLf &
                                                         "ADD [DS_DATABASE_LOG] [varchar](50) DEFAULT 'nGestao' NOT NULL "}

            mRecordset_DB.ActiveConnection = CnBanco_Log
            ' A client-side cursor makes RecordCount report the real row count; a server-side
            ' forward-only cursor would report -1, so every "RecordCount <= 0" test below depends
            ' on this line.
            mRecordset_DB.CursorLocation = CursorLocationEnum.adUseClient

            If mRecordset_DB.State = ADODB.ObjectStateEnum.adStateOpen Then mRecordset_DB.Close()
            Sql = "SELECT * FROM SYS.SYSDATABASES WHERE NAME = '" & Replace(Nome_Database_Log, "'", "''") & "'"
            mRecordset_DB.Open(Sql, , CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            Sql = String.Empty

            ' No catalog row means the whole chain is built in this order: database, options,
            ' table, DT_LOG default, reconnect, column additions, then the view, because the view
            ' lands in whatever database the connection is on.
            If mRecordset_DB.RecordCount <= 0 Then
                frm_Principal.st_Status.Text = "Aguarde... Criando Database Log."
                Application.DoEvents()
                CnBanco_Log.Execute(mSql)

                frm_Principal.st_Status.Text = "Aguarde... Atualizando Database Log."
                Application.DoEvents()
                CnBanco_Log.Execute(Parametros_Database_Log)

                frm_Principal.st_Status.Text = "Aguarde... Criando Tabela Log."
                Application.DoEvents()
                CnBanco_Log.Execute(TBL_LOG)

                frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabela Log."
                Application.DoEvents()
                CnBanco_Log.Execute(TBL_LOG_DT_LOG)

                Conectar_Log(Nome_Database_Log, frm_Principal.cmb_Conexao.Text)
                ' Rebinding the recordset makes the later queries on mRecordset_DB go through the
                ' reconnected CnBanco_Log.
                mRecordset_DB.ActiveConnection = CnBanco_Log

                Dim v_Cont As Long
                For v_Cont = 0 To TBL_LOG_DS_DATABASE_LOG.Length - 1
                    Try
                        frm_Principal.st_Status.Text = "Aguarde... Alterações Database Log."
                        CnBanco_Log.Execute(TBL_LOG_DS_DATABASE_LOG(v_Cont))
                    Catch

                    End Try
                Next

                frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabela Log."
                Application.DoEvents()
                CnBanco_Log.Execute(VIEW_LOG)

            Else


                ' With the database already present, the connection is switched first so the
                ' INFORMATION_SCHEMA checks below see the history database's own table and view.
                Conectar_Log(Nome_Database_Log, frm_Principal.cmb_Conexao.Text)
                mRecordset_DB.ActiveConnection = CnBanco_Log

                frm_Principal.st_Status.Text = "Aguarde... Buscando Tabela Log."
                Application.DoEvents()
                If mRecordset_DB.State = ADODB.ObjectStateEnum.adStateOpen Then mRecordset_DB.Close()
                Sql = "SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'TBL_LOG'"
                mRecordset_DB.Open(Sql, , CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                If mRecordset_DB.RecordCount <= 0 Then

                    frm_Principal.st_Status.Text = "Aguarde... Criando Tabela Log."
                    Application.DoEvents()
                    CnBanco_Log.Execute(TBL_LOG)

                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabela Log."
                    Application.DoEvents()
                    CnBanco_Log.Execute(TBL_LOG_DT_LOG)
                End If

                Dim v_Cont2 As Long
                ' This runs on every start, so new entries in the array are applied to databases
                ' that already exist; errors from columns that are already there are swallowed.
                For v_Cont2 = 0 To TBL_LOG_DS_DATABASE_LOG.Length - 1
                    Try
                        frm_Principal.st_Status.Text = "Aguarde... Alterações Database Log."
                        Application.DoEvents()
                        CnBanco_Log.Execute(TBL_LOG_DS_DATABASE_LOG(v_Cont2))
                    Catch

                    End Try
                Next

                frm_Principal.st_Status.Text = "Aguarde... Buscando View Log."
                Application.DoEvents()
                If mRecordset_DB.State = ADODB.ObjectStateEnum.adStateOpen Then mRecordset_DB.Close()
                Sql = "SELECT * FROM INFORMATION_SCHEMA.VIEWS WHERE TABLE_NAME = 'SEL_LOG'"
                mRecordset_DB.Open(Sql, , CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                ' The view is created when it is missing; otherwise the same text is turned into
                ' ALTER VIEW, so SEL_LOG is reset to VIEW_LOG's definition on every run.
                If mRecordset_DB.RecordCount <= 0 Then
                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabela Log."
                    Application.DoEvents()
                    CnBanco_Log.Execute(VIEW_LOG)

                Else

                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabela Log."
                    Application.DoEvents()
                    CnBanco_Log.Execute(Replace(VIEW_LOG, "CREATE VIEW dbo.SEL_LOG ", "ALTER VIEW dbo.SEL_LOG "))

                End If
            End If
            ' Both branches have switched CnBanco_Log to the history database by now.
            Deleta_E_Recria_Tabelas_Ja_Existentes_De_Log()
            ' An imported row carries CD_LOG_EMPRESARIAL > 0 and the source database name, so
            ' finding even one such row marks this source as already imported.
            If mRecordset_DB.State = ADODB.ObjectStateEnum.adStateOpen Then mRecordset_DB.Close()
            Sql = "SELECT TOP 1 CD_LOG FROM TBL_LOG WHERE CD_LOG_EMPRESARIAL > 0 AND DS_DATABASE_LOG = '" & Replace(CnBanco.DefaultDatabase, "'", "''") & "'"
            mRecordset_DB.Open(Sql, , CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            Sql = String.Empty

            If mRecordset_DB.RecordCount <= 0 Then
                ' One-time bulk copy of the source's SEL_LOG: the source CD_LOG goes into
                ' CD_LOG_EMPRESARIAL while TBL_LOG assigns a new identity, so source row 42
                ' becomes a new row with CD_LOG_EMPRESARIAL 42. Later source rows are not copied
                ' by this step, and if the source is empty nothing is marked, so the next run
                ' tries again.
                CnBanco_Log.Execute("INSERT INTO DBO.TBL_LOG (CD_USUARIO, CD_LOG_EMPRESARIAL, DS_DATABASE_LOG,  " &
                                    "            CD_CHAVE_TABELA, CD_FORMULARIO, DS_FORMULARIO, DS_NOMEFORM, DT_LOG, DS_CAMPO, DS_DADOS_ATUAIS, DS_DADOS_ANTERIORES, DS_TABELA, DS_LOGIN)" & vbCrLf &
                                    "SELECT                   CD_USUARIO, CD_LOG,        '" & Replace(CnBanco.DefaultDatabase, "'", "''") & "', CD_CHAVE_TABELA, CD_FORMULARIO, DS_FORMULARIO, DS_NOMEFORM, DT_LOG, DS_CAMPO, DS_DADOS_ATUAIS, DS_DADOS_ANTERIORES, DS_TABELA, DS_LOGIN FROM [" & Replace(CnBanco.DefaultDatabase, "]", "]]") & "].DBO.SEL_LOG")

            End If
            mRecordset_DB.Close()
            mRecordset_DB = Nothing

            frm_Principal.Cursor = Cursors.Default
        Catch ex As Exception
            ' The exception is not rethrown: the cursor is restored, the recordset is closed if
            ' open, and the method name and message are appended to Ds_Erros so the caller carries
            ' on.
            frm_Principal.Cursor = Cursors.Default
            If mRecordset_DB IsNot Nothing AndAlso mRecordset_DB.State = ADODB.ObjectStateEnum.adStateOpen Then mRecordset_DB.Close()
            Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf &
                                                                                             "Falha ao Gerar Database Log - " & ex.Message & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Drops TBL_SAT_ASSINATURA and TBL_SAT_ATIVACAO from CnBanco_Log's current database only when
    ''' they hold no rows, so the caller must run it after the reconnect to the history database.
    ''' Each statement sits in its own Try with errors ignored: if the first table does not exist
    ''' its SELECT fails, and the second drop is still attempted.
    ''' </summary>
    Public Sub Deleta_E_Recria_Tabelas_Ja_Existentes_De_Log()
        Try
            Try
                CnBanco_Log.Execute("IF NOT EXISTS(SELECT * FROM TBL_SAT_ASSINATURA) BEGIN" & vbTab & "DROP TABLE TBL_SAT_ASSINATURA END")
            Catch ex As Exception

            End Try

            Try
                CnBanco_Log.Execute("IF NOT EXISTS(SELECT * FROM TBL_SAT_ATIVACAO) BEGIN" & vbTab & "DROP TABLE TBL_SAT_ATIVACAO END")
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Failures are reported the same way as in Verifica_Database_Log, by appending to
            ' Ds_Erros.
            Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf &
                                                                                         "Falha ao Gerar Database Log - " & ex.Message & vbCrLf
        End Try
    End Sub

End Module
