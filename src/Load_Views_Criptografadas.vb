''' <summary>
''' Loads into Vetor_View_Cryptografa one entry per view found on CnBanco_Limpa, each stored as
''' "#name#definition", while showing progress in a row of frm_Principal.dgv_Banco_Dados. It first
''' counts the views that have a module, then fetches them in pages numbered by ROW_NUMBER in name
''' order, and stops at the first page that comes back empty. The grid row is picked by
''' Nr_Posicao_Atual_DB, the same counter that Atualiza_FK and Atualiza_Indices advance.
''' </summary>
Module Load_Views_Criptografadas

    Public Sub Pegar_Views_Criptografadas()

        Dim qrData As ADODB.Recordset = New ADODB.RecordsetClass
        Try

            ' Each step claims the next grid row. A row at this index must already exist, or the
            ' Rows indexer throws and the catch reports it.
            Nr_Posicao_Atual_DB += 1
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Selected = False
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Download

            Vetor_View_Cryptografa.Clear()

            frm_Principal.st_Status.Text = "Aguarde... Buscando Views."
            Application.DoEvents()

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim ds_SQL As String = ""

            With qrData
                .ActiveConnection = CnBanco_Limpa
                ' The client-side cursor is what makes RecordCount hold a real
                ' row count for the checks below.
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End With

            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "Aguarde... Carregando Views Gerais do Banco de Dados."
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = 0

            If qrData.State = ADODB.ObjectStateEnum.adStateOpen Then qrData.Close()
            ds_SQL = "SELECT COUNT(*) AS TOTAL FROM SYS.SQL_MODULES TRG, SYS.VIEWS OBJ WHERE TRG.OBJECT_ID = OBJ.OBJECT_ID"
            qrData.Open(ds_SQL, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ds_SQL = String.Empty

            ' COUNT(*) always returns one row, so this branch is entered even when there are no
            ' views. In that case Total is 0 and the first page comes back empty.
            If qrData.RecordCount > 0 Then

                Vetor_View_Cryptografa.Clear()

                Dim nr_Nome As Long = -1
                Dim nm_objeto As String = ""
                Dim i As Long = 0
                Dim Total As Long = qrData.Fields("TOTAL").Value
                Dim ln_Inicio As Long = 0
                ' ln_Inicio and Limite_Linha_Final bound a 50-row window over ITEM. Both grow by
                ' one for each fetched row, so the window slides forward by exactly what was read.
                Dim Limite_Linha_Final As Long = 50

                ' The test reads the previous recordset: the count query on the first pass, then
                ' the last page. With Total = 120 the pages are ITEM 1-50, 51-100 and 101-120. The
                ' window then reaches (120, 170], that page is empty and the loop ends.
                While qrData.RecordCount > 0

                    If qrData.State = ADODB.ObjectStateEnum.adStateOpen Then qrData.Close()

                    ds_SQL = "SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY OBJ.NAME) AS ITEM, OBJ.NAME, TRG.DEFINITION FROM SYS.SQL_MODULES TRG, SYS.VIEWS OBJ WHERE TRG.OBJECT_ID = OBJ.OBJECT_ID) AS DADOS WHERE ITEM <= " & Limite_Linha_Final & " AND ITEM > " & ln_Inicio
                    qrData.Open(ds_SQL, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    ds_SQL = String.Empty

                    If qrData.RecordCount > 0 Then

                        With qrData

                            Do While .EOF = False

                                frm_Principal.st_Status.Text = "Aguarde... Carregando Views Gerais Banco de Dados: " & (i + 1) & " de " & Total & "."
                                Application.DoEvents()

                                nm_objeto = .Fields("NAME").Value
                                Vetor_View_Cryptografa.Add("#" & nm_objeto & "#" & .Fields("DEFINITION").Value)

                                ' i is raised after this line, so the bar shows the share done
                                ' before the current view: with Total = 4 it reads 0, 25, 50, 75.
                                ' Total cannot be 0 here because a row was fetched.
                                frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Percentual_DB").Value = CInt((i / Total) * 100)
                                Application.DoEvents()

                                i += 1
                                Limite_Linha_Final += 1
                                ln_Inicio += 1

                                If nm_objeto.IndexOf("FULL_TEXT") >= 0 Then
                                    nr_Nome += 1
                                End If

                                .MoveNext()

                            Loop

                        End With

                    End If
                End While

                Vetor_View_Full_Text.Clear()

            End If

            If qrData.State = ADODB.ObjectStateEnum.adStateOpen Then qrData.Close()
            qrData = Nothing
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ' Only the success path marks the row concluded. On an exception the catch reports it
            ' and the row keeps Cor_Download.
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).DefaultCellStyle.BackColor = Cor_Concluido
            frm_Principal.dgv_Banco_Dados.Rows(Nr_Posicao_Atual_DB).Cells("Descricao_DB").Value = "OK. Carregando Views Gerais do Banco de Dados."

        Catch ex As Exception
            ' The recordset and the wait cursor are released on failure too.
            If qrData IsNot Nothing AndAlso qrData.State = ADODB.ObjectStateEnum.adStateOpen Then qrData.Close()
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Call Trata_Erros(ex.Message & vbCrLf & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try

    End Sub

End Module
