''' <summary>
''' Loads and saves a set of settings (two paths, company, login and password) in the "Api 100C"
''' section of an INI file, and keeps the password encrypted on disk with Geral.Base. The caller
''' sets FicheiroIni first, then calls Ler to fill the properties from the file or Escrever to store
''' the current property values. Neither method catches exceptions, and both return True whenever
''' they finish.
''' </summary>
Public Class cl_Sage100c

    Private myPercursoSage As String = String.Empty
    Private myPercursoLog As String = String.Empty
    Private myEmpresa As String = String.Empty
    Private myUser As String = String.Empty
    Private myPassword As String = String.Empty
    Private myFicheiroIni As String = String.Empty

    ''' <summary>
    ''' INI section shared by every key below.
    ''' </summary>
    Private Const Grupo As String = "Api 100C"

    ''' <summary>
    ''' Key names within that section. Ler and Escrever use the same constants, so changing one here
    ''' changes both reading and writing.
    ''' </summary>
    Private Const Pw As String = "PercWindows"
    Private Const PL As String = "PercLog"
    Private Const Em As String = "Empresa"
    Private Const Lo As String = "Login"
    Private Const Pa As String = "Password"


    Public Property PercursoSage() As String
        Get
            Return myPercursoSage
        End Get
        Set(ByVal Value As String)
            myPercursoSage = Value
        End Set
    End Property

    Public Property PercursoLog() As String
        Get
            Return myPercursoLog
        End Get
        Set(ByVal Value As String)
            myPercursoLog = Value
        End Set
    End Property

    Public Property Empresa() As String
        Get
            Return myEmpresa
        End Get
        Set(ByVal Value As String)
            myEmpresa = Value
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

    Public Property Password() As String
        Get
            Return myPassword
        End Get
        Set(ByVal Value As String)
            myPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only and empty until set; both Ler and Escrever pass it to the INI reader.
    ''' </summary>
    Public WriteOnly Property FicheiroIni() As String
        Set(ByVal Value As String)
            myFicheiroIni = Value
        End Set
    End Property

    ''' <summary>
    ''' Overwrites all five properties with the file's values, so any values set earlier are lost.
    ''' </summary>
    Function Ler() As Boolean

        Dim objIni As New ini
        Dim strPassword As String = String.Empty

        With objIni
            .FicheiroIni = myFicheiroIni
            myPercursoSage = .Ler(Grupo, Pw, False)
            myPercursoLog = .Ler(Grupo, PL, False)
            myEmpresa = .Ler(Grupo, Em, False)
            myUser = .Ler(Grupo, Lo, False)
            strPassword = .Ler(Grupo, Pa, False)

            ' A non-empty stored value is decrypted; an empty one leaves Password empty.
            If strPassword.Length > 0 Then

                Dim objBase As New Geral.Base

                myPassword = objBase.Desencripta(strPassword)

                objBase = Nothing
            Else

                myPassword = ""

            End If

        End With

        'libertar variaveis
        objIni = Nothing

        Return True
    End Function

    Function Escrever() As Boolean
        Dim objIni As New ini
        Dim strPassword As String = String.Empty

        With objIni
            .FicheiroIni = myFicheiroIni
            .Escrever(Grupo, Pw, myPercursoSage, False)
            'Ficha na configuração standard
            .Escrever(Grupo, Pw, myPercursoSage, False)
            .Escrever(Grupo, PL, myPercursoLog, False)
            .Escrever(Grupo, Em, myEmpresa, False)
            .Escrever(Grupo, Lo, myUser, False)

            ' Mirrors Ler: a non-empty password is encrypted before it is stored, and an empty one
            ' is written as empty, so Ler reads it back as empty.
            If myPassword.Length > 0 Then

                Dim objBase As New Geral.Base
                strPassword = objBase.Encripta(myPassword)
                objBase = Nothing

                .Escrever(Grupo, Pa, strPassword, False)

            Else

                .Escrever(Grupo, Pa, myPassword, False)

            End If

        End With

        'libertar variaveis
        objIni = Nothing

        ' Reaching this line means every write returned, so True is the only result.
        Return True

    End Function
End Class
