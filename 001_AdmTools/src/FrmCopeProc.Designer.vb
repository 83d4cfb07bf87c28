<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCopeProc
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lb_Pasta = New System.Windows.Forms.Label()
        Me.Bt_Folder = New System.Windows.Forms.Button()
        Me.Tb_Folder = New System.Windows.Forms.TextBox()
        Me.Desc_Banco = New System.Windows.Forms.Label()
        Me.bt_Bancos = New System.Windows.Forms.Button()
        Me.Tb_Banco = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Tb_Ano = New System.Windows.Forms.TextBox()
        Me.Cb_Meses = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Bt_sair = New System.Windows.Forms.Button()
        Me.Bt_Conf = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lb_Pasta)
        Me.GroupBox1.Controls.Add(Me.Bt_Folder)
        Me.GroupBox1.Controls.Add(Me.Tb_Folder)
        Me.GroupBox1.Controls.Add(Me.Desc_Banco)
        Me.GroupBox1.Controls.Add(Me.bt_Bancos)
        Me.GroupBox1.Controls.Add(Me.Tb_Banco)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Tb_Ano)
        Me.GroupBox1.Controls.Add(Me.Cb_Meses)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(590, 212)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lb_Pasta
        '
        Me.lb_Pasta.Location = New System.Drawing.Point(22, 163)
        Me.lb_Pasta.Name = "lb_Pasta"
        Me.lb_Pasta.Size = New System.Drawing.Size(52, 20)
        Me.lb_Pasta.TabIndex = 876
        Me.lb_Pasta.Text = "Pasta"
        '
        'Bt_Folder
        '
        Me.Bt_Folder.CausesValidation = False
        Me.Bt_Folder.Location = New System.Drawing.Point(538, 163)
        Me.Bt_Folder.Name = "Bt_Folder"
        Me.Bt_Folder.Size = New System.Drawing.Size(21, 21)
        Me.Bt_Folder.TabIndex = 875
        Me.Bt_Folder.TabStop = False
        Me.Bt_Folder.Text = "..."
        Me.Bt_Folder.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Bt_Folder.UseVisualStyleBackColor = True
        '
        'Tb_Folder
        '
        Me.Tb_Folder.Enabled = False
        Me.Tb_Folder.Location = New System.Drawing.Point(80, 164)
        Me.Tb_Folder.MaxLength = 0
        Me.Tb_Folder.Name = "Tb_Folder"
        Me.Tb_Folder.Size = New System.Drawing.Size(455, 20)
        Me.Tb_Folder.TabIndex = 874
        '
        'Desc_Banco
        '
        Me.Desc_Banco.Location = New System.Drawing.Point(177, 116)
        Me.Desc_Banco.Name = "Desc_Banco"
        Me.Desc_Banco.Size = New System.Drawing.Size(215, 20)
        Me.Desc_Banco.TabIndex = 873
        Me.Desc_Banco.Text = "Banco"
        Me.Desc_Banco.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Desc_Banco.Visible = False
        '
        'bt_Bancos
        '
        Me.bt_Bancos.CausesValidation = False
        Me.bt_Bancos.Location = New System.Drawing.Point(141, 115)
        Me.bt_Bancos.Name = "bt_Bancos"
        Me.bt_Bancos.Size = New System.Drawing.Size(21, 22)
        Me.bt_Bancos.TabIndex = 872
        Me.bt_Bancos.TabStop = False
        Me.bt_Bancos.Text = "..."
        Me.bt_Bancos.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bt_Bancos.UseVisualStyleBackColor = True
        Me.bt_Bancos.Visible = False
        '
        'Tb_Banco
        '
        Me.Tb_Banco.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Tb_Banco.Location = New System.Drawing.Point(79, 116)
        Me.Tb_Banco.MaxLength = 4
        Me.Tb_Banco.Name = "Tb_Banco"
        Me.Tb_Banco.Size = New System.Drawing.Size(60, 20)
        Me.Tb_Banco.TabIndex = 787
        Me.Tb_Banco.Visible = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(22, 116)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 20)
        Me.Label3.TabIndex = 786
        Me.Label3.Text = "Banco"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Visible = False
        '
        'Tb_Ano
        '
        Me.Tb_Ano.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Tb_Ano.Location = New System.Drawing.Point(79, 26)
        Me.Tb_Ano.MaxLength = 4
        Me.Tb_Ano.Name = "Tb_Ano"
        Me.Tb_Ano.Size = New System.Drawing.Size(60, 20)
        Me.Tb_Ano.TabIndex = 785
        '
        'Cb_Meses
        '
        Me.Cb_Meses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cb_Meses.FormattingEnabled = True
        Me.Cb_Meses.Location = New System.Drawing.Point(79, 65)
        Me.Cb_Meses.Name = "Cb_Meses"
        Me.Cb_Meses.Size = New System.Drawing.Size(84, 21)
        Me.Cb_Meses.TabIndex = 786
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(22, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 20)
        Me.Label2.TabIndex = 783
        Me.Label2.Text = "Mês"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(22, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 20)
        Me.Label1.TabIndex = 782
        Me.Label1.Text = "Ano"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Bt_sair
        '
        Me.Bt_sair.CausesValidation = False
        Me.Bt_sair.Location = New System.Drawing.Point(520, 233)
        Me.Bt_sair.Name = "Bt_sair"
        Me.Bt_sair.Size = New System.Drawing.Size(75, 23)
        Me.Bt_sair.TabIndex = 202
        Me.Bt_sair.Text = "&Sair"
        Me.Bt_sair.UseVisualStyleBackColor = True
        '
        'Bt_Conf
        '
        Me.Bt_Conf.Location = New System.Drawing.Point(5, 233)
        Me.Bt_Conf.Name = "Bt_Conf"
        Me.Bt_Conf.Size = New System.Drawing.Size(75, 23)
        Me.Bt_Conf.TabIndex = 201
        Me.Bt_Conf.Text = "&Confirmar"
        Me.Bt_Conf.UseVisualStyleBackColor = True
        '
        'FrmCopeProc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(606, 269)
        Me.Controls.Add(Me.Bt_sair)
        Me.Controls.Add(Me.Bt_Conf)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCopeProc"
        Me.Text = "Cope"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Tb_Ano As System.Windows.Forms.TextBox
    Friend WithEvents Cb_Meses As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Bt_sair As System.Windows.Forms.Button
    Friend WithEvents Bt_Conf As System.Windows.Forms.Button
    Friend WithEvents Tb_Banco As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bt_Bancos As Button
    Friend WithEvents Desc_Banco As Label
    Friend WithEvents lb_Pasta As Label
    Friend WithEvents Bt_Folder As Button
    Friend WithEvents Tb_Folder As TextBox
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
End Class
