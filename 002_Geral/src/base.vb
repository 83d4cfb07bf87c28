Imports System.Data.SqlClient
Public Class Base

    ''' <summary>
    ''' Reverses Encripta by lowering each character code by 13 in two steps, 5 and then 8. For
    ''' example, "N" (78) gives "A" (65), and the text is walked one character at a time with Mid.
    ''' </summary>
    Public Function Desencripta(ByVal Texto As String) As String     ' Desencriptação de Dados
        '####################################################
        '######          Declarações de variáveis    ########
        '####################################################

        Dim mylen As Integer
        Dim myst As String
        Dim myret As String
        Dim mychr As String

        Desencripta = ""


        '####################################################
        '######          Iniciar as Variáveis       #########
        '####################################################

        mychr = ""
        myst = ""
        myret = ""

        '####################################################
        '############       Início                #####7#####
        '####################################################

        myst = Texto
        ' Len gives 0 for Nothing or an empty string, so in that case the loop does not run and
        ' the result is an empty string.
        mylen = Len(Texto)

        '####################################################
        '############  Desencriptação Rotina      ##########
        '####################################################

        Try
            For v = 1 To mylen
                ' mychr is a String, so each following step relies on implicit conversion from the
                ' character to its code and back.
                mychr = Mid(myst, v, 1)
                mychr = Asc(mychr)
                ' Subtracting 5 here and 8 two lines below is the exact inverse of the +5 and +8
                ' applied in Encripta.
                mychr = mychr - 10 + 5
                mychr = Chr(mychr)
                mychr = Asc(mychr)
                mychr = mychr - 10 + 2
                mychr = Chr(mychr)
                myret = myret & mychr
            Next
        Catch myEx As Exception
            ' When a conversion throws, the message is shown and the function still returns the
            ' characters decoded up to that point.
            MsgBox(myEx.Message.ToString(), MsgBoxStyle.Critical, "Encripta")
        End Try

        '####################################################
        '###############   Retorno das Funções    ###########
        '####################################################
        Desencripta = myret

        '####################################################
        '###############          Fim              ##########
        '####################################################
    End Function
    ''' <summary>
    ''' Raises each character code by 13 in two steps, 5 and then 8. For example, "A" (65) gives "N"
    ''' (78), and the output has the same length as the input. This is the form in which
    ''' Ligacaodados_Criar and cl_SqlConnection store the password in the ini file.
    ''' </summary>
    Public Function Encripta(ByVal Valor As String) As String       ' Encriptação de Dados
        '####################################################
        '######          Declarações de variáveis    ########
        '####################################################
        Dim mychr As String
        Dim mypass As String
        Dim mylen As Integer
        Dim myret As String

        '####################################################
        '############       Início                #####7#####
        '####################################################
        mylen = Len(Valor)
        Encripta = ""
        myret = ""
        mypass = Valor

        '####################################################
        '############  Encriptação Rotina      ##############
        '####################################################

        Try
            For v = 1 To mylen
                mychr = Mid(mypass, v, 1)
                mychr = Asc(mychr)
                mychr = mychr + 10 - 5
                mychr = Chr(mychr)
                mychr = Asc(mychr)
                mychr = mychr + 10 - 2
                mychr = Chr(mychr)
                myret = myret & mychr
            Next
            ' Erro de Execução
        Catch myEx As Exception
            ' After the message box, the partial result built before the error is still returned.
            MsgBox(myEx.Message.ToString(), MsgBoxStyle.Critical, "Desencripta")
        End Try

        '####################################################
        '###############   Retorno das Funções    ###########
        '####################################################
        Encripta = myret
        '####################################################
        '###############          Fim              ##########
        '####################################################
    End Function
    ''' <summary>
    ''' Checks a nine-digit number against its check digit. The first eight digits are weighted 9
    ''' down to 2 and the sum is taken modulo 11. The last digit must equal 11 minus that remainder,
    ''' or 0 when the remainder is 0 or 1.
    ''' </summary>
    Public Function VerificaNIF(ByVal sNIF As String) As Boolean
        '################################################################
        '######      Funcao de Validacao do Numero de Contribuinte ######
        '################################################################
        '######      Recebe: Sring                                 ######
        '################################################################
        '######      Retorna: Boolean                              ######
        '################################################################
        ' Parciais
        Dim v As Int32
        Dim nIndice As Int32
        Dim lNifValido As Boolean = False

        ' Verificar comprimento
        If Len(sNIF) = 0 Then
            Return lNifValido
        End If

        ' Verificar comprimento
        If Not sNIF.Length = 9 Then
            ' Only exactly nine characters pass, since spaces and separators are not stripped;
            ' "100 000 002", for example, has 11 characters and fails here.
            Return lNifValido
        End If

        ' Verificar primeiro digito
        If InStr("1235689", Left(sNIF.ToString(), 1)) = 0 Then
            ' Reached when the first character is not one of the digits listed in the InStr string
            ' above.
            Return lNifValido
        End If

        ' Inicializar indice
        nIndice = 0

        ' Calcular os digitos
        For v = 1 To 8
            ' Val turns a non-digit in the first eight positions into 0 instead of failing. For
            ' "100000002" the sum is 1×9 = 9, because every other term is 0.
            nIndice = nIndice + Val(Mid(sNIF.ToString, v, 1)) * (10 - v)
        Next

        ' Calcular se o digito e 0 ou 1
        nIndice = nIndice Mod 11

        ' Continuing the "100000002" example, 9 mod 11 is 9, so the expected digit is 11 - 9 = 2;
        ' it matches the last digit, so the number is valid. Remainders 0 and 1 both expect 0,
        ' because 11 - 0 and 11 - 1 would need two digits.
        Select Case nIndice
            Case 0, 1
                nIndice = 0
            Case Else
                nIndice = 11 - nIndice
        End Select

        ' Verificar o numero de contribuinte
        If nIndice = Right(sNIF.ToString(), 1) Then
            lNifValido = True
        End If

        ' Retorno Funcao
        Return lNifValido

    End Function

    ''' <summary>
    ''' Builds a SQL Server connection string from the SQL section of the given ini file, without
    ''' trying to connect. Unlike ConstruirConnectionString, it uses the server value without Trim.
    ''' </summary>
    Public Function ConnectionString_Get(ByVal FicheiroIni As String) As String

        Dim sret As String = String.Empty
        Dim sServidor As String = String.Empty
        Dim snasedados As String = String.Empty
        Dim sUser As String = String.Empty
        Dim sPass As String = String.Empty
        Dim myini As New Geral.ini With {
            .FicheiroIni = FicheiroIni
        }

        sServidor = myini.Ler("SQL", "Servidor", False)
        snasedados = myini.Ler("SQL", "Empresa", False)
        sUser = myini.Ler("SQL", "Username", False)
        sPass = myini.Ler("SQL", "Password", False)
        ' The ini file holds the Encripta form of the password, so it must be decoded before going
        ' into the connection string.
        sPass = Desencripta(sPass)
        sret = "Data Source=" & sServidor.ToString & ";Initial Catalog=" & snasedados.Trim & ";Persist security info=True; Application Name=" & My.Application.Info.ProductName & ";User ID=" & sUser.Trim & ";Password=" & sPass.Trim

        Return sret

    End Function
    ''' <summary>
    ''' Shows frmSql modally and, when the user confirms, saves its server, database, user and
    ''' password into the SQL section of the given ini file. Returns True when saved, and False when
    ''' cancelled or when writing throws.
    ''' </summary>
    Public Function Ligacaodados_Criar(ByVal sFicheiroIni As String) As Boolean

        Dim myfrmSql As New frmSql
        myfrmSql.ShowDialog()
        ' Sair leaves the stored settings as they were.
        If myfrmSql.Saida = -1 Then Return False

        Try
            Dim myini As New Geral.ini With {
                .FicheiroIni = sFicheiroIni
            }
            myini.Escrever("SQL", "Servidor", myfrmSql.cb_Servidor.Text.ToString, False)
            myini.Escrever("SQL", "Empresa", myfrmSql.cb_BaseDeDados.Text.ToString, False)
            myini.Escrever("SQL", "Username", myfrmSql.campo_username.Text.ToString, False)
            ' The password is stored in Encripta form, which ConnectionString_Get, both
            ' LigacaoBaseDados methods and cl_SqlConnection decode with Desencripta.
            myini.Escrever("SQL", "Password", Encripta(myfrmSql.campo_password.Text.ToString), False)
            myini = Nothing
            myfrmSql = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the folder already exists or was created, together with any missing parent
    ''' folders. Returns False when creation throws, for example for an invalid path or missing
    ''' permission.
    ''' </summary>
    Public Function Directoria_Criar(ByVal sPercurso As String) As Boolean
        Dim sRet As Boolean
        Try
            If Not IO.Directory.Exists(sPercurso) Then
                IO.Directory.CreateDirectory(sPercurso)
            End If
            sRet = True
        Catch ex As Exception
            sRet = False
        End Try
        Return sRet
    End Function

    '                                  #######################################################################
    '                                  ##                                                                   ##
    '                                  ##                 Gestão de Ligação                                 ##
    '                                  ##                 Connection String                                 ##
    '                                  ##                                                                   ##
    '                                  #######################################################################
    Public Function LigacaoBaseDados_Verificar(ByRef myConnectionString As String, ByRef SqlServer As String, ByRef SqlUser As String, ByRef sqlPassword As String, ByRef sqlDatabase As String) As Boolean

        ' Reads the SQL settings through an ini object whose FicheiroIni is left unset. It fills
        ' the ByRef arguments and returns whether a connection can be opened with those settings.
        Dim sServer As String = String.Empty
        Dim sUser As String = String.Empty
        Dim sPassword As String = String.Empty
        Dim spassWordEncripted As String = String.Empty
        Dim sDatabase As String = String.Empty
        Dim myIni As New ini

        sServer = myIni.Ler("SQL", "Servidor", False)
        sUser = myIni.Ler("Sql", "Username", False)
        spassWordEncripted = myIni.Ler("Sql", "Password", False)

        sPassword = Desencripta(spassWordEncripted)
        sDatabase = myIni.Ler("Sql", "Empresa", False)

        ' Or evaluates every comparison. Any empty value, including a password that decodes to
        ' empty, throws instead of returning False, so callers must handle this exception apart
        ' from a failed connection.
        If sServer = "" Or sUser = "" Or sPassword = "" Or sDatabase = "" Then
            Throw New Exception("Erro no preenchimento da configuração de ligação ao SQL")
        End If

        Dim objAcesso As New AcessoDados
        myConnectionString = ConstruirConnectionString(sServer, sUser, sPassword, sDatabase)
        ' The ByRef outputs are filled before the test, so the caller receives the settings even
        ' when the open below fails.
        SqlServer = sServer
        SqlUser = sUser
        sqlPassword = sPassword
        sqlDatabase = sDatabase

        Try
            ' Opening and closing once is the whole test, and any failure, such as a wrong server,
            ' login or database, becomes False.
            Using conexao As New SqlConnection(myConnectionString)
                conexao.Open()
                conexao.Close()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Works like LigacaoBaseDados_Verificar, but reads the ini file named by sPercursoIni.
    ''' </summary>
    Public Function LigacaoBaseDados(ByRef myConnectionString As String, ByRef SqlServer As String, ByRef SqlUser As String, ByRef sqlPassword As String, ByRef sqlDatabase As String, ByVal sPercursoIni As String) As Boolean

        Dim sServer As String = String.Empty
        Dim sUser As String = String.Empty
        Dim sPassword As String = String.Empty
        Dim spassWordEncripted As String = String.Empty
        Dim sDatabase As String = String.Empty
        Dim myIni As New ini
        myIni.FicheiroIni = sPercursoIni

        sServer = myIni.Ler("SQL", "Servidor", False)
        sUser = myIni.Ler("Sql", "Username", False)
        spassWordEncripted = myIni.Ler("Sql", "Password", False)
        sPassword = Desencripta(spassWordEncripted)
        sDatabase = myIni.Ler("Sql", "Empresa", False)
        myIni = Nothing

        ' Incomplete settings throw here, so a False result can only mean that the connection test
        ' below failed.
        If sServer = "" Or sUser = "" Or sPassword = "" Or sDatabase = "" Then
            Throw New Exception("Erro no preenchimento da configuração de ligação ao SQL")
        End If

        myConnectionString = ConstruirConnectionString(sServer, sUser, sPassword, sDatabase)
        SqlServer = sServer
        SqlUser = sUser
        sqlPassword = sPassword
        sqlDatabase = sDatabase

        Try
            Using conexao As New SqlConnection(myConnectionString)
                conexao.Open()
                conexao.Close()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    '                                  #######################################################################
    '                                  ##                                                                   ##
    '                                  ##                 Manipulação de Ficheiros e Works                  ##
    '                                  ##                 Directorys                                        ##
    '                                  ##                                                                   ##
    '                                  #######################################################################

    Private Function ConstruirConnectionString(ByVal sServidor As String, ByVal sUser As String, ByVal sPassword As String, ByVal sEmpresa As String) As String

        ' Every part is trimmed, and the Application Name comes from
        ' My.Application.Info.ProductName. For example, server "SRV1 ", database "Gestao" and user
        ' "user1" give "Data Source=SRV1;Initial Catalog=Gestao;...;User ID=user1;Password=...".
        Dim sReturn As String = String.Empty

        sReturn = "Data Source=" & sServidor.Trim & ";Initial Catalog=" & sEmpresa.Trim & ";persist security info=True; Application Name=" & My.Application.Info.ProductName & ";User ID=" & sUser.Trim & ";Password=" & sPassword.Trim

        Return sReturn

    End Function
    ''' <summary>
    ''' Returns a LorveNo folder placed beside the all-users desktop, creating it if it is missing,
    ''' or an empty string on any failure. For example, a common desktop of C:\Users\Public\Desktop
    ''' gives C:\Users\Public\LorveNo.
    ''' </summary>
    Public Function GetPublicLorvenoFolder() As String

        Dim sRet As String = String.Empty

        Try
            Dim sDesktopPath As String = String.Empty
            sDesktopPath = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonDesktopDirectory)
            sRet = IO.Path.GetDirectoryName(sDesktopPath) & "\LorveNo"
            If IO.Directory.Exists(sRet) Then
                Return sRet
            Else
                Dim DirHistorico As IO.DirectoryInfo = IO.Directory.CreateDirectory(sRet)
                Return sRet
            End If
        Catch ex As Exception
            Return ""
        End Try

    End Function

End Class
