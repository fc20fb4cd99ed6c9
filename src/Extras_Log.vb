''' <summary>
''' Brings the log tables of a separate history database into line with the main database, then
''' installs delete triggers that copy removed rows into that history database. Comparar_Tabelas_Log
''' runs first. Then, for each name in Vetor_Tabela_Log, the column metadata is read through CnBanco
''' and turned into per-column CREATE TABLE, ALTER TABLE ADD or ALTER COLUMN scripts, which are run
''' on CnBanco_Log. A second pass creates, alters or drops a TRG_&lt;table&gt;_LOG_EXCLUSAO trigger
''' on every TBL_ table. Failures are collected in Ds_Erro and appended to Ds_Erros_Database_Log
''' instead of stopping the run, and progress is shown on grid row Nr_Posicao_Atual_DB of
''' frm_Principal.
''' </summary>
Module Extras_Log

    Public Sub Atualiza_Scripts_Log()
        Dim Ds_Erro As String = ""

        Try

            ' Runs before any other step. The loop below only reads Vetor_Tabela_Log and never
            ' fills it.
            Call Compara_Tabelas_Log.Comparar_Tabelas_Log()

            ' Names the history database from the connection's default database, for example
            ' "Loja" gives "Loja_Historico_Dados". It is used only inside the trigger text as a
            ' three-part name, so the triggers write across databases.
            Dim Ds_Database_Log = CnBanco.DefaultDatabase & "_Historico_Dados"

            Dim i As Integer = 0

            Dim Ds_Script As String = ""
            Dim Ds_Campo As String = ""
            Dim Ds_Nome_Constraint As String = ""

            ' The grid row index is shared module state, so each update step moves to the next
            ' row. If that row does not exist, the indexer throws and the outer Catch records the
            ' failure.
            Nr_Posicao_Atual_DB = Nr_Posicao_Atual_DB + 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Atualizando Tabelas LOG do Banco de Dados."
            frm_Principal.st_Status.Text = "Aguarde... Verificando Estrutura da Tabela Local LOG."
            ' Lets the form repaint and show the new status while the long synchronous work below
            ' blocks the UI thread.
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Dim rsLocal As New ADODB.Recordset
            Dim Ds_Comando As String = ""
            Dim Ds_NomeColuna As String = ""
            Dim Ds_Default As String = ""

            ' A client-side cursor makes RecordCount return the real row count, which the
            ' RecordCount > 0 tests below depend on.
            With rsLocal
                .ActiveConnection = CnBanco
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End With

            For i = 0 To Vetor_Tabela_Log.Count - 1

                ' TBL_LOG is never processed. The trigger query below also excludes it.
                If Vetor_Tabela_Log.Item(i) = "TBL_LOG" Then
                    GoTo Proxima
                End If

                frm_Principal.st_Status.Text = "Aguarde ... Buscando Estrutura da Tabela - " & Vetor_Tabela_Log.Item(i) & " -  LOG"
                ' Shows progress as the position in the list, for example i = 2 of 5 tables gives
                ' 2 / 4 * 100 = 50.
                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt((i / (Vetor_Tabela_Log.Count - 1)) * 100)
                Application.DoEvents()

                If Vetor_Tabela_Log.Item(i) = "TBL_NOTAS_EMITIDAS_CUPONS_REFERENCIADOS_ITENS" Then
                    frm_Principal.st_Status.Text = "Aguarde... Pesquisando Tabela Local [" & Vetor_Tabela_Log.Item(i) & "] LOG."
                End If

                ' Opening the recordset again without closing it would
                ' raise an error.
                If rsLocal.State = ADODB.ObjectStateEnum.adStateOpen Then rsLocal.Close()

                ' Reads the source column definitions from CnBanco's database. IS_NULLABLE comes
                ' back as the literal text "NOT NULL" or "NULL", so it can be pasted straight into
                ' the DDL built below.
                Ds_Comando = "SELECT COLUMN_NAME, DATA_TYPE, CASE WHEN IS_NULLABLE = 'NO' THEN 'NOT NULL' ELSE 'NULL' END AS IS_NULLABLE, " &
                "CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, COLUMN_DEFAULT FROM INFORMATION_SCHEMA.COLUMNS " &
                "WHERE INFORMATION_SCHEMA.COLUMNS.TABLE_NAME='" & Vetor_Tabela_Log.Item(i) & "'"

                ' Each iteration reopens the same recordset for the next table, which is why it is
                ' closed just above.
                rsLocal.Open(Ds_Comando, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Ds_Comando = String.Empty

                Dim Nr_Existe_Tabela As Long = 0

                ' A listed table with no columns in the source database produces no script at all.
                If rsLocal.RecordCount > 0 Then
                    frm_Principal.st_Status.Text = "Aguarde... Verificando se Tabela Existe - LOG."
                    Application.DoEvents()
                    ' Checked once per table, before the column loop. The CREATE branch later sets
                    ' it to 1 so that later columns take the ALTER path.
                    Nr_Existe_Tabela = Busca_Count_Log("INFORMATION_SCHEMA.TABLES", "INFORMATION_SCHEMA.TABLES.TABLE_NAME = '" & Vetor_Tabela_Log.Item(i) & "'")
                    Do Until rsLocal.EOF
                        ' Cleared for every column so that a constraint name from the previous
                        ' column is never reused.
                        Ds_Nome_Constraint = ""
                        Ds_NomeColuna = rsLocal.Fields("COLUMN_NAME").Value

                        ' A DBNull default becomes an empty string, so the Trim(Ds_Default) = ""
                        ' tests below mean "no default". A non-null default is the stored
                        ' expression text, which is pasted verbatim after DEFAULT.
                        If IsDBNull(rsLocal.Fields("COLUMN_DEFAULT").Value) = True Then
                            Ds_Default = ""
                        Else
                            Ds_Default = rsLocal.Fields("COLUMN_DEFAULT").Value
                        End If

                        Select Case rsLocal.Fields("DATA_TYPE").Value

                            ' INFORMATION_SCHEMA reports -1 for MAX lengths, so -1 yields
                            ' "varchar(MAX)" and 50 yields "varchar(50)".
                            Case "varchar", "char", "nvarchar", "nchar", "binary"

                                Ds_Campo = rsLocal.Fields("DATA_TYPE").Value & _
                                "(" & IIf(rsLocal.Fields("CHARACTER_MAXIMUM_LENGTH").Value = -1, "MAX", rsLocal.Fields("CHARACTER_MAXIMUM_LENGTH").Value) & ")"

                            ' varbinary is always declared as MAX, whatever length the source
                            ' column has.
                            Case "varbinary"

                                Ds_Campo = rsLocal.Fields("DATA_TYPE").Value & _
                                "(" & "MAX" & ")"

                            ' Precision and scale are both carried over, for example decimal(18,
                            ' 2).
                            Case "decimal", "numeric"

                                Ds_Campo = rsLocal.Fields("DATA_TYPE").Value & "(" & rsLocal.Fields("NUMERIC_PRECISION").Value & ", " & rsLocal.Fields("NUMERIC_SCALE").Value & ")"

                            ' Types with no size part, such as int or datetime, use the bare type
                            ' name.
                            Case Else

                                Ds_Campo = rsLocal.Fields("DATA_TYPE").Value

                        End Select

                        frm_Principal.st_Status.Text = "Aguarde... Montando Script de Atualização - LOG."
                        Application.DoEvents()

                        ' Each column gets its own script, and that script is executed before the
                        ' next column is read.
                        Ds_Script = String.Empty

                        ' The table exists, so either the column is missing and is added, or it
                        ' exists and is altered when its definition differs.
                        If Nr_Existe_Tabela > 0 Then
                            frm_Principal.st_Status.Text = "Aguarde... Verificando Estrutura da Coluna de Dados - LOG."
                            Application.DoEvents()
                            ' A count of zero means the column does not exist yet, so an ALTER
                            ' TABLE ... ADD is built with its default and nullability.
                            If Busca_Count_Log("INFORMATION_SCHEMA.COLUMNS", "INFORMATION_SCHEMA.COLUMNS.TABLE_NAME = '" & Vetor_Tabela_Log.Item(i) & "' AND INFORMATION_SCHEMA.COLUMNS.COLUMN_NAME = '" & Ds_NomeColuna & "'") <= 0 Then
                                Ds_Script = Ds_Script & "ALTER TABLE [dbo].[" & Vetor_Tabela_Log.Item(i) & "]" & vbCrLf
                                If Trim(Ds_Default) = "" Then
                                    Ds_Script = Ds_Script & "ADD [" & Ds_NomeColuna & "] " & Ds_Campo & " " & rsLocal.Fields("IS_NULLABLE").Value & vbCrLf
                                Else
                                    Ds_Script = Ds_Script & "ADD [" & Ds_NomeColuna & "] " & Ds_Campo & " " & "DEFAULT " & Ds_Default & " " & rsLocal.Fields("IS_NULLABLE").Value & vbCrLf
                                End If
                            Else
                                ' A False result from Get_Tipo_Dados_Coluna_Tabela_Local leads to
                                ' an ALTER COLUMN with the source type and nullability. The
                                ' default is passed as an empty string when it is only whitespace.
                                If Get_Tipo_Dados_Coluna_Tabela_Local(Ds_Campo, rsLocal.Fields("IS_NULLABLE").Value, IIf(Trim(Ds_Default) = "", "", Ds_Default), Vetor_Tabela_Log.Item(i), Ds_NomeColuna, Ds_Nome_Constraint, True, Nothing) = False Then

                                    Ds_Script = Ds_Script & "ALTER TABLE [dbo].[" & Vetor_Tabela_Log.Item(i) & "]" & vbCrLf
                                    Ds_Script = Ds_Script & "ALTER COLUMN [" & Ds_NomeColuna & "] " & Ds_Campo & " " & rsLocal.Fields("IS_NULLABLE").Value & vbCrLf

                                    ' A default constraint is re-added only when
                                    ' Ds_Nome_Constraint is non-empty after the comparison call.
                                    ' It then uses that name and the source default expression.
                                    If Trim((Ds_Nome_Constraint)) <> "" Then
                                        Ds_Script = Ds_Script & "ALTER TABLE [dbo].[" & Vetor_Tabela_Log.Item(i) & "]" & vbCrLf
                                        Ds_Script = Ds_Script & "ADD CONSTRAINT " & (Ds_Nome_Constraint) & " DEFAULT " & Ds_Default & " FOR " & Ds_NomeColuna & vbCrLf
                                    End If
                                End If
                            End If
                        Else
                            ' The table does not exist, so a CREATE TABLE is built containing only
                            ' the current column. The remaining columns are then added one by one
                            ' through the ALTER TABLE ADD path.
                            frm_Principal.st_Status.Text = "Aguarde... Criando Script de Criação da Tabela - LOG."
                            Application.DoEvents()
                            If Busca_Count_Log("INFORMATION_SCHEMA.COLUMNS", "INFORMATION_SCHEMA.COLUMNS.TABLE_NAME = '" & Vetor_Tabela_Log.Item(i) & "' AND INFORMATION_SCHEMA.COLUMNS.COLUMN_NAME = '" & Ds_NomeColuna & "'") <= 0 Then
                                Ds_Script = Ds_Script & "CREATE TABLE [dbo].[" & Vetor_Tabela_Log.Item(i) & "]" & vbCrLf
                                Ds_Script = Ds_Script & "(" & vbCrLf
                                If Trim(Ds_Default) = "" Then
                                    Ds_Script = Ds_Script & "[" & Ds_NomeColuna & "] " & Ds_Campo & " " & rsLocal.Fields("IS_NULLABLE").Value & vbCrLf
                                Else
                                    Ds_Script = Ds_Script & "[" & Ds_NomeColuna & "] " & Ds_Campo & " " & "DEFAULT " & Ds_Default & " " & rsLocal.Fields("IS_NULLABLE").Value & vbCrLf
                                End If
                                Ds_Script = Ds_Script & ")" & vbCrLf
                            End If
                            ' Marks the table as existing for the rest of this table's columns,
                            ' even though the CREATE has not run yet.
                            Nr_Existe_Tabela = 1
                        End If

                        ' Only non-empty scripts are run. A column that already matches simply
                        ' falls through to the MoveNext at the bottom.
                        If Trim(Ds_Script) <> "" Then
                            frm_Principal.st_Status.Text = "Aguarde ... Atualizando Estrutura da Tabela - " & Vetor_Tabela_Log.Item(i) & " - LOG"
                            Try
                                frm_Principal.st_Status.Text = "Aguarde... Atualizando Tabela Local - " & Vetor_Tabela_Log.Item(i) & " - LOG"
                                Application.DoEvents()
                                CnBanco_Log.Execute(Ds_Script)
                                ' The record is advanced here and control jumps past the final
                                ' MoveNext, so a column is never skipped by advancing twice.
                                rsLocal.MoveNext()
                                GoTo Proxima_Coluna
                            Catch ex As Exception
                                ' Each error entry records the method name, the current status
                                ' text (which names the table), and the exception message. The
                                ' column loop then carries on.
                                Ds_Erro = Ds_Erro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & frm_Principal.st_Status.Text & vbCrLf & ex.Message & vbCrLf
                                rsLocal.MoveNext()
                                GoTo Proxima_Coluna
                            End Try
                        End If
                        rsLocal.MoveNext()
Proxima_Coluna:
                    Loop
                End If
Proxima:
            Next i

            ' The trigger pass has its own Try, so a failure here still lets the cleanup and the
            ' completion status below run.
            Try

                Dim nomeTabela As String = ""
                Dim nomesColunas As String = String.Empty

                frm_Principal.st_Status.Text = "Aguarde... Buscando Gatilhos - Log Exclusão."
                Application.DoEvents()

                If rsLocal.State = ADODB.ObjectStateEnum.adStateOpen Then
                    rsLocal.Close()
                End If

                ' This pass covers every TBL_ table in the source database, in name order, and not
                ' just the names in Vetor_Tabela_Log.
                Ds_Comando = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES " &
                        "WHERE SUBSTRING(TABLE_NAME,1,4) = 'TBL_' AND TABLE_NAME <> 'TBL_LOG' " &
                        "ORDER BY TABLE_NAME"

                rsLocal.Open(Ds_Comando, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Ds_Comando = String.Empty

                If rsLocal.RecordCount > 0 Then

                    Dim StSql As String = ""

                    Do Until rsLocal.EOF

                        nomeTabela = rsLocal.Fields("TABLE_NAME").Value
                        nomesColunas = String.Empty

                        ' A separate recordset per table keeps rsLocal positioned on the table
                        ' currently being processed.
                        Dim RsColuna As ADODB.Recordset = New ADODB.Recordset

                        With RsColuna
                            .ActiveConnection = CnBanco
                            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        End With

                        If RsColuna.State = ADODB.ObjectStateEnum.adStateOpen Then
                            RsColuna.Close()
                        End If

                        ' The TABLE_NAME equality alone selects the table. The prefix and TBL_LOG
                        ' conditions repeat the outer filter.
                        Ds_Comando = "SELECT COLUMN_NAME AS nomeColuna FROM INFORMATION_SCHEMA.COLUMNS " &
                               "WHERE SUBSTRING(TABLE_NAME,1,4) = 'TBL_' " &
                               "AND TABLE_NAME <> 'TBL_LOG' " &
                               "AND TABLE_NAME = '" & nomeTabela & "'"


                        RsColuna.Open(Ds_Comando, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        Ds_Comando = String.Empty

                        If RsColuna.RecordCount > 0 Then
                            Do While RsColuna.EOF = False
                                ' Builds an unbracketed comma list such as "ID, NOME, VALOR", used
                                ' for both the insert column list and the select list.
                                If Trim(nomesColunas) <> "" Then nomesColunas = nomesColunas + ", "

                                nomesColunas = nomesColunas + RsColuna.Fields("nomeColuna").Value

                                RsColuna.MoveNext()
                            Loop
                        End If

                        RsColuna.Close()
                        RsColuna = Nothing

                        ' With a column list, the trigger's INSERT maps by name, so the history
                        ' table may order its columns differently.
                        If Trim(nomesColunas) <> "" Then

                            StSql = ""
                            StSql = "CREATE TRIGGER [dbo].[TRG_" + nomeTabela + "_LOG_EXCLUSAO] ON [dbo].[" & nomeTabela & "] " + vbCrLf
                            StSql = StSql + "FOR DELETE " + vbCrLf
                            StSql = StSql + "AS " + vbCrLf
                            StSql = StSql + "BEGIN " + vbCrLf
                            ' Inside the trigger, the copy runs only when rows were actually
                            ' deleted and the history table exists at that moment. A missing
                            ' history table therefore skips the copy rather than raising an error
                            ' during the DELETE.
                            StSql = StSql + "IF EXISTS (SELECT 'TRUE' FROM DELETED) " + vbCrLf
                            StSql = StSql + "BEGIN " + vbCrLf
                            StSql = StSql + "IF EXISTS(SELECT 'TRUE' FROM [" & Ds_Database_Log & "].INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = '" & nomeTabela & "') " + vbCrLf
                            StSql = StSql + "BEGIN " + vbCrLf
                            StSql = StSql + "INSERT INTO [" & Ds_Database_Log & "].[dbo].[" & nomeTabela & "] (" & nomesColunas & ") " + vbCrLf
                            StSql = StSql + "SELECT " & nomesColunas & " FROM DELETED " + vbCrLf
                            StSql = StSql + "END " + vbCrLf
                            StSql = StSql + "END " + vbCrLf
                            StSql = StSql + "END"

                        Else

                            ' Without a column list, the trigger uses SELECT *, which depends on
                            ' the history table having the same columns in the same order.
                            StSql = ""
                            StSql = "CREATE TRIGGER [dbo].[TRG_" + nomeTabela + "_LOG_EXCLUSAO] ON [dbo].[" & nomeTabela & "] " + vbCrLf
                            StSql = StSql + "FOR DELETE " + vbCrLf
                            StSql = StSql + "AS " + vbCrLf
                            StSql = StSql + "BEGIN " + vbCrLf
                            StSql = StSql + "IF EXISTS (SELECT 'TRUE' FROM DELETED) " + vbCrLf
                            StSql = StSql + "BEGIN " + vbCrLf
                            StSql = StSql + "IF EXISTS(SELECT 'TRUE' FROM [" & Ds_Database_Log & "].INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = '" & nomeTabela & "') " + vbCrLf
                            StSql = StSql + "BEGIN " + vbCrLf
                            StSql = StSql + "INSERT INTO [" & Ds_Database_Log & "].[dbo].[" & nomeTabela & "] SELECT * FROM DELETED " + vbCrLf
                            StSql = StSql + "END " + vbCrLf
                            StSql = StSql + "END " + vbCrLf
                            StSql = StSql + "END"

                        End If

                        Try
                            ' Tables in this list get no deletion history. An existing trigger on
                            ' them is dropped and no new one is created.
                            Select Case nomeTabela

                                Case "TBL_MATERIAIS_KARDEX_ESTOQUE",
                                     "TBL_MATERIAIS_KARDEX_CUSTO",
                                     "TBL_CONFIGURACOES_CAMPOS",
                                     "TBL_CONFIGURACOES_GRID",
                                     "TBL_CONFIGURACOES_PESQUISAS",
                                     "TBL_CONFIGURACOES_GRID_PESQUISAS",
                                     "TBL_MATERIAIS_KARDEX_ESTOQUE_LOTES",
                                     "TBL_MATERIAIS_ESTOQUE",
                                     "TBL_MATERIAIS_ESTOQUE_LOTES",
                                     "TBL_MATERIAIS_ESTOQUE_FILA",
                                     "TBL_MATERIAIS_KARDEX_ESTOQUE_ALMOXARIFADO",
                                     "TBL_EMPRESAS_FILIAIS_SERIE_NFSE_AIDF",
                                     "TBL_EMPRESAS_FILIAIS_SERIE_NFSE_AIDF_RENAME"

                                    Try

                                        frm_Principal.st_Status.Text = "Aguarde... Verificando se Gatilho Existe TRG_" & nomeTabela & "_LOG_EXCLUSAO."
                                        Application.DoEvents()

                                        ' Looks the trigger up by name in SYS.TRIGGERS, so a
                                        ' trigger with the same name on any table counts as
                                        ' existing.
                                        Dim Verifica_Trigger As Long = Busca_Count("SYS.TRIGGERS", "NAME = 'TRG_" & nomeTabela & "_LOG_EXCLUSAO'", Nothing)

                                        If Verifica_Trigger > 0 Then
                                            frm_Principal.st_Status.Text = "Aguarde... Excluindo Gatilho Exclusão Estoque."
                                            Application.DoEvents()
                                            CnBanco.Execute("DROP TRIGGER TRG_" + nomeTabela + "_LOG_EXCLUSAO")
                                        End If

                                    Catch ex As Exception
                                        Ds_Erro = Ds_Erro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & frm_Principal.st_Status.Text & vbCrLf & ex.Message & vbCrLf
                                    End Try

                                Case Else

                                    Try

                                        frm_Principal.st_Status.Text = "Aguarde... Verificando se Gatilho Log Exclusão Existe."
                                        Application.DoEvents()

                                        Dim Verifica_Trigger As Long = Busca_Count("SYS.TRIGGERS", "NAME = 'TRG_" & nomeTabela & "_LOG_EXCLUSAO'", Nothing)
                                        frm_Principal.st_Status.Text = "Aguarde ... Atualizando Gatilhos Log Exclusão - TRG_" & nomeTabela & "_LOG_EXCLUSAO"


                                        If Verifica_Trigger > 0 Then
                                            frm_Principal.st_Status.Text = "Aguarde... Atualizando Gatilho - Log Exclusão."
                                            Application.DoEvents()
                                            ' An existing trigger is redefined by swapping the
                                            ' CREATE prefix for ALTER. This refreshes its body to
                                            ' the current column list without dropping it.
                                            CnBanco.Execute(Replace(StSql, "CREATE TRIGGER [dbo].[TRG_", "ALTER TRIGGER [dbo].[TRG_"))
                                        Else
                                            frm_Principal.st_Status.Text = "Aguarde... Criando Gatilho - Log Exclusão."
                                            Application.DoEvents()
                                            ' Trigger DDL runs on CnBanco because the trigger
                                            ' belongs to the source table. Only the trigger body
                                            ' refers to the history database.
                                            CnBanco.Execute(StSql)
                                        End If

                                    Catch ex As Exception
                                        Ds_Erro = Ds_Erro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & frm_Principal.st_Status.Text & vbCrLf & ex.Message & vbCrLf
                                    End Try

                            End Select

                            ' The advance happens both here and in the Catch, so an error on one
                            ' table never leaves the loop stuck on the same row.
                            rsLocal.MoveNext()

                        Catch ex As Exception
                            Ds_Erro = Ds_Erro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & frm_Principal.st_Status.Text & vbCrLf & ex.Message & vbCrLf
                            rsLocal.MoveNext()
                        End Try

                    Loop

                End If

            Catch ex As Exception
                Ds_Erro = Ds_Erro & "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & frm_Principal.st_Status.Text & vbCrLf & ex.Message & vbCrLf
            End Try

            ' Closes the recordset if the trigger pass left it open, and releases it before
            ' reporting the result.
            If rsLocal.State = ADODB.ObjectStateEnum.adStateOpen Then rsLocal.Close()
            rsLocal = Nothing
            ' Errors from both passes are appended to the module-wide log, together with a
            ' trailing line break even when Ds_Erro is empty.
            Ds_Erros_Database_Log = Ds_Erros_Database_Log + Ds_Erro + vbCrLf

            ' The row is marked done even when Ds_Erro collected errors. Those errors are reported
            ' only through Ds_Erros_Database_Log.
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Tabelas LOG do Banco de Dados."
            Cursor.Current = Cursors.Default

        Catch ex As Exception
            ' Reached for failures outside the inner handlers, such as Comparar_Tabelas_Log
            ' throwing or the grid row index being out of range. In that case the row is not set
            ' to Cor_Concluido.
            Ds_Erros_Database_Log = Ds_Erros_Database_Log + "MÉTODO: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & vbCrLf & "Falha ao Atualizar Tabelas LOG - " & ex.Message + vbCrLf
        End Try

    End Sub

End Module
