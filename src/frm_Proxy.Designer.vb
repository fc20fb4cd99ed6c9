<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Proxy
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Proxy))
        Me.btn_Cancela_Proxy = New System.Windows.Forms.Button()
        Me.btn_Gravar = New System.Windows.Forms.Button()
        Me.X_Autenticar = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txt_Senha = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txt_Usuario = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txt_Porta = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txt_Servidor = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btn_Cancela_Proxy
        '
        Me.btn_Cancela_Proxy.Location = New System.Drawing.Point(250, 117)
        Me.btn_Cancela_Proxy.Name = "btn_Cancela_Proxy"
        Me.btn_Cancela_Proxy.Size = New System.Drawing.Size(75, 23)
        Me.btn_Cancela_Proxy.TabIndex = 31
        Me.btn_Cancela_Proxy.Text = "&Cancelar"
        Me.btn_Cancela_Proxy.UseVisualStyleBackColor = True
        '
        'btn_Gravar
        '
        Me.btn_Gravar.Location = New System.Drawing.Point(169, 117)
        Me.btn_Gravar.Name = "btn_Gravar"
        Me.btn_Gravar.Size = New System.Drawing.Size(75, 23)
        Me.btn_Gravar.TabIndex = 30
        Me.btn_Gravar.Text = "&Gravar"
        Me.btn_Gravar.UseVisualStyleBackColor = True
        '
        'X_Autenticar
        '
        Me.X_Autenticar.AutoSize = True
        Me.X_Autenticar.Location = New System.Drawing.Point(182, 48)
        Me.X_Autenticar.Name = "X_Autenticar"
        Me.X_Autenticar.Size = New System.Drawing.Size(143, 17)
        Me.X_Autenticar.TabIndex = 24
        Me.X_Autenticar.Text = "Autenticação de Usuário"
        Me.X_Autenticar.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(28, 94)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 13)
        Me.Label9.TabIndex = 29
        Me.Label9.Text = "Senha"
        '
        'txt_Senha
        '
        Me.txt_Senha.Location = New System.Drawing.Point(113, 91)
        Me.txt_Senha.Name = "txt_Senha"
        Me.txt_Senha.Size = New System.Drawing.Size(212, 20)
        Me.txt_Senha.TabIndex = 27
        Me.txt_Senha.UseSystemPasswordChar = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(23, 71)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 13)
        Me.Label10.TabIndex = 28
        Me.Label10.Text = "Usuário"
        '
        'txt_Usuario
        '
        Me.txt_Usuario.Location = New System.Drawing.Point(113, 68)
        Me.txt_Usuario.Name = "txt_Usuario"
        Me.txt_Usuario.Size = New System.Drawing.Size(212, 20)
        Me.txt_Usuario.TabIndex = 26
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(34, 48)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(32, 13)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "Porta"
        '
        'txt_Porta
        '
        Me.txt_Porta.Location = New System.Drawing.Point(113, 45)
        Me.txt_Porta.Name = "txt_Porta"
        Me.txt_Porta.Size = New System.Drawing.Size(63, 20)
        Me.txt_Porta.TabIndex = 22
        Me.txt_Porta.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(20, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(46, 13)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "Servidor"
        '
        'txt_Servidor
        '
        Me.txt_Servidor.Location = New System.Drawing.Point(113, 22)
        Me.txt_Servidor.Name = "txt_Servidor"
        Me.txt_Servidor.Size = New System.Drawing.Size(212, 20)
        Me.txt_Servidor.TabIndex = 21
        '
        'frm_Proxy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(346, 151)
        Me.Controls.Add(Me.btn_Cancela_Proxy)
        Me.Controls.Add(Me.btn_Gravar)
        Me.Controls.Add(Me.X_Autenticar)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txt_Senha)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txt_Usuario)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txt_Porta)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txt_Servidor)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Proxy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurações"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_Cancela_Proxy As System.Windows.Forms.Button
    Friend WithEvents btn_Gravar As System.Windows.Forms.Button
    Friend WithEvents X_Autenticar As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txt_Senha As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txt_Usuario As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txt_Porta As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txt_Servidor As System.Windows.Forms.TextBox
End Class
