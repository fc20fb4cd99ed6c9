''' <summary>
''' Two procedures re-run SQL Server view definitions against a target database and report progress
''' in frm_Principal. Each one advances the shared counter Nr_Posicao_Atual_DB to claim the next row
''' of dgv_Banco_Dados, colours that row Cor_Download while it works and Cor_Concluido when it
''' finishes. Atualiza_Views reads each name in Vetor_View from sys.sql_modules over CnBanco_Limpa
''' and replays the definition on CnBanco. Atualiza_Views_Criptografadas replays name#script entries
''' from Vetor_View_Cryptografa on pUpdate_Opcoes.Conexao_Local with WITH ENCRYPTION added. It then
''' copies clustered and full-text indexes for FULL_TEXT views from Conexao_Remota. Per-item
''' failures are gathered in a local string and appended to the shared Ds_Erros, so one bad view
''' does not stop the others.
''' </summary>
Module Update_Views


    ''' <summary>
    ''' Copies each view listed in Vetor_View from the source connection CnBanco_Limpa to CnBanco,
    ''' turning its stored CREATE text into ALTER when the view already exists and keeping CREATE
    ''' otherwise; a dgv_Banco_Dados row must exist at the next counter position before the call.
    ''' </summary>
    Public Sub Atualiza_Views(pUpdate_Opcoes As Update_Opcoes)

        Dim vTrataErro As String = ""

        Try

            Dim vScriptUpdate = ""

            ' The counter is shared with other update steps, so each call moves to a fresh
            ' progress row; if no row exists at the new index, the Rows access throws and the
            ' outer Catch records it.
            Nr_Posicao_Atual_DB = Nr_Posicao_Atual_DB + 1

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Views - " & pUpdate_Opcoes.Banco.ToString & "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando Views - " & pUpdate_Opcoes.Banco.ToString & "."
            ' DoEvents lets the form repaint the row colour and status text before the blocking
            ' database work starts.
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            '---------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------

            Dim vSql = ""
            ' One recordset is reused for every view; the client-side cursor makes RecordCount
            ' reliable, which the check below relies on, where a server cursor may report -1.
            Dim vRs As New ADODB.RecordsetClass

            With vRs
                .ActiveConnection = CnBanco_Limpa
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End With

            ' An empty Vetor_View skips the loop and the row is marked done straight away.
            For i = 0 To Vetor_View.Count - 1

                ' Progress is taken from the 1-based item count, so with 3 views it shows
                ' CInt(33.33)=33, then 67, then 100 on the last one.
                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((i + 1) / Vetor_View.Count) * 100)

                Try

                    frm_Principal.st_Status.Text = "Aguarde... Atualizando Views do Banco de Dados."
                    Application.DoEvents()

                    ' ADO raises an error when Open is called on a recordset that is already open,
                    ' so the previous view's result is closed first.
                    If vRs.State = ADODB.ObjectStateEnum.adStateOpen Then vRs.Close()

                    ' Single quotes in the name are doubled, so O'Brien becomes 'O''Brien' in the
                    ' literal; the match is on the bare view name with no schema, and only the
                    ' first returned row is used.
                    vSql = "SELECT OBJ.NAME, TRG.DEFINITION " &
                           "FROM SYS.SQL_MODULES TRG, " &
                           "SYS.VIEWS OBJ " &
                           "WHERE TRG.OBJECT_ID = OBJ.OBJECT_ID " &
                           "AND OBJ.NAME = '" & Replace(Vetor_View(i), "'", "''") & "'"

                    ' No connection argument is passed, so the query runs on the ActiveConnection
                    ' set above, CnBanco_Limpa.
                    vRs.Open(vSql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    vSql = String.Empty

                    Dim vCount As Long = 0

                    ' A name that has no view definition on the source connection is passed over
                    ' silently, with nothing added to the error text.
                    If vRs.RecordCount > 0 Then

                        ' The definition text is read on CnBanco_Limpa but executed on CnBanco
                        ' further down, so the source and target databases can differ.
                        vScriptUpdate = vRs.Fields("DEFINITION").Value

                        ' A count above zero means INFORMATION_SCHEMA.VIEWS already lists the
                        ' name, and that selects ALTER below instead of CREATE.
                        vCount = Busca_Count("INFORMATION_SCHEMA.VIEWS", "INFORMATION_SCHEMA.VIEWS.TABLE_NAME = '" & Replace(Vetor_View(i), "'", "''") & "'", Nothing)

                        ' Leading CR and LF characters are stripped one at a time so that the
                        ' script starts at its first visible character; a definition made only of
                        ' line breaks ends up empty, Chars(0) then throws, and the per-view Catch
                        ' records it.
                        While vScriptUpdate.Chars(0) = vbCr Or vScriptUpdate.Chars(0) = vbLf
                            vScriptUpdate = vScriptUpdate.Substring(1, vScriptUpdate.Length - 1)
                        End While
                        ' Blanks and comments before CREATE are dropped too.
                        vScriptUpdate = System.Text.RegularExpressions.Regex.Replace(vScriptUpdate, "^(\s|--[^\n]*|/\*[\s\S]*?\*/)+", "")

                        ' This text is overwritten at once by one of the two branches below.
                        frm_Principal.st_Status.Text = "Aguarde ... Atualizando Tabela Views  - " & Vetor_View(i)
                        If vCount > 0 Then
                            frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabela - Views."
                            Application.DoEvents()
                            ' Mid from position 7 drops the first six characters, the CREATE
                            ' keyword, so "CREATE VIEW dbo.V AS ..." is sent as "ALTER  VIEW dbo.V
                            ' AS ...".
                            CnBanco.Execute("ALTER " & Mid(vScriptUpdate, 7, Len(vScriptUpdate)))
                        Else
                            frm_Principal.st_Status.Text = "Aguarde... Criando Tabela - Views."
                            Application.DoEvents()
                            CnBanco.Execute("CREATE " & Mid(vScriptUpdate, 7, Len(vScriptUpdate)))
                        End If

                    End If

                Catch ex As Exception

                    ' The failure is appended with the method name and message, and the loop goes
                    ' on to the next view.
                    vTrataErro = vTrataErro & "MÉTODO VIEWS: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf

                End Try

            Next

            If vRs.State = ADODB.ObjectStateEnum.adStateOpen Then vRs.Close()
            vRs = Nothing

            ' A line break is appended even when no view failed.
            Ds_Erros = Ds_Erros & vTrataErro & vbCrLf

            '---------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            ' The row is shown as done even when some views failed; those failures are recorded
            ' only in Ds_Erros.
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Views - " & pUpdate_Opcoes.Banco.ToString & "."

            frm_Principal.st_Status.Text = "Pronto."

        Catch ex As Exception

            ' Reached only for failures outside the per-view Try, such as a missing grid row. The
            ' collected per-view errors are appended after the outer message, and the row keeps
            ' its in-progress colour.
            Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf & vTrataErro

            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, False)

        End Try

    End Sub

    ''' <summary>
    ''' Replays encrypted copies of the view scripts in Vetor_View_Cryptografa on Conexao_Local. It
    ''' then rebuilds clustered and full-text indexes on Conexao_Local for views whose names contain
    ''' FULL_TEXT, using the index definitions found on Conexao_Remota.
    ''' </summary>
    Public Sub Atualiza_Views_Criptografadas(pUpdate_Opcoes As Update_Opcoes)

        Dim vTrataErro As String = ""

        Try

            Dim vScriptUpdate = ""
            Dim vArray() As String

            '---------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------

            Nr_Posicao_Atual_DB = Nr_Posicao_Atual_DB + 1

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Views Gerais - " & pUpdate_Opcoes.Banco.ToString & "."
            frm_Principal.st_Status.Text = "Aguarde... Atualizando Views Gerais - " & pUpdate_Opcoes.Banco.ToString & "."
            Application.DoEvents()

            '---------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------
            For i = 0 To Vetor_View_Cryptografa.Count - 1

                ' Progress counts every entry, including the ones skipped below for having no '#'.
                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt(((i + 1) / Vetor_View_Cryptografa.Count) * 100)

                ' The first character of each entry is skipped; the rest is split on '#', so the
                ' view name sits before the first '#' and the script is the text between the first
                ' and second '#'.
                vArray = Split(Mid(Vetor_View_Cryptografa(i), 2, Len(Vetor_View_Cryptografa(i))), "#")

                ' An entry without a '#' yields a single element and is skipped with no error
                ' recorded.
                If vArray.Length > 1 Then

                    Try

                        Dim vCount As Long = 0
                        frm_Principal.st_Status.Text = "Aguarde... Atualizando - " & vArray(0) & "."
                        Application.DoEvents()

                        ' The existence check runs on Conexao_Local, the same connection the
                        ' script is executed on.
                        vCount = Busca_Count("INFORMATION_SCHEMA.VIEWS", "INFORMATION_SCHEMA.VIEWS.TABLE_NAME = '" & Replace(vArray(0), "'", "''") & "'", pUpdate_Opcoes.Conexao_Local)

                        vScriptUpdate = vArray(1)
                        ' Every bracket in the script is removed, so a header written as "CREATE
                        ' VIEW [dbo].[V1]" becomes "CREATE VIEW dbo.V1" and can match the two
                        ' patterns below.
                        vScriptUpdate = Replace(vScriptUpdate, "[", "")
                        vScriptUpdate = Replace(vScriptUpdate, "]", "")
                        ' The VB Replace compares case-sensitively by default, so only exactly
                        ' "DBO." or "dbo." after one space gets the encryption clause; any other
                        ' spelling of the header runs without it.
                        vScriptUpdate = Replace(vScriptUpdate, "CREATE VIEW DBO." & vArray(0), "CREATE VIEW DBO." & vArray(0) & vbCrLf & " WITH ENCRYPTION " & vbCrLf)
                        vScriptUpdate = Replace(vScriptUpdate, "CREATE VIEW dbo." & vArray(0), "CREATE VIEW dbo." & vArray(0) & vbCrLf & " WITH ENCRYPTION " & vbCrLf)

                        ' SQL Server takes one WITH clause for view options, so a separate WITH
                        ' SCHEMABINDING is removed and folded into the encryption clause. For
                        ' example, "CREATE VIEW dbo.V1 WITH SCHEMABINDING AS" ends as "CREATE VIEW
                        ' dbo.V1 WITH ENCRYPTION, SCHEMABINDING AS", with line breaks and spaces
                        ' around the options. A header the patterns above missed keeps its own.
                        If vScriptUpdate.IndexOf("SCHEMABINDING") >= 0 AndAlso vScriptUpdate.IndexOf(" WITH ENCRYPTION ") >= 0 Then

                            vScriptUpdate = Replace(vScriptUpdate, "WITH SCHEMABINDING", "")
                            vScriptUpdate = Replace(vScriptUpdate, "WITH ENCRYPTION", "WITH ENCRYPTION, SCHEMABINDING")

                        End If

                        ' Names containing FULL_TEXT (case-sensitive) are queued for the index
                        ' pass after this loop; the shared list is only added to here, so that
                        ' pass handles every name it holds at that point.
                        If vArray(0).IndexOf("FULL_TEXT") >= 0 Then
                            Vetor_View_Full_Text.Add(vArray(0))
                        End If

                        ' Leading line breaks are stripped for the same reason as in
                        ' Atualiza_Views, because the position checks below count from the first
                        ' character.
                        While vScriptUpdate.Chars(0) = vbCr Or vScriptUpdate.Chars(0) = vbLf
                            vScriptUpdate = vScriptUpdate.Substring(1, vScriptUpdate.Length - 1)
                        End While

                        ' When the script starts with two other characters followed by CREATE, Mid
                        ' from 9 keeps only the text after them, so "xxCREATE VIEW ..." becomes
                        ' "CREATE  VIEW ..."; a script shorter than 8 characters makes Substring
                        ' throw, and the Catch records it.
                        If vScriptUpdate.Substring(2, 6) = "CREATE" Then
                            vScriptUpdate = "CREATE " & Mid(vScriptUpdate, 9, Len(vScriptUpdate))
                        End If

                        ' The first six characters are swapped for ALTER when the view already
                        ' exists locally, as in Atualiza_Views.
                        If vCount > 0 Then
                            pUpdate_Opcoes.Conexao_Local.Execute("ALTER " & Mid(vScriptUpdate, 7, Len(vScriptUpdate)))
                        Else
                            pUpdate_Opcoes.Conexao_Local.Execute("CREATE " & Mid(vScriptUpdate, 7, Len(vScriptUpdate)))
                        End If

                    Catch ex As Exception

                        ' Both the status bar and the error text name the failed view, and the
                        ' loop continues.
                        frm_Principal.st_Status.Text = "Falha ao Atualizar " & vArray(0)
                        vTrataErro = vTrataErro & "MÉTODO VIEWS: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf & vArray(0) & vbCrLf

                    End Try

                End If

            Next

            ' The index pass runs only when at least one FULL_TEXT view was queued; index
            ' definitions are read from Conexao_Remota and applied to Conexao_Local.
            If Vetor_View_Full_Text.Count > 0 Then

                Dim vRs As ADODB.Recordset = New ADODB.Recordset
                Dim vRs_Indice As ADODB.Recordset = New ADODB.Recordset
                Dim vSql = ""

                With vRs
                    .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                End With

                If vRs.State = ADODB.ObjectStateEnum.adStateOpen Then vRs.Close()

                ' FULLTEXTSERVICEPROPERTY('IsFullTextInstalled') returns 1 when full-text search
                ' is installed on the remote server; the CASE turns every other result, including
                ' NULL, into 0.
                vSql = "SELECT CASE WHEN 1 = FULLTEXTSERVICEPROPERTY('ISFULLTEXTINSTALLED') THEN 1 ELSE 0 END AS X_HABILITADO"

                vRs.Open(vSql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                vSql = String.Empty

                If vRs.RecordCount > 0 Then

                    ' When full-text search is not installed, the whole index pass is skipped with
                    ' no error recorded.
                    If vRs.Fields("X_HABILITADO").Value = 1 Then

                        ' vRs_Indice uses the remote connection too, so the catalog and column
                        ' lookups below read the remote definitions.
                        With vRs_Indice
                            .ActiveConnection = pUpdate_Opcoes.Conexao_Remota
                            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        End With

                        For i = 0 To Vetor_View_Full_Text.Count - 1

                            Try

                                frm_Principal.st_Status.Text = "Aguarde... Buscando Indíces Views."
                                Application.DoEvents()

                                ' vRs is reused for each queued view, so the previous view's index
                                ' list is closed before the next query opens.
                                If vRs.State = ADODB.ObjectStateEnum.adStateOpen Then vRs.Close()

                                ' Lists the view's non-primary-key clustered indexes on the remote
                                ' database, with key and included columns joined by FOR XML
                                ' PATH(''), each key column with its direction ("A] ASC, B] DESC, ").
                                ' SUBSTRING(x, 0, LEN(x)) trims the trailing ", ". LEN ignores
                                ' trailing spaces, so "A, B, " has length 5 and the result is "A, B".
                                vSql = "SELECT ESQUEMA.NAME AS [SCHEMA], " & _
                                        "TABELA.NAME AS [TABLE], " & _
                                        "INDICE.[TYPE_DESC], " & _
                                        "INDICE.[IS_PRIMARY_KEY], " & _
                                        "INDICE.[IS_UNIQUE], " & _
                                        "INDICE.[IS_UNIQUE_CONSTRAINT], " & _
                                        "ISNULL(INDICE.NAME, '') AS [INDEX], " & _
                                        "ISNULL(SUBSTRING(COLUNA.[INDEXED], 0, LEN(COLUNA.[INDEXED])), '') AS [INDEXED], " & _
                                        "ISNULL(SUBSTRING(COLUNA.[INCLUDED], 0, LEN(COLUNA.[INCLUDED])), '') AS [INCLUDED], " & _
                                        "ISNULL(INDICE.FILTER_DEFINITION, '') AS [FILTERED] " & vbCrLf & _
                                "FROM SYS.SCHEMAS ESQUEMA " & _
                                    "INNER JOIN SYS.VIEWS TABELA " & _
                                        "ON ESQUEMA.[SCHEMA_ID] = TABELA.[SCHEMA_ID] " & _
                                    "INNER JOIN SYS.INDEXES INDICE " & _
                                        "ON TABELA.[OBJECT_ID] = INDICE.[OBJECT_ID] " & vbCrLf & _
                                "CROSS APPLY ( " & vbCrLf & _
                                    "SELECT ( " & vbCrLf & _
                                        "SELECT COLUNA.NAME + CASE WHEN INDICE_COLUNA.[IS_DESCENDING_KEY] = 1 THEN '] DESC' ELSE '] ASC' END + ', ' " & vbCrLf & _
                                        "FROM SYS.COLUMNS COLUNA " & vbCrLf & _
                                        "INNER JOIN SYS.INDEX_COLUMNS INDICE_COLUNA " & vbCrLf & _
                                            "ON COLUNA.[OBJECT_ID] = INDICE_COLUNA.[OBJECT_ID] " & vbCrLf & _
                                            "AND COLUNA.[COLUMN_ID] = INDICE_COLUNA.[COLUMN_ID] " & vbCrLf & _
                                        "WHERE " & vbCrLf & _
                                            "TABELA.[OBJECT_ID] = COLUNA.[OBJECT_ID] " & vbCrLf & _
                                            "AND INDICE_COLUNA.[INDEX_ID] = INDICE.[INDEX_ID] " & vbCrLf & _
                                            "AND INDICE_COLUNA.[IS_INCLUDED_COLUMN] = 0 " & vbCrLf & _
                                        "ORDER BY [KEY_ORDINAL] " & vbCrLf & _
                                        "FOR XML PATH('') " & vbCrLf & _
                                        ") AS [INDEXED], " & vbCrLf & _
                                    "( " & vbCrLf & _
                                        "SELECT COLUNA.NAME + ', ' FROM SYS.COLUMNS COLUNA INNER JOIN SYS.INDEX_COLUMNS INDICE_COLUNA ON COLUNA.[OBJECT_ID] = INDICE_COLUNA.[OBJECT_ID] AND COLUNA.[COLUMN_ID] = INDICE_COLUNA.[COLUMN_ID] " & vbCrLf & _
                                        "WHERE(TABELA.[OBJECT_ID] = COLUNA.[OBJECT_ID]) " & vbCrLf & _
                                            "AND INDICE_COLUNA.[INDEX_ID] = INDICE.[INDEX_ID] " & vbCrLf & _
                                            "AND INDICE_COLUNA.[IS_INCLUDED_COLUMN] = 1 " & vbCrLf & _
                                        "ORDER BY [KEY_ORDINAL] " & vbCrLf & _
                                        "FOR XML PATH('') " & vbCrLf & _
                                    ") AS [INCLUDED] " & vbCrLf & _
                                ") AS COLUNA  " & vbCrLf & _
                                "WHERE TABELA.NAME = '" & Replace(Vetor_View_Full_Text(i), "'", "''") & "' " & _
                                "AND INDICE.[IS_PRIMARY_KEY] = 0 AND INDICE.[TYPE_DESC] = 'CLUSTERED' " & _
                                "ORDER BY [SCHEMA], [TABLE]"

                                ' The rows are the remote view's non-primary-key clustered
                                ' indexes. A view can have at most one clustered index, so the
                                ' loop below normally runs once per view.
                                vRs.Open(vSql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                vSql = String.Empty

                                ' A view with no clustered index on the remote side gets neither
                                ' an index nor a full-text rebuild.
                                If vRs.RecordCount > 0 Then

                                    Dim vCount As Long = 0
                                    Dim vScriptUpdate_Indice As String = ""
                                    Dim vIndice As String = ""

                                    While (vRs.EOF = False)

                                        vIndice = vRs.Fields("INDEX").Value
                                        frm_Principal.st_Status.Text = "Aguarde... Verificando se Indíce View [" & vIndice & "] Exite."
                                        Application.DoEvents()

                                        ' The existence check is made on the local database,
                                        ' matching the index name and the object id of the view
                                        ' name, which OBJECT_ID resolves against the default
                                        ' schema.
                                        vCount = Busca_Count("SYS.INDEXES", "SYS.INDEXES.NAME = '" & Replace(vIndice, "'", "''") & "' AND OBJECT_ID('" & Replace(Vetor_View_Full_Text(i), "'", "''") & "') = OBJECT_ID", pUpdate_Opcoes.Conexao_Local)

                                        Dim vIndice_Colunas As String = vRs.Fields("INDEXED").Value
                                        ' For example, "A] ASC, B] DESC" becomes "[A] ASC,[B] DESC",
                                        ' and a single column "A] ASC" becomes "[A] ASC ". Each key
                                        ' column keeps its remote direction.
                                        Dim vArray_Colunas = Split(vIndice_Colunas, ",")
                                        Dim vContador_Coluna As Long
                                        ' Multiple key columns are rebuilt piece by piece, while a
                                        ' single one is only wrapped in an opening bracket.
                                        If vArray_Colunas.Length > 1 Then
                                            vIndice_Colunas = ""
                                            For vContador_Coluna = 0 To vArray_Colunas.Length - 1
                                                vIndice_Colunas = vIndice_Colunas & "[" & Trim(vArray_Colunas(vContador_Coluna)) & ","
                                            Next
                                            ' The last comma, added by the loop after every
                                            ' column, is dropped.
                                            vIndice_Colunas = Mid(vIndice_Colunas, 1, Len(vIndice_Colunas) - 1)
                                        Else
                                            vIndice_Colunas = "[" & vRs.Fields("INDEXED").Value & " "
                                        End If

                                        frm_Principal.st_Status.Text = "Aguarde... Criando Indíces [" & vIndice & "]."
                                        Application.DoEvents()

                                        ' IS_UNIQUE is a bit column on the remote side and is
                                        ' compared as a Boolean here.
                                        If vRs.Fields("IS_UNIQUE").Value = True Then
                                            ' The index is always created on the view in the DBO
                                            ' schema, whatever schema the remote query returned.
                                            vScriptUpdate_Indice = "CREATE UNIQUE CLUSTERED INDEX [" & vIndice & "] ON [DBO].[" & Vetor_View_Full_Text(i) & "] "
                                        Else
                                            vScriptUpdate_Indice = "CREATE CLUSTERED INDEX [" & vIndice & "] ON [DBO].[" & Vetor_View_Full_Text(i) & "] "
                                        End If

                                        vScriptUpdate_Indice = vScriptUpdate_Indice & "( "
                                        vScriptUpdate_Indice = vScriptUpdate_Indice & vIndice_Colunas
                                        vScriptUpdate_Indice = vScriptUpdate_Indice & ") "

                                        If Trim(vRs.Fields("INCLUDED").Value) <> "" Then
                                            ' Included columns come from the remote query with the
                                            ' trailing ", " already trimmed and are used without
                                            ' brackets.
                                            vScriptUpdate_Indice = vScriptUpdate_Indice & vbCrLf & "INCLUDE (" & vRs.Fields("INCLUDED").Value & ")"
                                        End If

                                        If Trim(vRs.Fields("FILTERED").Value) <> "" Then
                                            vScriptUpdate_Indice = vScriptUpdate_Indice & vbCrLf & "WHERE (" & vRs.Fields("FILTERED").Value & ")"
                                        End If

                                        ' When an index of this name already exists on the local
                                        ' view, DROP_EXISTING rebuilds it in place instead of
                                        ' failing on the duplicate name.
                                        If vCount > 0 Then
                                            vScriptUpdate_Indice = vScriptUpdate_Indice & " WITH DROP_EXISTING"
                                        End If

                                        Try
                                            ' SQL Server requires ARITHABORT ON, among other SET
                                            ' options, in the session that creates an index on a
                                            ' view, so it is sent in the same batch.
                                            vScriptUpdate_Indice = "SET ARITHABORT ON;" & vbCrLf & vScriptUpdate_Indice
                                            pUpdate_Opcoes.Conexao_Local.Execute(vScriptUpdate_Indice)
                                        Catch ex As Exception
                                            ' A failed index is recorded together with its SQL
                                            ' text, and the full-text step below still runs.
                                            vTrataErro = vTrataErro & "MÉTODO INDICE VIEWS: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf & "SQL: " & vScriptUpdate_Indice & vbCrLf
                                        End Try

                                        With vRs_Indice

                                            Try

                                                If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()

                                                ' The full-text rebuild runs only when the remote
                                                ' database has a catalog named FTX_ followed by the
                                                ' view name.
                                                vSql = "SELECT NAME FROM DBO.SYSFULLTEXTCATALOGS WHERE NAME = 'FTX_" & Replace(Vetor_View_Full_Text(i), "'", "''") & "'"

                                                .Open(vSql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                                vSql = String.Empty

                                                If .RecordCount > 0 Then

                                                    Dim vNome As String = ""
                                                    Dim vScriptFullText As String = ""

                                                    Try

                                                        Try
                                                            ' DISABLE and both DROP statements each sit in their
                                                            ' own empty Try, so a missing index or catalog does
                                                            ' not stop the rest. The index is dropped before the
                                                            ' catalog because a catalog that still holds indexes
                                                            ' cannot be dropped.
                                                            pUpdate_Opcoes.Conexao_Local.Execute("ALTER FULLTEXT INDEX ON " & Vetor_View_Full_Text(i) & " DISABLE")
                                                        Catch
                                                        End Try

                                                        Try
                                                            pUpdate_Opcoes.Conexao_Local.Execute("DROP FULLTEXT  INDEX ON " & Vetor_View_Full_Text(i))
                                                        Catch
                                                        End Try

                                                        Try
                                                            pUpdate_Opcoes.Conexao_Local.Execute("DROP FULLTEXT CATALOG FTX_" & Vetor_View_Full_Text(i))
                                                        Catch
                                                        End Try

                                                        ' The catalog name must be read before vRs_Indice is
                                                        ' closed and reused further down.
                                                        vNome = vRs_Indice.Fields("NAME").Value

                                                        ' The catalog is recreated locally under the remote
                                                        ' name, with accent sensitivity off.
                                                        pUpdate_Opcoes.Conexao_Local.Execute("SET ARITHABORT ON;" & vbCrLf & _
                                                                                     "CREATE FULLTEXT CATALOG [" & vNome & "] WITH ACCENT_SENSITIVITY = OFF" _
                                                                                     )

                                                        If vRs_Indice.State = ADODB.ObjectStateEnum.adStateOpen Then vRs_Indice.Close()

                                                        ' The full-text column names are read from the
                                                        ' remote sys.fulltext_index_columns for this view;
                                                        ' DISTINCT keeps each column once.
                                                        vSql = "SELECT DISTINCT OBJECT_NAME(FIC.[OBJECT_ID]) TABLE_NAME, [NAME] COLUMN_NAME " & _
                                                            "FROM SYS.FULLTEXT_INDEX_COLUMNS FIC " & _
                                                            "INNER JOIN SYS.COLUMNS C ON C.[OBJECT_ID] = FIC.[OBJECT_ID]" & _
                                                            vbTab & "AND C.[COLUMN_ID] = FIC.[COLUMN_ID] " & _
                                                            "WHERE OBJECT_NAME(FIC.[OBJECT_ID]) = '" & Replace(Vetor_View_Full_Text(i), "'", "''") & "'"


                                                        vRs_Indice.Open(vSql, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                                        vSql = String.Empty

                                                        ' When the remote view has no full-text columns, the
                                                        ' local catalog is left recreated but empty.
                                                        If vRs_Indice.RecordCount > 0 Then

                                                            ' For columns NOME and DESCRICAO this builds
                                                            ' "(NOME,DESCRICAO) KEY INDEX ix ON FTX_v WITH
                                                            ' CHANGE_TRACKING AUTO", with line breaks between
                                                            ' the parts.
                                                            vScriptFullText = "CREATE FULLTEXT INDEX ON [DBO].[" & Vetor_View_Full_Text(i) & "]" & vbCrLf
                                                            vScriptFullText = vScriptFullText & "(" & vbCrLf

                                                            While vRs_Indice.EOF = False
                                                                vScriptFullText = vScriptFullText & vRs_Indice.Fields("COLUMN_NAME").Value & ","

                                                                vRs_Indice.MoveNext()
                                                            End While

                                                            ' The last comma is removed from the column list
                                                            ' before the closing parenthesis.
                                                            vScriptFullText = Mid(vScriptFullText, 1, Len(vScriptFullText) - 1) & vbCrLf
                                                            vScriptFullText = vScriptFullText & ")" & vbCrLf
                                                            ' The key index is the clustered index handled just
                                                            ' above. SQL Server requires a full-text key index
                                                            ' to be unique, so this statement depends on that
                                                            ' index being unique.
                                                            vScriptFullText = vScriptFullText & "KEY INDEX " & vIndice & " ON " & vNome & vbCrLf
                                                            vScriptFullText = vScriptFullText & "WITH CHANGE_TRACKING AUTO"

                                                            vScriptFullText = "SET ARITHABORT ON;" & vbCrLf & vScriptFullText

                                                            pUpdate_Opcoes.Conexao_Local.Execute(vScriptFullText)

                                                        End If

                                                    Catch ex As Exception

                                                        ' Failures in the catalog or index creation are
                                                        ' recorded with the FULLTEXT tag; the failures of
                                                        ' the tolerated DISABLE and DROP steps are not
                                                        ' recorded at all.
                                                        vTrataErro = vTrataErro & "MÉTODO FULLTEXT: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf

                                                    End Try

                                                End If

                                            Catch ex As Exception

                                                ' Catches failures of the remote catalog lookup
                                                ' itself.
                                                vTrataErro = vTrataErro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf

                                            End Try

                                        End With

                                        ' Moves on to the next clustered index row, if any, for
                                        ' this view.
                                        vRs.MoveNext()

                                    End While

                                End If

                            Catch ex As Exception

                                ' Failures of the remote index query for one view are recorded,
                                ' and the next queued view is still processed.
                                vTrataErro = vTrataErro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf

                            End Try

                        Next

                    End If

                End If

                ' Both recordsets are closed if open and released, whether or not full-text search
                ' was installed.
                If vRs.State = ADODB.ObjectStateEnum.adStateOpen Then vRs.Close()

                vRs = Nothing

                If vRs_Indice.State = ADODB.ObjectStateEnum.adStateOpen Then vRs_Indice.Close()

                vRs_Indice = Nothing

            End If

            '---------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------

            vScriptUpdate = String.Empty

            ' Errors from the replay, index and full-text steps are appended together, followed by
            ' a line break even when there are none.
            Ds_Erros = Ds_Erros & vTrataErro & vbCrLf

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            ' As in Atualiza_Views, the row shows done even when individual views failed.
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Views Gerais - " & pUpdate_Opcoes.Banco.ToString & "."

            ' The cursor is restored on the normal path only; the outer Catch below leaves it
            ' unchanged.
            Cursor.Current = Cursors.Default
            frm_Principal.st_Status.Text = "Pronto."

        Catch ex As Exception

            Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf

            ' Unlike Atualiza_Views, this passes True as the second argument to Trata_Erros, and
            ' it does not append the collected per-view errors to Ds_Erros.
            Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodInfo.GetCurrentMethod.Name, True)

        End Try

    End Sub

End Module
