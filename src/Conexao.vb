' Opens the program's ADODB connections and builds ADO.NET connection strings, all from shared
' fields in Variaveis. Conectar, Conectar_BD_Arquivos, Conectar_Log and Conectar_CRM copy a server
' address, database, user and decrypted password from a named element of Conexao.XML into
' Variaveis, then open their own connection. Conectar also registers a LinqToDB context factory in
' the IoC kernel. The Get* functions only format strings from those Variaveis values, so they give
' usable text only after an XML-reading method has filled them. The two Limpa methods use fixed
' connection strings and do not read the file.
Imports System.Data.SqlClient
Imports System.Environment
Imports System.Xml
Imports nAtualizador.Procedures
Imports Mivorio.Empresarial.Negocios

Module Conexao

    ''' <summary>
    ''' Uses SqlClient keywords with pooling off, so each SqlConnection opened with this string
    ''' makes its own physical connection; Connect Timeout=0 lets the open wait without limit.
    ''' </summary>
    Function GetConnectionString() As String
        Return String.Format("Data Source={0};Initial Catalog={1};Persist Security Info=True;User ID={2};Password={3};Pooling=False;MultipleActiveResultSets=False;Connect Timeout=0;Encrypt=False;TrustServerCertificate=True", Variaveis.Endereco_Conexao, Variaveis.CnDatabase, Variaveis.User_DB, Variaveis.Senha_DB)
    End Function
    ''' <summary>
    ''' Same settings as GetConnectionString, except that the catalog is the caller's database
    ''' argument rather than Variaveis.CnDatabase.
    ''' </summary>
    Function GetConnectionStringCRM(ByVal database As String) As String
        Return String.Format("Data Source={0};Initial Catalog={1};Persist Security Info=True;User ID={2};Password={3};Pooling=False;MultipleActiveResultSets=False;Connect Timeout=0;Encrypt=False;TrustServerCertificate=True", Variaveis.Endereco_Conexao, database, Variaveis.User_DB, Variaveis.Senha_DB)
    End Function
    ''' <summary>
    ''' Derives the catalog by appending _Historico_Dados to Variaveis.CnDatabase: with CnDatabase
    ''' "Loja" it targets "Loja_Historico_Dados" on the same server with the same credentials.
    ''' </summary>
    Function GetConnectionStringLog() As String
        Return String.Format("Data Source={0};Initial Catalog={1}_Historico_Dados;Persist Security Info=True;User ID={2};Password={3};Pooling=False;MultipleActiveResultSets=False;Connect Timeout=0;Encrypt=False;TrustServerCertificate=True", Variaveis.Endereco_Conexao, Variaveis.CnDatabase, Variaveis.User_DB, Variaveis.Senha_DB)
    End Function
    ''' <summary>
    ''' Ds_Conexao picks the XML element. With "2" the XPath is //conection_2, which matches that
    ''' element at any depth and takes the first one if several exist.
    ''' </summary>
    Function Conectar(ByVal Ds_Conexao As String) As Boolean
        Dim nCriptografia As Cryptografia
        Dim xDoc As XmlDocument
        Dim xnodoConfiguracao As XmlNode
        Dim bResultado As Boolean

        bResultado = False

        Try
            nCriptografia = New Cryptografia()

            xDoc = New XmlDocument()
            ' The path is built from Variaveis.Diretorio_nMivorio, which must already be set; a
            ' missing or malformed file throws, and the method ends in the Catch with False.
            xDoc.Load(Variaveis.Diretorio_nMivorio & "\Conexao.XML")

            xnodoConfiguracao = xDoc.SelectSingleNode("//conection_" & Ds_Conexao)
            ' If the element is missing, the four Variaveis fields keep their earlier values and
            ' the connection is still attempted with them.
            If Not xnodoConfiguracao Is Nothing Then
                ' Children are read by position, not by name: server address, database, user, then
                ' encrypted password. Any extra child node before them, an XML comment included,
                ' shifts every value.
                Variaveis.Endereco_Conexao = xnodoConfiguracao.ChildNodes.Item(0).InnerText
                Variaveis.CnDatabase = xnodoConfiguracao.ChildNodes.Item(1).InnerText
                Variaveis.User_DB = xnodoConfiguracao.ChildNodes.Item(2).InnerText
                ' Only the password passes through Cryptografia; the other three values are used
                ' as stored in the file.
                Variaveis.Senha_DB = nCriptografia.clsCrypto(xnodoConfiguracao.ChildNodes.Item(3).InnerText.ToString, False)
            End If
            frm_Principal.st_Status.Text = "Aguarde... Conectando Servidor."
            ' DoEvents lets the form repaint the status text before Open blocks the UI thread, for
            ' up to the 120-second connection timeout.
            Application.DoEvents()

            ' This OLE DB string stays in Variaveis.CnServidor only until the connection opens,
            ' and is emptied right after.
            Variaveis.CnServidor = "Provider=SQLOLEDB.1;Password = " + Variaveis.Senha_DB + ";Persist Security Info = True; User ID = " + Variaveis.User_DB + " ;Initial Catalog = " + Variaveis.CnDatabase + "; Data Source = " + Variaveis.Endereco_Conexao

            ' ADO does not accept a new ConnectionString on an open
            ' connection, so it is closed first.
            If Variaveis.CnBanco.State = ADODB.ObjectStateEnum.adStateOpen Then Variaveis.CnBanco.Close()

            ' CnBanco is reused rather than replaced with a new ADODB.Connection, so it must
            ' already exist; if it is Nothing, the State check throws and the method returns
            ' False. ConnectionTimeout limits only Open.
            Variaveis.CnBanco.ConnectionTimeout = 120
            ' CommandTimeout 0 means commands never time out.
            Variaveis.CnBanco.CommandTimeout = 0
            ' Server-side cursors keep recordsets on CnBanco fetching from the server, the
            ' opposite of the client cursors on the Limpa connections.
            Variaveis.CnBanco.CursorLocation = ADODB.CursorLocationEnum.adUseServer
            Variaveis.CnBanco.ConnectionString = Variaveis.CnServidor
            Variaveis.CnBanco.Open()

            ' Emptying CnServidor once the connection is open leaves no copy of the
            ' password-bearing string in the shared field.
            Variaveis.CnServidor = String.Empty

            ' The database name is bracket-quoted with any ']' doubled, so "a]b" becomes [a]]b]
            ' and stays one identifier. This runs before the result is set, so if the statement
            ' fails the method returns False even though CnBanco is already open.
            Variaveis.CnBanco.Execute("ALTER DATABASE [" + Replace(Variaveis.CnDatabase, "]", "]]") + "] SET ARITHABORT ON")

            frm_Principal.st_Status.Text = "Pronto."

            ' The result turns True before the IoC step, so a failure while rebinding is reported
            ' through Trata_Erros and the method still returns True.
            bResultado = True

            ' An existing binding is removed first so that repeated calls leave one;
            ' SingleOrDefault throws if more than one was already registered.
            If IoC.Kernel.GetBindings(GetType(Mivorio.Empresarial.BD.BancoContexto)).Any() = True Then
                IoC.Kernel.RemoveBinding(IoC.Kernel.GetBindings(GetType(Mivorio.Empresarial.BD.BancoContexto)).SingleOrDefault)
            End If

            ' ToMethod defers the lambda: Variaveis is read each time a BancoContexto is resolved,
            ' not now, so later changes to those fields, for example by Conectar_Log, reach new
            ' contexts. InTransientScope gives each resolution its own context.
            IoC.Kernel.Bind(Of Mivorio.Empresarial.BD.BancoContexto)().ToMethod(Function(ctx)
                                                                                    Dim options As New LinqToDB.Configuration.LinqToDbConnectionOptionsBuilder
                                                                                    ' This SqlClient string carries a 10-second
                                                                                    ' connection timeout, unlike the 120 seconds on the
                                                                                    ' ADODB connection and the unlimited Connect Timeout
                                                                                    ' of the Get* strings.
                                                                                    options.UseSqlServer($"Password = {Variaveis.Senha_DB}; Persist Security Info = True; User ID ={Variaveis.User_DB}; Initial Catalog ={Variaveis.CnDatabase}; Data Source ={Variaveis.Endereco_Conexao}; timeout = 10;")
                                                                                    Return New Mivorio.Empresarial.BD.BancoContexto(options.Build())
                                                                                End Function).InTransientScope()

        Catch ex As Exception
            ' Trata_Erros receives the message and the current method's name, taken through
            ' reflection; bResultado keeps whatever value it had when the exception occurred.
            Trata_Erros("PROBLEMAS COM ACESSO AO SERVIDOR DE BANCO DE DADOS!" & NewLine & ex.Message & NewLine & _
                        "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)
        End Try

        Return bResultado

    End Function
    ''' <summary>
    ''' Reads the same XML element as Conectar and overwrites the same Variaveis fields, CnDatabase
    ''' included, so calling it changes what GetConnectionString and the IoC binding use afterwards.
    ''' The ADODB catalog, however, is Ds_Database, not the database from the file.
    ''' </summary>
    Function Conectar_BD_Arquivos(ByVal Ds_Database As String, ByVal Ds_Conexao As String) As Boolean
        Dim nCriptografia As Cryptografia
        Dim xDoc As XmlDocument
        Dim xnodoConfiguracao As XmlNode
        Dim bResultado As Boolean

        bResultado = False

        Try
            ' A blank or whitespace-only name falls back to Master; VB's Trim turns Nothing into
            ' an empty string, so Nothing does too.
            If Trim(Ds_Database) = "" Then Ds_Database = "Master"

            nCriptografia = New Cryptografia()

            xDoc = New XmlDocument()
            xDoc.Load(Variaveis.Diretorio_nMivorio & "\Conexao.XML")

            xnodoConfiguracao = xDoc.SelectSingleNode("//conection_" & Ds_Conexao)
            If Not xnodoConfiguracao Is Nothing Then
                Variaveis.Endereco_Conexao = xnodoConfiguracao.ChildNodes.Item(0).InnerText
                Variaveis.CnDatabase = xnodoConfiguracao.ChildNodes.Item(1).InnerText
                Variaveis.User_DB = xnodoConfiguracao.ChildNodes.Item(2).InnerText
                Variaveis.Senha_DB = nCriptografia.clsCrypto(xnodoConfiguracao.ChildNodes.Item(3).InnerText.ToString, False)
            End If
            frm_Principal.st_Status.Text = "Conectando Servidor [Database BD Arquivos]."
            Application.DoEvents()


            Variaveis.CnServidor = "Provider=SQLOLEDB.1;Password = " + Variaveis.Senha_DB + ";Persist Security Info = True; User ID = " + Variaveis.User_DB + " ;Initial Catalog = " + Ds_Database + "; Data Source = " + Variaveis.Endereco_Conexao

            If Variaveis.CnBanco_Arquivos_BD.State = ADODB.ObjectStateEnum.adStateOpen Then Variaveis.CnBanco_Arquivos_BD.Close()
            ' The old connection is closed and then replaced, so code still holding the previous
            ' instance keeps a closed object; the State check still needs the field to be
            ' non-Nothing.
            Variaveis.CnBanco_Arquivos_BD = New ADODB.Connection()

            Variaveis.CnBanco_Arquivos_BD.ConnectionTimeout = 120
            Variaveis.CnBanco_Arquivos_BD.CommandTimeout = 0
            Variaveis.CnBanco_Arquivos_BD.CursorLocation = ADODB.CursorLocationEnum.adUseServer
            Variaveis.CnBanco_Arquivos_BD.ConnectionString = Variaveis.CnServidor
            Variaveis.CnBanco_Arquivos_BD.Open()

            Variaveis.CnServidor = String.Empty

            bResultado = True

        Catch ex As Exception
            Trata_Erros("PROBLEMAS COM ACESSO AO BANCO DE DADOS DE LOG!" & NewLine & ex.Message & NewLine & _
                        "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)
        End Try

        Return bResultado
    End Function
    ''' <summary>
    ''' Same steps as Conectar_BD_Arquivos, applied to CnBanco_Log: a blank name becomes Master, the
    ''' Variaveis credentials and CnDatabase are overwritten from the XML, and the catalog is
    ''' Ds_Database.
    ''' </summary>
    Function Conectar_Log(ByVal Ds_Database As String, ByVal Ds_Conexao As String) As Boolean
        Dim nCriptografia As Cryptografia
        Dim xDoc As XmlDocument
        Dim xnodoConfiguracao As XmlNode
        Dim bResultado As Boolean

        bResultado = False

        Try
            If Trim(Ds_Database) = "" Then Ds_Database = "Master"

            nCriptografia = New Cryptografia()

            xDoc = New XmlDocument()
            xDoc.Load(Variaveis.Diretorio_nMivorio & "\Conexao.XML")

            xnodoConfiguracao = xDoc.SelectSingleNode("//conection_" & Ds_Conexao)
            If Not xnodoConfiguracao Is Nothing Then
                Variaveis.Endereco_Conexao = xnodoConfiguracao.ChildNodes.Item(0).InnerText
                Variaveis.CnDatabase = xnodoConfiguracao.ChildNodes.Item(1).InnerText
                Variaveis.User_DB = xnodoConfiguracao.ChildNodes.Item(2).InnerText
                Variaveis.Senha_DB = nCriptografia.clsCrypto(xnodoConfiguracao.ChildNodes.Item(3).InnerText.ToString, False)
            End If
            frm_Principal.st_Status.Text = "Conectando Servidor [Database Log]."
            Application.DoEvents()


            Variaveis.CnServidor = "Provider=SQLOLEDB.1;Password = " + Variaveis.Senha_DB + ";Persist Security Info = True; User ID = " + Variaveis.User_DB + " ;Initial Catalog = " + Ds_Database + "; Data Source = " + Variaveis.Endereco_Conexao

            If Variaveis.CnBanco_Log.State = ADODB.ObjectStateEnum.adStateOpen Then Variaveis.CnBanco_Log.Close()
            Variaveis.CnBanco_Log = New ADODB.Connection()

            Variaveis.CnBanco_Log.ConnectionTimeout = 120
            Variaveis.CnBanco_Log.CommandTimeout = 0
            Variaveis.CnBanco_Log.CursorLocation = ADODB.CursorLocationEnum.adUseServer
            Variaveis.CnBanco_Log.ConnectionString = Variaveis.CnServidor
            Variaveis.CnBanco_Log.Open()

            Variaveis.CnServidor = String.Empty

            bResultado = True

        Catch ex As Exception
            Trata_Erros("PROBLEMAS COM ACESSO AO BANCO DE DADOS DE LOG!" & NewLine & ex.Message & NewLine & _
                        "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)
        End Try

        Return bResultado
    End Function
    ''' <summary>
    ''' Same pattern again for CnBanco_CRM; once Variaveis is filled, GetConnectionStringCRM can
    ''' build the matching SqlClient string for a given database.
    ''' </summary>
    Function Conectar_CRM(ByVal Ds_Database As String, ByVal Ds_Conexao As String) As Boolean
        Dim nCriptografia As Cryptografia
        Dim xDoc As XmlDocument
        Dim xnodoConfiguracao As XmlNode
        Dim bResultado As Boolean

        bResultado = False

        Try
            If Trim(Ds_Database) = "" Then Ds_Database = "Master"

            nCriptografia = New Cryptografia()

            xDoc = New XmlDocument()
            xDoc.Load(Variaveis.Diretorio_nMivorio & "\Conexao.XML")

            xnodoConfiguracao = xDoc.SelectSingleNode("//conection_" & Ds_Conexao)
            If Not xnodoConfiguracao Is Nothing Then
                Variaveis.Endereco_Conexao = xnodoConfiguracao.ChildNodes.Item(0).InnerText
                Variaveis.CnDatabase = xnodoConfiguracao.ChildNodes.Item(1).InnerText
                Variaveis.User_DB = xnodoConfiguracao.ChildNodes.Item(2).InnerText
                Variaveis.Senha_DB = nCriptografia.clsCrypto(xnodoConfiguracao.ChildNodes.Item(3).InnerText.ToString, False)
            End If
            frm_Principal.st_Status.Text = "Conectando Servidor [Database CRM]."
            Application.DoEvents()


            Variaveis.CnServidor = "Provider=SQLOLEDB.1;Password = " + Variaveis.Senha_DB + ";Persist Security Info = True; User ID = " + Variaveis.User_DB + " ;Initial Catalog = " + Ds_Database + "; Data Source = " + Variaveis.Endereco_Conexao

            If Variaveis.CnBanco_CRM.State = ADODB.ObjectStateEnum.adStateOpen Then Variaveis.CnBanco_CRM.Close()
            Variaveis.CnBanco_CRM = New ADODB.Connection()

            Variaveis.CnBanco_CRM.ConnectionTimeout = 120
            Variaveis.CnBanco_CRM.CommandTimeout = 0
            Variaveis.CnBanco_CRM.CursorLocation = ADODB.CursorLocationEnum.adUseServer
            Variaveis.CnBanco_CRM.ConnectionString = Variaveis.CnServidor
            Variaveis.CnBanco_CRM.Open()

            Variaveis.CnServidor = String.Empty

            bResultado = True

        Catch ex As Exception
            Trata_Erros("PROBLEMAS COM ACESSO AO BANCO DE DADOS DE LOG!" & NewLine & ex.Message & NewLine & _
                        "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)
        End Try

        Return bResultado
    End Function

    ''' <summary>
    ''' Opens CnBanco_Limpa from a fixed connection string and never reads Conexao.XML or the
    ''' Variaveis credentials. versao is appended to the catalog name, so "5" gives Limpa5, and an
    ''' empty or Nothing versao gives Limpa; it is passed ByRef but never changed.
    ''' </summary>
    Function Conectar_Limpa(ByRef versao As String) As Boolean
        Dim bResultado As Boolean

        bResultado = False

        Try

            Dim Ds_Conexao As String

            Ds_Conexao = ""

            Ds_Conexao = "Provider=SQLOLEDB.1;Password=SENHA_AQUI;Persist Security Info = True; User ID = Limpo;Initial Catalog = Limpa" + versao + "; Data Source = servidor-remoto.example,391"

            frm_Principal.st_Status.Text = "Aguarde... Abrindo Conexão Servidor Remoto."
            Application.DoEvents()

            ' Like CnBanco in Conectar, CnBanco_Limpa is reused and must exist before the call.
            If Variaveis.CnBanco_Limpa.State = ADODB.ObjectStateEnum.adStateOpen Then Variaveis.CnBanco_Limpa.Close()

            Variaveis.CnBanco_Limpa.ConnectionTimeout = 120
            ' Unlike the local connections, commands here stop after 120 seconds.
            Variaveis.CnBanco_Limpa.CommandTimeout = 120
            ' Client-side cursors make ADO fetch recordset rows to this machine, the opposite of
            ' the server cursors on the other connections.
            Variaveis.CnBanco_Limpa.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Variaveis.CnBanco_Limpa.ConnectionString = Ds_Conexao
            Variaveis.CnBanco_Limpa.Open()

            Ds_Conexao = String.Empty

            bResultado = True

        Catch ex As Exception
            Trata_Erros("PROBLEMAS COM ACESSO AO SERVIDOR DE BANCO DE DADOS REMOTO!" & NewLine & ex.Message & NewLine & _
                 "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)
        End Try

        Return bResultado
    End Function
    ''' <summary>
    ''' Same as Conectar_Limpa, with the catalog fixed to CRM and CnBanco_Limpa_CRM as the reused
    ''' connection; it takes no version argument.
    ''' </summary>
    Function Conectar_Limpa_CRM() As Boolean
        Dim bResultado As Boolean

        bResultado = False

        Try

            Dim Ds_Conexao As String

            Ds_Conexao = ""

            Ds_Conexao = "Provider=SQLOLEDB.1;Password=SENHA_AQUI;Persist Security Info = True; User ID = Limpo;Initial Catalog = CRM; Data Source = servidor-remoto.example,391"

            frm_Principal.st_Status.Text = "Aguarde... Abrindo Conexão Servidor Remoto - CRM."
            Application.DoEvents()

            If Variaveis.CnBanco_Limpa_CRM.State = ADODB.ObjectStateEnum.adStateOpen Then Variaveis.CnBanco_Limpa_CRM.Close()

            Variaveis.CnBanco_Limpa_CRM.ConnectionTimeout = 120
            ' As in Conectar_Limpa, commands on this connection stop after 120 seconds instead of
            ' never timing out.
            Variaveis.CnBanco_Limpa_CRM.CommandTimeout = 120
            Variaveis.CnBanco_Limpa_CRM.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Variaveis.CnBanco_Limpa_CRM.ConnectionString = Ds_Conexao
            Variaveis.CnBanco_Limpa_CRM.Open()

            Ds_Conexao = String.Empty

            bResultado = True

        Catch ex As Exception
            Trata_Erros("PROBLEMAS COM ACESSO AO SERVIDOR DE BANCO DE DADOS REMOTO!" & NewLine & ex.Message & NewLine & _
                 "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)
        End Try

        Return bResultado
    End Function
End Module
