''' <summary>
''' Lets the user pick where output goes. Each button stores its choice in saida and then closes the
''' form, so the caller reads saida only after the form has closed.
''' </summary>
Public Class frmDestino
    ''' <summary>
    ''' Read after closing: 1 screen, 2 printer, 3 PDF, -1 exit; stays 0 if the form closes without
    ''' a button.
    ''' </summary>
    Public saida As Integer

    Private Sub frmDestino_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub bt_Ecran_Click(sender As System.Object, e As System.EventArgs) Handles bt_Ecran.Click
        ' The enum is stored as a plain Integer. It is set before Close so the value is already
        ' there when the caller resumes.
        saida = Cristal2013.TipoDestino.Ecran
        Me.Close()
    End Sub

    Private Sub bt_impressora_Click(sender As System.Object, e As System.EventArgs) Handles bt_impressora.Click
        saida = Cristal2013.TipoDestino.Impressora
        Me.Close()

    End Sub

    Private Sub bt_pdf_Click(sender As System.Object, e As System.EventArgs) Handles bt_pdf.Click
        saida = Cristal2013.TipoDestino.Pdf
        Me.Close()
    End Sub

    Private Sub bt_Sair_Click(sender As System.Object, e As System.EventArgs) Handles bt_Sair.Click
        ' Uses -1 because it is not one of the TipoDestino members the other buttons assign.
        saida = -1
        Me.Close()
    End Sub
End Class
