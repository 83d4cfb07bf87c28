' Sends one email over SMTP with System.Net.Mail, taking the server, port, SSL, login and sender
' settings from one of two places. Enviar reads them from the "eMail" section of the INI file
' named by PercursoFicheiroConfiguracao, decrypting the stored password with Geral.Base. Enviar_P
' uses the values already set through the public properties. Configurar opens a settings dialog on
' that same INI path, so it is normally run before Enviar. Both send methods report their stages
' through the Progresso event, show any exception in a message box and return False instead of
' throwing.
Imports System.Net.Mail
Imports System.Net

Public Class Mail

    ''' <summary>
    ''' INI path used by Enviar and Configurar; Enviar_P never reads it.
    ''' </summary>
    Private myFicheiroIni As String

#Region "Variaveis"

    Public Delegate Sub ErroEventHandler(ByVal nNumero As Long, ByVal sMensagem As String)
    Public Event Erro As ErroEventHandler


    Public Delegate Sub ProgressoEventHandler(ByVal sMensagem As String)
    Public Event Progresso As ProgressoEventHandler

    ''' <summary>
    ''' These backing fields are read only by Enviar_P; Enviar takes the same settings from the INI
    ''' file instead.
    ''' </summary>
    Private MyServer As String = String.Empty
    Private mySSL As Boolean = False

    ''' <summary>
    ''' Stays zero until set, and SmtpClient rejects a port of zero or less, so Enviar_P fails into
    ''' its catch and returns False if Porta is never assigned.
    ''' </summary>
    Private myPorta As Integer = 0


    ''' <summary>
    ''' When False, Enviar_P discards User and Password and sends with the default credentials of
    ''' the running account.
    ''' </summary>
    Private myAtenticacao As Boolean = False
    Private myUser As String = String.Empty
    Private myPassword As String = String.Empty


    Private myEmail_De As String = String.Empty
    Private myEmail_bcc As String = String.Empty

#End Region


#Region "Propriedades"
    Public Property Server() As String
        Get
            Return MyServer
        End Get
        Set(ByVal Value As String)
            MyServer = Value
        End Set
    End Property

    Public Property SSL() As Boolean
        Get
            Return mySSL
        End Get
        Set(ByVal Value As Boolean)
            mySSL = Value
        End Set
    End Property

    Public Property Porta() As Integer
        Get
            Return myPorta
        End Get
        Set(ByVal Value As Integer)
            myPorta = Value
        End Set
    End Property

    Public Property Autenticacao() As Boolean
        Get
            Return myAtenticacao
        End Get
        Set(ByVal Value As Boolean)
            myAtenticacao = Value
        End Set
    End Property

    Public Property User() As String
        Get
            Return myUser
        End Get
        Set(ByVal Value As String)
            myUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed to NetworkCredential exactly as set; unlike the INI password, it does not go through
    ''' Desencripta.
    ''' </summary>
    Public Property Password() As String
        Get
            Return myPassword
        End Get
        Set(ByVal Value As String)
            myPassword = Value
        End Set
    End Property

    Public Property Email_De() As String
        Get
            Return myEmail_De
        End Get
        Set(ByVal Value As String)
            myEmail_De = Value
        End Set
    End Property

    Public Property Email_bcc() As String
        Get
            Return myEmail_bcc
        End Get
        Set(ByVal Value As String)
            myEmail_bcc = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before Enviar or Configurar is called, since both hand this path to the INI
    ''' reader or the dialog.
    ''' </summary>
    Public Property PercursoFicheiroConfiguracao() As String
        Get
            Return myFicheiroIni
        End Get
        Set(ByVal value As String)
            myFicheiroIni = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Works in two phases: the first reads the settings from the INI file, and the second builds
    ''' the client and message and sends them. A failure in either phase shows a message box and
    ''' returns False, so True means Send completed without an exception.
    ''' </summary>
    Public Function Enviar(ByVal sPara As String, ByVal sCC As String, ByVal sBcc As String, ByVal sAssunto As String, ByVal sMensagem As String, ByVal bHtml As Boolean) As Boolean


        Dim ptr_Server As String = String.Empty
        Dim ptr_mySSL As Boolean
        Dim ptr_Porta As Integer

        Dim sPasswordLida As String = String.Empty
        Dim PtrMypassword As String = String.Empty

        Dim ptr_Atenticacao As Boolean
        Dim ptr_Utilizador As String = String.Empty
        Dim ptr_Email_De As String = String.Empty
        Dim ptr_Email_bcc As String = String.Empty

        Try

            'Load configurations
            RaiseEvent Progresso("Ler configurações")
            ' Because the file is read on every call, changes saved through Configurar apply on
            ' the next send without recreating this object.
            Dim myFicheiro As New Geral.ini
            myFicheiro.FicheiroIni = myFicheiroIni
            Dim NovaEncriptacao As New Geral.Base
            ptr_Server = myFicheiro.Ler("eMail", "Servidor", False)

            ' Only the exact text "1" turns SSL on; "true", "0", a blank value or a missing key
            ' all leave it off.
            If myFicheiro.Ler("eMail", "ssl", False) = "1" Then
                ptr_mySSL = True
            Else
                ptr_mySSL = False
            End If


            ' This converts a String to an Integer implicitly: "587" gives 587, but a blank or
            ' non-numeric value throws, which the catch below turns into False before any
            ' connection is tried.
            ptr_Porta = myFicheiro.Ler("eMail", "Porta", False)

            Dim sAtenticacao As String = myFicheiro.Ler("eMail", "Autenticacao", False)
            ' Any value other than "1" means no login, and the client falls back to default
            ' credentials.
            If sAtenticacao = "1" Then
                ptr_Atenticacao = True
                ptr_Utilizador = myFicheiro.Ler("eMail", "Utilizador", False)
                sPasswordLida = myFicheiro.Ler("eMail", "Password", False)
                ' Trim > "" is true for any non-blank text, so a blank stored password stays empty
                ' and is not passed to Desencripta.
                If sPasswordLida.Trim > "" Then
                    PtrMypassword = NovaEncriptacao.Desencripta(sPasswordLida)
                End If
            Else
                ptr_Atenticacao = False
                ptr_Utilizador = ""
                PtrMypassword = ""
            End If


            ptr_Email_De = myFicheiro.Ler("eMail", "De", False)
            ptr_Email_bcc = myFicheiro.Ler("eMail", "Bcc", False)
            myFicheiro = Nothing

        Catch ex As Exception

            ' A failure in the settings phase shows only the exception message.
            MsgBox(ex.Message.ToString)
            Return False
        End Try


        Try
            Dim objSmtp As New SmtpClient
            Dim Message As New MailMessage

            RaiseEvent Progresso("Ligar ao servidor")

            'define o serverhost name to use
            objSmtp.Host = ptr_Server
            'define os detalhes de allogin to the server 
            If ptr_Atenticacao = False Then
                ' Without authentication, the client uses the credentials of the account running
                ' the process.
                objSmtp.UseDefaultCredentials = True
            Else
                objSmtp.UseDefaultCredentials = False
                objSmtp.Credentials = New NetworkCredential(ptr_Utilizador, PtrMypassword)
            End If

            'defone o serverport to use    
            objSmtp.Port = ptr_Porta
            'defines to use SSL or 
            objSmtp.EnableSsl = ptr_mySSL

            RaiseEvent Progresso("Compor Mensagem")
            'Compor a mensagem
            Message = New MailMessage
            ' An empty or malformed sender address throws here, so nothing is sent.
            Message.From = New MailAddress(ptr_Email_De)

            If sPara.Trim > "" Then
                ' Add accepts a comma-separated list, so several recipients can go in one string;
                ' a Nothing argument makes Trim throw, which ends in the catch.
                Message.To.Add(sPara.ToString)
            End If

            If sCC.Trim > "" Then
                Message.CC.Add(sCC.ToString)
            End If

            If sBcc.Trim > "" Then
                Message.Bcc.Add(sBcc.ToString)
            End If
            ' The configured Bcc also gets every message.
            If ptr_Email_bcc.Trim > "" Then Message.Bcc.Add(ptr_Email_bcc)


            Message.Subject = sAssunto.ToString
            Message.IsBodyHtml = bHtml
            Message.Body = sMensagem.ToString

            RaiseEvent Progresso("Enviar mensagem")
            ' Send throws if no recipient was added at all, for example with blank To, CC and Bcc
            ' and no Bcc in the INI file.
            objSmtp.Send(Message)
            Return True
        Catch ex As Exception

            ' A failure in the send phase shows the full exception text, including the stack
            ' trace.
            MsgBox(ex.ToString)
            Return False

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Opens a modal settings dialog on the same INI path that Enviar reads and blocks until the
    ''' user closes it.
    ''' </summary>
    Public Sub Configurar()

        Dim frmConfig As New Geral.frmMailConfig
        'Defenir Percurso de Configuração
        frmConfig.Percurso = myFicheiroIni
        frmConfig.ShowDialog()

        frmConfig = Nothing
    End Sub


    ''' <summary>
    ''' Performs the same send as Enviar but takes the settings from the properties, with no INI
    ''' access and no decryption. It raises only the "Ligar ao servidor" progress message.
    ''' </summary>
    Public Function Enviar_P(ByVal sPara As String, ByVal sCC As String, ByVal sBcc As String, ByVal sAssunto As String, ByVal sMensagem As String, ByVal bHtml As Boolean) As Boolean


        Dim ptr_Server As String = String.Empty
        Dim ptr_mySSL As Boolean
        Dim ptr_Porta As Integer

        Dim sPasswordLida As String = String.Empty
        Dim PtrMypassword As String = String.Empty

        Dim ptr_Atenticacao As Boolean
        Dim ptr_Utilizador As String = String.Empty
        Dim ptr_Email_De As String = String.Empty
        Dim ptr_Email_bcc As String = String.Empty

        Try

            'Load configurations
            ptr_Server = MyServer
            ptr_mySSL = mySSL
            ptr_Porta = myPorta

            ' Credentials are copied only when Autenticacao is True; otherwise empty strings are
            ' kept.
            If myAtenticacao = True Then

                ptr_Atenticacao = True
                ptr_Utilizador = myUser
                PtrMypassword = myPassword

            Else

                ptr_Atenticacao = False
                ptr_Utilizador = ""
                PtrMypassword = ""
            End If

            ptr_Email_De = myEmail_De
            ptr_Email_bcc = myEmail_bcc

        Catch ex As Exception

            MsgBox(ex.Message.ToString)
            Return False
        End Try

        'Então começar o processo de envio
        Try
            Dim objSmtp As New SmtpClient
            Dim Message As New MailMessage

            RaiseEvent Progresso("Ligar ao servidor")

            'define o serverhost name to use
            objSmtp.Host = ptr_Server
            'define os detalhes de allogin to the server 
            If ptr_Atenticacao = False Then
                objSmtp.UseDefaultCredentials = True
            Else
                objSmtp.UseDefaultCredentials = False
                objSmtp.Credentials = New NetworkCredential(ptr_Utilizador, PtrMypassword)
            End If

            'defone o serverport to use    
            objSmtp.Port = ptr_Porta
            'defines to use SSL or 
            objSmtp.EnableSsl = ptr_mySSL

            'Compor a mensagem
            Message = New MailMessage
            ' As in Enviar, an empty Email_De throws here and the method returns False.
            Message.From = New MailAddress(ptr_Email_De)

            If sPara.Trim > "" Then
                Message.To.Add(sPara.ToString)
            End If

            If sCC.Trim > "" Then
                Message.CC.Add(sCC.ToString)
            End If

            If sBcc.Trim > "" Then
                Message.Bcc.Add(sBcc.ToString)
            End If
            ' The configured Bcc also gets every message.
            If ptr_Email_bcc.Trim > "" Then Message.Bcc.Add(ptr_Email_bcc)

            Message.Subject = sAssunto.ToString
            Message.IsBodyHtml = bHtml
            Message.Body = sMensagem.ToString


            ' It fails on the same cases as Enviar (a bad port, a bad sender, or no recipients),
            ' and each one ends in the catch with False.
            objSmtp.Send(Message)
            Return True
        Catch ex As Exception

            MsgBox(ex.ToString)
            Return False

        Finally

        End Try
    End Function
End Class
