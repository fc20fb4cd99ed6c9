' Prepares the database before default data is loaded. For five tables it strips named defaults,
' triggers and primary keys, then renames the live table to a _RENAME copy. After that it removes
' some saved grid settings, seeds two status rows, queues table names in Vetor_Tabela and drops a
' set of indexes and one primary key. Everything runs in one public routine on the UI thread,
' which posts progress to frm_Principal.st_Status and pumps messages with Application.DoEvents.
' Most failures are swallowed or appended to the shared Ds_Erros text so later steps still run;
' only an exception that escapes them reaches Trata_Erros.
Partial Module Gerar_Dados_Padrao

#Region "Carrega Tabela - Dados Padrão"

    ''' <summary>
    ''' Runs its steps strictly in order: the five rename blocks, cleanup of search settings, status
    ''' seeding, queuing of table names, then index and key removal. It returns nothing; its
    ''' outcomes show in the Atualizar_* flags, Vetor_Tabela, Ds_Erros and the status bar.
    ''' </summary>
    Public Sub Carregar_Tabelas_Dados_Dados_Padrao()

        ' The outer handler only sees what escapes the per-step handlers, such as an exception
        ' raised inside Busca_Count, Excluir_Index or Excluir_PK. Any such exception skips every
        ' step after it.
        Try

            ' The wait cursor stays on for the whole run. It is reset on both the normal and the
            ' failure path, since there is no Finally block.
            Cursor.Current = Cursors.WaitCursor

            '-----------------------------------------------------------
            ' TBL_SAT_ATIVACAO
            '------------------------------------------------------------
            If Atualizar_Tabela_Rename("TBL_SAT_ATIVACAO") = True Then

                frm_Principal.st_Status.Text = "Aguarde... Verificando Configuração Pesquisas."
                ' DoEvents lets the label repaint while the DDL below blocks the UI thread;
                ' without it no progress would show until the routine ends.
                Application.DoEvents()

                ' This outer Try only reports, because each statement inside already has its own
                ' handler.
                Try

                    Try
                        ' Each drop sits in its own empty Try so that a constraint already gone,
                        ' as on a re-run, does not stop the next drop. SQL Server constraint names
                        ' are unique per schema and stay the same when a table is renamed, so they
                        ' come off the live table before the rename.
                        CnBanco.Execute("ALTER TABLE TBL_SAT_ATIVACAO DROP CONSTRAINT DF_TBL_SAT_ATIVACAO_CD_EQUIPAMENTO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_SAT_ATIVACAO DROP CONSTRAINT DF_TBL_SAT_ATIVACAO_X_ATIVADO")
                    Catch ex As Exception
                    End Try

                    Try
                        ' The primary key is the last constraint dropped from the live table,
                        ' after its defaults.
                        CnBanco.Execute("ALTER TABLE TBL_SAT_ATIVACAO DROP CONSTRAINT PK_TBL_SAT_ATIVACAO")
                    Catch ex As Exception
                    End Try


                    Try
                        ' SP_RENAME fails when the target name is already taken, so any _RENAME
                        ' copy left by an earlier run is dropped first, together with its rows.
                        CnBanco.Execute("DROP TABLE DBO.TBL_SAT_ATIVACAO_RENAME ")
                    Catch ex As Exception
                    End Try

                    Try

                        ' Only the rename reports failure. Once it succeeds the original name is
                        ' free and the old rows live on under TBL_SAT_ATIVACAO_RENAME.
                        CnBanco.Execute("SP_RENAME TBL_SAT_ATIVACAO, TBL_SAT_ATIVACAO_RENAME")

                    Catch ex As Exception

                        ' The status text names the table, but Ds_Erros gets only the method name
                        ' from reflection, so the log alone cannot tell which rename failed. The
                        ' next step's status text also overwrites this message.
                        frm_Principal.st_Status.Text = "Falha ao atualizar TBL_SAT_ATIVACAO"
                        Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                    End Try


                Catch ex As Exception

                    frm_Principal.st_Status.Text = "Falha ao atualizar TBL_SAT_ATIVACAO"
                    Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                End Try

            Else
                ' When no rename is needed the matching flag is cleared. This method only ever
                ' assigns False, so on the rename path the flag keeps its previous value.
                Atualizar_TBL_SAT_ATIVACAO = False
            End If

            '-----------------------------------------------------------
            ' TBL_SAT_ASSINATURA
            '------------------------------------------------------------
            If Atualizar_Tabela_Rename("TBL_SAT_ASSINATURA") = True Then

                frm_Principal.st_Status.Text = "Aguarde... Verificando Configuração Pesquisas."
                Application.DoEvents()

                Try

                    Try
                        ' Only the primary key is dropped for this table before the rename.
                        CnBanco.Execute("ALTER TABLE TBL_SAT_ASSINATURA DROP CONSTRAINT PK_TBL_SAT_ASSINATURA")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("DROP TABLE DBO.TBL_SAT_ASSINATURA_RENAME ")
                    Catch ex As Exception
                    End Try

                    Try

                        ' Same sequence as the first block: the leftover copy is gone, and now the
                        ' live table becomes TBL_SAT_ASSINATURA_RENAME.
                        CnBanco.Execute("SP_RENAME TBL_SAT_ASSINATURA, TBL_SAT_ASSINATURA_RENAME")

                    Catch ex As Exception

                        frm_Principal.st_Status.Text = "Falha ao atualizar TBL_SAT_ASSINATURA"
                        Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                    End Try


                Catch ex As Exception

                    frm_Principal.st_Status.Text = "Falha ao atualizar TBL_SAT_ASSINATURA"
                    Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                End Try

            Else
                ' Cleared only on the no-rename path, like the flag above.
                Atualizar_TBL_SAT_ASSINATURA = False
            End If

            '-----------------------------------------------------------
            ' TBL_NFE_WEBSERVICE
            '------------------------------------------------------------
            If Atualizar_Tabela_Rename("TBL_NFE_WEBSERVICE") = True Then

                frm_Principal.st_Status.Text = "Aguarde... Verificando Configuração Pesquisas."
                Application.DoEvents()

                Try

                    Try
                        ' Four default constraints are removed one by one. Each is independent, so
                        ' their order among themselves does not matter, but all of them run before
                        ' the key drop and the rename.
                        CnBanco.Execute("ALTER TABLE TBL_NFE_WEBSERVICE DROP CONSTRAINT DF_TBL_NFE_WEBSERVICE_CD_USUARIO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_NFE_WEBSERVICE DROP CONSTRAINT DF_TBL_NFE_WEBSERVICE_CD_USUARIOAT")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_NFE_WEBSERVICE DROP CONSTRAINT DF_TBL_NFE_WEBSERVICE_DT_CADASTRO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_NFE_WEBSERVICE DROP CONSTRAINT DF_TBL_NFE_WEBSERVICE_DT_ATUALIZACAO")
                    Catch ex As Exception
                    End Try

                    Try
                        ' The log trigger drop is tried on the live table and then on a leftover
                        ' _RENAME copy, so whichever table holds it is covered. Both attempts stay
                        ' silent when nothing matches.
                        CnBanco.Execute("ALTER TABLE TBL_NFE_WEBSERVICE DROP TRIGGER TRG_TBL_NFE_WEBSERVICE_LOG_EXCLUSAO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_NFE_WEBSERVICE_RENAME DROP TRIGGER TRG_TBL_NFE_WEBSERVICE_LOG_EXCLUSAO")
                    Catch ex As Exception
                    End Try

                    Try
                        ' The key is dropped after the defaults and triggers, just before the
                        ' leftover copy is removed.
                        CnBanco.Execute("ALTER TABLE TBL_NFE_WEBSERVICE DROP CONSTRAINT PK_TBL_NFE_WEBSERVICE")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("DROP TABLE DBO.TBL_NFE_WEBSERVICE_RENAME ")
                    Catch ex As Exception
                    End Try

                    Try

                        ' Renames the live table to TBL_NFE_WEBSERVICE_RENAME. A failure here is
                        ' recorded in Ds_Erros, and processing goes on with the next table.
                        CnBanco.Execute("SP_RENAME TBL_NFE_WEBSERVICE, TBL_NFE_WEBSERVICE_RENAME")

                    Catch ex As Exception

                        frm_Principal.st_Status.Text = "Falha ao atualizar TBL_NFE_WEBSERVICES"
                        Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                    End Try


                Catch ex As Exception

                    frm_Principal.st_Status.Text = "Falha ao atualizar TBL_NFE_WEBSERVICES"
                    Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                End Try

            Else
                ' Cleared only when Atualizar_Tabela_Rename returns something other than True.
                Atualizar_TBL_NFE_WEBSERVICE = False
            End If

            '-----------------------------------------------------------
            ' TBL_MDFE_CONFIGURACOES
            '------------------------------------------------------------
            If Atualizar_Tabela_Rename("TBL_MDFE_CONFIGURACOES") = True Then

                ' This block follows the same pattern as the NFe block, with six default
                ' constraints instead of four.
                frm_Principal.st_Status.Text = "Aguarde... Verificando Configuração MDF-e."
                Application.DoEvents()

                Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP CONSTRAINT DF_TBL_MDFE_CONFIGURACOES_NR_AMBIENTE")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP CONSTRAINT DF_TBL_MDFE_CONFIGURACOES_CD_USUARIO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP CONSTRAINT DF_TBL_MDFE_CONFIGURACOES_CD_USUARIOAT")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP CONSTRAINT DF_TBL_MDFE_CONFIGURACOES_DT_CADASTRO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP CONSTRAINT DF_TBL_MDFE_CONFIGURACOES_DT_ATUALIZACAO")
                    Catch ex As Exception
                    End Try

                    Try
                        ' The schema-version default is dropped like the others; no value is read
                        ' from it here.
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP CONSTRAINT DF_TBL_MDFE_CONFIGURACOES_DS_VERSAO_SCHEMA")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP TRIGGER TRG_TBL_MDFE_CONFIGURACOES_LOG_EXCLUSAO")
                    Catch ex As Exception
                    End Try

                    Try
                        ' Covers a trigger that may still sit on a _RENAME copy from an earlier
                        ' run.
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES_RENAME DROP TRIGGER TRG_TBL_MDFE_CONFIGURACOES_LOG_EXCLUSAO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_MDFE_CONFIGURACOES DROP CONSTRAINT PK_TBL_MDFE_CONFIGURACOES")
                    Catch ex As Exception
                    End Try

                    Try
                        ' Dropped so the rename below can reuse the _RENAME name.
                        CnBanco.Execute("DROP TABLE DBO.TBL_MDFE_CONFIGURACOES_RENAME ")
                    Catch ex As Exception
                    End Try

                    Try

                        ' After this the configuration rows exist only under
                        ' TBL_MDFE_CONFIGURACOES_RENAME until something recreates the original
                        ' table.
                        CnBanco.Execute("SP_RENAME TBL_MDFE_CONFIGURACOES, TBL_MDFE_CONFIGURACOES_RENAME")

                    Catch ex As Exception

                        frm_Principal.st_Status.Text = "Falha ao atualizar TBL_MDFE_CONFIGURACOES"
                        Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                    End Try


                Catch ex As Exception

                    frm_Principal.st_Status.Text = "Falha ao atualizar TBL_MDFE_CONFIGURACOES"
                    Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                End Try

            Else
                ' The flag stays False for this run when no rename was requested.
                Atualizar_TBL_MDFE_CONFIGURACOES = False
            End If


            '-----------------------------------------------------------
            ' TBL_AVALIACAO_MERCADO
            '------------------------------------------------------------
            If Atualizar_Tabela_Rename("TBL_AVALIACAO_MERCADO") = True Then

                frm_Principal.st_Status.Text = "Aguarde... Verificando Avaliação Mercado."
                Application.DoEvents()

                Try

                    Try
                        ' These statements carry leading and trailing spaces, which SQL Server
                        ' ignores.
                        CnBanco.Execute(" ALTER TABLE TBL_AVALIACAO_MERCADO DROP CONSTRAINT DF_TBL_AVALIACAO_MERCADO_DT_CADASTRO ")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute(" ALTER TABLE TBL_AVALIACAO_MERCADO DROP CONSTRAINT PK_TBL_AVALIACAO_MERCADO ")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute(" DROP TABLE DBO.TBL_AVALIACAO_MERCADO_RENAME ")
                    Catch ex As Exception
                    End Try


                    Try
                        CnBanco.Execute("ALTER TABLE TBL_AVALIACAO_MERCADO DROP TRIGGER TRG_TBL_AVALIACAO_MERCADO_LOG_EXCLUSAO")
                    Catch ex As Exception
                    End Try

                    Try
                        CnBanco.Execute("ALTER TABLE TBL_AVALIACAO_MERCADO_RENAME DROP TRIGGER TRG_TBL_AVALIACAO_MERCADO_LOG_EXCLUSAO")
                    Catch ex As Exception
                    End Try

                    Try

                        ' Same rename step as the blocks above. Here the leftover copy is dropped
                        ' before the trigger attempts instead of after them.
                        CnBanco.Execute(" SP_RENAME TBL_AVALIACAO_MERCADO, TBL_AVALIACAO_MERCADO_RENAME ")

                    Catch ex As Exception

                        frm_Principal.st_Status.Text = "Falha ao atualizar TBL_AVALIACAO_MERCADO"
                        Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                    End Try


                Catch ex As Exception

                    frm_Principal.st_Status.Text = "Falha ao atualizar TBL_AVALIACAO_MERCADO"
                    Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine

                End Try

            Else
                ' Last of the five flags, set on the same rule.
                Atualizar_TBL_AVALIACAO_MERCADO = False
            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando Configuração Pesquisas."
            Application.DoEvents()

            Try

                ' Removes saved search-grid settings for column 'XXXX' on frm_PesqMateriais. With
                ' no matching rows the DELETE affects nothing, so re-running it does no harm.
                CnBanco.Execute("DELETE FROM DBO.TBL_CONFIGURACOES_PESQUISAS WHERE DS_COLUNA = 'XXXX' AND DS_FORM_PESQUISA = 'frm_PesqMateriais'")

            Catch ex As Exception

                frm_Principal.st_Status.Text = "Falha ao Verificar Configuração Pesquisas"
                Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine & "Falha ao Gravar Status [Reprovado]" & vbNewLine

            End Try

            frm_Principal.st_Status.Text = "Aguarde... Verificando Configuração Pesquisas."
            Application.DoEvents()

            Try

                ' Clears every saved column setting of grid dgv_Pesquisa_Itens on
                ' frm_PesqCompras_Cotacao, not just one column. T-SQL accepts DELETE without FROM.
                CnBanco.Execute("DELETE TBL_CONFIGURACOES_PESQUISAS WHERE DS_FORM_PESQUISA = 'frm_PesqCompras_Cotacao' AND DS_NOME_GRID = 'dgv_Pesquisa_Itens'")

            Catch ex As Exception

                frm_Principal.st_Status.Text = "Falha ao Verificar Configuração Pesquisas - frm_PesqCompras_Cotacao"
                Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine & "Falha ao deletar - frm_PesqCompras_Cotacao" & vbNewLine

            End Try

            frm_Principal.st_Status.Text = "Aguarde... Verificando Tabela de Status."
            Application.DoEvents()

            ' A count guards the insert so re-runs add no duplicates. On a first run the count for
            ' CD_STATUS = 5 is 0 and the row goes in; on the next run it is 1 and the insert is
            ' skipped.
            If Busca_Count("TBL_STATUS", "CD_STATUS = 5", Nothing) <= 0 Then

                frm_Principal.st_Status.Text = "Aguarde... Atualiza Tabela de Status."
                Application.DoEvents()

                Try
                    ' An insert failure is recorded in Ds_Erros, and the routine moves on to the
                    ' check for status 99.
                    CnBanco.Execute("INSERT INTO DBO.TBL_STATUS (CD_STATUS, DS_STATUS) VALUES (5, 'REPROVADO')")
                Catch ex As Exception
                    frm_Principal.st_Status.Text = "Falha ao Gravar Status [Reprovado]"
                    Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine & "Falha ao Gravar Status [Reprovado]" & vbNewLine
                End Try

            End If

            ' Same guard for status 99, checked whether or not status 5 was just inserted.
            If Busca_Count("TBL_STATUS", "CD_STATUS = 99", Nothing) <= 0 Then

                frm_Principal.st_Status.Text = "Aguarde... Atualiza Tabela de Status."
                Application.DoEvents()

                Try
                    ' Inserts code 99 with the text 'IMPORTADO' only when the count above found no
                    ' such row.
                    CnBanco.Execute("INSERT INTO DBO.TBL_STATUS (CD_STATUS, DS_STATUS) VALUES (99, 'IMPORTADO')")
                Catch ex As Exception
                    frm_Principal.st_Status.Text = "Falha ao Gravar Status [Importado]"
                    Ds_Erros = Ds_Erros & "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine & "Falha ao Gravar Status [Importado]" & vbNewLine
                End Try

            End If

            frm_Principal.st_Status.Text = "Aguarde... Verificando se Configuração Valor Mínimo de Venda."
            Application.DoEvents()

            Call Busca_Count("SYS.COLUMNS", "NAME = 'X_AUTORIZA_VENDA_VALOR_ABAIXO_MINIMO' AND OBJECT_NAME(OBJECT_ID) = 'TBL_USUARIOS'", Nothing)

            frm_Principal.st_Status.Text = "Aguarde... Verificando se Configuração Cancelar NF Compra."
            Application.DoEvents()

            Call Busca_Count("SYS.COLUMNS", "NAME = 'X_CANCELA_NF_COMPRA' AND OBJECT_NAME(OBJECT_ID) = 'TBL_USUARIOS'", Nothing)

            frm_Principal.st_Status.Text = "Aguarde... Verificando Tabela Histórico Patch DB."
            Application.DoEvents()

            ' Both history tables depend on one check of TBL_HISTORICO_VERSAO_DATABASE.
            ' TBL_HISTORICO_PACH_DATABASE is queued with it even if it already exists, and neither
            ' is queued once the first one exists.
            If Busca_Count("INFORMATION_SCHEMA.TABLES", "TABLE_NAME = 'TBL_HISTORICO_VERSAO_DATABASE'", Nothing) <= 0 Then
                Vetor_Tabela.Add("TBL_HISTORICO_VERSAO_DATABASE")
                Vetor_Tabela.Add("TBL_HISTORICO_PACH_DATABASE")
            End If

            'bases
            Vetor_Tabela.Add("TBL_SPED_GRUPO")
            ' These names, starting with TBL_SPED_GRUPO above, are queued on every run with no
            ' existence check. The list is only appended to here, never cleared, so each call to
            ' this routine adds the same names again.
            Vetor_Tabela.Add("TBL_SPED")
            Vetor_Tabela.Add("TBL_CME")

            Vetor_Tabela.Add("TBL_GRADE_TRIBUTARIA_ITENS")
            Vetor_Tabela.Add("TBL_TIPO_DOCUMENTOS")
            Vetor_Tabela.Add("TBL_FRETES")

            Vetor_Tabela.Add("TBL_CONFIGURACOES_PAF_ECF")
            Vetor_Tabela.Add("TBL_CONFIGURACOES_EMAIL")
            Vetor_Tabela.Add("TBL_CONFIGURACOES_PERSONALIZACAO")
            Vetor_Tabela.Add("TBL_NFE_LAYOUT")
            Vetor_Tabela.Add("TBL_MATERIAIS_SITTRIBUTARIA_ISS")

            ' Queue order follows the order of these Add calls.
            Vetor_Tabela.Add("TBL_CONFIGURACOES_ORIGEM")

            frm_Principal.st_Status.Text = "Aguarde... Verificando Tabela de Filiais."
            Application.DoEvents()

            ' TBL_EMPRESAS_FILIAIS is queued only while column CD_EMPRESA_MIVORIO is absent. Once
            ' that column exists, later runs leave the table out.
            If Busca_Count("INFORMATION_SCHEMA.COLUMNS", "TABLE_NAME = 'TBL_EMPRESAS_FILIAIS' AND COLUMN_NAME = 'CD_EMPRESA_MIVORIO'", Nothing) <= 0 Then
                Vetor_Tabela.Add("TBL_EMPRESAS_FILIAIS")
            End If

            ' Queued unconditionally again. Only the history, filiais and series-note tables
            ' depend on a check.
            Vetor_Tabela.Add("TBL_ENDERECO_ESTADOS")
            Vetor_Tabela.Add("TBL_NFE_CONFIGURACOES")

            Vetor_Tabela.Add("TBL_OPERACAO_FISCAL")

            Vetor_Tabela.Add("TBL_ORIGEM_DADOS")

            Vetor_Tabela.Add("TBL_MATERIAIS_SITTRIBUTARIA")

            Vetor_Tabela.Add("TBL_REQUISICAO_TIPO_OPERACAO")

            frm_Principal.st_Status.Text = "Aguarde... Verificando Tabela Série NF."
            Application.DoEvents()

            ' The series-note table is queued only when it does not exist yet, which differs from
            ' TBL_EMPRESAS_FILIAIS, where the check is on a column.
            If Busca_Count("INFORMATION_SCHEMA.TABLES", "TABLE_NAME = 'TBL_EMPRESAS_FILIAIS_SERIE_NOTAS'", Nothing) <= 0 Then
                Vetor_Tabela.Add("TBL_EMPRESAS_FILIAIS_SERIE_NOTAS")
            End If

            '--------------------------------------------------
            Call Excluir_Index(False, "TBL_COMPRAS_NOTAFISCAL_ENTRADA", "IDQ_TBL_COMPRAS_NOTAFISCAL_ENTRADA_CD_EMPRESA_CD_ENTRADA_DT_ENTRADA")
            ' Indexes are removed one name per call through Excluir_Index, with no local Try. If a
            ' call throws, the outer handler takes over, and the remaining index drops and the
            ' primary-key step are skipped.
            Call Excluir_Index(False, "TBL_PDV_ITENS", "IDQ_TBL_PDV_ITENS_X_CANCELADO_CD_PDV")

            ' The kardex table loses a long list of indexes in sequence. The calls are
            ' independent, so adding or removing one name does not change the others.
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDA_CD_EMPRESA_CD_FILIAL_CD_MATERIAL_DT_LANCAMENTO")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDA_CD_MATERIAL")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDA_TBL_MATERIAIS_KARDEX_ESTOQUE_DT_LANCAMENTO")

            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_MATERIAL")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_ORIGEM_CD_LANCAMENTO_CD_ITEM")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_LANCAMENTO_CD_ID_ITEM_LANCAMENTO")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_CONTADOR_NR_ANTERIOR")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_FILIAL_CD_MATERIAL_CD_CONTADOR_CD_ID")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_EMPRESA_CD_FILIAL_CD_MATERIAL_X_ESTOQUE_NR_ENTRADA_NR_SAIDA")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_ORIGEM_DT_LANCAMENTO")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_LANCAMENTO_CD_ID_ITEM_LANCAMENTO_CD_CONTADOR")

            ' The two longest kardex index names come last; they are handled the same way as the
            ' ones above.
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_EMPRESA_CD_FILIAL_CD_MATERIAL_DT_LANCAMENTO_CD_CONTADOR_NR_SALDO")
            Call Excluir_Index(False, "TBL_MATERIAIS_KARDEX_ESTOQUE", "IDQ_TBL_MATERIAIS_KARDEX_ESTOQUE_CD_MATERIAL_CD_FILIAL_NR_ENTRADA_NR_SAIDA_X_ESTOQUE")

            ' The key removal for TMP_FINANCEIRO_DDA_REMESSA runs after all index drops. The
            ' column argument includes its single quotes, so Excluir_PK receives the text 'CD_ID'
            ' already quoted.
            Call Excluir_PK("TMP_FINANCEIRO_DDA_REMESSA", "'CD_ID'")

            ' This line is reached only when no exception escaped; the catch below restores the
            ' cursor on its own.
            Cursor.Current = Cursors.Default

        Catch ex As Exception

            Cursor.Current = Cursors.Default
            ' The message carries the exception text and the method name. Unlike the per-step
            ' handlers, this path adds nothing to Ds_Erros.
            Call Trata_Erros(ex.Message & vbNewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)

        End Try

    End Sub

#End Region

End Module
