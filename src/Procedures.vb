Imports System.IO
Imports System.Xml

Module Procedures

    ''' <summary>
    ''' Shows Mensagem as an error icon to the left of Campo and stores a text for the caller in the
    ''' shared txt_DescCampo. ErrorProvider.SetError treats an empty string as no error, so an empty
    ''' Mensagem clears the icon. In that case txt_DescCampo takes the control's current text
    ''' instead. Callers therefore use this one call both to flag a field and to clear it.
    ''' </summary>
    Public Sub Provider_Erro(ByVal Provider As ErrorProvider, ByVal Campo As System.Windows.Forms.Control, ByVal Mensagem As String)
        Try
            Provider.SetIconAlignment(Campo, ErrorIconAlignment.MiddleLeft)
            Provider.SetError(Campo, Mensagem)
            If Mensagem <> "" Then
                txt_DescCampo = Mensagem
            Else
                txt_DescCampo = Campo.Text
            End If
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the control that received focus a lavender background. Only Comando 0 also writes Info
    ''' to the main form's status bar. Any other value changes the colour alone, so callers pass a
    ''' non-zero value when the status text must stay as it is.
    ''' </summary>
    Public Sub ComFocus(ByVal Campo As System.Windows.Forms.Control, ByVal Info As String, ByVal Comando As Integer)
        Try
            Campo.BackColor = Color.Lavender
            Select Case Comando
                Case 0
                    frm_Principal.st_Status.Text = Info
            End Select
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Restores a white background when a control loses focus. Tipo 1 and 2 do the same thing. Any
    ''' other value leaves the colour set by ComFocus in place.
    ''' </summary>
    Public Sub SemFocus(ByVal Campo As System.Windows.Forms.Control, ByVal Tipo As Byte)
        Try
            Select Case Tipo
                Case 1
                    Campo.BackColor = Color.White
                Case 2
                    Campo.BackColor = Color.White
            End Select
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Central error sink for every routine in this module. Each message is appended, with a line
    ''' break, to the shared Ds_Erros text, which keeps growing for the whole session. A critical
    ''' message box is shown unless X_Exibir_Mensagem is False; the schema routines further down
    ''' pass False, so their failures are only collected and never shown.
    ''' </summary>
    Public Sub Trata_Erros(ByVal Erro As String, Optional ByVal X_Exibir_Mensagem As Boolean = True)
        Try
            ' Resets the cursor first, so a wait cursor left by the failing routine does not stay
            ' up behind the message box.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            'CRIA NOVA LINHA PARA EXIBIR PROBLEMAS OCORRIDOS APOS A MSG DE ERRO ABRANGENTE
            Ds_Erros &= Erro & vbCrLf
            'EXIBI ERRO ABRANGENTE
            If X_Exibir_Mensagem Then
                MsgBox("OCORREU UMA FALHA: " & Erro, MsgBoxStyle.Critical, My.Application.Info.Title)
            End If
        Catch
            ' Reached only if the logging itself fails. It then reports through the legacy Err
            ' object instead of calling this routine again, which avoids endless recursion.
            MsgBox("ERRO DESCONHECIDO: " & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each accented Portuguese letter with its plain form, one character at a time, and
    ''' copies every other character unchanged. For an empty palavra the loop never runs and Texto
    ''' is never assigned, so the result is Nothing rather than an empty string.
    ''' </summary>
    Public Function TirarAcento(ByVal palavra As String) As String
        Dim Texto As String
        Dim MantemAcento As String
        Dim TiraAcento As String

        ' The two strings are parallel tables: the character at position i of MantemAcento maps to
        ' position i of TiraAcento, so both must keep the same length and order. Example: in
        ' "ação", ç sits at index 22 of the first string and index 22 of the second is c, while ã
        ' at index 2 maps to a, giving "acao".
        MantemAcento = "áàãâäéèêëíìîïóòõôöúùûüçÁÀÃÂÄÉÈÊËÍÌÎÏÓÒÕÖÔÚÙÛÜÇ"
        TiraAcento = "aaaaaeeeeiiiiooooouuuucAAAAAEEEEIIIIOOOOOUUUUC"

        ' The index is looked up twice per accented character, once to test and once to map. A
        ' character not in the table, such as a digit, a space or any other diacritic, passes
        ' straight through the Else branch.
        For X = 0 To palavra.Length - 1
            'VERIFICA SE TEM ACENTO
            If MantemAcento.IndexOf(Convert.ToChar(palavra.Substring(X, 1))) >= 0 Then
                Dim indice = MantemAcento.IndexOf(Convert.ToChar(palavra.Substring(X, 1)))
                Texto += TiraAcento.Substring(indice, 1)
            Else
                Texto += palavra.Substring(X, 1)
            End If
        Next

        'RETORNA VALOR COM OS ACENTOS TIRADOS
        Return Texto
    End Function

    Public Function Busca_Identity(ByVal Tabela As String) As Long

        Dim Rst_Ident As ADODB.Recordset
        Dim Identy As Long = 0

        Try

            ' Return Nothing in a function returning Long returns 0, the same value the other
            ' failure paths produce.
            If Len(Tabela) = 0 Then
                Return Nothing
            End If

            frm_Principal.st_Status.Text = "Aguarde... Buscando Código da Tabela."
            Application.DoEvents()

            Rst_Ident = New ADODB.Recordset
            Dim Sql As String = ""

            With Rst_Ident
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' @@IDENTITY reports the latest identity created in the session for any table,
                ' including tables filled by triggers. The value therefore belongs to whatever
                ' insert ran last on CnBanco.
                Sql = "SELECT @@IDENTITY AS CD_IDENTY"
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                If Not IsDBNull(.Fields("CD_IDENTY").Value) Then
                    Identy = .Fields("CD_IDENTY").Value
                End If

                .Close()
            End With

            Rst_Ident = Nothing
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Busca_Identity = Identy

    End Function

    ''' <summary>
    ''' Reads the database server's clock with GETDATE() and trims it according to Comando: 1 date
    ''' only, 2 hour and minute, 3 hour, minute and second, 4 date and time to the second, 5 the raw
    ''' value. Trimming works by formatting to text and parsing back with CDate, so the parse
    ''' follows the current culture. Any other Comando, or a failure reported through Trata_Erros,
    ''' leaves the function at the default Date value.
    ''' </summary>
    Public Function Busca_DataHora_Servidor(ByVal Comando As Byte) As Date

        'ABRE ROTINA DE ERROS
        Try

            Dim Rst_DT As New ADODB.Recordset
            Dim Sql As String = ""

            With Rst_DT
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                Sql = "SELECT GETDATE() As DT_SERVIDOR"
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                'VERIFICA O CONTEUDO DECLARADO EM CASO COM O RECORDSET
                Select Case Comando
                    ' Only the dd/MM/yyyy part survives the format, so a server value at
                    ' 14:35:27.123 comes back as the same day at 00:00:00. CDate must read the
                    ' text day-first for the day and the month to stay in place.
                    Case 1
                        'RETORNA DATA SEM HORAS
                        Busca_DataHora_Servidor = CDate(Format(.Fields("DT_SERVIDOR").Value, "dd/MM/yyyy"))
                    ' CDate on a time-only text such as "14:35" yields a Date on the minimum Date
                    ' day. Cases 2 and 3 therefore carry only a time of day and must not be
                    ' compared with full date values.
                    Case 2
                        'RETORNA HORAS COM MINUTOS
                        Busca_DataHora_Servidor = CDate(Format(.Fields("DT_SERVIDOR").Value, "HH:mm"))
                    Case 3
                        'RETORNA HORAS COM MINUTOS E SEGUNDOS
                        Busca_DataHora_Servidor = CDate(Format(.Fields("DT_SERVIDOR").Value, "HH:mm:ss"))
                    ' Same as case 5 except that milliseconds are dropped; for example,
                    ' 14:35:27.123 comes back as 14:35:27.
                    Case 4
                        'RETORNA DATA E HORAS COM MINUTOS E SEGUNDOS
                        Busca_DataHora_Servidor = CDate(Format(.Fields("DT_SERVIDOR").Value, "dd/MM/yyyy HH:mm:ss"))
                    Case 5
                        'RETORNA DATA E HORA DO SERVIDOR SEM FORMATACAO
                        Busca_DataHora_Servidor = CDate(.Fields("DT_SERVIDOR").Value)
                End Select

                .Close()

            End With

            Rst_DT = Nothing
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Function

    ''' <summary>
    ''' Publishes the files marked for update into three share folders in turn. Pass 1 writes to
    ''' Atualizacao\Versoes\&lt;text of cmb_Versoes&gt;, pass 2 to Atualizacao and pass 3 to
    ''' Atualizacao\Versoes. Each pass copies every Lista_Grid_Arquivos entry that is flagged
    ''' Atualizar and exists in the install folder, then _cfg.nia_update.XML, nAtualizador.zip and
    ''' nAtualizador.exe. The combo must already hold a version, which Configuracao_Atualizacao
    ''' supplies; with an empty text the first pass writes into Atualizacao\Versoes itself.
    ''' </summary>
    Public Sub Compartilhar_Pastas()
        Try

            'ROTINA PARA COPIAR DA PASTA DE ATUALIZAÇÃO E VERSAO SELECIONADA, PARA A PASTA DE COMPARTILHAMENTO DO SISTEMA
            '*****************************************************

            'GERADOR DE ARQUIVOS VERIFICA SE TEM DIRETORIO ATUALIZAÇÃO/VERSÃO , SE NÃO TIVER PASTA MANDA CRIAR, JUNTO COM TODOS OS ARQUIVOS
            'GERADOR DE ARQUIVOS, VERIFICA SE EXISTE ARQUIVO E COPIA PARA PASTA COMPARTILHAMENTO

            Dim Caminho As String = ""

            'DEFINE PASTA DO COMPARTILHAMENTO
            Caminho = Variaveis.Diretorio_nMivorio & "\Atualizacao\Versoes\" & frm_Principal.cmb_Versoes.Text & "\"

            'MONTA A ESTRUTURA COMPLETA PARA COMPARTILHAR OS ARQUIVOS
            For X As Integer = 0 To 2

                frm_Principal.st_Status.Text = "Aguarde... Criando Pastas de Compartilhamento."
                Application.DoEvents()

                ' CreateDirectory builds every missing parent as well, so the first pass can
                ' create the whole Atualizacao\Versoes\<version> chain at once.
                If Not IO.Directory.Exists(Caminho) Then
                    IO.Directory.CreateDirectory(Caminho)
                End If

                'JOGA ARQUIVOS NO COMPARTILHAMENTO SE ESTIVER NA LISTA DE ARQUIVOS GRID COMPARTILHAR
                For i As Integer = 0 To Lista_Grid_Arquivos.Count - 1

                    ' Entries with Atualizar off are skipped. An entry whose file is missing from
                    ' the install folder is skipped silently too, and any copy already in the
                    ' share stays as it was.
                    If (Lista_Grid_Arquivos(i).Atualizar) Then

                        If IO.File.Exists(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos.Item(i).Arquivo) Then

                            ' File.Copy without the overwrite flag throws when the target exists,
                            ' so the old copy is deleted first. Every file in this module follows
                            ' this delete-then-copy pattern.
                            If IO.File.Exists(Caminho & Lista_Grid_Arquivos.Item(i).Arquivo) Then
                                IO.File.Delete(Caminho & Lista_Grid_Arquivos.Item(i).Arquivo)
                            End If

                            IO.File.Copy(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos.Item(i).Arquivo, Caminho & Lista_Grid_Arquivos.Item(i).Arquivo)

                        End If

                    End If

                Next

                'COPIANDO OS ARQUIVENCO PARA VERIFICAÇÃO DE VERSÃO
                If IO.File.Exists(Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML") Then

                    If IO.File.Exists(Caminho & "\_cfg.nia_update.XML") Then
                        IO.File.Delete(Caminho & "\_cfg.nia_update.XML")
                    End If

                    IO.File.Copy(Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML", Caminho & "\_cfg.nia_update.XML")
                End If

                If IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador.zip") Then

                    If IO.File.Exists(Caminho & "\nAtualizador.zip") Then
                        IO.File.Delete(Caminho & "nAtualizador.zip")
                    End If

                    IO.File.Copy(Variaveis.Diretorio_nMivorio & "\nAtualizador.zip", Caminho & "nAtualizador.zip")
                End If


                ' nAtualizador.exe is removed from the share even when there is no source to
                ' replace it. The XML and the zip above differ: their old copies are removed only
                ' when a new one is present.
                If IO.File.Exists(Caminho & "\nAtualizador.exe") Then
                    IO.File.Delete(Caminho & "nAtualizador.exe")
                End If

                'ESTOU COPIANDO A ATUALIZAÇÃO DO ATUALIZADOR TAMBÉM PARA PASTA ATUALIZAÇÃO E ATUALIZAÇÃO/VERSÃO
                If IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe") Then
                    IO.File.Copy(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe", Caminho & "nAtualizador.exe")
                End If

                ' The target for the next pass is chosen at the end of the current one: after pass
                ' 0 it is the share root Atualizacao, after pass 1 it is Atualizacao\Versoes. Pass
                ' 2 leaves Caminho unchanged because the loop then ends.
                If X = 0 Then
                    Caminho = Variaveis.Diretorio_nMivorio & "\Atualizacao\"
                End If

                If X = 1 Then
                    Caminho = Variaveis.Diretorio_nMivorio & "\Atualizacao\Versoes\"
                End If

            Next


        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the Atualizacao share directly from the install folder, without per-version
    ''' subfolders. For each package archive present it first wipes the folder that archive's
    ''' contents go into. It then recreates the folder tree, replaces executables and libraries by
    ''' delete-then-copy, and extracts the archives with ZipFileExample.Zip.ExtractAll. A folder is
    ''' wiped only when its archive exists, so content from an earlier run stays whenever no new
    ''' archive was downloaded. This routine must run before Excluir_Arquivos_ZIP, which deletes the
    ''' archives read here.
    ''' </summary>
    Public Sub Compartilhar_Pastas_Alternativo()
        Try

            'ROTINA PARA COPIAR DA PASTA DE ATUALIZAÇÃO E VERSAO SELECIONADA, PARA A PASTA DE COMPARTILHAMENTO DO SISTEMA
            '*****************************************************

            'GERADOR DE ARQUIVOS VERIFICA SE TEM DIRETORIO ATUALIZAÇÃO/VERSÃO , SE NÃO TIVER PASTA MANDA CRIAR, JUNTO COM TODOS OS ARQUIVOS
            'GERADOR DE ARQUIVOS, VERIFICA SE EXISTE ARQUIVO E COPIA PARA PASTA COMPARTILHAMENTO


            'MONTA A ESTRUTURA COMPLETA PARA COMPARTILHAR OS ARQUIVOS

            frm_Principal.st_Status.Text = "Aguarde... Criando Pastas de Compartilhamento."
            Application.DoEvents()

            'COPIANDO OS ARQUIVENCO PARA VERIFICAÇÃO DE VERSÃO
            If IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\_cfg.nia_update.XML") Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\_cfg.nia_update.XML")
            End If

            ' The old XML in the share was deleted unconditionally just above. When the install
            ' folder has no XML, the share is therefore left without this file.
            If IO.File.Exists(Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML") Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML", Variaveis.Diretorio_nMivorio & "\Atualizacao\_cfg.nia_update.XML")
            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Rel. Gráficos."
            Application.DoEvents()
            ' DirectoryInfo.Delete(True) removes the folder together with all its files and
            ' subfolders. Clearing it before extraction means files dropped from the new archive
            ' do not linger in the share.
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\relatorios.zip")) Then

                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Grafico")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Grafico")
                    LtoBeDeleted.Delete(True)
                End If

            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Rel. Textos."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\relatorios_texto.zip")) Then

                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Texto")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Texto")
                    LtoBeDeleted.Delete(True)
                End If

            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas NF-e."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nfe.zip")) Then

                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFe\Schemas")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFe\Schemas")
                    LtoBeDeleted.Delete(True)
                End If

            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas CT-e."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\cte.zip")) Then

                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\CTe\Schemas")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\CTe\Schemas")
                    LtoBeDeleted.Delete(True)
                End If

            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - CC-e."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\cce.zip")) Then

                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\CCe\Schemas")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\CCe\Schemas")
                    LtoBeDeleted.Delete(True)
                End If

            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - MD-e."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\mde.zip")) Then

                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\MDe\Schemas")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\MDe\Schemas")
                    LtoBeDeleted.Delete(True)
                End If

            End If

            ' A single nfse.zip covers several schema folders under NFSe\Schemas, so each
            ' subfolder is wiped separately. NFSe\Schemas itself is kept and refilled by the
            ' single extraction further down.
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nfse.zip")) Then

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas Fly."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\FlyNota")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\FlyNota")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas Boa Nota."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\BoaNota")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\BoaNota")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas Ginfes."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\Ginfes")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\Ginfes")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas ISS Net."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\IssNet")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\IssNet")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas Nota Control."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\NotaControl")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\NotaControl")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas DSFNET."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\DSFNET")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\DSFNET")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas WEBISS."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\WEBISS")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\WEBISS")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas ISSINTEL."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\ISSINTEL")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\ISSINTEL")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas PUBLICA."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\PUBLICA")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\PUBLICA")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas EQUIPLANO."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\EQUIPLANO")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\EQUIPLANO")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas GOVBR."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\GOVBR")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\GOVBR")
                    LtoBeDeleted.Delete(True)
                End If

                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Schemas DUETO."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\DUETO")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas\DUETO")
                    LtoBeDeleted.Delete(True)
                End If

            End If


            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Ajuda.zip")) Then
                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Ajuda."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ajuda")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ajuda")
                    LtoBeDeleted.Delete(True)
                End If

                ' The recursive delete above has already removed the folder, so this second check
                ' normally finds nothing to do. Directory.Delete without the recursive flag
                ' succeeds only on an empty folder.
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ajuda")) Then

                    IO.Directory.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ajuda")
                End If
            End If

            'DELETA ARQUIVOS DO CR RUNTIME, PARA COPIAR NOVAMENTE
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\CRRuntime.zip")) Then
                frm_Principal.st_Status.Text = "Aguarde... Verificando Pasta Compartilhamento - Cristal Reports."
                Application.DoEvents()
                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Cristal")) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Atualizacao\Cristal")
                    LtoBeDeleted.Delete(True)
                End If

                If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Cristal")) Then

                    IO.Directory.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Cristal")
                End If
            End If

            frm_Principal.st_Status.Text = "Aguarde... Criando Pastas de Compartilhamento."
            Application.DoEvents()
            ' Recreates the folders wiped above so that every later extraction has an existing
            ' destination. CreateDirectory on the deeper paths also creates Atualizacao\rpt and
            ' the other intermediate levels.
            If Not IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao") Then
                IO.Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\Atualizacao")
            End If

            If Not IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Grafico") Then
                IO.Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Grafico")
            End If

            If Not IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Texto") Then
                IO.Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Texto")
            End If

            If Not IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFe\Schemas") Then
                IO.Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFe\Schemas")
            End If

            If Not IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\CTe\Schemas") Then
                IO.Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\Atualizacao\CTe\Schemas")
            End If

            If Not IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas") Then
                IO.Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas")
            End If

            If Not IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ajuda") Then
                IO.Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ajuda")
            End If

            'TRATAR EXE PRINCIPAIS
            '*****************************************************************************************
            'DELETA ARQUIVOS ANTERIORES
            '*****************************************************************************************
            frm_Principal.st_Status.Text = "Aguarde... Excluindo Arquivos de Compartilhamento - Anteriores."
            Application.DoEvents()

            ' Old executables are removed from the share before the copy step. An executable no
            ' longer present in the install folder therefore disappears from the share instead of
            ' staying at an old version.
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\nAtualizador.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\nAtualizador.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarialCereais.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarialCereais.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\prj_PDV.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\prj_PDV.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial_PDV.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial_PDV.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarialCTE.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarialCTE.exe")
            End If

            frm_Principal.st_Status.Text = "Aguarde... Gerando Arquivos de Compartilhamento - EXE."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe", Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe", Variaveis.Diretorio_nMivorio & "\Atualizacao\nAtualizador.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCereais.exe")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCereais.exe", Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarialCereais.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCTE.exe")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCTE.exe", Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarialCTE.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\prj_PDV.exe")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\prj_PDV.exe", Variaveis.Diretorio_nMivorio & "\Atualizacao\prj_PDV.exe")
            End If

            ' This executable is deleted again after the copy step and has no copy above. The
            ' share therefore finishes without it, whatever the install folder holds.
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial_PDV.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial_PDV.exe")
            End If

            'ARQUIVOS DE RELATORIOS
            '*****************************************************************************************
            frm_Principal.st_Status.Text = "Aguarde... Gerando Arquivos de Compartilhamento - Relatórios."
            Application.DoEvents()
            ' Each archive extracts into the folder wiped and recreated earlier. An archive absent
            ' from the install folder leaves its share folder as it was.
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\relatorios.zip")) Then
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\relatorios.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Grafico")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\relatorios_texto.zip")) Then
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\relatorios_texto.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao\rpt\Texto")
            End If

            'ARQUIVOS DE AJUDA
            '*****************************************************************************************
            frm_Principal.st_Status.Text = "Aguarde... Gerando Arquivos de Compartilhamento - Ajuda."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Ajuda.zip")) Then
                ' Help is extracted into the share root, not into Atualizacao\Ajuda, so its
                ' entries land by their own stored paths. The Ajuda folder created above is
                ' refilled only if the archive stores its files under that folder name.
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\Ajuda.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao")
            End If

            'ARQUIVOS DE SCHEMAS DE WS
            '*****************************************************************************************
            frm_Principal.st_Status.Text = "Aguarde... Gerando Arquivos de Compartilhamento - Schemas WS."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nfe.zip")) Then
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\nfe.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao\NFe\Schemas")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\cce.zip")) Then
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\cce.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao\CCe\Schemas")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\mde.zip")) Then
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\mde.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao\MDe\Schemas")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nfse.zip")) Then
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\nfse.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao\NFSe\Schemas")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\cte.zip")) Then
                ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\cte.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao\CTe\Schemas")
            End If

            'ARQUIVOS DLL
            '*******************************************************************************************
            'TRATAR DLL
            '*****************************************************************************************
            '*****************************************************************************************
            'DELETA ARQUIVOS ANTERIORES
            '*****************************************************************************************
            frm_Principal.st_Status.Text = "Aguarde... Excluindo Arquivos de Compartilhamento - DLL Aplicação."
            Application.DoEvents()
            ' The delete list and the copy list below are separate runs. A name deleted here
            ' without a matching copy below is removed from the share for good, so adding a
            ' library means adding it to both lists.
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial_Arquivos.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial_Arquivos.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\SummaryDataGrid.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\SummaryDataGrid.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\FirebirdSql.Data.FirebirdClient.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\FirebirdSql.Data.FirebirdClient.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\FirebirdSql.Data.FirebirdClient.UnitTests.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\FirebirdSql.Data.FirebirdClient.UnitTests.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\ICSharpCode.SharpZipLib.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\ICSharpCode.SharpZipLib.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\DllInscE32.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\DllInscE32.dll")
            End If


            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\sq.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\sq.exe")
            End If

            frm_Principal.st_Status.Text = "Aguarde... Gerando Arquivos de Compartilhamento - DLL Aplicação."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial_Arquivos.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial_Arquivos.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\nMivorioEmpresarial_Arquivos.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\SummaryDataGrid.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\SummaryDataGrid.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\SummaryDataGrid.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\FirebirdSql.Data.FirebirdClient.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\FirebirdSql.Data.FirebirdClient.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\FirebirdSql.Data.FirebirdClient.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\FirebirdSql.Data.FirebirdClient.UnitTests.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\FirebirdSql.Data.FirebirdClient.UnitTests.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\FirebirdSql.Data.FirebirdClient.UnitTests.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\ICSharpCode.SharpZipLib.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\ICSharpCode.SharpZipLib.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\ICSharpCode.SharpZipLib.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\sq.exe")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\sq.exe", Variaveis.Diretorio_nMivorio & "\Atualizacao\sq.exe")
            End If

            'DELETA ARQUIVOS ANTERIORES
            '*****************************************************************************************
            frm_Principal.st_Status.Text = "Aguarde... Excluindo Arquivos de Compartilhamento - DLL ECF."
            Application.DoEvents()
            ' As with the application libraries, any name deleted here without a matching copy in
            ' the next run leaves the share without that file.
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaFI32.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaFI32.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaFiscal.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaFiscal.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaMFD2.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaMFD2.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaMFD.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaMFD.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Bematech.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Bematech.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Bematech.Fiscal.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Bematech.Fiscal.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\CONVECF.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\CONVECF.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Daruma32.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Daruma32.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Daruma32 FS600.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Daruma32 FS600.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\DarumaFrameWork.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\DarumaFrameWork.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\DLLG2.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\DLLG2.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\elgin.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\elgin.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ghdl32.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Ghdl32.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\InterfaceEpson.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\InterfaceEpson.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\itextsharp.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\itextsharp.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Leitura.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Leitura.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\LeituraMFDBin.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\LeituraMFDBin.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\libeay32.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\libeay32.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\PcScale.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\PcScale.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\sign_bema.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\sign_bema.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\Swmfd.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\Swmfd.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\MRG.Controls.UI.dll")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\MRG.Controls.UI.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Atualizacao\ConfigECF.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Atualizacao\ConfigECF.exe")
            End If

            frm_Principal.st_Status.Text = "Aguarde... Gerando Arquivos de Compartilhamento - DLL ECF."
            Application.DoEvents()
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\BemaFI32.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\BemaFI32.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaFI32.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\BemaFiscal.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\BemaFiscal.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaFiscal.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\BemaMFD2.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\BemaMFD2.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaMFD2.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\BemaMFD.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\BemaMFD.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\BemaMFD.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Bematech.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\Bematech.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\Bematech.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Bematech.Fiscal.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\Bematech.Fiscal.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\Bematech.Fiscal.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\CONVECF.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\CONVECF.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\CONVECF.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\DarumaFrameWork.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\DarumaFrameWork.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\DarumaFrameWork.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\DLLG2.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\DLLG2.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\DLLG2.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\elgin.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\elgin.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\elgin.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Ghdl32.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\Ghdl32.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\Ghdl32.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\InterfaceEpson.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\InterfaceEpson.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\InterfaceEpson.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\itextsharp.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\itextsharp.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\itextsharp.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Leitura.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\Leitura.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\Leitura.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\LeituraMFDBin.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\LeituraMFDBin.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\LeituraMFDBin.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\libeay32.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\libeay32.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\libeay32.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\PcScale.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\PcScale.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\PcScale.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\sign_bema.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\sign_bema.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\sign_bema.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Swmfd.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\Swmfd.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\Swmfd.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\MRG.Controls.UI.dll")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\MRG.Controls.UI.dll", Variaveis.Diretorio_nMivorio & "\Atualizacao\MRG.Controls.UI.dll")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\ConfigECF.exe")) Then
                IO.File.Copy(Variaveis.Diretorio_nMivorio & "\ConfigECF.exe", Variaveis.Diretorio_nMivorio & "\Atualizacao\ConfigECF.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\CRRuntime.zip")) Then

                ' A zero-length runtime archive is skipped, so an empty download never reaches
                ' ExtractAll. Its old share folder was still wiped earlier, because that step
                ' checks only whether the archive exists.
                If (New IO.FileInfo(Variaveis.Diretorio_nMivorio & "\CRRuntime.zip").Length > 0) Then
                    ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\CRRuntime.zip", Variaveis.Diretorio_nMivorio & "\Atualizacao")
                End If

            End If

            ' The status returns to the ready text only on success. On a failure the last progress
            ' text stays on the bar while Trata_Erros reports the error.
            frm_Principal.st_Status.Text = "Pronto."
            Application.DoEvents()

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


    ''' <summary>
    ''' Cleans the install folder of the downloaded archives, the SQL update script, the other
    ''' listed leftovers and the Temp folder. The share builders and the Backup routines all test
    ''' for these files, so calling this before them leaves them nothing to extract. Every delete is
    ''' guarded by an existence check, so a second call has no further effect. The first failing
    ''' delete jumps to Trata_Erros, and the remaining files stay in place.
    ''' </summary>
    Public Sub Excluir_Arquivos_ZIP()
        Try

            frm_Principal.st_Status.Text = "Aguarde... Excluindo Arquivos de Downloads .Zip."
            Application.DoEvents()

            'EXCLUI ARQUIVOS ANTERIOREMENTE GERADOS
            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nAtualizador.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador_Alternativo.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nAtualizador_Alternativo.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCereais.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCereais.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCTE.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCTE.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\prj_PDV.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\prj_PDV.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\relatorios.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\relatorios.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\relatorios_texto.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\relatorios_texto.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nfe.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nfe.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\cce.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\cce.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\mde.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\mde.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nfse.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nfse.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\cte.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\cte.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\sql_update.sql")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\sql_update.sql")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\ServerApp.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\ServerApp.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nServerApp_OLD.exe")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nServerApp_OLD.exe")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\cqs.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\cqs.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Ajuda.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\Ajuda.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial_Arquivos.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial_Arquivos.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioCRM.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\nMivorioCRM.zip")
            End If

            If (IO.File.Exists(Variaveis.Diretorio_nMivorio & "\CRRuntime.zip")) Then
                IO.File.Delete(Variaveis.Diretorio_nMivorio & "\CRRuntime.zip")
            End If

            ' Removes the whole Temp tree, files and subfolders, recursively.
            If (IO.Directory.Exists(Variaveis.Diretorio_nMivorio & "\Temp")) Then
                Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\Temp")
                LtoBeDeleted.Delete(True)
            End If

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Loads _cfg.nia_update.XML from the install folder, stores the two published version numbers
    ''' and fills cmb_Versoes with the upgrade targets. Nothing happens when the file is absent, and
    ''' the combo keeps its previous contents. Ds_Versao_Atual_Database must hold a parseable
    ''' version before the call. Otherwise the Version constructor throws after the combo was
    ''' cleared, and the list stays empty.
    ''' </summary>
    Public Sub Configuracao_Atualizacao()
        Try
            'VERIFICAR , LER E POPULAR COMBO
            '*************************************************************************************************
            If File.Exists(Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML") Then

                Dim VarArquivo = Variaveis.Diretorio_nMivorio & "\_cfg.nia_update.XML"
                Dim VXmlDoc As New XmlDocument          'delcara arquvio xml
                VXmlDoc.Load(VarArquivo)
                ' The // XPath matches the first versoes element anywhere in the document.
                Dim VXmlNoC As XmlNode = VXmlDoc.SelectSingleNode("//versoes")

                'LER VERSÕES DISPONÍVEIS PARA DETERMIANAÇÃO DO UPGRADE
                'POR PADRÃO Ds_Versao_Atual_Database DEVE SEMPRE TRATAR DE UMA VERSÃO PADRÃO COM os ULTIMOS 2 VALORES ZERADO
                If Not VXmlNoC Is Nothing Then
                    ' Values are read by position: the first two child nodes of versoes become the
                    ' available version and the updater version. Their order in the file matters,
                    ' and any comment or other node placed before them shifts the values. Fewer
                    ' than two children throws into the catch.
                    Ds_Versao_Disponivel_FTP = VXmlNoC.ChildNodes(0).InnerText
                    Ds_Versao_Atualizador_FTP = VXmlNoC.ChildNodes(1).InnerText
                    ' Saves the document straight back to the same path with the content it was
                    ' loaded with.
                    VXmlDoc.Save(VarArquivo)
                End If

                VXmlNoC = VXmlDoc.SelectSingleNode("//versoes/versoes_disponiveis")

                If Not VXmlNoC Is Nothing Then
                    frm_Principal.cmb_Versoes.Items.Clear()

                    ' Only versao entries with tipo='0' are offered; other tipo values are
                    ' ignored. The combo lists them in the order they have in the file.
                    Dim nodes As XmlNodeList = VXmlDoc.SelectNodes("//versoes_disponiveis/versao[@tipo='0']")

                    Dim versaoAtual = New Version(Ds_Versao_Atual_Database)
                    ' When Url_Remota contains a fixed development host, the base-version filter
                    ' below is switched off, so that server also lists intermediate builds.
                    Dim ehVersaoDevTeste = Url_Remota.Contains("devserver.example:9000")

                    For Each n As XmlNode In nodes
                        Dim valor = n.InnerText.Trim
                        Dim versaoDisponivel As Version
                        ' Entries that do not parse as a Version are skipped instead of failing
                        ' the whole list.
                        If Version.TryParse(valor, versaoDisponivel) Then
                            If X_Teste OrElse versaoDisponivel >= versaoAtual Then
                                If ehVersaoDevTeste OrElse EhVersaoBase(versaoDisponivel) Then frm_Principal.cmb_Versoes.Items.Add(valor)
                            End If
                        End If
                    Next
                End If

                ' The first listed version becomes the default selection, and Compartilhar_Pastas
                ' later uses it as a folder name.
                If frm_Principal.cmb_Versoes.Items.Count > 0 Then frm_Principal.cmb_Versoes.SelectedIndex = 0

            End If
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' A base version has Build and Revision both equal to 0. An entry written with only two parts,
    ''' such as 2.6, has Build and Revision of -1 in System.Version and so does not count as base.
    ''' </summary>
    Private Function EhVersaoBase(v As Version) As Boolean
        Return (v.Build = 0 AndAlso v.Revision = 0)
    End Function

    ''' <summary>
    ''' Fills the shared proxy settings from config_proxy.xml. When the Windows per-user proxy is
    ''' switched on, its host and port fill whichever of server or port the file left blank. The
    ''' registry is consulted only inside the file check, so without the XML nothing here changes
    ''' the proxy variables.
    ''' </summary>
    Public Sub Configuracao_Proxy()

        Dim VarArquivo As String
        Dim VXmlDoc As XmlDocument
        Dim VXmlNoC As XmlNode
        Dim Reg As Microsoft.Win32.RegistryKey
        Dim Vetor_Proxy As String()
        Dim Port As Integer
        Dim Host As String
        Dim Cripto As Cryptografia

        'INICIA ROTINA DE ERROS
        Try
            'Lê o arquivo de Configuração e passa para as variáveis numa estrutura de Array.
            If File.Exists(Variaveis.Diretorio_nMivorio & "\config_proxy.xml") Then

                Cripto = New Cryptografia

                VarArquivo = Variaveis.Diretorio_nMivorio & "\config_proxy.XML"

                VXmlDoc = New XmlDocument
                VXmlDoc.Load(VarArquivo)

                VXmlNoC = VXmlDoc.SelectSingleNode("//config_proxy")

                If Not VXmlNoC Is Nothing Then
                    ' The five values are read by position: server, port, user, encoded password,
                    ' authentication flag. A missing child makes Item return Nothing, and the
                    ' InnerText access then throws into the catch, leaving any values read so far
                    ' assigned.
                    Servidor_Proxy = VXmlNoC.ChildNodes.Item(0).InnerText
                    Porta_Proxy = VXmlNoC.ChildNodes.Item(1).InnerText
                    Usuario_Proxy = VXmlNoC.ChildNodes.Item(2).InnerText
                    ' A blank password entry is not decoded, and Senha_Proxy keeps whatever value
                    ' it already held.
                    If Trim(VXmlNoC.ChildNodes.Item(3).InnerText) <> "" Then
                        Senha_Proxy = Cripto.clsCrypto(VXmlNoC.ChildNodes.Item(3).InnerText.ToString, False)
                    End If
                    ' InnerText is compared with the number 0, so VB converts the text to a number
                    ' first. "0" disables authentication, any other number enables it, and
                    ' non-numeric text throws into the catch.
                    If VXmlNoC.ChildNodes.Item(4).InnerText = 0 Then
                        X_Autenticar_Proxy = False
                    Else
                        X_Autenticar_Proxy = True
                    End If
                End If

                ' The key is opened read-only under the current user. A missing key gives Nothing,
                ' and the check below then skips the registry step.
                Reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings", False)

                If Reg IsNot Nothing AndAlso Reg.GetValue("ProxyEnable") = 1 Then
                    ' ProxyServer is split on colons. A value of the form host:port gives the host
                    ' at index 0 and the port at index 1, which is converted to Integer. A value
                    ' without a colon has no index 1 and throws into the catch.
                    Vetor_Proxy = Split(Reg.GetValue("ProxyServer"), ":")
                    Host = Vetor_Proxy(0)
                    Port = Vetor_Proxy(1)

                    ' The XML takes priority: registry values only fill a server or port that the
                    ' file left blank.
                    If Trim(Servidor_Proxy) = "" Then Servidor_Proxy = Host
                    If Trim(Porta_Proxy) = "" Then Porta_Proxy = Port
                End If

            End If

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the rows of Tabela with SELECT COUNT(*), optionally narrowed by Filtro, which is raw
    ''' SQL text placed after WHERE. It runs on Conexao when given, otherwise on CnBanco. Example:
    ''' Busca_Count("TBL_X", "CD = 1") runs SELECT COUNT(*) AS TOTAL FROM TBL_X WHERE CD = 1. The
    ''' result is 0 for an empty Tabela and also 0 after any reported failure, so a zero alone
    ''' cannot tell an empty table from an error.
    ''' </summary>
    Public Function Busca_Count(ByVal Tabela As String, ByVal Filtro As String, Optional ByVal Conexao As ADODB.Connection = Nothing) As Long

        Dim Rst_Count As ADODB.Recordset
        Dim Nr_Total As Long = 0

        Try

            If Len(Tabela) = 0 Then
                Return Nr_Total
            End If

            Rst_Count = New ADODB.Recordset
            Dim Sql As String

            With Rst_Count
                If Not Conexao Is Nothing Then
                    .ActiveConnection = Conexao
                Else
                    .ActiveConnection = CnBanco
                End If
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' A blank or whitespace-only Filtro drops the WHERE clause and counts the whole
                ' table.
                If Trim(Filtro) <> "" Then
                    Sql = "SELECT COUNT(*) AS TOTAL FROM " & Tabela & " WHERE " & Filtro
                Else
                    Sql = "SELECT COUNT(*) AS TOTAL FROM " & Tabela
                End If
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                Nr_Total = Rst_Count.Fields("TOTAL").Value

                .Close()
            End With

            Rst_Count = Nothing
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Busca_Count = Nr_Total

    End Function

    ''' <summary>
    ''' Runs the same count against the log database connection, CnBanco_Log.
    ''' </summary>
    Public Function Busca_Count_Log(ByVal Tabela As String, ByVal Filtro As String) As Long
        Return Busca_Count(Tabela, Filtro, CnBanco_Log)
    End Function

    ''' <summary>
    ''' Drops index Indice from Tabela, on the log database when X_Log is True and otherwise on
    ''' CnBanco. It does nothing when the index does not exist, so repeated calls are idempotent.
    ''' Both names travel as the ? values given to Executar_Comando and are bracketed with
    ''' QUOTENAME. Tabela must therefore be a plain table name, because a schema-qualified name such
    ''' as dbo.T would be quoted as one single identifier.
    ''' </summary>
    Public Sub Excluir_Index(ByVal X_Log As Boolean, ByVal Tabela As String, ByVal Indice As String)
        Try
            ' The existence test reads SYS.INDEXES through OBJECT_ID, so the DROP is built and run
            ' only for an index that really exists. sp_executesql is needed because object names
            ' in DDL cannot be passed as parameters.
            Executar_Comando(If(X_Log, CnBanco_Log, CnBanco), "SET NOCOUNT ON; DECLARE @TABELA SYSNAME = ?, @INDICE SYSNAME = ?; " &
                "DECLARE @SQL NVARCHAR(MAX) = N'DROP INDEX ' + QUOTENAME(@INDICE) + N' ON ' + QUOTENAME(@TABELA); " &
                "IF EXISTS (SELECT 1 FROM SYS.INDEXES WHERE OBJECT_ID = OBJECT_ID(@TABELA) AND NAME = @INDICE) EXEC SP_EXECUTESQL @SQL", Tabela, Indice)
        Catch ex As Exception
            ' Passing False keeps failures out of a message box; they are only appended to
            ' Ds_Erros by Trata_Erros.
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    ''' <summary>Drops the column, first dropping its default and the keys and indexes that hold it.</summary>
    Public Sub Excluir_Coluna(ByVal X_Log As Boolean, ByVal Tabela As String, ByVal Coluna As String)
        Try
            ' Everything is gathered into one @SQL string and run in a single sp_executesql call,
            ' in the order SQL Server requires. Defaults go first. Then come foreign keys that use
            ' the column on either side, each dropped on its own table, which may be a different
            ' table. Then the primary key, unique constraints and indexes containing the column.
            ' DROP COLUMN comes last, since it is refused while any of those still depend on the
            ' column. A missing column leaves @ID_COLUNA NULL, and nothing runs.
            Executar_Comando(If(X_Log, CnBanco_Log, CnBanco), "SET NOCOUNT ON; DECLARE @TABELA SYSNAME = ?, @COLUNA SYSNAME = ?, @SQL NVARCHAR(MAX) = N''; " &
                "DECLARE @ID_TABELA INT = OBJECT_ID(@TABELA), @ID_COLUNA INT = COLUMNPROPERTY(OBJECT_ID(@TABELA), @COLUNA, 'COLUMNID'); " &
                "IF @ID_COLUNA IS NOT NULL BEGIN " &
                "SELECT @SQL = @SQL + N'ALTER TABLE ' + QUOTENAME(@TABELA) + N' DROP CONSTRAINT ' + QUOTENAME(NAME) + N'; ' FROM SYS.DEFAULT_CONSTRAINTS WHERE PARENT_OBJECT_ID = @ID_TABELA AND PARENT_COLUMN_ID = @ID_COLUNA; " &
                "SELECT @SQL = @SQL + N'ALTER TABLE ' + QUOTENAME(OBJECT_NAME(FK.PARENT_OBJECT_ID)) + N' DROP CONSTRAINT ' + QUOTENAME(FK.NAME) + N'; ' FROM SYS.FOREIGN_KEYS FK " &
                "WHERE EXISTS (SELECT 1 FROM SYS.FOREIGN_KEY_COLUMNS FKC WHERE FKC.CONSTRAINT_OBJECT_ID = FK.OBJECT_ID AND ((FKC.PARENT_OBJECT_ID = @ID_TABELA AND FKC.PARENT_COLUMN_ID = @ID_COLUNA) OR (FKC.REFERENCED_OBJECT_ID = @ID_TABELA AND FKC.REFERENCED_COLUMN_ID = @ID_COLUNA))); " &
                "SELECT @SQL = @SQL + CASE WHEN I.IS_PRIMARY_KEY = 1 OR I.IS_UNIQUE_CONSTRAINT = 1 THEN N'ALTER TABLE ' + QUOTENAME(@TABELA) + N' DROP CONSTRAINT ' + QUOTENAME(I.NAME) ELSE N'DROP INDEX ' + QUOTENAME(I.NAME) + N' ON ' + QUOTENAME(@TABELA) END + N'; ' FROM SYS.INDEXES I " &
                "WHERE I.OBJECT_ID = @ID_TABELA AND EXISTS (SELECT 1 FROM SYS.INDEX_COLUMNS IC WHERE IC.OBJECT_ID = I.OBJECT_ID AND IC.INDEX_ID = I.INDEX_ID AND IC.COLUMN_ID = @ID_COLUNA); " &
                "SET @SQL = @SQL + N'ALTER TABLE ' + QUOTENAME(@TABELA) + N' DROP COLUMN ' + QUOTENAME(@COLUNA); " &
                "EXEC SP_EXECUTESQL @SQL END", Tabela, Coluna)
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    ''' <summary>Drops the primary key of Tabela over Colunas, a quoted IN list such as "'CD_ID'".</summary>
    Public Sub Excluir_PK(ByVal Tabela As String, ByVal Colunas As String)
        Try
            ' Colunas is spliced into the IN list as SQL text, for example "'CD_ID', 'CD_EMP'".
            ' The primary key is found when any of its columns is in that list. When none match,
            ' @PK stays NULL, QUOTENAME(NULL) makes @SQL NULL and the IF skips the call. This
            ' routine always runs on CnBanco, never on the log database.
            Executar_Comando(CnBanco, "SET NOCOUNT ON; DECLARE @TABELA SYSNAME = ?, @PK SYSNAME; " &
                "SELECT @PK = I.NAME FROM SYS.INDEXES I JOIN SYS.INDEX_COLUMNS IC ON IC.OBJECT_ID = I.OBJECT_ID AND IC.INDEX_ID = I.INDEX_ID " &
                "JOIN SYS.COLUMNS C ON C.OBJECT_ID = IC.OBJECT_ID AND C.COLUMN_ID = IC.COLUMN_ID " &
                "WHERE I.OBJECT_ID = OBJECT_ID(@TABELA) AND I.IS_PRIMARY_KEY = 1 AND C.NAME IN (" & Colunas & "); " &
                "DECLARE @SQL NVARCHAR(MAX) = N'ALTER TABLE ' + QUOTENAME(@TABELA) + N' DROP CONSTRAINT ' + QUOTENAME(@PK); " &
                "IF @PK IS NOT NULL EXEC SP_EXECUTESQL @SQL", Tabela)
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' True when the column of the target database (CnBanco_Log for X_Log, else Conexao or
    ''' CnBanco) already has Tipo, Nulo and Default, or does not exist. Otherwise its default
    ''' constraint is dropped so the caller can alter the column, and Constraint hands back the
    ''' name the caller re-adds the default under (empty when there is no default to add).
    ''' </summary>
    Public Function Get_Tipo_Dados_Coluna_Tabela_Local(ByVal Tipo As String, ByVal Nulo As String, ByVal Default_Coluna As String, ByVal Tabela As String, ByVal Coluna As String, ByRef Constraint As String, ByVal X_Log As Boolean, ByVal Conexao As ADODB.Connection) As Boolean
        Try
            ' The connection is chosen in priority order: the log database whenever X_Log is True,
            ' then Conexao, then CnBanco when Conexao is Nothing.
            Dim Cn As ADODB.Connection = If(X_Log, CnBanco_Log, If(Conexao, CnBanco))
            ' Returns one row per matching column, with the type parts and the nullability written
            ' as the same NULL / NOT NULL words callers pass in Nulo. It also returns the default
            ' text and, through the LEFT JOIN, the name of any default constraint, which is NULL
            ' when there is none. TABLE_NAME is matched in any schema.
            Dim Rst As ADODB.Recordset = Executar_Comando(Cn, "SELECT C.DATA_TYPE, C.CHARACTER_MAXIMUM_LENGTH, C.NUMERIC_PRECISION, C.NUMERIC_SCALE, " &
                "CASE WHEN C.IS_NULLABLE = 'NO' THEN 'NOT NULL' ELSE 'NULL' END AS IS_NULLABLE, C.COLUMN_DEFAULT, DC.NAME AS NOME_CONSTRAINT " &
                "FROM INFORMATION_SCHEMA.COLUMNS C LEFT JOIN SYS.DEFAULT_CONSTRAINTS DC ON DC.PARENT_OBJECT_ID = OBJECT_ID(C.TABLE_NAME) " &
                "AND DC.PARENT_COLUMN_ID = COLUMNPROPERTY(OBJECT_ID(C.TABLE_NAME), C.COLUMN_NAME, 'COLUMNID') " &
                "WHERE C.TABLE_NAME = ? AND C.COLUMN_NAME = ?", Tabela, Coluna)

            ' No row means the table or the column does not exist. Returning True tells the caller
            ' there is nothing to alter.
            If Rst.EOF Then
                Return True
            End If

            Dim Tipo_Local As String = Rst.Fields("DATA_TYPE").Value
            Select Case Tipo_Local
                Case "varchar", "char", "nvarchar", "nchar", "binary"
                    ' Rebuilds the declared length. A positive CHARACTER_MAXIMUM_LENGTH such as 50
                    ' gives varchar(50), while max types report -1 and give varchar(MAX).
                    Tipo_Local = Tipo_Local & "(" & IIf(Rst.Fields("CHARACTER_MAXIMUM_LENGTH").Value > 0, Rst.Fields("CHARACTER_MAXIMUM_LENGTH").Value, "MAX") & ")"
                Case "varbinary"
                    ' varbinary is always rendered as (MAX), whatever its real length, so a Tipo
                    ' of varbinary(n) with a fixed n never matches here.
                    Tipo_Local = Tipo_Local & "(MAX)"
                Case "decimal", "numeric"
                    ' Decimal types are written with a space after the comma; for example,
                    ' precision 18 and scale 2 give decimal(18, 2). The Tipo passed in must use
                    ' the same spelling to match.
                    Tipo_Local = Tipo_Local & "(" & Rst.Fields("NUMERIC_PRECISION").Value & ", " & Rst.Fields("NUMERIC_SCALE").Value & ")"
            End Select
            ' Concatenating with an empty string turns a NULL (DBNull) default or constraint name
            ' into an empty string.
            Dim Default_Local As String = Rst.Fields("COLUMN_DEFAULT").Value & ""
            Dim Constraint_Local As String = Rst.Fields("NOME_CONSTRAINT").Value & ""

            ' Type and nullability are compared case-insensitively, but the default is compared
            ' exactly. Default_Coluna must therefore be written the way SQL Server stores it, for
            ' example ((0)) for a default of 0. IDENTITY(1,1) is removed from Tipo first, so "int
            ' IDENTITY(1,1)" matches a plain int.
            If String.Equals(Tipo_Local, Trim(Replace(Tipo, "IDENTITY(1,1)", "")), StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(Rst.Fields("IS_NULLABLE").Value, Nulo, StringComparison.OrdinalIgnoreCase) AndAlso
               Default_Local = Default_Coluna Then
                Return True
            End If

            ' The existing default is dropped before returning False, because SQL Server will not
            ' alter a column that is still bound to a default constraint.
            If Constraint_Local <> "" Then
                Cn.Execute("ALTER TABLE [dbo].[" & Replace(Tabela, "]", "]]") & "] DROP CONSTRAINT [" & Replace(Constraint_Local, "]", "]]") & "]")
            End If
            ' Tells the caller which name to re-add the default under. It is empty when
            ' Default_Coluna is blank, and the old constraint name when there was one. Otherwise
            ' it is a new name built as DF_<table>_<column>; for example, table TBL_X and column
            ' NR_Y give DF_TBL_X_NR_Y.
            Constraint = If(Trim(Default_Coluna) = "", "", If(Constraint_Local <> "", Constraint_Local, "DF_" & Tabela & "_" & Coluna))
            Return False

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, False)
            ' On any error the function answers True, so the caller treats the column as already
            ' correct and skips the alteration.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Reads column Chave from the first row of Tabela, optionally filtered by the raw SQL text
    ''' Filtro, and returns it as text. No rows, a NULL value, an empty Tabela or a failure all give
    ''' an empty string. The value is fetched with Fields(Chave), so Chave must be a plain column
    ''' name that is also the result column's name. An expression such as MAX(X) produces an unnamed
    ''' column, the lookup fails, and the call reports an error and returns empty.
    ''' </summary>
    Public Function Busca_Campo_Tabela(ByVal Chave As String, ByVal Tabela As String, ByVal Filtro As String, Optional ByVal Conexao As ADODB.Connection = Nothing) As String

        Dim Rst_Campo As ADODB.Recordset
        Dim Ds_Valor As String = ""

        Try

            If Len(Tabela) = 0 Then
                Return Ds_Valor
            End If

            Rst_Campo = New ADODB.Recordset
            Dim Sql As String

            With Rst_Campo
                If Not Conexao Is Nothing Then
                    .ActiveConnection = Conexao
                Else
                    .ActiveConnection = CnBanco
                End If
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                If Trim(Filtro) <> "" Then
                    Sql = "SELECT " & Chave & " FROM " & Tabela & " WHERE " & Filtro
                Else
                    Sql = "SELECT " & Chave & " FROM " & Tabela
                End If
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                ' With a client-side cursor RecordCount is known and the recordset sits on the
                ' first row, so any extra matching rows are ignored.
                If .RecordCount > 0 Then
                    If Not IsDBNull(.Fields(Chave).Value) Then
                        Ds_Valor = .Fields(Chave).Value
                    End If
                Else
                    Ds_Valor = ""
                End If

                .Close()
            End With

            Rst_Campo = Nothing
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Busca_Campo_Tabela = Ds_Valor

    End Function

    ''' <summary>
    ''' Serialises tipo_objeto with XmlSerializer, using its runtime type, into
    ''' configuracoes_atualizacao.xml in the application folder. It replaces any earlier file and
    ''' confirms with a message box. Recuperar_Configuracoes_Atualizacao reads that file back as
    ''' Configuracao_Ultima_Atualizacao, so the object saved must be of that type for the two to
    ''' round-trip.
    ''' </summary>
    Public Sub Gravar_Configuracoes_Atualizacao(ByVal tipo_objeto As Object)

        Dim sw As System.IO.StreamWriter
        Dim serializer As System.Xml.Serialization.XmlSerializer

        Try

            'APONTANDO PARA APONTAMENTO DO ARQUIVO NA RAIZ
            '**********************************************************************************************
            sw = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\configuracoes_atualizacao.xml")

            'DECLARAÇÃO PARA QUE SEJA GRAVADO NO XML PARA LEITURA DE CONTEUDO
            '**********************************************************************************************
            serializer = New System.Xml.Serialization.XmlSerializer(tipo_objeto.GetType)

            'APONTA E GRAVA O ARQUIVO
            '**********************************************************************************************
            serializer.Serialize(sw, tipo_objeto)

            'FECHA ARQUIVO DE GRAVAÇÃO
            '**********************************************************************************************
            sw.Close()
            sw = Nothing

            MsgBox("CONFIGURAÇÕES SALVAS COM SUCESSO!", MsgBoxStyle.Information, My.Application.Info.Title)

        Catch ex As Exception
            ' If the failure happened before the writer was created, sw is Nothing and Close
            ' throws. The empty inner Catch absorbs that, so the original error still reaches
            ' Trata_Erros.
            Try
                sw.Close()
                sw = Nothing
            Catch
            End Try
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the shared Configuracoes with a fresh default object and then tries to load it from
    ''' configuracoes_atualizacao.xml. Any failure, including a missing file on a first run, is
    ''' swallowed without a message. Configuracoes then keeps the default object, so callers find a
    ''' default instance rather than Nothing.
    ''' </summary>
    Public Sub Recuperar_Configuracoes_Atualizacao()

        Dim sr As System.IO.StreamReader
        Dim serializer As System.Xml.Serialization.XmlSerializer
        Dim reader As System.Xml.XmlReader

        Try

            'CRIAÇÃO OBJETO DE CONFIGURAÇÃO
            '************************************************************************************************
            Configuracoes = New Configuracao_Ultima_Atualizacao

            serializer = New System.Xml.Serialization.XmlSerializer(Configuracoes.GetType)

            'ESPECIFICA O ARQUIVO E APONTA PARA LER NA RAIZ
            '**********************************************************************************************
            sr = New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\configuracoes_atualizacao.xml")
            reader = New System.Xml.XmlTextReader(sr)

            'SETA OBJETO PARA LEITURA
            '************************************************************************************************
            Configuracoes = DirectCast(serializer.Deserialize(reader), Configuracao_Ultima_Atualizacao)

            'FECHA CONEXAO LEITURA XML
            '************************************************************************************************
            reader.Close()
            reader = Nothing

            'FECHA ARQUIVO DE LEITURA
            '**********************************************************************************************
            sr.Close()
            sr = Nothing

        Catch ex As Exception
            ' Closes the file if it was opened. When the failure came before the reader existed,
            ' sr is Nothing and the empty Catch absorbs the resulting exception.
            Try
                sr.Close()
                sr = Nothing
            Catch

            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the desktop shortcut folder from the rows of TBL_CONFIGURACOES_PERSONALIZACAO. For
    ''' each row it decodes the module flags, rewrites the folder's Desktop.ini icon and deletes
    ''' every known shortcut. It then recreates shortcuts only for executables present in the
    ''' install folder, and for the optional modules only when their flag decodes to True. With
    ''' several rows each pass overwrites the same files, so the last row decides the optional
    ''' shortcuts.
    ''' </summary>
    Public Sub Configura_Atalhos_Sistema()
        Dim Rst_Config As ADODB.Recordset
        Dim Criptografia As Cryptografia

        Dim X_PDV As String
        Dim X_AGRICOLA As String
        Dim X_CTE As String
        Dim X_CRM As String

        Try
            frm_Principal.st_Status.Text = "Aguarde... Verificando Personalização."
            Application.DoEvents()

            Rst_Config = New ADODB.Recordset
            Dim Sql As String = ""

            With Rst_Config
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' The inner join keeps only rows whose NR_CNPJCPF matches a row of TBL_EMPRESAS.
                ' With no match, RecordCount is 0 and nothing on the desktop is touched.
                Sql = "SELECT DBO.TBL_CONFIGURACOES_PERSONALIZACAO.NR_CNPJCPF, DBO.TBL_CONFIGURACOES_PERSONALIZACAO.X_CRM, DBO.TBL_CONFIGURACOES_PERSONALIZACAO.X_CTE AS X_CTE, DBO.TBL_CONFIGURACOES_PERSONALIZACAO.X_PDV AS X_PDV, DBO.TBL_CONFIGURACOES_PERSONALIZACAO.X_AGRICOLA AS X_AGRICOLA FROM DBO.TBL_CONFIGURACOES_PERSONALIZACAO INNER JOIN " &
                    "DBO.TBL_EMPRESAS ON DBO.TBL_CONFIGURACOES_PERSONALIZACAO.NR_CNPJCPF = DBO.TBL_EMPRESAS.NR_CNPJCPF"
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                If .RecordCount > 0 Then

                    Criptografia = New Cryptografia

                    frm_Principal.st_Status.Text = "Aguarde... Configurando Atalhos do Sistema."
                    Application.DoEvents()

                    Do While Not .EOF

                        X_PDV = ""
                        X_AGRICOLA = ""
                        X_CTE = ""
                        X_CRM = ""

                        'VERIFICA E DESCRIPTOGRAFA O VALOR DO NOME DO CAMPO PREENCHIDO
                        '********************************************************************************************************
                        If Not IsDBNull(.Fields("X_PDV").Value) Then
                            ' Only the last four characters of the decoded text are kept, so a
                            ' module is enabled exactly when the decoded value ends in True with
                            ' that casing. NULL columns fall back to False.
                            X_PDV = Right(Criptografia.clsCrypto(.Fields("X_PDV").Value, False), 4)
                        Else
                            X_PDV = "False"
                        End If

                        'VERIFICA E DESCRIPTOGRAFA O VALOR DO NOME DO CAMPO PREENCHIDO
                        '********************************************************************************************************
                        If Not IsDBNull(.Fields("X_AGRICOLA").Value) Then
                            X_AGRICOLA = Right(Criptografia.clsCrypto(.Fields("X_AGRICOLA").Value, False), 4)
                        Else
                            X_AGRICOLA = "False"
                        End If

                        'VERIFICA E DESCRIPTOGRAFA O VALOR DO NOME DO CAMPO PREENCHIDO
                        '********************************************************************************************************
                        If Not IsDBNull(.Fields("X_CTE").Value) Then
                            X_CTE = Right(Criptografia.clsCrypto(.Fields("X_CTE").Value, False), 4)
                        Else
                            X_CTE = "False"
                        End If

                        'VERIFICA E DESCRIPTOGRAFA O VALOR DO NOME DO CAMPO PREENCHIDO
                        '********************************************************************************************************
                        If Not IsDBNull(.Fields("X_CRM").Value) Then
                            ' X_CRM has no NULL fallback, and the CRM shortcut below depends only
                            ' on its executable being present.
                            X_CRM = Right(Criptografia.clsCrypto(.Fields("X_CRM").Value, False), 4)
                        End If

                        If Not System.IO.Directory.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial") Then
                            System.IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial")
                        End If

                        'Exclui o Arquivo "Desktop.ini" com o Ícone do Mivorio Atualizador, somente se este já estiver na Área de Trabalho.
                        If File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Desktop.ini") Then
                            ' The old Desktop.ini is deleted first because it is marked Hidden
                            ' further down. Opening a hidden file with FileMode.Create, as the
                            ' StreamWriter constructor does, fails with an access error.
                            File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Desktop.ini")
                        End If

                        ' CreateDirectory has just run, so this branch only catches a folder that
                        ' could not be made. Both exits close the recordset and leave the desktop
                        ' as it is.
                        If Not System.IO.Directory.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial") Then
                            MsgBox("Não Foi Possível Atualizar os Atalhos do Sistema!" & vbNewLine &
                                    "Diretorio [Mivorio Empresarial] não Localizado na Área de Trabalho!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            .Close()
                            Exit Sub
                        ElseIf Not System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe") Then
                            MsgBox("Não Foi Possível Atualizar os Atalhos do Sistema!" & vbNewLine &
                                  "Arquivo [nMivorioEmpresarial.exe] não Localizado.", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                            .Close()
                            Exit Sub
                        End If

                        Dim Ds_Arquivo_Ini As String = "Desktop.ini"

                        ' Grava "Desktop.ini"
                        'Cria Objeto Direção para Definir Atributos de Sistema a Pasta
                        Dim Diretorio As DirectoryInfo
                        Diretorio = New DirectoryInfo(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial")
                        Ds_Arquivo_Ini = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial", Ds_Arquivo_Ini)

                        ' These three lines make Explorer show the folder with the icon at index 0
                        ' of the main executable. Explorer applies Desktop.ini only to folders
                        ' that carry the System or ReadOnly attribute, which is why System is
                        ' added next.
                        Using Grava As StreamWriter = New StreamWriter(Ds_Arquivo_Ini)
                            Grava.WriteLine("[.ShellClassInfo]") ' 1st necessary part
                            Grava.WriteLine("IconFile={0}", Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe") ' 2nd necessary part
                            Grava.WriteLine("IconIndex={0}", 0) ' 3rd necessary part
                            Grava.Close()
                        End Using

                        ' Adiciona os Atributos do Sistema
                        Diretorio.Attributes = Diretorio.Attributes Or FileAttributes.System
                        ' Adiciona Arquivo em Hidden
                        IO.File.SetAttributes(Ds_Arquivo_Ini, IO.File.GetAttributes(Ds_Arquivo_Ini) Or FileAttributes.Hidden)

                        Dim NewLink As IWshRuntimeLibrary.IWshShortcut
                        Dim LinkArq As IWshRuntimeLibrary.IWshShortcut

                        Dim Executar As New IWshRuntimeLibrary.WshShell

                        '****************** Grupo nMivorio Atalhos na Área de Trabalho ********************
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial.lnk") Then
                            ' All shortcuts are deleted before any is recreated. A module switched
                            ' off, or an executable removed, therefore loses its shortcut instead
                            ' of leaving a stale one behind.
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial.lnk")
                        End If
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial Cereais.lnk") Then
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial Cereais.lnk")
                        End If
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial PDV.lnk") Then
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial PDV.lnk")
                        End If
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial CTe.lnk") Then
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial CTe.lnk")
                        End If
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\nAtualizador.lnk") Then
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\nAtualizador.lnk")
                        End If
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Atualizador de Versões.lnk") Then
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Atualizador de Versões.lnk")
                        End If
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Servidor de Aplicação.lnk") Then
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Servidor de Aplicação.lnk")
                        End If
                        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial CRM.lnk") Then
                            System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial CRM.lnk")
                        End If

                        ' The shortcut in the Startup folder is removed as well. It is only put
                        ' back below when the local database file exists.
                        If System.IO.File.Exists(Environment.GetFolderPath(System.Environment.SpecialFolder.Startup) & "\Servidor de Aplicação.lnk") Then
                            System.IO.File.Delete(Environment.GetFolderPath(System.Environment.SpecialFolder.Startup) & "\Servidor de Aplicação.lnk")
                        End If

                        If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe") Then

                            NewLink = Executar.CreateShortcut(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial.lnk")
                            NewLink.TargetPath = Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial.exe"
                            ' WindowStyle 1 opens the target in a normal window.
                            NewLink.WindowStyle = 1
                            NewLink.Description = "Mivorio Empresarial"
                            NewLink.WorkingDirectory = Variaveis.Diretorio_nMivorio
                            NewLink.Save()

                        End If

                        If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioCRM.exe") Then

                            NewLink = Executar.CreateShortcut(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial CRM.lnk")
                            NewLink.TargetPath = Variaveis.Diretorio_nMivorio & "\nMivorioCRM.exe"
                            NewLink.WindowStyle = 1
                            NewLink.Description = "Mivorio Empresarial CRM"
                            NewLink.WorkingDirectory = Variaveis.Diretorio_nMivorio
                            NewLink.Save()

                        End If

                        If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nAtualizador.exe") Then

                            NewLink = Executar.CreateShortcut(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Atualizador de Versões.lnk")
                            NewLink.TargetPath = Variaveis.Diretorio_nMivorio & "\nAtualizador.exe"
                            NewLink.WindowStyle = 1
                            NewLink.Description = "Atualizador de Versões"
                            NewLink.WorkingDirectory = Variaveis.Diretorio_nMivorio
                            NewLink.Save()

                        End If

                        ' Optional modules need both the decoded flag and the executable; if
                        ' either is missing, no shortcut is created.
                        If X_AGRICOLA = "True" Then

                            If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCereais.exe") Then

                                NewLink = Executar.CreateShortcut(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial Cereais.lnk")
                                NewLink.TargetPath = Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCereais.exe"
                                NewLink.WindowStyle = 1
                                NewLink.Description = "Mivorio Empresarial Cereais"
                                NewLink.WorkingDirectory = Variaveis.Diretorio_nMivorio
                                NewLink.Save()

                            End If

                        End If

                        If X_PDV = "True" Then

                            If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial_PDV.exe") Then

                                NewLink = Executar.CreateShortcut(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial PDV.lnk")
                                NewLink.TargetPath = Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarial_PDV.exe"
                                NewLink.WindowStyle = 1
                                NewLink.Description = "Mivorio Empresarial PDV"
                                NewLink.WorkingDirectory = Variaveis.Diretorio_nMivorio
                                NewLink.Save()

                            End If

                        End If

                        If X_CTE = "True" Then

                            If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCTE.exe") Then

                                NewLink = Executar.CreateShortcut(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Mivorio Empresarial CTe.lnk")
                                NewLink.TargetPath = Variaveis.Diretorio_nMivorio & "\nMivorioEmpresarialCTE.exe"
                                NewLink.WindowStyle = 1
                                NewLink.Description = "Mivorio Empresarial Cte"
                                NewLink.WorkingDirectory = Variaveis.Diretorio_nMivorio
                                NewLink.Save()

                            End If

                        End If
                        '*****************************************************************************************

                        '******************************* Grupo Servidor de Aplicação *****************************
                        If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\Database\nGestao_Data.MDF") Then

                            ' The server shortcut is created only on the machine that holds the
                            ' local database file. The same target is also placed in the user's
                            ' Startup folder, so Windows launches it at logon.
                            If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nServerApp.exe") Then

                                NewLink = Executar.CreateShortcut(My.Computer.FileSystem.SpecialDirectories.Desktop & "\Mivorio Empresarial\Servidor de Aplicação.lnk")
                                NewLink.TargetPath = Variaveis.Diretorio_nMivorio & "\nServerApp.exe"
                                NewLink.WindowStyle = 1
                                NewLink.Description = "Servidor de Aplicação"
                                NewLink.WorkingDirectory = Variaveis.Diretorio_nMivorio
                                NewLink.Save()

                            End If

                            If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\nServerApp.exe") Then

                                LinkArq = Executar.CreateShortcut(Environment.GetFolderPath(System.Environment.SpecialFolder.Startup) & "\Servidor de Aplicação.lnk")
                                LinkArq.TargetPath = Variaveis.Diretorio_nMivorio & "\nServerApp.exe"
                                LinkArq.WindowStyle = 1
                                LinkArq.Description = "Servidor de Aplicação"
                                LinkArq.WorkingDirectory = Variaveis.Diretorio_nMivorio
                                LinkArq.Save()

                            End If

                        End If
                        '*****************************************************************************************

                        .MoveNext()
                    Loop

                End If

            End With

            Rst_Config = Nothing
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when no connection from the program name fixed in the query is open on the
    ''' current database. Otherwise it shows a warning and returns False. Connections are read from
    ''' master's SYSPROCESSES and filtered by program name and database name. A query failure also
    ''' returns False, so an unreadable state blocks the update rather than letting it go ahead.
    ''' </summary>
    Public Function Verifica_Sistema_Encerrado() As Boolean
        Dim Rst_Processo_Aberto As ADODB.Recordset
        Dim X_Sistema_Encerrado As Boolean = False

        Try

            Rst_Processo_Aberto = New ADODB.Recordset
            Dim Sql As String = ""

            With Rst_Processo_Aberto
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                frm_Principal.st_Status.Text = "AGUARDE... VERIFICANDO SE O SISTEMA ESTA ABERTO."
                Application.DoEvents()
                ' If datacenter.txt exists next to this program, connections from any host are
                ' counted. Without it, only connections from this computer's name count.
                If File.Exists(My.Application.Info.DirectoryPath & "\datacenter.txt") Then
                    Sql = "SELECT HOSTNAME, NAME, PROGRAM_NAME, NET_ADDRESS FROM MASTER.DBO.SYSPROCESSES P JOIN MASTER.DBO.SYSDATABASES  D ON P.DBID = D.DBID " &
                          "WHERE PROGRAM_NAME = 'MIVORIO EMPRESARIAL' AND NAME = '" & Replace(CnBanco.DefaultDatabase, "'", "''") & "'"
                Else
                    Sql = "SELECT HOSTNAME, NAME, PROGRAM_NAME, NET_ADDRESS FROM MASTER.DBO.SYSPROCESSES P JOIN MASTER.DBO.SYSDATABASES  D ON P.DBID = D.DBID " &
                          "WHERE PROGRAM_NAME = 'MIVORIO EMPRESARIAL' AND HOSTNAME = '" & Replace(My.Computer.Name, "'", "''") & "' AND NAME = '" & Replace(CnBanco.DefaultDatabase, "'", "''") & "'"
                End If
                ' A forward-only cursor is requested, but with a client-side cursor ADO always
                ' builds a static one. That is why RecordCount is available below.
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                If .RecordCount > 0 Then
                    X_Sistema_Encerrado = False
                Else
                    X_Sistema_Encerrado = True
                End If

                .Close()
            End With

            Rst_Processo_Aberto = Nothing
            frm_Principal.st_Status.Text = "Pronto."
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' Returning here skips the warning box below; the error message from Trata_Erros
            ' stands in for it.
            Return False
        End Try

        If X_Sistema_Encerrado = False Then
            MsgBox("O Mivorio Empresarial deve ser Encerrado para Prosseguir com a Atualização!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End If

        Return X_Sistema_Encerrado
    End Function

    ''' <summary>
    ''' Asks SQL Server on CnBanco for SERVERPROPERTY('MACHINENAME'), the name of the computer
    ''' running the server instance. Returns an empty string after reporting any failure.
    ''' </summary>
    Public Function Busca_Nome_Servidor() As String
        Dim Rst_Nome_Servidor As ADODB.Recordset
        Dim X_Ds_Nome_Servidor As String = ""

        Try


            Rst_Nome_Servidor = New ADODB.Recordset
            Dim Sql As String = ""

            With Rst_Nome_Servidor
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                frm_Principal.st_Status.Text = "AGUARDE... VERIFICANDO NOME SERVIDOR."
                Application.DoEvents()
                Sql = "SELECT SERVERPROPERTY('MACHINENAME') AS SERVIDOR"
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                Sql = String.Empty

                X_Ds_Nome_Servidor = .Fields("SERVIDOR").Value

                .Close()
            End With

            frm_Principal.st_Status.Text = "Pronto."
        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return ""
        End Try

        Return X_Ds_Nome_Servidor
    End Function

    ''' <summary>
    ''' Handles the download at row Nr_Atualizacao_Atual; the grid row and the Lista_Grid_Arquivos
    ''' entry must share that index. A download below 100 percent only marks the row with the
    ''' failure colour and a tooltip naming the file and its URL. A complete download backs up the
    ''' installed executable into Diretorio_Backup\&lt;its version&gt;\&lt;Dt_Atual_Servidor&gt;.
    ''' For a .zip entry it then deletes that executable and extracts the archive into the install
    ''' folder.
    ''' </summary>
    Public Sub Backup_Arquivos()
        Try

            ' Percentual is compared with 100 numerically. Anything below that marks the download
            ' as failed, and no file is touched.
            If frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).Cells("Percentual").Value <> 100 Then
                frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).DefaultCellStyle.BackColor = Variaveis.Cor_Falha
                frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).Cells("Descricao").ToolTipText = "ARQUIVO NÃO LOCALIZADO!" & vbNewLine _
                    & "[ " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo & " ]" & vbNewLine & Variaveis.Url_Baixar & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo
            Else

                ' The executable to back up is named after the archive; for example,
                ' nAtualizador.zip becomes nAtualizador.exe. For an entry that is not a .zip the
                ' name is unchanged, and that file itself is backed up.
                Dim X_Ds_Ext_Full As String = Replace(Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo, ".zip", ".exe")

                ' The backup folder is named after the installed file's FileVersion. When that
                ' file is missing, the main executable's previous version is used instead.
                If System.IO.File.Exists(Variaveis.Diretorio_nMivorio & "\" & X_Ds_Ext_Full) Then
                    Variaveis.Ds_Versao_Anterior_EXE = FileVersionInfo.GetVersionInfo(Variaveis.Diretorio_nMivorio & "\" & X_Ds_Ext_Full).FileVersion
                Else
                    Variaveis.Ds_Versao_Anterior_EXE = Variaveis.Ds_Versao_Anterior_Principal_EXE
                End If

                'VERIFICA SE PESO INICIO PASTA C:\Backup USADA NO PRINCIPAL EXISTE
                If Not Directory.Exists(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_EXE & "\" & Variaveis.Dt_Atual_Servidor) Then
                    Directory.CreateDirectory(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_EXE & "\" & Variaveis.Dt_Atual_Servidor)
                End If
                Threading.Thread.Sleep(1000)
                'REALIZA BACKUP DOS EXECUTÁVEIS DO INICIO DA APLICAÇÃO
                frm_Principal.st_Status.Text = "Aguarde... Realizando Backup do " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."
                Application.DoEvents()

                'VERIFICA SE EXISTE ARQUIVO JÁ NO LOCAL DE DESTINO
                If File.Exists(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & X_Ds_Ext_Full) Then
                    'SE ARQUIVO É IGUAL AO CAMINHO INICIAL
                    File.Delete(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & X_Ds_Ext_Full)
                End If
                Threading.Thread.Sleep(1000)

                'REALIZA BACKUP DA VERSAO ANTERIOR DOS EXECUTÁVEIS DO INICIO DA APLICAÇÃO
                frm_Principal.st_Status.Text = "Aguarde... Fazendo Backup da Versão Anterior " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."
                Application.DoEvents()

                'VERIFICA SE NA PASTA DE INSTALAÇÃO EXISTE EXECUTÁVEIS PRINCIPAIS, ANTES DE GERAR UM BACKUP
                If File.Exists(Variaveis.Diretorio_nMivorio & "\" & X_Ds_Ext_Full) Then
                    'SE ARQUIVO É IGUAL AO CAMINHO INICIAL
                    Try
                        ' A copy failure, such as a file still locked by a running process, is
                        ' ignored, so the update continues without that backup.
                        File.Copy(Variaveis.Diretorio_nMivorio & "\" & X_Ds_Ext_Full, Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & X_Ds_Ext_Full)
                    Catch ex As Exception
                        'RESERVADO PARA ROTINA DE AVISOS SOBRE ERROS OCORRIDOS NO MOMENTO DE COPIAR ARQUIVOS QUE ESTEJAM EM EXECUÇÃO
                        'COMO ARQUIVOS PRINCIPAIS DO SISTEMA, PODENDO SER ENVIADO PRA UM LOG.
                    End Try
                End If

                'PARA OS DEMAIS ARQUIVOS QUE TENHAM EXTENÇÃO .ZIP
                If Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo.Contains(".zip") Then
                    'EXCLUI PRINCIPAIS ANTES DE FAZER DESCOMPACTACAO
                    frm_Principal.st_Status.Text = "Aguarde... Excluindo Versão Anterior " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."
                    Application.DoEvents()

                    'VERIFICA SE NA PASTA DE INSTALAÇÃO EXISTE EXECUTÁVEIS PRINCIPAIS PARA FAZER A DESCOMPACTACAO FORÇADA
                    If File.Exists(Variaveis.Diretorio_nMivorio & "\" & X_Ds_Ext_Full) Then
                        'SE ARQUIVO DE EXECUÇÃO
                        File.Delete(Variaveis.Diretorio_nMivorio & "\" & X_Ds_Ext_Full)
                    End If

                    'DESCOMPACTA BIBLIOTECAS PRINCIPAIS
                    frm_Principal.st_Status.Text = "Aguarde... Descompactando Executável " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."
                    ' The installed executable was deleted just before this point. If the
                    ' extraction then fails, the install folder has no copy of it until the next
                    ' successful run.
                    Application.DoEvents()

                    'DESCOMPACTA NA PASTA DE INSTALAÇÃO
                    ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo, Variaveis.Diretorio_nMivorio)
                End If
            End If

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Backs up a whole folder before replacing it. Every file under
    ''' Diretorio_nMivorio\&lt;Pasta_Backup&gt;, subfolders included, is copied into
    ''' Diretorio_Backup\&lt;previous main
    ''' version&gt;\&lt;Dt_Atual_Servidor&gt;\&lt;Pasta_Backup&gt;. The installed folder is then
    ''' deleted, and the archive is extracted into a fresh folder of the same name. Rows with an
    ''' incomplete download are only marked as failed, as in Backup_Arquivos.
    ''' </summary>
    Public Sub Backup_Diretorio()
        Try

            If frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).Cells("Percentual").Value <> 100 Then
                frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).DefaultCellStyle.BackColor = Variaveis.Cor_Falha
                frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).Cells("Descricao").ToolTipText = "ARQUIVO NÃO LOCALIZADO!" & vbNewLine _
                    & "[ " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo & " ]" & vbNewLine & Variaveis.Url_Baixar & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo
            Else

                'VERIFICA SE PESO INICIO PASTA C:\Backup USADA NO PRINCIPAL EXISTE
                If Not Directory.Exists(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE) Then
                    Directory.CreateDirectory(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE)
                End If
                Threading.Thread.Sleep(1000)
                'VERIFICA SE A PASTA INFORMADA PELO LISTA_GRID_ARQUIVOS EXISTE NA PASTA DE INSTALAÇÃO
                If Not Directory.Exists(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup) Then
                    ' Creating a missing source folder makes GetFiles below return an empty array
                    ' instead of throwing, so a first install simply has nothing to back up.
                    Directory.CreateDirectory(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup)
                End If
                Threading.Thread.Sleep(1000)

                'PARA PASTAS QUE VIREM ESPECIFICADAS NO LISTA_GRID_ARQUIVO , DEVE SER EXCLUIDO ANTES DE FAZER BACKUP
                If Directory.Exists(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup) Then
                    ' Any earlier backup of the same folder for the same version and date is
                    ' removed, so the File.Copy calls below never meet an existing target.
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup)
                    LtoBeDeleted.Delete(True)
                End If
                If Not Directory.Exists(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup) Then
                    Directory.CreateDirectory(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup)
                End If
                Threading.Thread.Sleep(1000)

                'VARIAVEL QUE IRA POPULAR NOVAMENTE O CAMINHO DO ARQUIVO PARA EXCLUIR A RAIZ DO TEXTO , PASSADA PELO CAMINHO DE ORIGEM
                Dim X_Ds_Cnh_Update_File As String = ""

                frm_Principal.st_Status.Text = "Aguarde... Fazendo Backup " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."
                Application.DoEvents()

                ' The subfolders too, since the whole folder is deleted below.
                Dim X_Files() As String = Directory.GetFiles(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup, "*", SearchOption.AllDirectories)
                ' UBound of an empty array is -1, so the loop body does not run for an empty
                ' folder.
                For i As Integer = 0 To UBound(X_Files)

                    ' armazena o nome do arquivo sem o caminho da pasta de origem
                    X_Ds_Cnh_Update_File = Split(X_Files(i), Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup)(1)

                    ' The relative part is whatever follows the source folder path. For example,
                    ' with the source ending in \rpt, a file at \rpt\a\x.rpt yields \a\x.rpt,
                    ' which is appended to the backup folder. Its parent folders are created first
                    ' so nested files can be copied. Split is case-sensitive and relies on
                    ' GetFiles returning paths that begin with the folder exactly as it was
                    ' passed.
                    Directory.CreateDirectory(Path.GetDirectoryName(Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup & X_Ds_Cnh_Update_File))
                    File.Copy(X_Files(i), Variaveis.Diretorio_Backup & "\" & Variaveis.Ds_Versao_Anterior_Principal_EXE & "\" & Variaveis.Dt_Atual_Servidor & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup & X_Ds_Cnh_Update_File)

                Next

                'EXCLUI PASTAS PRINCIPAIS
                If Directory.Exists(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup) Then
                    ' The installed folder is deleted only after every file has been copied. A
                    ' copy failure jumps to the catch before this point, and the folder stays in
                    ' place.
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup)
                    LtoBeDeleted.Delete(True)
                End If

                'DESCOMPACTA BIBLIOTECAS PRINCIPAIS
                frm_Principal.st_Status.Text = "Aguarde... Descompactando " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."
                Application.DoEvents()
                ' A non-zip entry stops here with the folder already deleted and nothing extracted
                ' into it.
                If Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo.Contains(".zip") Then
                    'DESCOMPACTA NA PASTA DEFINIDA PELO LISTA_GRID_ARQUIVOS
                    ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo, Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup)
                End If
            End If

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a folder without backing it up. A blank Pasta_Backup ends the call at once, and an
    ''' incomplete download only marks the row as failed. Otherwise
    ''' Diretorio_nMivorio\&lt;Pasta_Backup&gt; is deleted and the archive is extracted into
    ''' X_Pasta.
    ''' </summary>
    Public Sub Backup_Pasta()
        Try

            Dim X_Pasta As String = ""
            ' DirectEmp.zip goes to a sibling of this program's folder, found by replacing
            ' nMivorioAtualizador with Empresarial in its path; for example,
            ' C:\X\nMivorioAtualizador becomes C:\X\Empresarial. Every other archive goes to the
            ' install folder. If the path does not contain that text, it stays unchanged and the
            ' archive lands in this program's own folder.
            If Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo = "DirectEmp.zip" Then

                X_Pasta = My.Application.Info.DirectoryPath.Replace("nMivorioAtualizador", "Empresarial")
            Else

                X_Pasta = Variaveis.Diretorio_nMivorio

            End If

            ' The blank check runs before the download check, so such entries are not marked as
            ' failed either.
            If Trim(Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup) = "" Then
                Exit Sub
            End If

            If frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).Cells("Percentual").Value <> 100 Then
                frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).DefaultCellStyle.BackColor = Variaveis.Cor_Falha
                frm_Principal.dgv_Arquivos.Rows.Item(Nr_Atualizacao_Atual).Cells("Descricao").ToolTipText = "ARQUIVO NÃO LOCALIZADO!" & vbNewLine _
                    & "[ " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo & " ]" & vbNewLine & Variaveis.Url_Baixar & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo
            Else

                'PARA PASTAS QUE VIREM ESPECIFICADAS NO LISTA_GRID_ARQUIVO , DEVE SER EXCLUIDO ANTES DE DESCOMPACTAR
                If Directory.Exists(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup) Then
                    Dim LtoBeDeleted As New IO.DirectoryInfo(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Pasta_Backup)
                    LtoBeDeleted.Delete(True)
                End If

                'DESCOMPACTA BIBLIOTECAS PRINCIPAIS
                frm_Principal.st_Status.Text = "Aguarde... Descompactando " & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Descricao & "."
                Application.DoEvents()

                ' Extraction targets the folder root rather than Pasta_Backup, so the deleted
                ' folder is refilled only when the archive stores its files under that folder
                ' name.
                If Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo.Contains(".zip") Then

                    'DESCOMPACTA NA PASTA DEFINIDA NA VARIAVEL X_PASTA
                    ZipFileExample.Zip.ExtractAll(Variaveis.Diretorio_nMivorio & "\" & Lista_Grid_Arquivos(Nr_Atualizacao_Atual).Arquivo, X_Pasta)
                End If
            End If

        Catch ex As Exception
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>Executa uma consulta do SQL provido por parâmetro na Conexão Padrão do Sistema e retorna o valor da primeira linha e coluna da
    ''' consulta fornecida. Para garantir a resposta, o alias da coluna de retorno é forçado para 'RETORNO' automaticamente.
    ''' </summary>
    ''' <typeparam name="T">Tipo do retorno.</typeparam>
    ''' <param name="Sql">Qualquer Texto SQL que retorne apenas uma linha/coluna.
    ''' Execuções com falhas retornam o ValorPadrao.</param>
    ''' <param name="ValorPadrao">Valor que será retornado caso a consulta não traga nenhum registro ou ocorra algum erro. Por padrão retorna o valor
    ''' nulo default(T).</param>
    ''' <param name="ExibirMensagemErro">Caso True, qualquer Exception será mostrada em uma janela de aviso.</param>
    ''' <returns>Retorna o valor da primeira linha e coluna da consulta fornecida ou o valorPadrao, caso não ocorra nenhum registro ou qualquer erro.</returns>
    Public Function retornarValorConsulta(Of T)(ByVal Sql As String, Optional ValorPadrao As T = Nothing, Optional ExibirMensagemErro As Boolean = False) As T
        ' The function name doubles as its result variable, so it holds ValorPadrao from the start
        ' and keeps it whenever nothing later assigns a new value.
        Dim Rst As ADODB.Recordset = New ADODB.RecordsetClass()
        retornarValorConsulta = ValorPadrao
        Try
            ' Found without changing the case of the text, so its literals stay as written.
            Dim pos As Long = Sql.ToUpper().IndexOf("FROM")
            ' The column list is everything before FROM, minus the single character just before
            ' it, which is normally a space. Example: in SELECT MAX(CD) FROM T, FROM starts at
            ' index 15, so the column text is SELECT MAX(CD) and the rewritten query is SELECT
            ' MAX(CD) AS RETORNO FROM T. Without FROM, IndexOf returns -1, Substring throws, and
            ' the call returns ValorPadrao.
            Dim Col = Sql.Substring(0, CInt(pos - 1)).Trim
            ' Only column text that does not already contain AS RETORNO is rewritten. IndexOf
            ' finds the first FROM, so a column expression that itself contains FROM splits the
            ' text at that point.
            If Not Col.ToUpper().Contains(" AS RETORNO") Then Sql = String.Format("{0} AS RETORNO {1}", Col, Sql.Substring(CInt(pos)))

            With Rst
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .Open(Sql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)

                ' With a client cursor RecordCount is exact, and an empty result keeps
                ' ValorPadrao. CType of a NULL field (DBNull) to a value type such as Integer
                ' throws, and the catch then leaves ValorPadrao in place.
                If .RecordCount > 0 Then retornarValorConsulta = CType(Rst.Fields("RETORNO").Value, T)
            End With
        Catch ex As Exception
            ' Errors are silent by default; only ExibirMensagemErro = True sends them to
            ' Trata_Erros with a message box.
            If ExibirMensagemErro Then Trata_Erros(String.Format("{0}{1}Natureza do Evento: {2}", ex.Message, vbCrLf, System.Reflection.MethodBase.GetCurrentMethod().Name), True)
        Finally
            ' Finally closes the recordset on every path, including failures after Open, so the
            ' connection is not left holding an open cursor.
            If Rst.State = ADODB.ObjectStateEnum.adStateOpen Then Rst.Close()
            Rst = Nothing
        End Try
    End Function

End Module
