''' <summary>
''' Geral.Mail: its settings dialog and both ways of sending, to Debian's SMTP server on this
''' machine.
''' </summary>
Public Class MailTests
    Inherits Teste
    Implements IDisposable

    ''' <summary>
    ''' Passed with iPortaSmtp to Ajuda.ServidorSmtp when the class is built. The tests then read
    ''' received messages through sCaixa and point the mail settings at iPortaSmtp.
    ''' </summary>
    Private ReadOnly sCaixa As String
    Private ReadOnly oSmtp As Process
    Private ReadOnly iPortaSmtp As Integer

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test and disposes it afterwards, so each
    ''' test starts its own server process and Dispose ends it.
    ''' </summary>
    Public Sub New()
        oSmtp = Ajuda.ServidorSmtp(sCaixa, iPortaSmtp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oSmtp.Kill()
    End Sub

    <Fact>
    Public Sub Configurar_GravaEMostraOQueGravou()
        Dim oMail As New Geral.Mail With {.PercursoFicheiroConfiguracao = Path.Combine(Ajuda.PastaTemporaria(), "m.isi")}
        ' The handler has to be registered before Configurar, the call that opens the form it
        ' answers.
        Ajuda.QuandoAbrir(Of Geral.frmMailConfig)(Sub(f)
                                                      f.tb_servidor.Text = "127.0.0.1"
                                                      f.tb_porta.Text = "2525"
                                                      f.cb_RequerAutenticacao.Checked = True
                                                      f.tb_utilizador.Text = "ana"
                                                      f.tb_password.Text = "s3gredo"
                                                      f.tb_de.Text = "de@exemplo.pt"
                                                      f.tb_bcc.Text = "arquivo@exemplo.pt"
                                                      f.OK_Button.PerformClick()
                                                  End Sub)
        oMail.Configurar()
        ' The password typed is not kept in plain text in the settings file.
        Assert.DoesNotContain("s3gredo", File.ReadAllText(oMail.PercursoFicheiroConfiguracao))

        Dim sVisto As String = Nothing
        Ajuda.QuandoAbrir(Of Geral.frmMailConfig)(Sub(f)
                                                      sVisto = String.Join("|", f.tb_servidor.Text, f.tb_porta.Text, f.cb_ssl.Checked, f.cb_RequerAutenticacao.Checked, f.tb_utilizador.Text, f.tb_password.Text, f.tb_password.Enabled, f.tb_de.Text, f.tb_bcc.Text)
                                                      ' Cancel closes the second opening, which only reads
                                                      ' back what the first one saved.
                                                      f.Cancel_Button.PerformClick()
                                                  End Sub)
        oMail.Configurar()
        ' cb_ssl was never ticked, so it reads False. The password comes back as typed, and its
        ' box is enabled alongside the authentication that was saved.
        Assert.Equal("127.0.0.1|2525|False|True|ana|s3gredo|True|de@exemplo.pt|arquivo@exemplo.pt", sVisto)
    End Sub

    <Fact>
    Public Sub Enviar_ComAsDefinicoesDoFicheiro_ChegaAoBccConfigurado()
        Dim sFicheiro As String = Path.Combine(Ajuda.PastaTemporaria(), "m.isi")
        Dim oIni As New Geral.ini With {.FicheiroIni = sFicheiro}
        oIni.Escrever("eMail", "Servidor", "127.0.0.1")
        oIni.Escrever("eMail", "Porta", iPortaSmtp.ToString)
        oIni.Escrever("eMail", "ssl", "0")
        ' Mono's SmtpClient has no default credentials, so the tests always log in; the server
        ' here asks for no login and takes the message.
        oIni.Escrever("eMail", "Autenticacao", "1")
        oIni.Escrever("eMail", "Utilizador", "ana")
        ' The password is stored in the file encoded through Base.Encripta.
        oIni.Escrever("eMail", "Password", New Geral.Base().Encripta("s3gredo"))
        oIni.Escrever("eMail", "De", "de@exemplo.pt")
        oIni.Escrever("eMail", "Bcc", "arquivo@exemplo.pt")

        Dim oMail As New Geral.Mail With {.PercursoFicheiroConfiguracao = sFicheiro}
        ' The first two addresses reach the server as recipients. The third is empty here, while
        ' in EnviarP it holds one. The last flag is False here against True in EnviarP, where
        ' text/html is checked.
        Assert.True(oMail.Enviar("para@exemplo.pt", "cc@exemplo.pt", "", "Mapa de junho", "Segue o mapa.", False))

        Dim sMensagem As String = Ajuda.MensagensRecebidas(sCaixa).Single
        ' The Bcc from the file is added after to and cc as a recipient, yet no Bcc header appears
        ' in the message.
        Assert.Contains("X-RcptTo: para@exemplo.pt, cc@exemplo.pt, arquivo@exemplo.pt", sMensagem)
        Assert.Contains("Subject: Mapa de junho", sMensagem)
        Assert.Contains("Segue o mapa.", sMensagem)
        Assert.DoesNotContain("Bcc:", sMensagem)
    End Sub

    <Fact>
    Public Sub EnviarP_ComAsPropriedades()
        ' Enviar_P takes server, port, sender and login from these properties instead of a
        ' settings file.
        Dim oMail As New Geral.Mail With {.Server = "127.0.0.1", .Porta = iPortaSmtp, .Email_De = "de@exemplo.pt", .Email_bcc = "arquivo@exemplo.pt", .Autenticacao = True, .User = "ana", .Password = "s3gredo"}
        Assert.True(oMail.Enviar_P("para@exemplo.pt", "", "oculto@exemplo.pt", "Aviso", "<b>Pronto</b>", True))

        Dim sMensagem As String = Ajuda.MensagensRecebidas(sCaixa).Single
        ' Both the bcc passed in and Email_bcc end up as recipients, in that order after the to
        ' address.
        Assert.Contains("X-RcptTo: para@exemplo.pt, oculto@exemplo.pt, arquivo@exemplo.pt", sMensagem)
        Assert.Contains("Subject: Aviso", sMensagem)
        Assert.Contains("text/html", sMensagem)
    End Sub
End Class
