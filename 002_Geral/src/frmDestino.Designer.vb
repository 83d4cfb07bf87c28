<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDestino
    Inherits Syncfusion.Windows.Forms.Office2010Form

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

    'Requerido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDestino))
        Me.bt_Ecran = New System.Windows.Forms.Button()
        Me.bt_impressora = New System.Windows.Forms.Button()
        Me.bt_pdf = New System.Windows.Forms.Button()
        Me.bt_Sair = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'bt_Ecran
        '
        Me.bt_Ecran.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bt_Ecran.Location = New System.Drawing.Point(12, 12)
        Me.bt_Ecran.Name = "bt_Ecran"
        Me.bt_Ecran.Size = New System.Drawing.Size(86, 30)
        Me.bt_Ecran.TabIndex = 0
        Me.bt_Ecran.Text = "&Ecran"
        Me.bt_Ecran.UseVisualStyleBackColor = True
        '
        'bt_impressora
        '
        Me.bt_impressora.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bt_impressora.Location = New System.Drawing.Point(104, 12)
        Me.bt_impressora.Name = "bt_impressora"
        Me.bt_impressora.Size = New System.Drawing.Size(86, 30)
        Me.bt_impressora.TabIndex = 1
        Me.bt_impressora.Text = "&Impressora"
        Me.bt_impressora.UseVisualStyleBackColor = True
        '
        'bt_pdf
        '
        Me.bt_pdf.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bt_pdf.Location = New System.Drawing.Point(196, 12)
        Me.bt_pdf.Name = "bt_pdf"
        Me.bt_pdf.Size = New System.Drawing.Size(86, 30)
        Me.bt_pdf.TabIndex = 2
        Me.bt_pdf.Text = "&Pdf"
        Me.bt_pdf.UseVisualStyleBackColor = True
        '
        'bt_Sair
        '
        Me.bt_Sair.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bt_Sair.Location = New System.Drawing.Point(288, 12)
        Me.bt_Sair.Name = "bt_Sair"
        Me.bt_Sair.Size = New System.Drawing.Size(86, 30)
        Me.bt_Sair.TabIndex = 3
        Me.bt_Sair.Text = "&Sair"
        Me.bt_Sair.UseVisualStyleBackColor = True
        '
        'frmDestino
        '
        Me.ApplyAeroTheme = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CaptionAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ClientSize = New System.Drawing.Size(380, 57)
        Me.ControlBox = False
        Me.Controls.Add(Me.bt_Sair)
        Me.Controls.Add(Me.bt_pdf)
        Me.Controls.Add(Me.bt_impressora)
        Me.Controls.Add(Me.bt_Ecran)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDestino"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Escolher destino do mapa"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bt_Ecran As System.Windows.Forms.Button
    Friend WithEvents bt_impressora As System.Windows.Forms.Button
    Friend WithEvents bt_pdf As System.Windows.Forms.Button
    Friend WithEvents bt_Sair As System.Windows.Forms.Button
End Class
