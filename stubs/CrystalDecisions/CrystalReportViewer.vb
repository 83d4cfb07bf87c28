' A plain stand-in for the Crystal Reports viewer, with only the members this project calls; it
' renders plain text. This file: CrystalReportViewer, a UserControl that shows the report's text
' in a read-only multiline TextBox. The toolbar settings are kept and have no effect.
Namespace Windows.Forms

    Public Enum ToolPanelViewType
        None
        GroupTree
        ParameterPanel
    End Enum

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly Caixa As New TextBox With {
            .Name = "Texto", .Multiline = True, .ReadOnly = True, .WordWrap = False,
            .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
            .Font = New Font(FontFamily.GenericMonospace, 10.0F)}
        Private Fonte As Object

        Public Sub New()
            Controls.Add(Caixa)
            ' A text box selects all its text when it takes the focus; the view starts unselected.
            AddHandler Caixa.GotFocus, Sub() BeginInvoke(New MethodInvoker(Sub() Caixa.Select(0, 0)))
        End Sub

        Public Property ActiveViewIndex As Integer
        Public Property EnableDrillDown As Boolean
        Public Property ReuseParameterValuesOnRefresh As Boolean
        Public Property ShowCloseButton As Boolean
        Public Property ShowCopyButton As Boolean
        Public Property ShowGroupTreeButton As Boolean
        Public Property ShowLogo As Boolean
        Public Property ShowParameterPanelButton As Boolean
        Public Property ShowRefreshButton As Boolean
        Public Property ToolPanelView As ToolPanelViewType

        ''' <summary>A ReportDocument; its text is shown at once. Nothing clears the view.</summary>
        Public Property ReportSource As Object
            Get
                Return Fonte
            End Get
            Set(value As Object)
                Fonte = value
                Dim r As ReportDocument = TryCast(value, ReportDocument)
                Caixa.Text = If(r Is Nothing, If(value Is Nothing, "", value.ToString()), r.Texto().Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf))
            End Set
        End Property
    End Class

End Namespace
