' Stand-in for the Syncfusion WinForms form, panel and look settings (Office2010Form,
' GradientPanel, GridVisualStyles, GridShowCurrentCellBorder), with only the members this project calls.
Namespace Windows.Forms

    ''' <summary>A standard form; its look settings are kept as they are set.</summary>
    Public Class Office2010Form
        Inherits Form
        Public Property CaptionAlign As HorizontalAlignment
        Public Property ApplyAeroTheme As Boolean
    End Class

    Public Enum GridVisualStyles
        Metro
    End Enum

End Namespace

Namespace Windows.Forms.Grid

    Public Enum GridShowCurrentCellBorder
        None
    End Enum

End Namespace

Namespace Windows.Forms.Tools

    ''' <summary>A panel that draws a 3D border on the chosen sides.</summary>
    Public Class GradientPanel
        Inherits Panel
        Implements ISupportInitialize
        Private _style As Border3DStyle = Border3DStyle.Sunken
        Private _sides As Border3DSide = Border3DSide.All

        Public Property Border3DStyle As Border3DStyle
            Get
                Return _style
            End Get
            Set(value As Border3DStyle)
                _style = value
                Invalidate()
            End Set
        End Property

        Public Property BorderSides As Border3DSide
            Get
                Return _sides
            End Get
            Set(value As Border3DSide)
                _sides = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, _style, _sides)
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
