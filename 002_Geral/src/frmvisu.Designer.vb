<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVisu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVisu))
        Me.Cristal = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
        Me.SuspendLayout()
        '
        'Cristal
        '
        Me.Cristal.ActiveViewIndex = -1
        Me.Cristal.AutoSize = True
        Me.Cristal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Cristal.Cursor = System.Windows.Forms.Cursors.Default
        Me.Cristal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cristal.EnableDrillDown = False
        Me.Cristal.Location = New System.Drawing.Point(0, 0)
        Me.Cristal.Name = "Cristal"
        Me.Cristal.ReuseParameterValuesOnRefresh = True
        Me.Cristal.ShowCloseButton = False
        Me.Cristal.ShowCopyButton = False
        Me.Cristal.ShowGroupTreeButton = False
        Me.Cristal.ShowLogo = False
        Me.Cristal.ShowParameterPanelButton = False
        Me.Cristal.ShowRefreshButton = False
        Me.Cristal.Size = New System.Drawing.Size(800, 450)
        Me.Cristal.TabIndex = 0
        Me.Cristal.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None
        '
        'FrmVisu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.Cristal)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmVisu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmVisu"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cristal As CrystalDecisions.Windows.Forms.CrystalReportViewer
End Class
