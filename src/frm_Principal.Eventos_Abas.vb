' Handles events for the main form's tabs and update options. Switching to the sixth tab restores
' old files, and entering the options tab shows the current database version and the local network
' path. Choosing a version or the database-update option keeps the re-update checkbox consistent.
Imports System.ComponentModel
Imports Mivorio.Empresarial.Negocios
Imports Mivorio.Empresarial.Repositorio
Imports Mivorio.Empresarial.UpdateDB
Imports System.Runtime.CompilerServices

Partial Public Class frm_Principal
    Inherits System.Windows.Forms.Form

    'Exigido pelo Windows Form Designer

    Private Sub tab_Principal_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles tab_Principal.SelectedIndexChanged
        ' SelectedIndex is zero-based, so 5 is the sixth tab page.
        If tab_Principal.SelectedIndex = 5 Then _
            RestaurarArquivosOld(False)
    End Sub

    Private Sub tab_Opcoes_Enter(sender As System.Object, e As System.EventArgs) Handles tab_Opcoes.Enter
        lblVersaoAtualSistamaAtualizacao.Text = String.Format("VERSÃO ATUAL DO SISTEMA:  {0}", Variaveis.Ds_Versao_Atual_Database)
        txt_Caminho.Text = Variaveis.Url_Rede_Local
    End Sub

    Private Sub cmb_Versoes_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmb_Versoes.SelectedIndexChanged
        ' The version text must match the current database version exactly, and otherwise
        ' re-update is disabled and unchecked so no stale choice remains.
        Dim X_Versao_Atual As Boolean = cmb_Versoes.SelectedItem.ToString = Variaveis.Ds_Versao_Atual_Database

        cbReatualizarBaseDados.Enabled = X_Versao_Atual
        If Not X_Versao_Atual Then _
            cbReatualizarBaseDados.Checked = False

    End Sub

    Private Sub clb_Opcoes_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles clb_Opcoes.ItemCheck
        ' The match is on item text, so renaming this list entry silently breaks the link.
        If clb_Opcoes.Items.Item(e.Index).ToString = "Atualizar Base de Dados" Then
            ' ItemCheck fires before the state changes, so NewValue is read. Checking database
            ' update clears re-update.
            If e.NewValue = CheckState.Checked Then _
                cbReatualizarBaseDados.Checked = False
        End If
    End Sub

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block runs base disposal even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
