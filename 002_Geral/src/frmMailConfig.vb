''' <summary>
''' Loads the SMTP mail settings from the "eMail" section of the INI file at Percurso into the form
''' when it opens, and writes them back when OK is pressed. PreencheEcran reads through Geral.ini
''' and uses Geral.Base to decrypt the stored password. Grava writes through Geral.ini and uses
''' Geral.Base to encrypt the password. The ssl and Autenticacao flags are stored as "1" or "0".
''' Percurso must be set before the form is shown, because both methods use it as the file path.
''' </summary>
Public Class frmMailConfig
    ''' <summary>
    ''' Path of the INI file that is read and written. It stays empty until the caller sets it.
    ''' </summary>
    Public Percurso As String = String.Empty


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' DialogResult is set before Grava runs. Grava catches its own errors, so the caller still
        ' sees OK when saving fails.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Grava()
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub GroupBox3_Enter(sender As Object, e As EventArgs) Handles GroupBox3.Enter

    End Sub

    ''' <summary>
    ''' Unchecking clears the user and password boxes. Grava then writes an empty Utilizador and
    ''' skips the Password key.
    ''' </summary>
    Private Sub cb_RequerAutenticacao_CheckedChanged(sender As Object, e As EventArgs) Handles cb_RequerAutenticacao.CheckedChanged
        If cb_RequerAutenticacao.Checked Then
            tb_utilizador.Enabled = True
            tb_password.Enabled = True
        Else
            tb_utilizador.Enabled = False
            tb_password.Enabled = False
            tb_utilizador.Text = ""
            tb_password.Text = ""
        End If
    End Sub

    Private Sub frmMailConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        PreencheEcran()

    End Sub

    Private Sub PreencheEcran()

        Dim IniDados As New Geral.ini
        Dim BaseDados As New Geral.Base
        Dim PasswordCorrect As String = String.Empty

        IniDados.FicheiroIni = Percurso

        tb_servidor.Text = IniDados.Ler("eMail", "Servidor", False)

        ' Only the exact value "1" ticks the box. "0", blank or any other text leaves it unticked.
        Me.cb_ssl.Checked = IniDados.Ler("eMail", "ssl", False) = "1"

        tb_porta.Text = IniDados.Ler("eMail", "Porta", False)

        If IniDados.Ler("eMail", "Autenticacao", False) = "1" Then

            Me.cb_RequerAutenticacao.Checked = True
            tb_utilizador.Text = IniDados.Ler("eMail", "Utilizador", False)
            tb_utilizador.Enabled = True
            PasswordCorrect = IniDados.Ler("eMail", "Password", False)

            ' Only a non-blank value is decrypted. A value of only spaces trims to "" and leaves
            ' the password box empty.
            If PasswordCorrect.Trim > "" Then
                tb_password.Text = BaseDados.Desencripta(PasswordCorrect)
            End If

            tb_password.Enabled = True

        Else

            Me.cb_RequerAutenticacao.Checked = False
            tb_utilizador.Text = ""
            tb_utilizador.Enabled = False
            tb_password.Text = ""
            tb_password.Enabled = False

        End If
        tb_de.Text = IniDados.Ler("eMail", "De", False)
        tb_bcc.Text = IniDados.Ler("eMail", "Bcc", False)

        IniDados = Nothing

    End Sub

    Private Sub Grava()

        Dim IniDados As New Geral.ini
        Dim BaseDados As New Geral.Base
        Dim PasswordCorrect As String = String.Empty

        IniDados.FicheiroIni = Percurso

        Try

            IniDados.Escrever("eMail", "Servidor", tb_servidor.Text.ToString, False)

            ' Convert.ToInt16 turns True into 1 and False into 0, which matches the "1" check in
            ' PreencheEcran.
            IniDados.Escrever("eMail", "ssl", Convert.ToInt16(Me.cb_ssl.Checked), False)

            IniDados.Escrever("eMail", "Porta", tb_porta.Text.ToString, False)
            IniDados.Escrever("eMail", "Autenticacao", Convert.ToInt16(Me.cb_RequerAutenticacao.Checked), False)
            IniDados.Escrever("eMail", "Utilizador", tb_utilizador.Text.ToString, False)

            ' A blank password box writes nothing, so any Password already in the file keeps its
            ' old value.
            If tb_password.Text.Trim > "" Then
                PasswordCorrect = tb_password.Text.ToString
                PasswordCorrect = BaseDados.Encripta(PasswordCorrect)

                IniDados.Escrever("eMail", "Password", PasswordCorrect, False)
            End If

            IniDados.Escrever("eMail", "De", tb_de.Text.ToString, False)

            IniDados.Escrever("eMail", "Bcc", tb_bcc.Text.ToString, False)

        Catch ex As Exception

            ' Errors are shown but not rethrown. Keys written before the failure stay in the file.
            MsgBox(ex.Message.ToString, , "Configuração de eMail")

        Finally

            IniDados = Nothing

            BaseDados = Nothing

        End Try

        IniDados = Nothing

    End Sub
End Class
