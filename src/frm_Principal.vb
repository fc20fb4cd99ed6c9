' Switches the main form's tabs and fills the connection combo box from element names in
' conexao.xml, with "Nenhum" listed first. If the file is missing, the combo is left unchanged,
' and read errors go to Trata_Erros.
Imports System.Data.OleDb
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

Imports ADODB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frm_Principal
    Inherits System.Windows.Forms.Form

    Private WithEvents WC As New System.Net.WebClient

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Sub Configura_Tab(ByVal tab As TabPage)

        ' If selecting the tab fails, the error is ignored and the current tab stays shown.
        Try
            tab_Principal.SelectTab(tab)

        Catch ex As Exception

        End Try
    End Sub
    Private Sub Carrega_Combo()
        Dim xc_Ler_Diretorio As System.Xml.XmlTextReader = Nothing ' estou abrindo um arquivo XML
        Try

            If Not File.Exists(Diretorio_nMivorio & "\conexao.xml") Then
                Exit Sub
            End If

            xc_Ler_Diretorio = New System.Xml.XmlTextReader(Diretorio_nMivorio & "\conexao.XML")
            ' With no resolver, the reader does not fetch external DTDs or entities that the file
            ' references.
            xc_Ler_Diretorio.XmlResolver = Nothing

            cmb_Conexao.Items.Clear()
            cmb_Conexao.Items.Add("Nenhum")

            While xc_Ler_Diretorio.Read

                If xc_Ler_Diretorio.NodeType = Xml.XmlNodeType.Element Then

                    ' For example, conection_Local adds "Local", because Mid starting at position
                    ' 11 drops the 10-character prefix.
                    If Mid(xc_Ler_Diretorio.Name, 1, 10) = "conection_" Then
                        cmb_Conexao.Items.Add(Mid(xc_Ler_Diretorio.Name, 11, Len(xc_Ler_Diretorio.Name)))
                    End If
                End If
            End While

            ' Index 0 always holds "Nenhum", so something is selected even when no connection
            ' elements are found.
            cmb_Conexao.SelectedIndex = 0
            xc_Ler_Diretorio.Close()

        Catch ex As Exception
            ' A file that fails partway is closed here too, so it stays unlocked.
            If xc_Ler_Diretorio IsNot Nothing Then xc_Ler_Diretorio.Close()
            Trata_Erros(ex.Message & ControlChars.NewLine & "Natureza do Evento: " & System.Reflection.MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub
End Class
