' Starts the Windows Forms application on an STA thread, enabling visual styles before FrmMain is
' shown.
Imports System

Namespace sellaTo
    Friend NotInheritable Class Program
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The main entry point for the application.
        ''' </summary>
        <STAThread> _
        Shared Sub Main()
            Dim jVersao As Boolean = False
            System.Windows.Forms.Application.EnableVisualStyles()
            ' Must run before any window is created, otherwise this call throws.
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
            System.Windows.Forms.Application.Run(New FrmMain)
        End Sub
    End Class
End Namespace
