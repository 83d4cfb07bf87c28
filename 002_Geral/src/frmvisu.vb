''' <summary>
''' A viewer form whose own load handlers and report control load handler do nothing.
''' </summary>
Public Class FrmVisu

    Private Sub frmvisu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Cristal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cristal.Load

    End Sub

End Class
