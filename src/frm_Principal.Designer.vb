Partial Class frm_Principal
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Principal))
        Me.bar_Status = New System.Windows.Forms.StatusStrip()
        Me.st_Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tab_Principal = New System.Windows.Forms.TabControl()
        Me.tab_Bem_Vindo = New System.Windows.Forms.TabPage()
        Me.lbl_Versao_Atualizador = New System.Windows.Forms.Label()
        Me.lbl_DtCompilacao = New System.Windows.Forms.Label()
        Me.img_Atualizador = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.X_Atualizacao_Via_Banco_Dados = New System.Windows.Forms.CheckBox()
        Me.btn_Ultima_Versao_Atualizador = New System.Windows.Forms.Button()
        Me.X_Link_Alernativo = New System.Windows.Forms.CheckBox()
        Me.X_Rede_Local = New System.Windows.Forms.CheckBox()
        Me.cmb_Conexao = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btn_Configurar = New System.Windows.Forms.Button()
        Me.btn_Proximo_Dados_Personalizacao = New System.Windows.Forms.Button()
        Me.tab_Opcoes = New System.Windows.Forms.TabPage()
        Me.clb_Opcoes = New System.Windows.Forms.CheckedListBox()
        Me.pnl_Somente_Database = New System.Windows.Forms.Panel()
        Me.cbReatualizarBaseDados = New System.Windows.Forms.CheckBox()
        Me.pnl_Versoes = New System.Windows.Forms.Panel()
        Me.cmb_Versoes = New System.Windows.Forms.ComboBox()
        Me.lab_Versoes = New System.Windows.Forms.Label()
        Me.pnl_Caminho_Rede = New System.Windows.Forms.Panel()
        Me.txt_Caminho = New System.Windows.Forms.TextBox()
        Me.lbl_Caminho = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblVersaoAtualSistamaAtualizacao = New System.Windows.Forms.Label()
        Me.btn_Proximo_Arquivos_Sistema = New System.Windows.Forms.Button()
        Me.btn_Voltar_Dados_Personalizacao = New System.Windows.Forms.Button()
        Me.tab_Arquivos_Sistema = New System.Windows.Forms.TabPage()
        Me.dgv_Arquivos = New System.Windows.Forms.DataGridView()
        Me.Descricao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Percentual = New nAtualizador.DataGridViewProgressColumn()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btn_Avancar_Arquivos = New System.Windows.Forms.Button()
        Me.tab_Banco_Dados = New System.Windows.Forms.TabPage()
        Me.dgv_Banco_Dados = New System.Windows.Forms.DataGridView()
        Me.Descricao_DB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Percentual_DB = New nAtualizador.DataGridViewProgressColumn()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btn_Voltar_Banco_Dados = New System.Windows.Forms.Button()
        Me.btn_Avancar_Banco_Dados = New System.Windows.Forms.Button()
        Me.tab_Dados_Padroes = New System.Windows.Forms.TabPage()
        Me.dgv_Dados_Padroes = New System.Windows.Forms.DataGridView()
        Me.Descricao_Dados_Padrao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Percentual_Dados_Padrao = New nAtualizador.DataGridViewProgressColumn()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.btn_Voltar_Dados_Padroes = New System.Windows.Forms.Button()
        Me.btn_Avancar_Dados_Padroes = New System.Windows.Forms.Button()
        Me.tab_Concluido = New System.Windows.Forms.TabPage()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.lkb_Salvar_Configuracoes = New System.Windows.Forms.LinkLabel()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.lkb_Detalhes_Atualizacao_Log = New System.Windows.Forms.LinkLabel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lkb_Enviar_Email = New System.Windows.Forms.LinkLabel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lkb_Detalhes_Atualizacao = New System.Windows.Forms.LinkLabel()
        Me.lab_Versao_Atual_Sistema = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.btn_Voltar_Concluido = New System.Windows.Forms.Button()
        Me.btn_Finalizar = New System.Windows.Forms.Button()
        Me.tab_Dados_Personalizacao = New System.Windows.Forms.TabPage()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.ed_NrAcessos = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ed_Empresas_Liberadas = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ed_Versao_SQL = New System.Windows.Forms.TextBox()
        Me.ed_Empresa = New System.Windows.Forms.TextBox()
        Me.ed_Representante = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ed_Banco_Dados = New System.Windows.Forms.TextBox()
        Me.lab_Empresa = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ed_DtAtivacao = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ed_Servidor = New System.Windows.Forms.TextBox()
        Me.ed_Sistema_Operacional = New System.Windows.Forms.TextBox()
        Me.ed_DtValidade = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.btn_Proximo_Opcoes = New System.Windows.Forms.Button()
        Me.btn_Voltar_Bem_Vindo = New System.Windows.Forms.Button()
        Me.lb_Licencas = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.DataGridViewProgressColumn3 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn4 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn5 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn6 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn7 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn8 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn9 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn10 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn11 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn12 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn13 = New nAtualizador.DataGridViewProgressColumn()
        Me.DataGridViewProgressColumn14 = New nAtualizador.DataGridViewProgressColumn()
        Me.bar_Status.SuspendLayout()
        Me.tab_Principal.SuspendLayout()
        Me.tab_Bem_Vindo.SuspendLayout()
        CType(Me.img_Atualizador, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.tab_Opcoes.SuspendLayout()
        Me.pnl_Somente_Database.SuspendLayout()
        Me.pnl_Versoes.SuspendLayout()
        Me.pnl_Caminho_Rede.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.tab_Arquivos_Sistema.SuspendLayout()
        CType(Me.dgv_Arquivos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.tab_Banco_Dados.SuspendLayout()
        CType(Me.dgv_Banco_Dados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.tab_Dados_Padroes.SuspendLayout()
        CType(Me.dgv_Dados_Padroes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.tab_Concluido.SuspendLayout()
        Me.Panel10.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel7.SuspendLayout()
        Me.tab_Dados_Personalizacao.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'bar_Status
        '
        Me.bar_Status.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.bar_Status.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.st_Status})
        Me.bar_Status.Location = New System.Drawing.Point(0, 481)
        Me.bar_Status.Name = "bar_Status"
        Me.bar_Status.Size = New System.Drawing.Size(482, 24)
        Me.bar_Status.TabIndex = 87
        '
        'st_Status
        '
        Me.st_Status.AutoSize = False
        Me.st_Status.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.st_Status.Name = "st_Status"
        Me.st_Status.Size = New System.Drawing.Size(400, 19)
        Me.st_Status.Text = "Pronto."
        Me.st_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tab_Principal
        '
        Me.tab_Principal.Controls.Add(Me.tab_Bem_Vindo)
        Me.tab_Principal.Controls.Add(Me.tab_Opcoes)
        Me.tab_Principal.Controls.Add(Me.tab_Arquivos_Sistema)
        Me.tab_Principal.Controls.Add(Me.tab_Banco_Dados)
        Me.tab_Principal.Controls.Add(Me.tab_Dados_Padroes)
        Me.tab_Principal.Controls.Add(Me.tab_Concluido)
        Me.tab_Principal.Controls.Add(Me.tab_Dados_Personalizacao)
        Me.tab_Principal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tab_Principal.Location = New System.Drawing.Point(0, 0)
        Me.tab_Principal.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Principal.Multiline = True
        Me.tab_Principal.Name = "tab_Principal"
        Me.tab_Principal.SelectedIndex = 0
        Me.tab_Principal.Size = New System.Drawing.Size(482, 481)
        Me.tab_Principal.TabIndex = 88
        '
        'tab_Bem_Vindo
        '
        Me.tab_Bem_Vindo.Controls.Add(Me.lbl_Versao_Atualizador)
        Me.tab_Bem_Vindo.Controls.Add(Me.lbl_DtCompilacao)
        Me.tab_Bem_Vindo.Controls.Add(Me.img_Atualizador)
        Me.tab_Bem_Vindo.Controls.Add(Me.Panel1)
        Me.tab_Bem_Vindo.Location = New System.Drawing.Point(4, 40)
        Me.tab_Bem_Vindo.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Bem_Vindo.Name = "tab_Bem_Vindo"
        Me.tab_Bem_Vindo.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Bem_Vindo.Size = New System.Drawing.Size(474, 437)
        Me.tab_Bem_Vindo.TabIndex = 0
        Me.tab_Bem_Vindo.Text = "Bem-Vindo"
        Me.tab_Bem_Vindo.UseVisualStyleBackColor = True
        '
        'lbl_Versao_Atualizador
        '
        Me.lbl_Versao_Atualizador.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_Versao_Atualizador.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Versao_Atualizador.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Versao_Atualizador.ForeColor = System.Drawing.Color.Black
        Me.lbl_Versao_Atualizador.Location = New System.Drawing.Point(385, 338)
        Me.lbl_Versao_Atualizador.Name = "lbl_Versao_Atualizador"
        Me.lbl_Versao_Atualizador.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbl_Versao_Atualizador.Size = New System.Drawing.Size(84, 13)
        Me.lbl_Versao_Atualizador.TabIndex = 107
        Me.lbl_Versao_Atualizador.Text = "VERSAO"
        '
        'lbl_DtCompilacao
        '
        Me.lbl_DtCompilacao.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_DtCompilacao.BackColor = System.Drawing.Color.Transparent
        Me.lbl_DtCompilacao.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_DtCompilacao.ForeColor = System.Drawing.Color.Black
        Me.lbl_DtCompilacao.Location = New System.Drawing.Point(385, 321)
        Me.lbl_DtCompilacao.Name = "lbl_DtCompilacao"
        Me.lbl_DtCompilacao.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbl_DtCompilacao.Size = New System.Drawing.Size(84, 13)
        Me.lbl_DtCompilacao.TabIndex = 106
        Me.lbl_DtCompilacao.Text = "20.08.2026"
        '
        'img_Atualizador
        '
        Me.img_Atualizador.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(35, Byte), Integer))
        Me.img_Atualizador.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.img_Atualizador.Dock = System.Windows.Forms.DockStyle.Fill
        Me.img_Atualizador.Image = Global.nAtualizador.My.Resources.Resources.ImagemAtualizador
        Me.img_Atualizador.Location = New System.Drawing.Point(2, 3)
        Me.img_Atualizador.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.img_Atualizador.Name = "img_Atualizador"
        Me.img_Atualizador.Size = New System.Drawing.Size(470, 313)
        Me.img_Atualizador.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.img_Atualizador.TabIndex = 89
        Me.img_Atualizador.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.X_Atualizacao_Via_Banco_Dados)
        Me.Panel1.Controls.Add(Me.btn_Ultima_Versao_Atualizador)
        Me.Panel1.Controls.Add(Me.X_Link_Alernativo)
        Me.Panel1.Controls.Add(Me.X_Rede_Local)
        Me.Panel1.Controls.Add(Me.cmb_Conexao)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.btn_Configurar)
        Me.Panel1.Controls.Add(Me.btn_Proximo_Dados_Personalizacao)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(2, 316)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(470, 118)
        Me.Panel1.TabIndex = 0
        '
        'X_Atualizacao_Via_Banco_Dados
        '
        Me.X_Atualizacao_Via_Banco_Dados.AutoSize = True
        Me.X_Atualizacao_Via_Banco_Dados.BackColor = System.Drawing.Color.Transparent
        Me.X_Atualizacao_Via_Banco_Dados.ForeColor = System.Drawing.Color.Black
        Me.X_Atualizacao_Via_Banco_Dados.Location = New System.Drawing.Point(7, 37)
        Me.X_Atualizacao_Via_Banco_Dados.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.X_Atualizacao_Via_Banco_Dados.Name = "X_Atualizacao_Via_Banco_Dados"
        Me.X_Atualizacao_Via_Banco_Dados.Size = New System.Drawing.Size(165, 17)
        Me.X_Atualizacao_Via_Banco_Dados.TabIndex = 107
        Me.X_Atualizacao_Via_Banco_Dados.Text = "Atualizar Via Banco de Dados"
        Me.X_Atualizacao_Via_Banco_Dados.UseVisualStyleBackColor = False
        Me.X_Atualizacao_Via_Banco_Dados.Visible = False
        '
        'btn_Ultima_Versao_Atualizador
        '
        Me.btn_Ultima_Versao_Atualizador.Image = CType(resources.GetObject("btn_Ultima_Versao_Atualizador.Image"), System.Drawing.Image)
        Me.btn_Ultima_Versao_Atualizador.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Ultima_Versao_Atualizador.Location = New System.Drawing.Point(6, 89)
        Me.btn_Ultima_Versao_Atualizador.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Ultima_Versao_Atualizador.Name = "btn_Ultima_Versao_Atualizador"
        Me.btn_Ultima_Versao_Atualizador.Size = New System.Drawing.Size(173, 23)
        Me.btn_Ultima_Versao_Atualizador.TabIndex = 6
        Me.btn_Ultima_Versao_Atualizador.TabStop = False
        Me.btn_Ultima_Versao_Atualizador.Text = "Última Versão Atualizador"
        Me.btn_Ultima_Versao_Atualizador.UseVisualStyleBackColor = True
        '
        'X_Link_Alernativo
        '
        Me.X_Link_Alernativo.AutoSize = True
        Me.X_Link_Alernativo.Location = New System.Drawing.Point(7, 73)
        Me.X_Link_Alernativo.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.X_Link_Alernativo.Name = "X_Link_Alernativo"
        Me.X_Link_Alernativo.Size = New System.Drawing.Size(173, 17)
        Me.X_Link_Alernativo.TabIndex = 4
        Me.X_Link_Alernativo.Text = "Link Alternativo de Atualização"
        Me.X_Link_Alernativo.UseVisualStyleBackColor = True
        '
        'X_Rede_Local
        '
        Me.X_Rede_Local.AutoSize = True
        Me.X_Rede_Local.Location = New System.Drawing.Point(7, 55)
        Me.X_Rede_Local.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.X_Rede_Local.Name = "X_Rede_Local"
        Me.X_Rede_Local.Size = New System.Drawing.Size(146, 17)
        Me.X_Rede_Local.TabIndex = 3
        Me.X_Rede_Local.Text = "Atualizar pela Rede Local"
        Me.X_Rede_Local.UseVisualStyleBackColor = True
        '
        'cmb_Conexao
        '
        Me.cmb_Conexao.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Conexao.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_Conexao.FormattingEnabled = True
        Me.cmb_Conexao.Location = New System.Drawing.Point(285, 66)
        Me.cmb_Conexao.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmb_Conexao.Name = "cmb_Conexao"
        Me.cmb_Conexao.Size = New System.Drawing.Size(178, 21)
        Me.cmb_Conexao.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(282, 51)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Conexão"
        '
        'btn_Configurar
        '
        Me.btn_Configurar.Image = CType(resources.GetObject("btn_Configurar.Image"), System.Drawing.Image)
        Me.btn_Configurar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Configurar.Location = New System.Drawing.Point(284, 89)
        Me.btn_Configurar.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Configurar.Name = "btn_Configurar"
        Me.btn_Configurar.Size = New System.Drawing.Size(103, 23)
        Me.btn_Configurar.TabIndex = 1
        Me.btn_Configurar.TabStop = False
        Me.btn_Configurar.Text = "Configurações"
        Me.btn_Configurar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Configurar.UseVisualStyleBackColor = True
        '
        'btn_Proximo_Dados_Personalizacao
        '
        Me.btn_Proximo_Dados_Personalizacao.Image = CType(resources.GetObject("btn_Proximo_Dados_Personalizacao.Image"), System.Drawing.Image)
        Me.btn_Proximo_Dados_Personalizacao.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Proximo_Dados_Personalizacao.Location = New System.Drawing.Point(389, 89)
        Me.btn_Proximo_Dados_Personalizacao.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Proximo_Dados_Personalizacao.Name = "btn_Proximo_Dados_Personalizacao"
        Me.btn_Proximo_Dados_Personalizacao.Size = New System.Drawing.Size(75, 23)
        Me.btn_Proximo_Dados_Personalizacao.TabIndex = 2
        Me.btn_Proximo_Dados_Personalizacao.Text = "Próximo"
        Me.btn_Proximo_Dados_Personalizacao.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Proximo_Dados_Personalizacao.UseVisualStyleBackColor = True
        '
        'tab_Opcoes
        '
        Me.tab_Opcoes.Controls.Add(Me.clb_Opcoes)
        Me.tab_Opcoes.Controls.Add(Me.pnl_Somente_Database)
        Me.tab_Opcoes.Controls.Add(Me.pnl_Versoes)
        Me.tab_Opcoes.Controls.Add(Me.pnl_Caminho_Rede)
        Me.tab_Opcoes.Controls.Add(Me.Panel3)
        Me.tab_Opcoes.Location = New System.Drawing.Point(4, 40)
        Me.tab_Opcoes.Margin = New System.Windows.Forms.Padding(0)
        Me.tab_Opcoes.Name = "tab_Opcoes"
        Me.tab_Opcoes.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Opcoes.Size = New System.Drawing.Size(474, 437)
        Me.tab_Opcoes.TabIndex = 2
        Me.tab_Opcoes.Text = "Opções de Atualização"
        Me.tab_Opcoes.UseVisualStyleBackColor = True
        '
        'clb_Opcoes
        '
        Me.clb_Opcoes.CheckOnClick = True
        Me.clb_Opcoes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.clb_Opcoes.FormattingEnabled = True
        Me.clb_Opcoes.Items.AddRange(New Object() {"Programas de Instalação", "Atualizar Base de Dados", "Software de Suporte", "Mivorio Empresarial", "Mivorio Empresarial - Cereais", "Mivorio Empresarial - CTe", "Mivorio Empresarial - PDV", "Relatórios - Gráfico", "Relatórios - Texto", "Servidor de Aplicação", "Schemas XSD", "Suporte On-Line CQS", "Suporte On-Line Direct", "Crystal Reports", "PDV StandAlone Server", "PDV StandAlonde Client", "Mivorio HubCount"})
        Me.clb_Opcoes.Location = New System.Drawing.Point(2, 33)
        Me.clb_Opcoes.Margin = New System.Windows.Forms.Padding(0)
        Me.clb_Opcoes.Name = "clb_Opcoes"
        Me.clb_Opcoes.Size = New System.Drawing.Size(470, 312)
        Me.clb_Opcoes.TabIndex = 54
        '
        'pnl_Somente_Database
        '
        Me.pnl_Somente_Database.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_Somente_Database.Controls.Add(Me.cbReatualizarBaseDados)
        Me.pnl_Somente_Database.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnl_Somente_Database.Location = New System.Drawing.Point(2, 345)
        Me.pnl_Somente_Database.Margin = New System.Windows.Forms.Padding(0)
        Me.pnl_Somente_Database.Name = "pnl_Somente_Database"
        Me.pnl_Somente_Database.Size = New System.Drawing.Size(470, 26)
        Me.pnl_Somente_Database.TabIndex = 51
        Me.pnl_Somente_Database.Visible = False
        '
        'cbReatualizarBaseDados
        '
        Me.cbReatualizarBaseDados.AutoSize = True
        Me.cbReatualizarBaseDados.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbReatualizarBaseDados.Location = New System.Drawing.Point(5, 5)
        Me.cbReatualizarBaseDados.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cbReatualizarBaseDados.Name = "cbReatualizarBaseDados"
        Me.cbReatualizarBaseDados.Size = New System.Drawing.Size(186, 17)
        Me.cbReatualizarBaseDados.TabIndex = 109
        Me.cbReatualizarBaseDados.Text = "Reatualizar a Base de Dados"
        Me.cbReatualizarBaseDados.UseVisualStyleBackColor = True
        '
        'pnl_Versoes
        '
        Me.pnl_Versoes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_Versoes.Controls.Add(Me.cmb_Versoes)
        Me.pnl_Versoes.Controls.Add(Me.lab_Versoes)
        Me.pnl_Versoes.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnl_Versoes.Location = New System.Drawing.Point(2, 3)
        Me.pnl_Versoes.Margin = New System.Windows.Forms.Padding(0)
        Me.pnl_Versoes.Name = "pnl_Versoes"
        Me.pnl_Versoes.Size = New System.Drawing.Size(470, 30)
        Me.pnl_Versoes.TabIndex = 53
        '
        'cmb_Versoes
        '
        Me.cmb_Versoes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Versoes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_Versoes.FormattingEnabled = True
        Me.cmb_Versoes.Location = New System.Drawing.Point(387, 3)
        Me.cmb_Versoes.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmb_Versoes.Name = "cmb_Versoes"
        Me.cmb_Versoes.Size = New System.Drawing.Size(78, 21)
        Me.cmb_Versoes.TabIndex = 111
        '
        'lab_Versoes
        '
        Me.lab_Versoes.AutoSize = True
        Me.lab_Versoes.BackColor = System.Drawing.Color.Transparent
        Me.lab_Versoes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_Versoes.Location = New System.Drawing.Point(53, 7)
        Me.lab_Versoes.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lab_Versoes.Name = "lab_Versoes"
        Me.lab_Versoes.Size = New System.Drawing.Size(331, 13)
        Me.lab_Versoes.TabIndex = 110
        Me.lab_Versoes.Text = "Selecione uma das Versões Disponíveis para Atualização: "
        '
        'pnl_Caminho_Rede
        '
        Me.pnl_Caminho_Rede.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_Caminho_Rede.Controls.Add(Me.txt_Caminho)
        Me.pnl_Caminho_Rede.Controls.Add(Me.lbl_Caminho)
        Me.pnl_Caminho_Rede.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnl_Caminho_Rede.Location = New System.Drawing.Point(2, 371)
        Me.pnl_Caminho_Rede.Margin = New System.Windows.Forms.Padding(0)
        Me.pnl_Caminho_Rede.Name = "pnl_Caminho_Rede"
        Me.pnl_Caminho_Rede.Size = New System.Drawing.Size(470, 34)
        Me.pnl_Caminho_Rede.TabIndex = 50
        Me.pnl_Caminho_Rede.Visible = False
        '
        'txt_Caminho
        '
        Me.txt_Caminho.Enabled = False
        Me.txt_Caminho.Location = New System.Drawing.Point(73, 6)
        Me.txt_Caminho.Name = "txt_Caminho"
        Me.txt_Caminho.Size = New System.Drawing.Size(391, 21)
        Me.txt_Caminho.TabIndex = 27
        '
        'lbl_Caminho
        '
        Me.lbl_Caminho.AutoSize = True
        Me.lbl_Caminho.Enabled = False
        Me.lbl_Caminho.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Caminho.Location = New System.Drawing.Point(5, 10)
        Me.lbl_Caminho.Name = "lbl_Caminho"
        Me.lbl_Caminho.Size = New System.Drawing.Size(62, 13)
        Me.lbl_Caminho.TabIndex = 26
        Me.lbl_Caminho.Text = "Caminho :"
        '
        'Panel3
        '
        Me.Panel3.AutoSize = True
        Me.Panel3.Controls.Add(Me.lblVersaoAtualSistamaAtualizacao)
        Me.Panel3.Controls.Add(Me.btn_Proximo_Arquivos_Sistema)
        Me.Panel3.Controls.Add(Me.btn_Voltar_Dados_Personalizacao)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(2, 405)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(470, 29)
        Me.Panel3.TabIndex = 5
        '
        'lblVersaoAtualSistamaAtualizacao
        '
        Me.lblVersaoAtualSistamaAtualizacao.AutoSize = True
        Me.lblVersaoAtualSistamaAtualizacao.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersaoAtualSistamaAtualizacao.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblVersaoAtualSistamaAtualizacao.Location = New System.Drawing.Point(1, 7)
        Me.lblVersaoAtualSistamaAtualizacao.Margin = New System.Windows.Forms.Padding(0)
        Me.lblVersaoAtualSistamaAtualizacao.Name = "lblVersaoAtualSistamaAtualizacao"
        Me.lblVersaoAtualSistamaAtualizacao.Size = New System.Drawing.Size(242, 14)
        Me.lblVersaoAtualSistamaAtualizacao.TabIndex = 10
        Me.lblVersaoAtualSistamaAtualizacao.Text = "VERSÃO ATUAL DO SISTEMA: 0.0.00.0"
        Me.lblVersaoAtualSistamaAtualizacao.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_Proximo_Arquivos_Sistema
        '
        Me.btn_Proximo_Arquivos_Sistema.Image = CType(resources.GetObject("btn_Proximo_Arquivos_Sistema.Image"), System.Drawing.Image)
        Me.btn_Proximo_Arquivos_Sistema.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Proximo_Arquivos_Sistema.Location = New System.Drawing.Point(388, 3)
        Me.btn_Proximo_Arquivos_Sistema.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Proximo_Arquivos_Sistema.Name = "btn_Proximo_Arquivos_Sistema"
        Me.btn_Proximo_Arquivos_Sistema.Size = New System.Drawing.Size(83, 23)
        Me.btn_Proximo_Arquivos_Sistema.TabIndex = 2
        Me.btn_Proximo_Arquivos_Sistema.Text = "Confirmar"
        Me.btn_Proximo_Arquivos_Sistema.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Proximo_Arquivos_Sistema.UseVisualStyleBackColor = True
        '
        'btn_Voltar_Dados_Personalizacao
        '
        Me.btn_Voltar_Dados_Personalizacao.Image = CType(resources.GetObject("btn_Voltar_Dados_Personalizacao.Image"), System.Drawing.Image)
        Me.btn_Voltar_Dados_Personalizacao.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Voltar_Dados_Personalizacao.Location = New System.Drawing.Point(312, 3)
        Me.btn_Voltar_Dados_Personalizacao.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Voltar_Dados_Personalizacao.Name = "btn_Voltar_Dados_Personalizacao"
        Me.btn_Voltar_Dados_Personalizacao.Size = New System.Drawing.Size(74, 23)
        Me.btn_Voltar_Dados_Personalizacao.TabIndex = 3
        Me.btn_Voltar_Dados_Personalizacao.Text = "Voltar"
        Me.btn_Voltar_Dados_Personalizacao.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Voltar_Dados_Personalizacao.UseVisualStyleBackColor = True
        '
        'tab_Arquivos_Sistema
        '
        Me.tab_Arquivos_Sistema.Controls.Add(Me.dgv_Arquivos)
        Me.tab_Arquivos_Sistema.Controls.Add(Me.Panel4)
        Me.tab_Arquivos_Sistema.Location = New System.Drawing.Point(4, 40)
        Me.tab_Arquivos_Sistema.Margin = New System.Windows.Forms.Padding(0)
        Me.tab_Arquivos_Sistema.Name = "tab_Arquivos_Sistema"
        Me.tab_Arquivos_Sistema.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Arquivos_Sistema.Size = New System.Drawing.Size(474, 437)
        Me.tab_Arquivos_Sistema.TabIndex = 5
        Me.tab_Arquivos_Sistema.Text = "Arquivos do Sistema"
        Me.tab_Arquivos_Sistema.UseVisualStyleBackColor = True
        '
        'dgv_Arquivos
        '
        Me.dgv_Arquivos.AllowUserToAddRows = False
        Me.dgv_Arquivos.AllowUserToDeleteRows = False
        Me.dgv_Arquivos.AllowUserToResizeColumns = False
        Me.dgv_Arquivos.AllowUserToResizeRows = False
        Me.dgv_Arquivos.BackgroundColor = System.Drawing.Color.White
        Me.dgv_Arquivos.ColumnHeadersHeight = 24
        Me.dgv_Arquivos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Descricao, Me.Percentual})
        Me.dgv_Arquivos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_Arquivos.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgv_Arquivos.Location = New System.Drawing.Point(2, 3)
        Me.dgv_Arquivos.MultiSelect = False
        Me.dgv_Arquivos.Name = "dgv_Arquivos"
        Me.dgv_Arquivos.RowHeadersVisible = False
        Me.dgv_Arquivos.RowHeadersWidth = 51
        Me.dgv_Arquivos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_Arquivos.Size = New System.Drawing.Size(470, 402)
        Me.dgv_Arquivos.TabIndex = 8
        '
        'Descricao
        '
        Me.Descricao.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Descricao.DataPropertyName = "Descricao"
        Me.Descricao.HeaderText = "Descrição"
        Me.Descricao.MinimumWidth = 6
        Me.Descricao.Name = "Descricao"
        '
        'Percentual
        '
        Me.Percentual.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Percentual.DataPropertyName = "Percentual"
        Me.Percentual.HeaderText = "Progresso %"
        Me.Percentual.MinimumWidth = 6
        Me.Percentual.Name = "Percentual"
        Me.Percentual.Width = 75
        '
        'Panel4
        '
        Me.Panel4.AutoSize = True
        Me.Panel4.Controls.Add(Me.btn_Avancar_Arquivos)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(2, 405)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(470, 29)
        Me.Panel4.TabIndex = 6
        '
        'btn_Avancar_Arquivos
        '
        Me.btn_Avancar_Arquivos.Enabled = False
        Me.btn_Avancar_Arquivos.Image = CType(resources.GetObject("btn_Avancar_Arquivos.Image"), System.Drawing.Image)
        Me.btn_Avancar_Arquivos.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Avancar_Arquivos.Location = New System.Drawing.Point(397, 3)
        Me.btn_Avancar_Arquivos.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Avancar_Arquivos.Name = "btn_Avancar_Arquivos"
        Me.btn_Avancar_Arquivos.Size = New System.Drawing.Size(74, 23)
        Me.btn_Avancar_Arquivos.TabIndex = 2
        Me.btn_Avancar_Arquivos.Text = "Avançar"
        Me.btn_Avancar_Arquivos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Avancar_Arquivos.UseVisualStyleBackColor = True
        '
        'tab_Banco_Dados
        '
        Me.tab_Banco_Dados.Controls.Add(Me.dgv_Banco_Dados)
        Me.tab_Banco_Dados.Controls.Add(Me.Panel5)
        Me.tab_Banco_Dados.Location = New System.Drawing.Point(4, 40)
        Me.tab_Banco_Dados.Margin = New System.Windows.Forms.Padding(0)
        Me.tab_Banco_Dados.Name = "tab_Banco_Dados"
        Me.tab_Banco_Dados.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Banco_Dados.Size = New System.Drawing.Size(474, 437)
        Me.tab_Banco_Dados.TabIndex = 4
        Me.tab_Banco_Dados.Text = "Banco de Dados"
        Me.tab_Banco_Dados.UseVisualStyleBackColor = True
        '
        'dgv_Banco_Dados
        '
        Me.dgv_Banco_Dados.AllowUserToAddRows = False
        Me.dgv_Banco_Dados.AllowUserToDeleteRows = False
        Me.dgv_Banco_Dados.AllowUserToResizeColumns = False
        Me.dgv_Banco_Dados.AllowUserToResizeRows = False
        Me.dgv_Banco_Dados.BackgroundColor = System.Drawing.Color.White
        Me.dgv_Banco_Dados.ColumnHeadersHeight = 24
        Me.dgv_Banco_Dados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Descricao_DB, Me.Percentual_DB})
        Me.dgv_Banco_Dados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_Banco_Dados.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgv_Banco_Dados.Location = New System.Drawing.Point(2, 3)
        Me.dgv_Banco_Dados.MultiSelect = False
        Me.dgv_Banco_Dados.Name = "dgv_Banco_Dados"
        Me.dgv_Banco_Dados.RowHeadersVisible = False
        Me.dgv_Banco_Dados.RowHeadersWidth = 51
        Me.dgv_Banco_Dados.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_Banco_Dados.Size = New System.Drawing.Size(470, 402)
        Me.dgv_Banco_Dados.TabIndex = 9
        '
        'Descricao_DB
        '
        Me.Descricao_DB.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Descricao_DB.DataPropertyName = "Descricao"
        Me.Descricao_DB.HeaderText = "Descrição"
        Me.Descricao_DB.MinimumWidth = 6
        Me.Descricao_DB.Name = "Descricao_DB"
        '
        'Percentual_DB
        '
        Me.Percentual_DB.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Percentual_DB.DataPropertyName = "Percentual"
        Me.Percentual_DB.HeaderText = "Progresso %"
        Me.Percentual_DB.MinimumWidth = 6
        Me.Percentual_DB.Name = "Percentual_DB"
        Me.Percentual_DB.Width = 75
        '
        'Panel5
        '
        Me.Panel5.AutoSize = True
        Me.Panel5.Controls.Add(Me.btn_Voltar_Banco_Dados)
        Me.Panel5.Controls.Add(Me.btn_Avancar_Banco_Dados)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel5.Location = New System.Drawing.Point(2, 405)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(470, 29)
        Me.Panel5.TabIndex = 5
        '
        'btn_Voltar_Banco_Dados
        '
        Me.btn_Voltar_Banco_Dados.Image = CType(resources.GetObject("btn_Voltar_Banco_Dados.Image"), System.Drawing.Image)
        Me.btn_Voltar_Banco_Dados.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Voltar_Banco_Dados.Location = New System.Drawing.Point(321, 3)
        Me.btn_Voltar_Banco_Dados.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Voltar_Banco_Dados.Name = "btn_Voltar_Banco_Dados"
        Me.btn_Voltar_Banco_Dados.Size = New System.Drawing.Size(74, 23)
        Me.btn_Voltar_Banco_Dados.TabIndex = 4
        Me.btn_Voltar_Banco_Dados.Text = "Voltar"
        Me.btn_Voltar_Banco_Dados.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Voltar_Banco_Dados.UseVisualStyleBackColor = True
        '
        'btn_Avancar_Banco_Dados
        '
        Me.btn_Avancar_Banco_Dados.Enabled = False
        Me.btn_Avancar_Banco_Dados.Image = CType(resources.GetObject("btn_Avancar_Banco_Dados.Image"), System.Drawing.Image)
        Me.btn_Avancar_Banco_Dados.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Avancar_Banco_Dados.Location = New System.Drawing.Point(397, 3)
        Me.btn_Avancar_Banco_Dados.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Avancar_Banco_Dados.Name = "btn_Avancar_Banco_Dados"
        Me.btn_Avancar_Banco_Dados.Size = New System.Drawing.Size(74, 23)
        Me.btn_Avancar_Banco_Dados.TabIndex = 2
        Me.btn_Avancar_Banco_Dados.Text = "Avançar"
        Me.btn_Avancar_Banco_Dados.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Avancar_Banco_Dados.UseVisualStyleBackColor = True
        '
        'tab_Dados_Padroes
        '
        Me.tab_Dados_Padroes.Controls.Add(Me.dgv_Dados_Padroes)
        Me.tab_Dados_Padroes.Controls.Add(Me.Panel6)
        Me.tab_Dados_Padroes.Location = New System.Drawing.Point(4, 40)
        Me.tab_Dados_Padroes.Margin = New System.Windows.Forms.Padding(0)
        Me.tab_Dados_Padroes.Name = "tab_Dados_Padroes"
        Me.tab_Dados_Padroes.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Dados_Padroes.Size = New System.Drawing.Size(474, 437)
        Me.tab_Dados_Padroes.TabIndex = 7
        Me.tab_Dados_Padroes.Text = "Dados Padrões"
        Me.tab_Dados_Padroes.UseVisualStyleBackColor = True
        '
        'dgv_Dados_Padroes
        '
        Me.dgv_Dados_Padroes.AllowUserToAddRows = False
        Me.dgv_Dados_Padroes.AllowUserToDeleteRows = False
        Me.dgv_Dados_Padroes.AllowUserToResizeColumns = False
        Me.dgv_Dados_Padroes.AllowUserToResizeRows = False
        Me.dgv_Dados_Padroes.BackgroundColor = System.Drawing.Color.White
        Me.dgv_Dados_Padroes.ColumnHeadersHeight = 24
        Me.dgv_Dados_Padroes.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Descricao_Dados_Padrao, Me.Percentual_Dados_Padrao})
        Me.dgv_Dados_Padroes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_Dados_Padroes.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgv_Dados_Padroes.Location = New System.Drawing.Point(2, 3)
        Me.dgv_Dados_Padroes.MultiSelect = False
        Me.dgv_Dados_Padroes.Name = "dgv_Dados_Padroes"
        Me.dgv_Dados_Padroes.RowHeadersVisible = False
        Me.dgv_Dados_Padroes.RowHeadersWidth = 51
        Me.dgv_Dados_Padroes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_Dados_Padroes.Size = New System.Drawing.Size(470, 402)
        Me.dgv_Dados_Padroes.TabIndex = 11
        '
        'Descricao_Dados_Padrao
        '
        Me.Descricao_Dados_Padrao.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Descricao_Dados_Padrao.DataPropertyName = "Descricao"
        Me.Descricao_Dados_Padrao.HeaderText = "Descrição"
        Me.Descricao_Dados_Padrao.MinimumWidth = 6
        Me.Descricao_Dados_Padrao.Name = "Descricao_Dados_Padrao"
        '
        'Percentual_Dados_Padrao
        '
        Me.Percentual_Dados_Padrao.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Percentual_Dados_Padrao.DataPropertyName = "Percentual"
        Me.Percentual_Dados_Padrao.HeaderText = "Progresso %"
        Me.Percentual_Dados_Padrao.MinimumWidth = 6
        Me.Percentual_Dados_Padrao.Name = "Percentual_Dados_Padrao"
        Me.Percentual_Dados_Padrao.Width = 75
        '
        'Panel6
        '
        Me.Panel6.AutoSize = True
        Me.Panel6.Controls.Add(Me.btn_Voltar_Dados_Padroes)
        Me.Panel6.Controls.Add(Me.btn_Avancar_Dados_Padroes)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel6.Location = New System.Drawing.Point(2, 405)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(470, 29)
        Me.Panel6.TabIndex = 10
        '
        'btn_Voltar_Dados_Padroes
        '
        Me.btn_Voltar_Dados_Padroes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Voltar_Dados_Padroes.Image = CType(resources.GetObject("btn_Voltar_Dados_Padroes.Image"), System.Drawing.Image)
        Me.btn_Voltar_Dados_Padroes.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Voltar_Dados_Padroes.Location = New System.Drawing.Point(321, 3)
        Me.btn_Voltar_Dados_Padroes.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Voltar_Dados_Padroes.Name = "btn_Voltar_Dados_Padroes"
        Me.btn_Voltar_Dados_Padroes.Size = New System.Drawing.Size(74, 23)
        Me.btn_Voltar_Dados_Padroes.TabIndex = 4
        Me.btn_Voltar_Dados_Padroes.Text = "Voltar"
        Me.btn_Voltar_Dados_Padroes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Voltar_Dados_Padroes.UseVisualStyleBackColor = True
        '
        'btn_Avancar_Dados_Padroes
        '
        Me.btn_Avancar_Dados_Padroes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Avancar_Dados_Padroes.Enabled = False
        Me.btn_Avancar_Dados_Padroes.Image = CType(resources.GetObject("btn_Avancar_Dados_Padroes.Image"), System.Drawing.Image)
        Me.btn_Avancar_Dados_Padroes.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Avancar_Dados_Padroes.Location = New System.Drawing.Point(397, 3)
        Me.btn_Avancar_Dados_Padroes.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Avancar_Dados_Padroes.Name = "btn_Avancar_Dados_Padroes"
        Me.btn_Avancar_Dados_Padroes.Size = New System.Drawing.Size(74, 23)
        Me.btn_Avancar_Dados_Padroes.TabIndex = 2
        Me.btn_Avancar_Dados_Padroes.Text = "Avançar"
        Me.btn_Avancar_Dados_Padroes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Avancar_Dados_Padroes.UseVisualStyleBackColor = True
        '
        'tab_Concluido
        '
        Me.tab_Concluido.Controls.Add(Me.Panel10)
        Me.tab_Concluido.Controls.Add(Me.Panel7)
        Me.tab_Concluido.Location = New System.Drawing.Point(4, 40)
        Me.tab_Concluido.Name = "tab_Concluido"
        Me.tab_Concluido.Padding = New System.Windows.Forms.Padding(3)
        Me.tab_Concluido.Size = New System.Drawing.Size(474, 437)
        Me.tab_Concluido.TabIndex = 6
        Me.tab_Concluido.Text = "Concluído"
        Me.tab_Concluido.UseVisualStyleBackColor = True
        '
        'Panel10
        '
        Me.Panel10.AutoScroll = True
        Me.Panel10.BackColor = System.Drawing.Color.White
        Me.Panel10.Controls.Add(Me.PictureBox5)
        Me.Panel10.Controls.Add(Me.lkb_Salvar_Configuracoes)
        Me.Panel10.Controls.Add(Me.PictureBox4)
        Me.Panel10.Controls.Add(Me.PictureBox3)
        Me.Panel10.Controls.Add(Me.PictureBox2)
        Me.Panel10.Controls.Add(Me.lkb_Detalhes_Atualizacao_Log)
        Me.Panel10.Controls.Add(Me.PictureBox1)
        Me.Panel10.Controls.Add(Me.lkb_Enviar_Email)
        Me.Panel10.Controls.Add(Me.Label13)
        Me.Panel10.Controls.Add(Me.lkb_Detalhes_Atualizacao)
        Me.Panel10.Controls.Add(Me.lab_Versao_Atual_Sistema)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(3, 3)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(468, 402)
        Me.Panel10.TabIndex = 31
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(12, 271)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 21
        Me.PictureBox5.TabStop = False
        '
        'lkb_Salvar_Configuracoes
        '
        Me.lkb_Salvar_Configuracoes.AutoSize = True
        Me.lkb_Salvar_Configuracoes.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lkb_Salvar_Configuracoes.LinkColor = System.Drawing.Color.SteelBlue
        Me.lkb_Salvar_Configuracoes.Location = New System.Drawing.Point(71, 240)
        Me.lkb_Salvar_Configuracoes.Name = "lkb_Salvar_Configuracoes"
        Me.lkb_Salvar_Configuracoes.Size = New System.Drawing.Size(282, 16)
        Me.lkb_Salvar_Configuracoes.TabIndex = 20
        Me.lkb_Salvar_Configuracoes.TabStop = True
        Me.lkb_Salvar_Configuracoes.Text = "SALVAR CONFIGURAÇÕES DE ATUALIZAÇÃO"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(12, 208)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 19
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(12, 145)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 18
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(12, 82)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 17
        Me.PictureBox2.TabStop = False
        '
        'lkb_Detalhes_Atualizacao_Log
        '
        Me.lkb_Detalhes_Atualizacao_Log.AutoSize = True
        Me.lkb_Detalhes_Atualizacao_Log.Font = New System.Drawing.Font("Tahoma", 11.25!)
        Me.lkb_Detalhes_Atualizacao_Log.LinkColor = System.Drawing.Color.SteelBlue
        Me.lkb_Detalhes_Atualizacao_Log.Location = New System.Drawing.Point(71, 176)
        Me.lkb_Detalhes_Atualizacao_Log.Name = "lkb_Detalhes_Atualizacao_Log"
        Me.lkb_Detalhes_Atualizacao_Log.Size = New System.Drawing.Size(352, 18)
        Me.lkb_Detalhes_Atualizacao_Log.TabIndex = 16
        Me.lkb_Detalhes_Atualizacao_Log.TabStop = True
        Me.lkb_Detalhes_Atualizacao_Log.Text = "DETALHES ATUALIZAÇÃO BANCO DE DADOS - LOG"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 15
        Me.PictureBox1.TabStop = False
        '
        'lkb_Enviar_Email
        '
        Me.lkb_Enviar_Email.AutoSize = True
        Me.lkb_Enviar_Email.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lkb_Enviar_Email.LinkColor = System.Drawing.Color.SteelBlue
        Me.lkb_Enviar_Email.Location = New System.Drawing.Point(71, 113)
        Me.lkb_Enviar_Email.Name = "lkb_Enviar_Email"
        Me.lkb_Enviar_Email.Size = New System.Drawing.Size(315, 16)
        Me.lkb_Enviar_Email.TabIndex = 14
        Me.lkb_Enviar_Email.TabStop = True
        Me.lkb_Enviar_Email.Text = "ENVIAR EMAIL DOS DETALHES DA ATUALIZAÇÃO"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 10.75!, System.Drawing.FontStyle.Bold)
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(12, 61)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(335, 18)
        Me.Label13.TabIndex = 13
        Me.Label13.Text = "ATUALIZAÇÃO REALIZADA COM SUCESSO..."
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lkb_Detalhes_Atualizacao
        '
        Me.lkb_Detalhes_Atualizacao.AutoSize = True
        Me.lkb_Detalhes_Atualizacao.Font = New System.Drawing.Font("Tahoma", 11.25!)
        Me.lkb_Detalhes_Atualizacao.LinkColor = System.Drawing.Color.SteelBlue
        Me.lkb_Detalhes_Atualizacao.Location = New System.Drawing.Point(71, 152)
        Me.lkb_Detalhes_Atualizacao.Name = "lkb_Detalhes_Atualizacao"
        Me.lkb_Detalhes_Atualizacao.Size = New System.Drawing.Size(309, 18)
        Me.lkb_Detalhes_Atualizacao.TabIndex = 12
        Me.lkb_Detalhes_Atualizacao.TabStop = True
        Me.lkb_Detalhes_Atualizacao.Text = "DETALHES ATUALIZAÇÃO BANCO DE DADOS"
        '
        'lab_Versao_Atual_Sistema
        '
        Me.lab_Versao_Atual_Sistema.AutoSize = True
        Me.lab_Versao_Atual_Sistema.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_Versao_Atual_Sistema.ForeColor = System.Drawing.Color.SteelBlue
        Me.lab_Versao_Atual_Sistema.Location = New System.Drawing.Point(71, 297)
        Me.lab_Versao_Atual_Sistema.Name = "lab_Versao_Atual_Sistema"
        Me.lab_Versao_Atual_Sistema.Size = New System.Drawing.Size(296, 18)
        Me.lab_Versao_Atual_Sistema.TabIndex = 9
        Me.lab_Versao_Atual_Sistema.Text = "VERSÃO ATUAL DO SISTEMA: 0.0.00.0"
        Me.lab_Versao_Atual_Sistema.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel7
        '
        Me.Panel7.AutoSize = True
        Me.Panel7.Controls.Add(Me.btn_Voltar_Concluido)
        Me.Panel7.Controls.Add(Me.btn_Finalizar)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(3, 405)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(468, 29)
        Me.Panel7.TabIndex = 6
        '
        'btn_Voltar_Concluido
        '
        Me.btn_Voltar_Concluido.Image = CType(resources.GetObject("btn_Voltar_Concluido.Image"), System.Drawing.Image)
        Me.btn_Voltar_Concluido.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Voltar_Concluido.Location = New System.Drawing.Point(305, 3)
        Me.btn_Voltar_Concluido.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Voltar_Concluido.Name = "btn_Voltar_Concluido"
        Me.btn_Voltar_Concluido.Size = New System.Drawing.Size(74, 23)
        Me.btn_Voltar_Concluido.TabIndex = 5
        Me.btn_Voltar_Concluido.Text = "Voltar"
        Me.btn_Voltar_Concluido.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Voltar_Concluido.UseVisualStyleBackColor = True
        '
        'btn_Finalizar
        '
        Me.btn_Finalizar.Image = CType(resources.GetObject("btn_Finalizar.Image"), System.Drawing.Image)
        Me.btn_Finalizar.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Finalizar.Location = New System.Drawing.Point(381, 3)
        Me.btn_Finalizar.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Finalizar.Name = "btn_Finalizar"
        Me.btn_Finalizar.Size = New System.Drawing.Size(83, 23)
        Me.btn_Finalizar.TabIndex = 2
        Me.btn_Finalizar.Text = "Finalizar"
        Me.btn_Finalizar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Finalizar.UseVisualStyleBackColor = True
        '
        'tab_Dados_Personalizacao
        '
        Me.tab_Dados_Personalizacao.Controls.Add(Me.Panel8)
        Me.tab_Dados_Personalizacao.Controls.Add(Me.Panel2)
        Me.tab_Dados_Personalizacao.Controls.Add(Me.lb_Licencas)
        Me.tab_Dados_Personalizacao.Controls.Add(Me.Label1)
        Me.tab_Dados_Personalizacao.Location = New System.Drawing.Point(4, 40)
        Me.tab_Dados_Personalizacao.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Dados_Personalizacao.Name = "tab_Dados_Personalizacao"
        Me.tab_Dados_Personalizacao.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Dados_Personalizacao.Size = New System.Drawing.Size(474, 437)
        Me.tab_Dados_Personalizacao.TabIndex = 1
        Me.tab_Dados_Personalizacao.Text = "Dados da Licença"
        Me.tab_Dados_Personalizacao.UseVisualStyleBackColor = True
        '
        'Panel8
        '
        Me.Panel8.AutoScroll = True
        Me.Panel8.BackColor = System.Drawing.Color.White
        Me.Panel8.Controls.Add(Me.ed_NrAcessos)
        Me.Panel8.Controls.Add(Me.Label12)
        Me.Panel8.Controls.Add(Me.ed_Empresas_Liberadas)
        Me.Panel8.Controls.Add(Me.Label11)
        Me.Panel8.Controls.Add(Me.ed_Versao_SQL)
        Me.Panel8.Controls.Add(Me.ed_Empresa)
        Me.Panel8.Controls.Add(Me.ed_Representante)
        Me.Panel8.Controls.Add(Me.Label7)
        Me.Panel8.Controls.Add(Me.ed_Banco_Dados)
        Me.Panel8.Controls.Add(Me.lab_Empresa)
        Me.Panel8.Controls.Add(Me.Label4)
        Me.Panel8.Controls.Add(Me.Label9)
        Me.Panel8.Controls.Add(Me.Label3)
        Me.Panel8.Controls.Add(Me.ed_DtAtivacao)
        Me.Panel8.Controls.Add(Me.Label2)
        Me.Panel8.Controls.Add(Me.Label8)
        Me.Panel8.Controls.Add(Me.ed_Servidor)
        Me.Panel8.Controls.Add(Me.ed_Sistema_Operacional)
        Me.Panel8.Controls.Add(Me.ed_DtValidade)
        Me.Panel8.Controls.Add(Me.Label5)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(2, 62)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(470, 343)
        Me.Panel8.TabIndex = 28
        '
        'ed_NrAcessos
        '
        Me.ed_NrAcessos.Enabled = False
        Me.ed_NrAcessos.Location = New System.Drawing.Point(359, 76)
        Me.ed_NrAcessos.Name = "ed_NrAcessos"
        Me.ed_NrAcessos.Size = New System.Drawing.Size(60, 21)
        Me.ed_NrAcessos.TabIndex = 28
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(226, 78)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(126, 16)
        Me.Label12.TabIndex = 27
        Me.Label12.Text = "NÚMERO ACESSOS:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ed_Empresas_Liberadas
        '
        Me.ed_Empresas_Liberadas.Enabled = False
        Me.ed_Empresas_Liberadas.Location = New System.Drawing.Point(171, 76)
        Me.ed_Empresas_Liberadas.Name = "ed_Empresas_Liberadas"
        Me.ed_Empresas_Liberadas.Size = New System.Drawing.Size(49, 21)
        Me.ed_Empresas_Liberadas.TabIndex = 26
        Me.ed_Empresas_Liberadas.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(12, 78)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(152, 16)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "EMPRESAS LIBERADAS"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ed_Versao_SQL
        '
        Me.ed_Versao_SQL.Enabled = False
        Me.ed_Versao_SQL.Location = New System.Drawing.Point(171, 196)
        Me.ed_Versao_SQL.Multiline = True
        Me.ed_Versao_SQL.Name = "ed_Versao_SQL"
        Me.ed_Versao_SQL.Size = New System.Drawing.Size(248, 50)
        Me.ed_Versao_SQL.TabIndex = 24
        '
        'ed_Empresa
        '
        Me.ed_Empresa.Enabled = False
        Me.ed_Empresa.Location = New System.Drawing.Point(171, 4)
        Me.ed_Empresa.Name = "ed_Empresa"
        Me.ed_Empresa.Size = New System.Drawing.Size(248, 21)
        Me.ed_Empresa.TabIndex = 10
        '
        'ed_Representante
        '
        Me.ed_Representante.Enabled = False
        Me.ed_Representante.Location = New System.Drawing.Point(171, 100)
        Me.ed_Representante.Name = "ed_Representante"
        Me.ed_Representante.Size = New System.Drawing.Size(248, 21)
        Me.ed_Representante.TabIndex = 14
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(40, 150)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(124, 16)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "BANCO DE DADOS:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ed_Banco_Dados
        '
        Me.ed_Banco_Dados.Enabled = False
        Me.ed_Banco_Dados.Location = New System.Drawing.Point(171, 148)
        Me.ed_Banco_Dados.Name = "ed_Banco_Dados"
        Me.ed_Banco_Dados.Size = New System.Drawing.Size(248, 21)
        Me.ed_Banco_Dados.TabIndex = 20
        '
        'lab_Empresa
        '
        Me.lab_Empresa.AutoSize = True
        Me.lab_Empresa.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_Empresa.Location = New System.Drawing.Point(92, 6)
        Me.lab_Empresa.Name = "lab_Empresa"
        Me.lab_Empresa.Size = New System.Drawing.Size(72, 16)
        Me.lab_Empresa.TabIndex = 9
        Me.lab_Empresa.Text = "EMPRESA:"
        Me.lab_Empresa.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(87, 126)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 16)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "SERVIDOR:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(72, 198)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(92, 16)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "VERSÃO SQL:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(50, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(114, 16)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "REPRESENTANTE:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ed_DtAtivacao
        '
        Me.ed_DtAtivacao.Enabled = False
        Me.ed_DtAtivacao.Location = New System.Drawing.Point(171, 52)
        Me.ed_DtAtivacao.Name = "ed_DtAtivacao"
        Me.ed_DtAtivacao.Size = New System.Drawing.Size(248, 21)
        Me.ed_DtAtivacao.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(46, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 16)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "DATA VALIDADE:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(2, 174)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(162, 16)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "SISTEMA OPERACIONAL:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ed_Servidor
        '
        Me.ed_Servidor.Enabled = False
        Me.ed_Servidor.Location = New System.Drawing.Point(171, 124)
        Me.ed_Servidor.Name = "ed_Servidor"
        Me.ed_Servidor.Size = New System.Drawing.Size(248, 21)
        Me.ed_Servidor.TabIndex = 16
        '
        'ed_Sistema_Operacional
        '
        Me.ed_Sistema_Operacional.Enabled = False
        Me.ed_Sistema_Operacional.Location = New System.Drawing.Point(171, 172)
        Me.ed_Sistema_Operacional.Name = "ed_Sistema_Operacional"
        Me.ed_Sistema_Operacional.Size = New System.Drawing.Size(248, 21)
        Me.ed_Sistema_Operacional.TabIndex = 22
        '
        'ed_DtValidade
        '
        Me.ed_DtValidade.Enabled = False
        Me.ed_DtValidade.Location = New System.Drawing.Point(171, 28)
        Me.ed_DtValidade.Name = "ed_DtValidade"
        Me.ed_DtValidade.Size = New System.Drawing.Size(248, 21)
        Me.ed_DtValidade.TabIndex = 12
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(44, 54)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(120, 16)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "DATA ATIVAÇÃO:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.AutoSize = True
        Me.Panel2.Controls.Add(Me.Panel9)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(2, 405)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(470, 29)
        Me.Panel2.TabIndex = 27
        '
        'Panel9
        '
        Me.Panel9.AutoSize = True
        Me.Panel9.Controls.Add(Me.btn_Proximo_Opcoes)
        Me.Panel9.Controls.Add(Me.btn_Voltar_Bem_Vindo)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(470, 29)
        Me.Panel9.TabIndex = 5
        '
        'btn_Proximo_Opcoes
        '
        Me.btn_Proximo_Opcoes.Image = CType(resources.GetObject("btn_Proximo_Opcoes.Image"), System.Drawing.Image)
        Me.btn_Proximo_Opcoes.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Proximo_Opcoes.Location = New System.Drawing.Point(392, 3)
        Me.btn_Proximo_Opcoes.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Proximo_Opcoes.Name = "btn_Proximo_Opcoes"
        Me.btn_Proximo_Opcoes.Size = New System.Drawing.Size(74, 23)
        Me.btn_Proximo_Opcoes.TabIndex = 2
        Me.btn_Proximo_Opcoes.Text = "Próximo"
        Me.btn_Proximo_Opcoes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Proximo_Opcoes.UseVisualStyleBackColor = True
        '
        'btn_Voltar_Bem_Vindo
        '
        Me.btn_Voltar_Bem_Vindo.Image = CType(resources.GetObject("btn_Voltar_Bem_Vindo.Image"), System.Drawing.Image)
        Me.btn_Voltar_Bem_Vindo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Voltar_Bem_Vindo.Location = New System.Drawing.Point(316, 3)
        Me.btn_Voltar_Bem_Vindo.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btn_Voltar_Bem_Vindo.Name = "btn_Voltar_Bem_Vindo"
        Me.btn_Voltar_Bem_Vindo.Size = New System.Drawing.Size(74, 23)
        Me.btn_Voltar_Bem_Vindo.TabIndex = 3
        Me.btn_Voltar_Bem_Vindo.Text = "Voltar"
        Me.btn_Voltar_Bem_Vindo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_Voltar_Bem_Vindo.UseVisualStyleBackColor = True
        '
        'lb_Licencas
        '
        Me.lb_Licencas.Dock = System.Windows.Forms.DockStyle.Top
        Me.lb_Licencas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lb_Licencas.FormattingEnabled = True
        Me.lb_Licencas.ItemHeight = 16
        Me.lb_Licencas.Location = New System.Drawing.Point(2, 26)
        Me.lb_Licencas.Margin = New System.Windows.Forms.Padding(0)
        Me.lb_Licencas.Name = "lb_Licencas"
        Me.lb_Licencas.Size = New System.Drawing.Size(470, 36)
        Me.lb_Licencas.TabIndex = 8
        Me.lb_Licencas.TabStop = False
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(2, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(470, 23)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "LICENÇAS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'DataGridViewProgressColumn3
        '
        Me.DataGridViewProgressColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn3.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn3.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn3.MinimumWidth = 6
        Me.DataGridViewProgressColumn3.Name = "DataGridViewProgressColumn3"
        Me.DataGridViewProgressColumn3.Width = 75
        '
        'DataGridViewProgressColumn4
        '
        Me.DataGridViewProgressColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn4.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn4.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn4.MinimumWidth = 6
        Me.DataGridViewProgressColumn4.Name = "DataGridViewProgressColumn4"
        Me.DataGridViewProgressColumn4.Width = 75
        '
        'DataGridViewProgressColumn5
        '
        Me.DataGridViewProgressColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn5.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn5.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn5.MinimumWidth = 6
        Me.DataGridViewProgressColumn5.Name = "DataGridViewProgressColumn5"
        Me.DataGridViewProgressColumn5.Width = 75
        '
        'DataGridViewProgressColumn6
        '
        Me.DataGridViewProgressColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn6.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn6.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn6.MinimumWidth = 6
        Me.DataGridViewProgressColumn6.Name = "DataGridViewProgressColumn6"
        Me.DataGridViewProgressColumn6.Width = 75
        '
        'DataGridViewProgressColumn7
        '
        Me.DataGridViewProgressColumn7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn7.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn7.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn7.MinimumWidth = 6
        Me.DataGridViewProgressColumn7.Name = "DataGridViewProgressColumn7"
        Me.DataGridViewProgressColumn7.Width = 75
        '
        'DataGridViewProgressColumn8
        '
        Me.DataGridViewProgressColumn8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn8.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn8.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn8.MinimumWidth = 6
        Me.DataGridViewProgressColumn8.Name = "DataGridViewProgressColumn8"
        Me.DataGridViewProgressColumn8.Width = 75
        '
        'DataGridViewProgressColumn9
        '
        Me.DataGridViewProgressColumn9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn9.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn9.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn9.MinimumWidth = 6
        Me.DataGridViewProgressColumn9.Name = "DataGridViewProgressColumn9"
        Me.DataGridViewProgressColumn9.Width = 75
        '
        'DataGridViewProgressColumn10
        '
        Me.DataGridViewProgressColumn10.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn10.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn10.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn10.MinimumWidth = 6
        Me.DataGridViewProgressColumn10.Name = "DataGridViewProgressColumn10"
        Me.DataGridViewProgressColumn10.Width = 75
        '
        'DataGridViewProgressColumn11
        '
        Me.DataGridViewProgressColumn11.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn11.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn11.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn11.MinimumWidth = 6
        Me.DataGridViewProgressColumn11.Name = "DataGridViewProgressColumn11"
        Me.DataGridViewProgressColumn11.Width = 75
        '
        'DataGridViewProgressColumn12
        '
        Me.DataGridViewProgressColumn12.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn12.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn12.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn12.MinimumWidth = 6
        Me.DataGridViewProgressColumn12.Name = "DataGridViewProgressColumn12"
        Me.DataGridViewProgressColumn12.Width = 75
        '
        'DataGridViewProgressColumn13
        '
        Me.DataGridViewProgressColumn13.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn13.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn13.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn13.MinimumWidth = 6
        Me.DataGridViewProgressColumn13.Name = "DataGridViewProgressColumn13"
        Me.DataGridViewProgressColumn13.Width = 75
        '
        'DataGridViewProgressColumn14
        '
        Me.DataGridViewProgressColumn14.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewProgressColumn14.DataPropertyName = "Percentual"
        Me.DataGridViewProgressColumn14.HeaderText = "Progresso %"
        Me.DataGridViewProgressColumn14.MinimumWidth = 6
        Me.DataGridViewProgressColumn14.Name = "DataGridViewProgressColumn14"
        Me.DataGridViewProgressColumn14.Width = 75
        '
        'frm_Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(482, 505)
        Me.Controls.Add(Me.tab_Principal)
        Me.Controls.Add(Me.bar_Status)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Principal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Atualizador de Versões"
        Me.bar_Status.ResumeLayout(False)
        Me.bar_Status.PerformLayout()
        Me.tab_Principal.ResumeLayout(False)
        Me.tab_Bem_Vindo.ResumeLayout(False)
        CType(Me.img_Atualizador, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tab_Opcoes.ResumeLayout(False)
        Me.tab_Opcoes.PerformLayout()
        Me.pnl_Somente_Database.ResumeLayout(False)
        Me.pnl_Somente_Database.PerformLayout()
        Me.pnl_Versoes.ResumeLayout(False)
        Me.pnl_Versoes.PerformLayout()
        Me.pnl_Caminho_Rede.ResumeLayout(False)
        Me.pnl_Caminho_Rede.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.tab_Arquivos_Sistema.ResumeLayout(False)
        Me.tab_Arquivos_Sistema.PerformLayout()
        CType(Me.dgv_Arquivos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.tab_Banco_Dados.ResumeLayout(False)
        Me.tab_Banco_Dados.PerformLayout()
        CType(Me.dgv_Banco_Dados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.tab_Dados_Padroes.ResumeLayout(False)
        Me.tab_Dados_Padroes.PerformLayout()
        CType(Me.dgv_Dados_Padroes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.tab_Concluido.ResumeLayout(False)
        Me.tab_Concluido.PerformLayout()
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel7.ResumeLayout(False)
        Me.tab_Dados_Personalizacao.ResumeLayout(False)
        Me.tab_Dados_Personalizacao.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
