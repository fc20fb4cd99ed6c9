Partial Class frm_Principal
    Inherits System.Windows.Forms.Form

    Friend WithEvents Descricao_DB As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Percentual_DB As nAtualizador.DataGridViewProgressColumn
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents btn_Proximo_Opcoes As System.Windows.Forms.Button
    Friend WithEvents btn_Voltar_Bem_Vindo As System.Windows.Forms.Button
    Friend WithEvents ed_NrAcessos As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ed_Empresas_Liberadas As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btn_Voltar_Banco_Dados As System.Windows.Forms.Button
    Friend WithEvents btn_Voltar_Concluido As System.Windows.Forms.Button
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents lab_Versao_Atual_Sistema As System.Windows.Forms.Label
    Friend WithEvents lkb_Detalhes_Atualizacao As System.Windows.Forms.LinkLabel
    Friend WithEvents lkb_Enviar_Email As System.Windows.Forms.LinkLabel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btn_Ultima_Versao_Atualizador As System.Windows.Forms.Button
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents lkb_Detalhes_Atualizacao_Log As System.Windows.Forms.LinkLabel
    Friend WithEvents lkb_Salvar_Configuracoes As LinkLabel
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents DataGridViewProgressColumn4 As DataGridViewProgressColumn
    Friend WithEvents PictureBox5 As PictureBox
    Friend WithEvents tab_Dados_Padroes As TabPage
    Friend WithEvents dgv_Dados_Padroes As DataGridView
    Friend WithEvents Descricao_Dados_Padrao As DataGridViewTextBoxColumn
    Friend WithEvents Percentual_Dados_Padrao As nAtualizador.DataGridViewProgressColumn
    Friend WithEvents Panel6 As Panel
    Friend WithEvents btn_Voltar_Dados_Padroes As Button
    Friend WithEvents btn_Avancar_Dados_Padroes As Button
    Friend WithEvents X_Atualizacao_Via_Banco_Dados As CheckBox
    Friend WithEvents DataGridViewProgressColumn5 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn6 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn7 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn8 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn9 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn10 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn11 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn12 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn13 As DataGridViewProgressColumn
    Friend WithEvents DataGridViewProgressColumn14 As DataGridViewProgressColumn
    Friend WithEvents lbl_Versao_Atualizador As Label
    Friend WithEvents lbl_DtCompilacao As Label
    Friend WithEvents lblVersaoAtualSistamaAtualizacao As Label

    Private Structure Versao
        Public VersaoInicio As Integer
        Public VersaoFim As Integer
    End Structure
End Class
