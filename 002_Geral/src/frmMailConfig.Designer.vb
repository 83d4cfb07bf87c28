<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMailConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMailConfig))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tb_porta = New System.Windows.Forms.TextBox()
        Me.tb_servidor = New System.Windows.Forms.TextBox()
        Me.cb_ssl = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lb_Servidor = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.tb_password = New System.Windows.Forms.TextBox()
        Me.tb_utilizador = New System.Windows.Forms.TextBox()
        Me.cb_RequerAutenticacao = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.tb_bcc = New System.Windows.Forms.TextBox()
        Me.tb_de = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 323)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Confirmar"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancelar"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tb_porta)
        Me.GroupBox1.Controls.Add(Me.tb_servidor)
        Me.GroupBox1.Controls.Add(Me.cb_ssl)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.lb_Servidor)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(404, 101)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Configuração de e-Mail"
        '
        'tb_porta
        '
        Me.tb_porta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_porta.Location = New System.Drawing.Point(112, 65)
        Me.tb_porta.Name = "tb_porta"
        Me.tb_porta.Size = New System.Drawing.Size(284, 20)
        Me.tb_porta.TabIndex = 6
        '
        'tb_servidor
        '
        Me.tb_servidor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_servidor.Location = New System.Drawing.Point(113, 19)
        Me.tb_servidor.Name = "tb_servidor"
        Me.tb_servidor.Size = New System.Drawing.Size(284, 20)
        Me.tb_servidor.TabIndex = 5
        '
        'cb_ssl
        '
        Me.cb_ssl.Location = New System.Drawing.Point(6, 46)
        Me.cb_ssl.Name = "cb_ssl"
        Me.cb_ssl.Size = New System.Drawing.Size(126, 17)
        Me.cb_ssl.TabIndex = 4
        Me.cb_ssl.Text = "Ssl/Tls"
        Me.cb_ssl.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 66)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 23)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Porta:"
        '
        'lb_Servidor
        '
        Me.lb_Servidor.Location = New System.Drawing.Point(7, 20)
        Me.lb_Servidor.Name = "lb_Servidor"
        Me.lb_Servidor.Size = New System.Drawing.Size(100, 23)
        Me.lb_Servidor.TabIndex = 0
        Me.lb_Servidor.Text = "Servidor SMTP:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.tb_password)
        Me.GroupBox2.Controls.Add(Me.tb_utilizador)
        Me.GroupBox2.Controls.Add(Me.cb_RequerAutenticacao)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 119)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(404, 101)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Autenticação"
        '
        'tb_password
        '
        Me.tb_password.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_password.Location = New System.Drawing.Point(113, 68)
        Me.tb_password.Name = "tb_password"
        Me.tb_password.Size = New System.Drawing.Size(284, 20)
        Me.tb_password.TabIndex = 8
        '
        'tb_utilizador
        '
        Me.tb_utilizador.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_utilizador.Location = New System.Drawing.Point(113, 39)
        Me.tb_utilizador.Name = "tb_utilizador"
        Me.tb_utilizador.Size = New System.Drawing.Size(284, 20)
        Me.tb_utilizador.TabIndex = 7
        '
        'cb_RequerAutenticacao
        '
        Me.cb_RequerAutenticacao.AutoSize = True
        Me.cb_RequerAutenticacao.Location = New System.Drawing.Point(12, 20)
        Me.cb_RequerAutenticacao.Name = "cb_RequerAutenticacao"
        Me.cb_RequerAutenticacao.Size = New System.Drawing.Size(126, 17)
        Me.cb_RequerAutenticacao.TabIndex = 3
        Me.cb_RequerAutenticacao.Text = "Requer autenticação"
        Me.cb_RequerAutenticacao.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Password:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 23)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Utilizador:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.tb_bcc)
        Me.GroupBox3.Controls.Add(Me.tb_de)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Location = New System.Drawing.Point(17, 226)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(402, 82)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Utilizador"
        '
        'tb_bcc
        '
        Me.tb_bcc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_bcc.Location = New System.Drawing.Point(112, 47)
        Me.tb_bcc.Name = "tb_bcc"
        Me.tb_bcc.Size = New System.Drawing.Size(284, 20)
        Me.tb_bcc.TabIndex = 8
        '
        'tb_de
        '
        Me.tb_de.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tb_de.Location = New System.Drawing.Point(112, 15)
        Me.tb_de.Name = "tb_de"
        Me.tb_de.Size = New System.Drawing.Size(284, 20)
        Me.tb_de.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 23)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Bcc:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 23)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "De:"
        '
        'frmMailConfig
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 364)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMailConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configuração de e-Mail"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lb_Servidor As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cb_RequerAutenticacao As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cb_ssl As System.Windows.Forms.CheckBox
    Friend WithEvents tb_porta As System.Windows.Forms.TextBox
    Friend WithEvents tb_servidor As System.Windows.Forms.TextBox
    Friend WithEvents tb_password As System.Windows.Forms.TextBox
    Friend WithEvents tb_utilizador As System.Windows.Forms.TextBox
    Friend WithEvents tb_bcc As System.Windows.Forms.TextBox
    Friend WithEvents tb_de As System.Windows.Forms.TextBox

End Class
