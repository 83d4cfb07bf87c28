''' <summary>
''' Holds the values of one session as plain get/set properties over private fields: user identity
''' and level, SQL connection details, licence and demo flags, an ini file path, sector access and
''' the company in use. Each setter stores the value as given, with no checks. No property reads or
''' changes any other field.
''' </summary>
Public Class cl_sessao
    ''' <summary>
    ''' String fields start as String.Empty, so their getters return an empty string rather than
    ''' Nothing until a caller assigns Nothing.
    ''' </summary>
    Private myUserId As String = String.Empty
    Private myUserName As String = String.Empty
    Private myUserNivel As Integer = 0
    Private myConnectionString As String = String.Empty
    Private myLicenciado As Boolean = False
    ''' <summary>
    ''' A new instance starts with Licenciado False and VersaoDemo True, so it reads as an
    ''' unlicensed demo until a caller sets both flags.
    ''' </summary>
    Private myVersaoDemo As Boolean = True
    Private myServidor As String = String.Empty
    Private mySqlUser As String = String.Empty
    Private mySqlPassword As String = String.Empty
    Private myNomeBaseDados As String = String.Empty
    Private myFicheiroIni As String = String.Empty
    Private myAcessoSectores As String = String.Empty
    Private myEmpresa As String = String.Empty
    Private myEmpresa_Nome As String = String.Empty

    Public Property User_Id() As String
        Get
            Return myUserId
        End Get
        Set(ByVal myValue As String)
            myUserId = myValue
        End Set
    End Property
    Public Property User_Name() As String
        Get
            Return myUserName
        End Get
        Set(ByVal myValue As String)
            myUserName = myValue
        End Set
    End Property
    ''' <summary>
    ''' User_Nivel defaults to 0, and any Integer is accepted, including negatives.
    ''' </summary>
    Public Property User_Nivel() As Integer
        Get
            Return myUserNivel
        End Get
        Set(ByVal myValue As Integer)
            myUserNivel = myValue
        End Set
    End Property
    ''' <summary>
    ''' ConnectionString is kept apart from Servidor, NomeBaseDados, SqlUser and SqlPassword, so
    ''' setting those four does not change it, and setting it does not fill them in.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return myConnectionString
        End Get
        Set(ByVal myValue As String)
            myConnectionString = myValue
        End Set
    End Property

    Public Property Licenciado() As Boolean
        Get
            Return myLicenciado
        End Get
        Set(ByVal myValue As Boolean)
            myLicenciado = myValue
        End Set
    End Property
    Public Property VersaoDemo() As Boolean
        Get
            Return myVersaoDemo
        End Get
        Set(ByVal myValue As Boolean)
            myVersaoDemo = myValue
        End Set
    End Property
    Public Property Servidor() As String
        Get
            Return myServidor
        End Get
        Set(ByVal myValue As String)
            myServidor = myValue
        End Set
    End Property
    Public Property NomeBaseDados() As String
        Get
            Return myNomeBaseDados
        End Get
        Set(ByVal myValue As String)
            myNomeBaseDados = myValue
        End Set
    End Property
    Public Property SqlUser() As String
        Get
            Return mySqlUser
        End Get
        Set(ByVal myValue As String)
            mySqlUser = myValue
        End Set
    End Property
    Public Property SqlPassword() As String
        Get
            Return mySqlPassword
        End Get
        Set(ByVal myValue As String)
            mySqlPassword = myValue
        End Set
    End Property
    Public Property FicheiroIni() As String
        Get
            Return myFicheiroIni
        End Get
        Set(ByVal myValue As String)
            myFicheiroIni = myValue
        End Set
    End Property
    ''' <summary>
    ''' AcessoSectores is kept as one opaque string, and this class never splits or parses it.
    ''' </summary>
    Public Property AcessoSectores() As String
        Get
            Return myAcessoSectores
        End Get
        Set(ByVal myValue As String)
            myAcessoSectores = myValue
        End Set
    End Property
    ''' <summary>
    ''' Empresa_Uso and Empresa_Uso_Nome are separate fields, so a caller changing the company in
    ''' use sets both to keep the code and the name matching.
    ''' </summary>
    Public Property Empresa_Uso() As String
        Get
            Return myEmpresa
        End Get
        Set(ByVal myValue As String)
            myEmpresa = myValue
        End Set
    End Property
    Public Property Empresa_Uso_Nome() As String
        Get
            Return myEmpresa_Nome
        End Get
        Set(ByVal myValue As String)
            myEmpresa_Nome = myValue
        End Set
    End Property
End Class
