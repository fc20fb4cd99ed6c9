''' <summary>
''' Builds the list of database view names to refresh for an installed version string, appending
''' them to the shared Vetor_View collection. Its one routine first shows a wait message on the main
''' form and queues SEL_CME. It then fills a local list from an exact-match Select Case on the
''' version and merges that list into Vetor_View, skipping names already present. Vetor_View keeps
''' its contents between calls, so calling this for several versions in a row builds one growing
''' list ordered by each name's first appearance. Failures are written to the shared Ds_Erros text
''' and passed to Trata_Erros instead of being raised to the caller.
''' </summary>
Module Load_Views
    ''' <summary>
    ''' Queues the database views to rebuild for one installed version, given as Versao, into the
    ''' shared Vetor_View list. Each Case holds the whole set for its version rather than adding to
    ''' the cases before it, so a version only gets the views written under its own Case. Any
    ''' exception is logged and swallowed, so the caller cannot tell from the return whether the
    ''' list is complete.
    ''' </summary>
    Sub Pegar_Views(Versao As String)
        ' Everything, including the status text and the SEL_CME check, sits inside this Try. If
        ' setting the label or DoEvents throws, control jumps to the Catch before SEL_CME is
        ' checked, so in that case not even SEL_CME is queued. Vetor_View must already be a
        ' created collection, because calling Contains on Nothing raises a NullReferenceException.
        ' The Catch logs that exception and leaves the queue unchanged.
        Try
            ' My.Forms.frm_Principal is the default instance of the main form, which My.Forms
            ' creates on first access if it does not exist yet. Nothing in this method resets the
            ' text, so the message stays after it returns until other code changes it. Because it
            ' touches a form control, this method has to run on the UI thread.
            My.Forms.frm_Principal.st_Status.Text = "Aguarde... Carregando Views a Atualizar."
            ' DoEvents lets the label repaint before the work starts. Any other pending window
            ' messages, such as clicks, are also handled here before the method continues.
            Application.DoEvents()
            ' This is a local staging list for this version's views. They are merged into
            ' Vetor_View only in the loop after the Select. If an exception happens inside the
            ' Select, nothing from this version is merged, but SEL_CME stays queued.
            Dim linha As New List(Of String)
            linha.Clear()
            ' SEL_CME is queued for every version, including unlisted, empty and Nothing versions.
            ' It is added before any version-specific view, so it always comes ahead of them the
            ' first time this runs.
            If Not Vetor_View.Contains("SEL_CME") Then Vetor_View.Add("SEL_CME")
            Select Case Versao
                Case "1.2.10.0"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.10.10"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.10.11"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.10.20"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.11.0"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.11.10"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.11.15"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.12.0"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.12.10"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.12.20"
                    linha.Add("SEL_NFE_FATURAMENTO_CABECALHO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.13.0"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                Case "1.2.13.10"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                Case "1.2.13.20"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                Case "1.2.13.30"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                Case "1.2.14.10"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                Case "1.2.14.11"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                Case "1.2.14.12"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                Case "1.2.14.20"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    ' The ACC views are added after the rental ones, so when both are new they are
                    ' queued behind them in Vetor_View. If an earlier call already queued the
                    ' rental views, only these nine are appended, at the end of the existing list.
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.15.0"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.15.10"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.15.20"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.16.0"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.16.1"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.16.10"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.16.20"
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_ITENS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO_SERVICOS")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_DEVOLUCAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_ORDEM_COMPRA")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL")
                    linha.Add("SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO")
                    linha.Add("SEL_ACC_CADPROD")
                    linha.Add("SEL_ACC_CADSITE")
                    linha.Add("SEL_ACC_NFS")
                    linha.Add("SEL_ACC_SELLOUT")
                    linha.Add("SEL_ACC_SELLOUT_OUTRAS_NOTAS")
                    linha.Add("SEL_ACC_VENDAS")
                    linha.Add("SEL_ACC_PDVS_VENDA")
                    linha.Add("SEL_ACC_PDVS")
                    linha.Add("SEL_ACC_POSESTOQ")
                Case "1.2.16.21"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.16.22"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.17.0"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.17.10"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.17.11"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.17.20"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.18.0"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.18.1"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.18.10"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.18.11"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.18.12"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.19.0"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.19.10"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.19.11"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.19.12"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.19.13"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.19.14"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.20.0"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
                Case "1.2.20.1"
                    linha.Add("SEL_EXPORTAR_NOTAS_FATURAMENTO_COMPLEMENTO_HISTORICO")
                    linha.Add("SEL_EXPORTAR_NOTAS_COMPRA_COMPLEMENTO_HISTORICO")
            End Select
            ' When no Case matched, linha.Count - 1 is -1, so the body never runs and Vetor_View
            ' gains only SEL_CME, if that was new. Otherwise the loop walks linha from index 0
            ' upward, so new names are appended in the order they were written under the Case. An
            ' exception partway through leaves the names already merged for this version in place.
            For i = 0 To linha.Count - 1
                ' The Contains check keeps Vetor_View free of duplicates. It filters names queued
                ' by earlier calls and names repeated inside one Case. Each rental Case adds
                ' SRE_INTEGRACAO_CONSUMO_RENTAL_REQUISICAO twice, and this check queues it only
                ' once, at its first position. The check is an ordinal, case-sensitive match, so a
                ' name spelled with different casing would be queued a second time.
                If Not Vetor_View.Contains(linha(i)) Then Vetor_View.Add(linha(i))
            Next
        Catch ex As Exception
            ' Each failure appends a block to Ds_Erros with the method name and the message,
            ' ending in a line break, so entries from several steps stay separated. Ds_Erros is
            ' only appended to here, never cleared.
            Ds_Erros += "MÉTODO: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbNewLine & ex.Message + vbNewLine
            ' This also passes the message to Trata_Erros, with the method name added as the event
            ' label. Views that were merged before the failure stay in Vetor_View.
            Trata_Erros(ex.Message + vbNewLine + "Natureza do Evento: " + System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
End Module
