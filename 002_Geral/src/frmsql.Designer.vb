<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSql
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSql))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cb_BaseDeDados = New System.Windows.Forms.ComboBox()
        Me.cb_Servidor = New System.Windows.Forms.ComboBox()
        Me.Titulo_BaseDeDados = New System.Windows.Forms.Label()
        Me.Titulo_password = New System.Windows.Forms.Label()
        Me.titulo_username = New System.Windows.Forms.Label()
        Me.Titulo_Servidor = New System.Windows.Forms.Label()
        Me.campo_password = New System.Windows.Forms.TextBox()
        Me.campo_username = New System.Windows.Forms.TextBox()
        Me.btConfirmar = New System.Windows.Forms.Button()
        Me.btSair = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(217, 226)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'cb_BaseDeDados
        '
        Me.cb_BaseDeDados.FormattingEnabled = True
        Me.cb_BaseDeDados.Location = New System.Drawing.Point(333, 143)
        Me.cb_BaseDeDados.Name = "cb_BaseDeDados"
        Me.cb_BaseDeDados.Size = New System.Drawing.Size(181, 21)
        Me.cb_BaseDeDados.TabIndex = 13
        '
        'cb_Servidor
        '
        Me.cb_Servidor.FormattingEnabled = True
        Me.cb_Servidor.Location = New System.Drawing.Point(333, 62)
        Me.cb_Servidor.Name = "cb_Servidor"
        Me.cb_Servidor.Size = New System.Drawing.Size(181, 21)
        Me.cb_Servidor.TabIndex = 10
        '
        'Titulo_BaseDeDados
        '
        Me.Titulo_BaseDeDados.AutoSize = True
        Me.Titulo_BaseDeDados.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Titulo_BaseDeDados.Location = New System.Drawing.Point(249, 143)
        Me.Titulo_BaseDeDados.Name = "Titulo_BaseDeDados"
        Me.Titulo_BaseDeDados.Size = New System.Drawing.Size(78, 13)
        Me.Titulo_BaseDeDados.TabIndex = 17
        Me.Titulo_BaseDeDados.Text = "Base de dados"
        '
        'Titulo_password
        '
        Me.Titulo_password.AutoSize = True
        Me.Titulo_password.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Titulo_password.Location = New System.Drawing.Point(274, 117)
        Me.Titulo_password.Name = "Titulo_password"
        Me.Titulo_password.Size = New System.Drawing.Size(53, 13)
        Me.Titulo_password.TabIndex = 16
        Me.Titulo_password.Text = "Password"
        '
        'titulo_username
        '
        Me.titulo_username.AutoSize = True
        Me.titulo_username.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.titulo_username.Location = New System.Drawing.Point(272, 91)
        Me.titulo_username.Name = "titulo_username"
        Me.titulo_username.Size = New System.Drawing.Size(55, 13)
        Me.titulo_username.TabIndex = 15
        Me.titulo_username.Text = "Username"
        '
        'Titulo_Servidor
        '
        Me.Titulo_Servidor.AutoSize = True
        Me.Titulo_Servidor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Titulo_Servidor.Location = New System.Drawing.Point(281, 65)
        Me.Titulo_Servidor.Name = "Titulo_Servidor"
        Me.Titulo_Servidor.Size = New System.Drawing.Size(46, 13)
        Me.Titulo_Servidor.TabIndex = 14
        Me.Titulo_Servidor.Text = "Servidor"
        '
        'campo_password
        '
        Me.campo_password.Location = New System.Drawing.Point(333, 114)
        Me.campo_password.Name = "campo_password"
        Me.campo_password.Size = New System.Drawing.Size(181, 20)
        Me.campo_password.TabIndex = 12
        Me.campo_password.UseSystemPasswordChar = True
        '
        'campo_username
        '
        Me.campo_username.Location = New System.Drawing.Point(333, 88)
        Me.campo_username.Name = "campo_username"
        Me.campo_username.Size = New System.Drawing.Size(181, 20)
        Me.campo_username.TabIndex = 11
        '
        'btConfirmar
        '
        Me.btConfirmar.Location = New System.Drawing.Point(333, 190)
        Me.btConfirmar.Name = "btConfirmar"
        Me.btConfirmar.Size = New System.Drawing.Size(75, 23)
        Me.btConfirmar.TabIndex = 18
        Me.btConfirmar.Text = "&Confirmar"
        Me.btConfirmar.UseVisualStyleBackColor = True
        '
        'btSair
        '
        Me.btSair.Location = New System.Drawing.Point(439, 190)
        Me.btSair.Name = "btSair"
        Me.btSair.Size = New System.Drawing.Size(75, 23)
        Me.btSair.TabIndex = 19
        Me.btSair.Text = "&Sair"
        Me.btSair.UseVisualStyleBackColor = True
        '
        'frmSql
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 246)
        Me.Controls.Add(Me.btConfirmar)
        Me.Controls.Add(Me.btSair)
        Me.Controls.Add(Me.cb_BaseDeDados)
        Me.Controls.Add(Me.cb_Servidor)
        Me.Controls.Add(Me.Titulo_BaseDeDados)
        Me.Controls.Add(Me.Titulo_password)
        Me.Controls.Add(Me.titulo_username)
        Me.Controls.Add(Me.Titulo_Servidor)
        Me.Controls.Add(Me.campo_password)
        Me.Controls.Add(Me.campo_username)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSql"
        Me.Text = "Ligação ao servidor SQL"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cb_BaseDeDados As System.Windows.Forms.ComboBox
    Friend WithEvents cb_Servidor As System.Windows.Forms.ComboBox
    Friend WithEvents Titulo_BaseDeDados As System.Windows.Forms.Label
    Friend WithEvents Titulo_password As System.Windows.Forms.Label
    Friend WithEvents titulo_username As System.Windows.Forms.Label
    Friend WithEvents Titulo_Servidor As System.Windows.Forms.Label
    Friend WithEvents campo_password As System.Windows.Forms.TextBox
    Friend WithEvents campo_username As System.Windows.Forms.TextBox
    Friend WithEvents btConfirmar As System.Windows.Forms.Button
    Friend WithEvents btSair As System.Windows.Forms.Button
End Class
