''' <summary>
''' Holds one session's state: the user's id, name and level, the database server, name and
''' credentials, a connection string, and two licensing flags. Each property reads or writes its own
''' private field directly, with no checks or side effects. Callers can therefore set and read the
''' values in any order. Defaults come only from the constructor.
''' </summary>
Public Class sessao

#Region "Variáveis da Instância"
    Private myConnectionString As String
    Private myLicenciado As Boolean
    Private myNomeBaseDados As String
    Private myServidor As String
    Private mySqlPassword As String
    Private mySqlUser As String
    Private myUserId As String
    Private myUserName As String
    Private myUserNivel As Integer
    Private myVersaoDemo As Boolean
#End Region
#Region "Inicialização"
    Sub New()
        ' Strings start empty so each getter returns "" rather than Nothing until it is assigned.
        ' The setters still accept Nothing.
        myConnectionString = String.Empty
        myLicenciado = False
        myNomeBaseDados = String.Empty
        myServidor = String.Empty
        mySqlPassword = String.Empty
        mySqlUser = String.Empty
        myUserId = String.Empty
        myUserName = String.Empty
        ' Zero is only the starting level. The User_Nivel setter enforces no range.
        myUserNivel = 0
        ' A new session starts as an unlicensed demo, with VersaoDemo True and Licenciado False,
        ' until a caller sets these flags.
        myVersaoDemo = True
    End Sub
#End Region
#Region "Propriedades"
    Public Property User_Id() As String
        Get
            Return myUserId
        End Get
        Set(ByVal value As String)
            myUserId = value
        End Set
    End Property
    Public Property User_Name() As String
        Get
            Return myUserName
        End Get
        Set(ByVal value As String)
            myUserName = value
        End Set
    End Property
    Public Property User_Nivel() As Integer
        Get
            Return myUserNivel
        End Get
        Set(ByVal value As Integer)
            myUserNivel = value
        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given, not built from Servidor, NomeBaseDados, SqlUser or SqlPassword.
    ''' Changing those properties leaves this string unchanged.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return myConnectionString
        End Get
        Set(ByVal value As String)
            myConnectionString = value
        End Set
    End Property
    Public Property Licenciado() As Boolean
        Get
            Return myLicenciado
        End Get
        Set(ByVal value As Boolean)
            myLicenciado = value
        End Set
    End Property

    Public Property NomeBaseDados() As String
        Get
            Return myNomeBaseDados
        End Get
        Set(ByVal value As String)
            myNomeBaseDados = value
        End Set
    End Property

    Public Property Servidor() As String
        Get
            Return myServidor
        End Get
        Set(ByVal value As String)
            myServidor = value
        End Set
    End Property

    Public Property SqlPassword() As String
        Get
            Return mySqlPassword
        End Get
        Set(ByVal value As String)
            mySqlPassword = value
        End Set
    End Property

    Public Property SqlUser() As String
        Get
            Return mySqlUser
        End Get
        Set(ByVal value As String)
            mySqlUser = value
        End Set
    End Property

    ''' <summary>
    ''' Kept separately from Licenciado. Setting one flag does not change the other, so both must be
    ''' updated together.
    ''' </summary>
    Public Property VersaoDemo() As Boolean
        Get
            Return myVersaoDemo
        End Get
        Set(ByVal value As Boolean)
            myVersaoDemo = value
        End Set
    End Property
#End Region

End Class
