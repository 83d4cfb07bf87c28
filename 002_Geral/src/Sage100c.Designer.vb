<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Sage100C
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Sage100C))
        Me.lb_Titulo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tb_Percurso = New System.Windows.Forms.TextBox()
        Me.tb_Log = New System.Windows.Forms.TextBox()
        Me.tb_Empresa = New System.Windows.Forms.TextBox()
        Me.tb_Utilizador = New System.Windows.Forms.TextBox()
        Me.tb_Password = New System.Windows.Forms.TextBox()
        Me.logo = New System.Windows.Forms.PictureBox()
        Me.bt_Sage = New System.Windows.Forms.Button()
        Me.bt_Log = New System.Windows.Forms.Button()
        Me.EscolheDirectoria = New System.Windows.Forms.FolderBrowserDialog()
        Me.bt_Confirmar = New System.Windows.Forms.Button()
        Me.bt_Sair = New System.Windows.Forms.Button()
        CType(Me.logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lb_Titulo
        '
        Me.lb_Titulo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_Titulo.Location = New System.Drawing.Point(103, 54)
        Me.lb_Titulo.Name = "lb_Titulo"
        Me.lb_Titulo.Size = New System.Drawing.Size(135, 23)
        Me.lb_Titulo.TabIndex = 1
        Me.lb_Titulo.Text = "Percurso 100C"
        Me.lb_Titulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(103, 156)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(135, 23)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Código de Empresa"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(103, 207)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(135, 23)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Utilizador"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(103, 105)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 23)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Percurso Log"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(103, 258)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(135, 23)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Password"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tb_Percurso
        '
        Me.tb_Percurso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_Percurso.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_Percurso.Location = New System.Drawing.Point(103, 80)
        Me.tb_Percurso.Name = "tb_Percurso"
        Me.tb_Percurso.Size = New System.Drawing.Size(448, 22)
        Me.tb_Percurso.TabIndex = 8
        '
        'tb_Log
        '
        Me.tb_Log.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_Log.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_Log.Location = New System.Drawing.Point(103, 131)
        Me.tb_Log.Name = "tb_Log"
        Me.tb_Log.Size = New System.Drawing.Size(448, 22)
        Me.tb_Log.TabIndex = 9
        '
        'tb_Empresa
        '
        Me.tb_Empresa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_Empresa.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_Empresa.Location = New System.Drawing.Point(103, 182)
        Me.tb_Empresa.Name = "tb_Empresa"
        Me.tb_Empresa.Size = New System.Drawing.Size(135, 22)
        Me.tb_Empresa.TabIndex = 10
        '
        'tb_Utilizador
        '
        Me.tb_Utilizador.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_Utilizador.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_Utilizador.Location = New System.Drawing.Point(103, 233)
        Me.tb_Utilizador.Name = "tb_Utilizador"
        Me.tb_Utilizador.Size = New System.Drawing.Size(135, 22)
        Me.tb_Utilizador.TabIndex = 11
        '
        'tb_Password
        '
        Me.tb_Password.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_Password.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_Password.Location = New System.Drawing.Point(103, 284)
        Me.tb_Password.Name = "tb_Password"
        Me.tb_Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tb_Password.Size = New System.Drawing.Size(135, 22)
        Me.tb_Password.TabIndex = 12
        '
        'logo
        '
        Me.logo.BackColor = System.Drawing.Color.White
        Me.logo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.logo.Image = My.Resources.Resources.Sage100cloud_RGB2
        Me.logo.Location = New System.Drawing.Point(12, 12)
        Me.logo.Name = "logo"
        Me.logo.Size = New System.Drawing.Size(296, 80)
        Me.logo.TabIndex = 0
        Me.logo.TabStop = False
        '
        'bt_Sage
        '
        Me.bt_Sage.Location = New System.Drawing.Point(557, 80)
        Me.bt_Sage.Name = "bt_Sage"
        Me.bt_Sage.Size = New System.Drawing.Size(24, 24)
        Me.bt_Sage.TabIndex = 13
        Me.bt_Sage.Text = "..."
        Me.bt_Sage.UseVisualStyleBackColor = True
        '
        'bt_Log
        '
        Me.bt_Log.Location = New System.Drawing.Point(557, 131)
        Me.bt_Log.Name = "bt_Log"
        Me.bt_Log.Size = New System.Drawing.Size(24, 24)
        Me.bt_Log.TabIndex = 14
        Me.bt_Log.Text = "..."
        Me.bt_Log.UseVisualStyleBackColor = True
        '
        'bt_Confirmar
        '
        Me.bt_Confirmar.Location = New System.Drawing.Point(103, 322)
        Me.bt_Confirmar.Name = "bt_Confirmar"
        Me.bt_Confirmar.Size = New System.Drawing.Size(75, 23)
        Me.bt_Confirmar.TabIndex = 15
        Me.bt_Confirmar.Text = "&Confirmar"
        Me.bt_Confirmar.UseVisualStyleBackColor = True
        '
        'bt_Sair
        '
        Me.bt_Sair.Location = New System.Drawing.Point(506, 322)
        Me.bt_Sair.Name = "bt_Sair"
        Me.bt_Sair.Size = New System.Drawing.Size(75, 23)
        Me.bt_Sair.TabIndex = 16
        Me.bt_Sair.Text = "&Sair"
        Me.bt_Sair.UseVisualStyleBackColor = True
        '
        'Sage100C
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(606, 360)
        Me.Controls.Add(Me.bt_Sair)
        Me.Controls.Add(Me.bt_Confirmar)
        Me.Controls.Add(Me.bt_Log)
        Me.Controls.Add(Me.bt_Sage)
        Me.Controls.Add(Me.tb_Password)
        Me.Controls.Add(Me.tb_Utilizador)
        Me.Controls.Add(Me.tb_Empresa)
        Me.Controls.Add(Me.tb_Log)
        Me.Controls.Add(Me.tb_Percurso)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lb_Titulo)
        Me.Controls.Add(Me.logo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Sage100C"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ligação API Sage 100C"
        CType(Me.logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents logo As System.Windows.Forms.PictureBox
    Friend WithEvents lb_Titulo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tb_Percurso As System.Windows.Forms.TextBox
    Friend WithEvents tb_Log As System.Windows.Forms.TextBox
    Friend WithEvents tb_Empresa As System.Windows.Forms.TextBox
    Friend WithEvents tb_Utilizador As System.Windows.Forms.TextBox
    Friend WithEvents tb_Password As System.Windows.Forms.TextBox
    Friend WithEvents bt_Sage As System.Windows.Forms.Button
    Friend WithEvents bt_Log As System.Windows.Forms.Button
    Friend WithEvents EscolheDirectoria As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents bt_Confirmar As System.Windows.Forms.Button
    Friend WithEvents bt_Sair As System.Windows.Forms.Button
End Class
