''' <summary>
''' Rebuilds a shared list of procedure names, Variaveis.Vetor_Procedure, from a fixed set of string
''' literals written into the code, while the main form's status bar tells the user to wait. The
''' status text is set and pumped to the screen first, then the list is emptied and refilled by a
''' long run of Add calls in the order written. Any exception stops the run, is appended to the
''' shared Ds_Erros text and is handed to Trata_Erros. The sub takes no arguments and returns
''' nothing; its only effects are the status text, the list, Ds_Erros and the Trata_Erros call.
''' </summary>
Module Load_Procedures


    ''' <summary>
    ''' Takes no input and returns nothing, so every name it adds comes from a literal below. To
    ''' include another name, add one more Add call inside the Try before the Catch. Nothing here
    ''' reads the list back, so what is done with these names is decided by whichever code reads
    ''' Variaveis.Vetor_Procedure.
    ''' </summary>
    Public Sub Pegar_Procedures()

        ' The Try covers the status update as well as the list building, so a failure while
        ' touching the form takes the same error path as a failure while adding names.
        Try

            ' Goes through the default instance of frm_Principal reached by My.Forms, so the text
            ' appears on that shared form object and not on a new copy of the form. The Portuguese
            ' message asks the user to wait while the system's procedures are updated.
            My.Forms.frm_Principal.st_Status.Text = "Aguarde... Atualizando Procedures do Sistema."
            ' Handles pending window messages before the long run of Add calls, so the status
            ' label can repaint with the wait message. Without this call the new text might not
            ' show until the whole method had finished.
            Application.DoEvents()
            ' Emptying the list first makes each call rebuild it from scratch, so calling the
            ' method twice leaves only the second run's entries instead of two runs joined
            ' together. Because the list is cleared before any Add, an exception partway through
            ' leaves only the names added up to that point.
            Variaveis.Vetor_Procedure.Clear()
            ' Each name is passed exactly as written, with no trimming or change of case, so any
            ' code comparing against these entries sees the same text as the literal.
            Variaveis.Vetor_Procedure.Add("PROCEDURE_ARREDONDA_TBL_PDV_PRE_VENDA_ITENS_VL_DESCONTO")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_RATEIO_CUSTO_PDV_PRE_VENDA")

            Variaveis.Vetor_Procedure.Add("AJUSTESHRINK")
            Variaveis.Vetor_Procedure.Add("BACKUP_AUTOMATICO")


            ' Names with different prefixes (PROCEDURE_, SP_ and none at all) are mixed
            ' throughout, so the prefix does not decide where a name sits in the list.
            Variaveis.Vetor_Procedure.Add("PROCEDURE_TMP_BAYER_POSICAO_ESTOQUE")
            Variaveis.Vetor_Procedure.Add("SP_SALDO_PARCELAS_TITULOS_A_RECEBER_BAIXA_TITULOS")
            Variaveis.Vetor_Procedure.Add("RECALCULO_ESTOQUE_GERAL")
            Variaveis.Vetor_Procedure.Add("AJUSTEINDICEESTATISTICAS")

            Variaveis.Vetor_Procedure.Add("PROCEDURE_TMP_BASF_PRODUCTSTOCK")


            Variaveis.Vetor_Procedure.Add("PROCEDURE_TMP_BASF_PRODUCTSTOCK")

            Variaveis.Vetor_Procedure.Add("RESETORDERIDENTITYAFTERRESTART")

            Variaveis.Vetor_Procedure.Add("SP_CALCULA_VOLUMES_ORCAMENTOS")

            Variaveis.Vetor_Procedure.Add("PROCEDURE_MOBILE_MENSAGENS")

            Variaveis.Vetor_Procedure.Add("PROCEDURE_AUDITORIA")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_MOBILE_ORCAMENTOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_MOBILE_ORCAMENTOS_ITENS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_MOBILE_PEDIDOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_MOBILE_PEDIDOS_ITENS")

            Variaveis.Vetor_Procedure.Add("PROCEDURE_ARREDONDA_TBL_ORCAMENTO_VL_DESCONTO")


            Variaveis.Vetor_Procedure.Add("PROCEDURE_CALCULA_RATEIO_PARCELA")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CALCULA_RATEIO_PARCELA_BAIXA")


            Variaveis.Vetor_Procedure.Add("SP_PEDIDOS_ITENS_CONDICOES_ESPECIAIS_VENDA")
            Variaveis.Vetor_Procedure.Add("NUMEROS_STRING")

            ' From here to SP_TOTAL_REQUISICAO the SP_ names run in alphabetical order:
            ' SP_ARREDONDA_ entries first, then SP_BALANCETE, SP_BUSCA, the SP_CALCULA_ group and
            ' so on, through SP_SALDO_ and SP_TOTAL_. Keeping a new name inside this run in order
            ' makes it easier to check whether it is already present.
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_COTACAO_VL_FRETE")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_COTACAO_VL_OUTRAS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_NOTAFISCAL_ENTRADA_VL_DESCONTO")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_NOTAFISCAL_ENTRADA_VL_FRETE")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_NOTAFISCAL_ENTRADA_VL_OUTRAS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_NOTAFISCAL_ENTRADA_VL_SEGURO")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_ORDEM_COMPRA_VL_FRETE")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_COMPRAS_ORDEM_COMPRA_VL_OUTRAS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_EMITIDAS_VL_BASE_ICMS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_EMITIDAS_VL_FRETE")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_EMITIDAS_VL_OUTRAS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_ITENS_VL_BASE_ICMS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_ITENS_VL_DESCONTO")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_ITENS_VL_FRETE")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_ITENS_VL_OUTRAS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_ITENS_VL_SEGURO")
            ' The alphabetical run continues here past the SP_ARREDONDA_ group. SP_CALCULA_ESTOQUE
            ' and SP_CALCULA_ESTOQUE_LOTES are separate literals, so each is added as its own
            ' entry.
            Variaveis.Vetor_Procedure.Add("SP_BALANCETE_GERENCIAL")
            Variaveis.Vetor_Procedure.Add("SP_BUSCA_VENDEDOR_NOTA_FATURAMENTO")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_ESTOQUE")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_ESTOQUE_LOTES")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_HISTORICO_COMPRAS")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_HISTORICO_VENDAS")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_COMPRAS_COTACAO")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_COMPRAS_NOTA_ENTRADA")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_COMPRAS_ORDEM_COMPRA")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_CONHECIMENTO_FRETE")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_NOTAS_EMITIDAS")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_NOTAS_FATURAMENTO")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_NOTAS_FATURAMENTO_SERVICOS")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_PDV")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_PEDIDOS")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_PEDIDOS_SERVICOS")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_SALDO_CONTA_CORRENTE")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_VOLUMES_NOTAS_EMITIDAS")
            Variaveis.Vetor_Procedure.Add("SP_CALCULA_VOLUMES_NOTAS_FATURAMENTO")
            Variaveis.Vetor_Procedure.Add("SP_CLIENTES")
            Variaveis.Vetor_Procedure.Add("SP_CONTABIL_CONTABILIZAR")
            Variaveis.Vetor_Procedure.Add("SP_ESTOQUE_MATERIAL")
            Variaveis.Vetor_Procedure.Add("SP_GERA_NUMERO_PARCELAS_TITULOS_A_PAGAR")
            Variaveis.Vetor_Procedure.Add("SP_GERA_NUMERO_PARCELAS_TITULOS_A_RECEBER")
            Variaveis.Vetor_Procedure.Add("SP_GERA_QUESTOR_ENTIDADES")
            Variaveis.Vetor_Procedure.Add("SP_NOTA_FATURA")
            Variaveis.Vetor_Procedure.Add("SP_NOTA_FATURA_PARCELAS")
            Variaveis.Vetor_Procedure.Add("SP_NOTA_FATURA_SERVICOS")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_COMPRAS_COTACAO")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_COMPRAS_NOTAFISCAL_ENTRADA")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_COMPRAS_ORDEM_COMPRA")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_NOTAS_EMITIDAS")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_NOTAS_FATURAMENTO")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_DESCONTOS_PVD")
            Variaveis.Vetor_Procedure.Add("SP_SALDO_CONTA_CORRENTE")
            Variaveis.Vetor_Procedure.Add("SP_SALDO_PARCELAS_TITULOS_A_PAGAR")
            Variaveis.Vetor_Procedure.Add("SP_SALDO_PARCELAS_TITULOS_A_RECEBER")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_COMPRAS_COTACAO")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_COMPRAS_NOTAFISCAL_ENTRADA")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_COMPRAS_ORDEM_COMPRA")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_NOTAS_EMITIDAS")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_NOTAS_FATURAMENTO")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_ORCAMENTOS")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_ORDEM_SERVICO")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_PDV")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_PEDIDOS")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_PRE_VENDA")
            Variaveis.Vetor_Procedure.Add("SP_TOTAL_REQUISICAO")


            ' The alphabetical run has ended. Names from here on are appended in the order
            ' written, not in sorted order, so a later SP_ARREDONDA_ or SP_CALCULA_ name sits
            ' after the earlier block.
            Variaveis.Vetor_Procedure.Add("SP_GERA_LIMITE_CREDITO")
            Variaveis.Vetor_Procedure.Add("SP_VENCIMENTO_COBRANCA")

            ' This SP_ARREDONDA_ name is outside the sorted block. It still goes into the same
            ' list, so where it sits only changes the order of the entries.
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_EMITIDAS_ITENS_VL_DESCONTO")

            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_PEDIDOS_ITENS_VL_DESCONTO")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_PEDIDOS_VL_BASE_ICMS")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_PEDIDOS_VL_FRETE")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_PEDIDOS_VL_OUTRAS")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_PEDIDOS")

            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_ORDEM_SERVICO_ITENS_VL_DESCONTO")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_ORDEM_SERVICO")

            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_EMITIDAS_VL_SEGURO")

            Variaveis.Vetor_Procedure.Add("SP_CALCULA_VOLUMES_PEDIDOS")

            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_PDV_VL_DESCONTO")

            Variaveis.Vetor_Procedure.Add("SP_DADOS_ANTERIORES_COMPRAS_NOTAS_ENTRADAS")

            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_SERVICOS_VL_DESCONTO")

            Variaveis.Vetor_Procedure.Add("SP_RATEIO_IMPOSTO_RETIDO_NOTAS_FATURAMENTO")

            Variaveis.Vetor_Procedure.Add("SP_TOTAL_NOTAS_EMITIDAS_OUTRAS_ISENTAS_ICMS")

            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_EMITIDAS_VL_FRETE_FOB")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_ITENS_VL_FRETE_FOB")

            Variaveis.Vetor_Procedure.Add("SP_REGRA_COFINS_NOTAS_FATURAMENTO")

            Variaveis.Vetor_Procedure.Add("SP_REGRA_PIS_NOTAS_FATURAMENTO")

            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_ORCAMENTOS")

            Variaveis.Vetor_Procedure.Add("SP_CALCULA_IMPOSTOS_ORCAMENTOS_SERVICOS")

            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CUSTO_ORCAMENTOS")

            Variaveis.Vetor_Procedure.Add("SP_SALDO_EXTRATO_CONTA_CORRENTE")

            ' These three SP_PEDIDOS names are separate entries. SP_PEDIDOS and SP_PEDIDOS_ITENS
            ' differ only by the suffix, and nothing here matches partial names.
            Variaveis.Vetor_Procedure.Add("SP_PEDIDOS_ITENS_CALCULO_IMPOSTO_GRADE")
            Variaveis.Vetor_Procedure.Add("SP_PEDIDOS")
            Variaveis.Vetor_Procedure.Add("SP_PEDIDOS_ITENS")

            Variaveis.Vetor_Procedure.Add("SP_CALCULA_ESTOQUE_ALMOXARIFADO")
            Variaveis.Vetor_Procedure.Add("SP_BOLETOS_AVALISTA_CEDENTE")

            ' The final run mixes PROCEDURE_ and SP_ names with no sorting. It is added after
            ' everything above, so these entries come last in the list.
            Variaveis.Vetor_Procedure.Add("PROCEDURE_NOTAS_FATURAMENTO_RETENCAO_CUMULATIVA_SERVICOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_ALTERACAO_DADOS_PAF_ECF")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_NOTAS_FATURAMENTO_RETENCAO_IMPOSTOS_CUMULATIVO")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_REINDEXAR_INDICES_UPDATE_STATISC")
            Variaveis.Vetor_Procedure.Add("SP_RATEIO_CREDITO_ICMS_SIMPLES_NACIONAL_NOTAS_FATURAMENTOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CLIENTE")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CONTRATO")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_SERVICOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CONTRATOS_GESTAO_VALORES_FIXOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CONTRATOS_GESTAO_VALORES_VARIAVEIS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_FINALIZA_ORDEM_PRODUCAO")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_PRODUTOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CALCULA_ESTOQUE")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CALCULA_CONDICAO_ESPECIAL")
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_NOTAS_FATURAMENTO_ITENS_VL_DESCONTO_RATEADO_PROMOCAO")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_VENDEDOR")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_FORNECEDOR")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_PRODUTOS_MARCA")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_ORCAMENTO_ITEM_PAF_ECF")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_ORCAMENTO_SERVICO_PAF_ECF")
            Variaveis.Vetor_Procedure.Add("SP_PEDIDOS_DADOS_ADICIONAIS")
            ' Added with its mixed-case spelling exactly as written, since nothing in this method
            ' changes the case of any entry.
            Variaveis.Vetor_Procedure.Add("SerializeJSON")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CALCULA_IMPOSTOS_ORDEM_SERVICO_ITENS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_CALCULA_IMPOSTOS_ORDEM_SERVICO_SERVICOS")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_ORDEM_SERVICO_ITEM_PAF_ECF")
            Variaveis.Vetor_Procedure.Add("PROCEDURE_ORDEM_SERVICO_SERVICOS_PAF_ECF")
            ' Last entry. If it is reached with no exception, the Catch is skipped and the list is
            ' complete. Nothing after this resets st_Status, so the wait message stays on the form
            ' until other code changes it.
            Variaveis.Vetor_Procedure.Add("SP_ARREDONDA_TBL_PDV_VL_ACRESCIMO")


        Catch ex As Exception
            ' The text is appended to Ds_Erros rather than replacing it, so messages from earlier
            ' update steps are kept. For this method the entry reads "MÉTODO:  Pegar_Procedures", then the
            ' exception message, each ending with a line break.
            Ds_Erros = Ds_Erros & "MÉTODO:  " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & ex.Message & vbCrLf
            ' Trata_Erros gets the exception message, then on a new line the label "Natureza do
            ' Evento: " followed by the method name, here Pegar_Procedures. The second argument is
            ' False. The exception is not rethrown, so the caller returns normally and is not told
            ' that the list may be partly filled.
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

End Module
