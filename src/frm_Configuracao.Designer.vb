<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Configuracao
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Configuracao))
        Me.cmd_Cancelar = New System.Windows.Forms.Button()
        Me.cmd_Gravar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_DirBackup_Mivorio = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txt_DirMivorio = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txt_URL = New System.Windows.Forms.TextBox()
        Me.btn_Proxy = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txt_URL_Rede_Local = New System.Windows.Forms.TextBox()
        Me.cmb_VersaoDownload = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmb_InstalacaoPDVStandaloneClient = New System.Windows.Forms.ComboBox()
        Me.lblCompilacao = New System.Windows.Forms.Label()
        Me.lblUltimaCompilação = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmd_Cancelar
        '
        Me.cmd_Cancelar.Location = New System.Drawing.Point(509, 181)
        Me.cmd_Cancelar.Name = "cmd_Cancelar"
        Me.cmd_Cancelar.Size = New System.Drawing.Size(75, 23)
        Me.cmd_Cancelar.TabIndex = 8
        Me.cmd_Cancelar.Text = "&Cancelar"
        Me.cmd_Cancelar.UseVisualStyleBackColor = True
        '
        'cmd_Gravar
        '
        Me.cmd_Gravar.Location = New System.Drawing.Point(428, 181)
        Me.cmd_Gravar.Name = "cmd_Gravar"
        Me.cmd_Gravar.Size = New System.Drawing.Size(75, 23)
        Me.cmd_Gravar.TabIndex = 7
        Me.cmd_Gravar.Text = "&Gravar"
        Me.cmd_Gravar.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(219, 13)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Diretório Backup Mivorio Empresarial"
        '
        'txt_DirBackup_Mivorio
        '
        Me.txt_DirBackup_Mivorio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DirBackup_Mivorio.Location = New System.Drawing.Point(239, 92)
        Me.txt_DirBackup_Mivorio.Name = "txt_DirBackup_Mivorio"
        Me.txt_DirBackup_Mivorio.Size = New System.Drawing.Size(347, 21)
        Me.txt_DirBackup_Mivorio.TabIndex = 3
        Me.txt_DirBackup_Mivorio.Text = "c:\nMivorioEmp\backup"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(52, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(175, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Diretório Mivorio Empresarial"
        '
        'txt_DirMivorio
        '
        Me.txt_DirMivorio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DirMivorio.Location = New System.Drawing.Point(239, 68)
        Me.txt_DirMivorio.Name = "txt_DirMivorio"
        Me.txt_DirMivorio.Size = New System.Drawing.Size(347, 21)
        Me.txt_DirMivorio.TabIndex = 2
        Me.txt_DirMivorio.Text = "c:\nMivorioEmp"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(103, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(124, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "URL / HTTP Atualizar"
        '
        'txt_URL
        '
        Me.txt_URL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_URL.Location = New System.Drawing.Point(239, 20)
        Me.txt_URL.Name = "txt_URL"
        Me.txt_URL.Size = New System.Drawing.Size(347, 21)
        Me.txt_URL.TabIndex = 0
        Me.txt_URL.Text = "http://www.updates.example/download/windows/MivorioEmp/"
        '
        'btn_Proxy
        '
        Me.btn_Proxy.Location = New System.Drawing.Point(237, 181)
        Me.btn_Proxy.Name = "btn_Proxy"
        Me.btn_Proxy.Size = New System.Drawing.Size(75, 23)
        Me.btn_Proxy.TabIndex = 6
        Me.btn_Proxy.Text = "&Proxy"
        Me.btn_Proxy.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(35, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(192, 13)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Endereço Atualização Rede Local"
        '
        'txt_URL_Rede_Local
        '
        Me.txt_URL_Rede_Local.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_URL_Rede_Local.Location = New System.Drawing.Point(239, 44)
        Me.txt_URL_Rede_Local.Name = "txt_URL_Rede_Local"
        Me.txt_URL_Rede_Local.Size = New System.Drawing.Size(347, 21)
        Me.txt_URL_Rede_Local.TabIndex = 1
        Me.txt_URL_Rede_Local.Text = "http://www.updates.example/download/windows/MivorioEmp/"
        '
        'cmb_VersaoDownload
        '
        Me.cmb_VersaoDownload.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_VersaoDownload.FormattingEnabled = True
        Me.cmb_VersaoDownload.Items.AddRange(New Object() {"Oficial/Produção", "Teste/Homologação"})
        Me.cmb_VersaoDownload.Location = New System.Drawing.Point(239, 116)
        Me.cmb_VersaoDownload.Name = "cmb_VersaoDownload"
        Me.cmb_VersaoDownload.Size = New System.Drawing.Size(121, 21)
        Me.cmb_VersaoDownload.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(155, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Tipo de Uso"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(33, 144)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(194, 13)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "Instalação Client PDV Standalone"
        '
        'cmb_InstalacaoPDVStandaloneClient
        '
        Me.cmb_InstalacaoPDVStandaloneClient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_InstalacaoPDVStandaloneClient.FormattingEnabled = True
        Me.cmb_InstalacaoPDVStandaloneClient.Items.AddRange(New Object() {"Não", "Sim"})
        Me.cmb_InstalacaoPDVStandaloneClient.Location = New System.Drawing.Point(239, 140)
        Me.cmb_InstalacaoPDVStandaloneClient.Name = "cmb_InstalacaoPDVStandaloneClient"
        Me.cmb_InstalacaoPDVStandaloneClient.Size = New System.Drawing.Size(121, 21)
        Me.cmb_InstalacaoPDVStandaloneClient.TabIndex = 5
        '
        'lblCompilacao
        '
        Me.lblCompilacao.AutoSize = True
        Me.lblCompilacao.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompilacao.Location = New System.Drawing.Point(8, 186)
        Me.lblCompilacao.Name = "lblCompilacao"
        Me.lblCompilacao.Size = New System.Drawing.Size(75, 13)
        Me.lblCompilacao.TabIndex = 28
        Me.lblCompilacao.Text = "Compilação:"
        Me.lblCompilacao.Visible = False
        '
        'lblUltimaCompilação
        '
        Me.lblUltimaCompilação.AutoSize = True
        Me.lblUltimaCompilação.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUltimaCompilação.Location = New System.Drawing.Point(89, 186)
        Me.lblUltimaCompilação.Name = "lblUltimaCompilação"
        Me.lblUltimaCompilação.Size = New System.Drawing.Size(100, 13)
        Me.lblUltimaCompilação.TabIndex = 29
        Me.lblUltimaCompilação.Text = "data compilacao"
        Me.lblUltimaCompilação.Visible = False
        '
        'frm_Configuracao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 213)
        Me.Controls.Add(Me.lblUltimaCompilação)
        Me.Controls.Add(Me.lblCompilacao)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmb_InstalacaoPDVStandaloneClient)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmb_VersaoDownload)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txt_URL_Rede_Local)
        Me.Controls.Add(Me.btn_Proxy)
        Me.Controls.Add(Me.cmd_Cancelar)
        Me.Controls.Add(Me.cmd_Gravar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txt_DirBackup_Mivorio)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txt_DirMivorio)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txt_URL)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Configuracao"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurações"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmd_Cancelar As System.Windows.Forms.Button
    Friend WithEvents cmd_Gravar As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_DirBackup_Mivorio As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_DirMivorio As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_URL As System.Windows.Forms.TextBox
    Friend WithEvents btn_Proxy As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txt_URL_Rede_Local As System.Windows.Forms.TextBox
    Friend WithEvents cmb_VersaoDownload As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmb_InstalacaoPDVStandaloneClient As System.Windows.Forms.ComboBox
    Friend WithEvents lblCompilacao As System.Windows.Forms.Label
    Friend WithEvents lblUltimaCompilação As System.Windows.Forms.Label
End Class
