<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.MenuPrincipal = New System.Windows.Forms.MenuStrip()
        Me.mn_Cope = New System.Windows.Forms.ToolStripMenuItem()
        Me.mn_AtualizarTotais = New System.Windows.Forms.ToolStripMenuItem()
        Me.mn_LigacaoSql = New System.Windows.Forms.ToolStripMenuItem()
        Me.mn_Sair = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuPrincipal.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuPrincipal
        '
        Me.MenuPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mn_Cope, Me.mn_AtualizarTotais, Me.mn_LigacaoSql, Me.mn_Sair})
        Me.MenuPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.MenuPrincipal.Name = "MenuPrincipal"
        Me.MenuPrincipal.Size = New System.Drawing.Size(800, 24)
        Me.MenuPrincipal.TabIndex = 0
        '
        'mn_Cope
        '
        Me.mn_Cope.Name = "mn_Cope"
        Me.mn_Cope.Text = "&COPE"
        '
        'mn_AtualizarTotais
        '
        Me.mn_AtualizarTotais.Name = "mn_AtualizarTotais"
        Me.mn_AtualizarTotais.Text = "&Atualizar totais"
        '
        'mn_LigacaoSql
        '
        Me.mn_LigacaoSql.Name = "mn_LigacaoSql"
        Me.mn_LigacaoSql.Text = "&Ligação SQL"
        '
        'mn_Sair
        '
        Me.mn_Sair.Name = "mn_Sair"
        Me.mn_Sair.Text = "&Sair"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.MenuPrincipal)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuPrincipal
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmMain"
        Me.MenuPrincipal.ResumeLayout(False)
        Me.MenuPrincipal.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuPrincipal As System.Windows.Forms.MenuStrip
    Friend WithEvents mn_Cope As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mn_AtualizarTotais As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mn_LigacaoSql As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mn_Sair As System.Windows.Forms.ToolStripMenuItem
End Class
