Imports System.Math
Imports Syncfusion.Grouping

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLista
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLista))
        Me.ListaGrid = New Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl()
        CType(Me.ListaGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListaGrid
        '
        Me.ListaGrid.BackColor = System.Drawing.SystemColors.Window
        Me.ListaGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaGrid.Location = New System.Drawing.Point(0, 0)
        Me.ListaGrid.Name = "ListaGrid"
        Me.ListaGrid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.None
        Me.ListaGrid.Size = New System.Drawing.Size(800, 450)
        Me.ListaGrid.TabIndex = 0
        Me.ListaGrid.Text = "GridGroupingControl1"
        Me.ListaGrid.UseRightToLeftCompatibleTextBox = True
        Me.ListaGrid.VersionInfo = "16.2460.0.46"
        '
        'FrmLista
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.ListaGrid)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmLista"
        Me.Text = "FrmLista"
        CType(Me.ListaGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListaGrid As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl
End Class
