Option Strict Off
Option Explicit On
Imports System.IO
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Environment
Imports Syncfusion.Grouping
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Management


''' <summary>
''' Keeps the path of one INI file and reads and writes its keys. Values can pass through a
''' reversible per-character shift (Encripta/Desencripta), which is how the stored password is kept.
''' FicheiroIni must be set before any other member is used, because every member works on
''' myPercurso.
''' </summary>
Public Class ini
    ''' <summary>
    ''' Full path of the INI file that every read and write goes to; it stays Nothing until
    ''' FicheiroIni is assigned.
    ''' </summary>
    Private myPercurso As String
    ' Necessário para weitrprivateProfileString
    ' necessário para getprivateProfilestring
    Public WriteOnly Property FicheiroIni() As String
        Set(ByVal value As String)
            myPercurso = value
            ' Creates an empty file when none exists at the path. If the folder does not exist
            ' yet, the creation fails and ExisteFicheiro returns False; the folder is only created
            ' later by Escrever or Ler through ExistePasta.
            ExisteFicheiro()
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the write call completes without an exception. With bEncripata the value
    ''' is shifted by Encripta first, so it must be read back with Ler(..., True) or passed to
    ''' Desencripta.
    ''' </summary>
    Public Function Escrever(ByVal sSeccao As String, ByVal sParametro As String, ByVal sValor As String, Optional ByVal bEncripata As Boolean = False) As Boolean
        Dim sValAEscrever As String = String.Empty
        ' Makes sure the file's folder exists before writing; the result of ExistePasta is not
        ' checked, so a failure shows up only through the write itself.
        ExistePasta()
        Try
            If bEncripata Then
                sValAEscrever = Encripta(sValor)
            Else
                sValAEscrever = sValor
            End If
            Call WritePrivateProfileString(sSeccao, sParametro, sValAEscrever, myPercurso)
            Escrever = True
        Catch ex As Exception
            Escrever = False
        End Try
    End Function

    ''' <summary>
    ''' Builds a SQL Server connection string from the Servidor, Empresa, Username and Password keys
    ''' of section sGrupo. Only the password is stored shifted, so it is the only value passed to
    ''' Desencripta. The product name goes in as Application Name.
    ''' </summary>
    Public Function Get_ConnectionString(ByVal sGrupo As String) As String
        Dim sServidor As String = Ler(sGrupo, "Servidor")
        Dim sBD As String = Ler(sGrupo, "Empresa")
        Dim sUsername As String = Ler(sGrupo, "Username")
        Dim sPassword As String = Ler(sGrupo, "Password")
        sPassword = Desencripta(sPassword)
        Dim sConnString As String = "data source=" & sServidor & "; initial catalog=" & sBD & "; persist security info=True; Application Name=" & My.Application.Info.ProductName & ";user id=" & sUsername & "; password=" & sPassword & ";"
        Get_ConnectionString = sConnString
    End Function

    ''' <summary>
    ''' A missing section or key gives the empty default, so the result is "" (Desencripta of "" is
    ''' also ""). Any exception also returns "".
    ''' </summary>
    Public Function Ler(ByVal sSeccao As String, ByVal sParametro As String, Optional ByVal bDesencripta As Boolean = False) As String
        ' Fixed 1024-character buffer that the profile call fills; longer values come back cut to
        ' the buffer size.
        Dim oVal As String = Space(1024)
        Dim sValor As String = String.Empty
        ExistePasta()
        Try
            Dim i As Long
            ' The call returns the number of characters copied into oVal, not counting the
            ' terminator.
            i = GetPrivateProfileString(sSeccao, sParametro, "", oVal, Len(oVal), myPercurso)
            ' Keeps only the copied characters and drops the trailing spaces of the buffer, so a
            ' stored value of "abc" returns a count of 3 and the string "abc".
            sValor = Microsoft.VisualBasic.Left$(oVal, CInt(i))
            If Not bDesencripta Then
                Ler = sValor
            Else
                Ler = Desencripta(sValor)
            End If

        Catch ex As Exception
            Ler = ""
        End Try
    End Function

    ''' <summary>
    ''' Same keys as Get_ConnectionString, but every key name can be overridden, and the parts come
    ''' back separately in a sqlC instead of one string. The password is always passed through
    ''' Desencripta.
    ''' </summary>
    Public Function SQLConnectionInfo(Optional ByVal sGrupo As String = "Sql", Optional ByVal sServidor As String = "Servidor", Optional ByVal sBd As String = "Empresa", Optional ByVal sUsername As String = "Username", Optional ByVal sPassword As String = "Password") As sqlC
        Dim oRet As New sqlC
        Dim sPass As String
        With oRet
            .Servidor = Ler(sGrupo, sServidor)
            .BaseDeDados = Ler(sGrupo, sBd)
            .Utilizador = Ler(sGrupo, sUsername)
            sPass = Ler(sGrupo, sPassword)
            .Password = Desencripta(sPass)
        End With
        Return oRet
    End Function
    ''' <summary>
    ''' Plain holder for the four connection parts; each starts as an empty string, so unread parts
    ''' are never Nothing.
    ''' </summary>
    Public Class sqlC
        Public Property BaseDeDados As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property Servidor As String = String.Empty
        Public Property Utilizador As String = String.Empty


    End Class
    ''' <summary>
    ''' Reverses Encripta: each character code is lowered by 5 and then by 8, 13 in all. For example
    ''' 'N' (78) becomes 'A' (65).
    ''' </summary>
    Private Function Desencripta(ByVal Texto As String) As String
        Dim password As String = String.Empty
        Dim letraativa As String = String.Empty
        Dim password_editar As String = String.Empty
        Desencripta = ""
        password = Texto
        Dim passlen As Integer = Len(Texto)
        Try
            ' letraativa is a String that holds a character, then a number, then a character
            ' again; with Option Strict Off, each arithmetic step converts its digits back to a
            ' number.
            For i As Integer = 1 To passlen
                letraativa = Mid(password, i, 1)
                letraativa = Asc(letraativa)
                letraativa = ((letraativa - 10) + 5)
                letraativa = Chr(letraativa)
                letraativa = Asc(letraativa)
                letraativa = letraativa - 10 + 2
                letraativa = Chr(letraativa)
                password_editar = password_editar & letraativa
            Next
        Catch ex As Exception
            Dim msg As String = ex.Message.ToString
            MsgBox(msg, MsgBoxStyle.Critical, "Encripta")
        End Try
        ' If any step throws, the loop stops, a message box shows the error and only the
        ' characters converted before the failure are returned.
        Desencripta = password_editar
    End Function

    ''' <summary>
    ''' Raises each character code by 5 and then by 8, 13 in all, so "AB" (65, 66) becomes "NO" (78,
    ''' 79). Desencripta undoes it exactly. On an exception the characters done so far are returned
    ''' after a message box.
    ''' </summary>
    Private Function Encripta(ByVal Valor As String) As String
        Dim texto As String
        Dim passlen As Integer = Len(Valor)
        Dim letraativa As String
        texto = ""
        Dim password_editar As String = ""
        Dim password As String = Valor
        Try
            For i As Integer = 1 To passlen
                letraativa = Mid(password, i, 1)
                letraativa = Asc(letraativa)
                letraativa = (letraativa + 10) - 5
                letraativa = Chr(letraativa)
                letraativa = Asc(letraativa)
                letraativa = letraativa + 10 - 2
                letraativa = Chr(letraativa)
                password_editar = password_editar & letraativa
            Next

        Catch ex As Exception
            Dim msg As String = ex.Message.ToString
            MsgBox(msg, MsgBoxStyle.Critical, "Desencripta")
        End Try
        texto = password_editar
        Return texto
    End Function

    ''' <summary>
    ''' Returns True when the file exists or could be created. Used only by the FicheiroIni setter.
    ''' </summary>
    Private Function ExisteFicheiro() As Boolean
        If My.Computer.FileSystem.FileExists(myPercurso) Then
            Return True
        Else
            Try
                ' File.Create opens a stream; disposing it at once releases the file so the later
                ' profile calls can write to it.
                File.Create(myPercurso).Dispose()
                Return True
            Catch ex As Exception
                Return False

            End Try
        End If
    End Function
    ''' <summary>
    ''' Creates the folder part of myPercurso when it is missing. A path with no folder part gives
    ''' an empty name, which Directory.Exists rejects and CreateDirectory throws on, so the result
    ''' is then False.
    ''' </summary>
    Private Function ExistePasta() As Boolean
        Dim sPasta As String = System.IO.Path.GetDirectoryName(myPercurso)
        If System.IO.Directory.Exists(sPasta) Then
            Return True
        Else
            Try
                System.IO.Directory.CreateDirectory(sPasta)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

End Class

''' <summary>
''' Checks that this machine is licensed for an application by matching its CPU, motherboard and C:
''' volume ids against a licence database. A machine that is not yet known can be registered with a
''' licence password entered by the user. Set Aplicacao and VersaoApp first, then call
''' VerificaLicenca. Info can be used afterwards to load the licence details, and Mensagem explains
''' a False result.
''' </summary>
Public Class Licenca

    ' The licence server's connection; the environment variable LICENCA_LIGACAO replaces it.
    Private ReadOnly Lig As String = If(Environment.GetEnvironmentVariable("LICENCA_LIGACAO"), "Data Source=203.0.113.10;Initial Catalog=isiLic;Persist Security Info=True;User ID=sa;Password=<password>")
    Public WriteOnly Property Aplicacao As Integer
        Set(ByVal value As Integer)
            myCodigoAplicacao = value
        End Set
    End Property
    Public ReadOnly Property Cliente As String
        Get
            Return myCliente
        End Get
    End Property

    Public ReadOnly Property DataValidade As String
        Get
            Return myDataValidade
        End Get
    End Property
    Public ReadOnly Property Distribuidor As String
        Get
            Return myDistribuidor
        End Get
    End Property

    Public ReadOnly Property Mensagem As String
        Get
            Return myMensagem
        End Get
    End Property

    Public ReadOnly Property Modulos As String
        Get
            Return myModulos
        End Get
    End Property

    Public Property NomeDaLicenca As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Public ReadOnly Property Postos As String
        Get
            Return myPostos
        End Get
    End Property

    Public Property Senha As String
        Get
            Return mySenha
        End Get
        Set(ByVal value As String)
            mySenha = value
        End Set
    End Property
    Public Property SenhaAccao As Boolean
        Get
            Return mySenhaContinuar
        End Get
        Set(ByVal value As Boolean)
            mySenhaContinuar = value
        End Set
    End Property
    Public Property bNaoPedeLicenca As Boolean
        Get
            Return mybNaoPedelicenca
        End Get
        Set(ByVal value As Boolean)
            mybNaoPedelicenca = value
        End Set
    End Property
    Public ReadOnly Property Versao As String
        Get
            Return myVersao
        End Get
    End Property
    Public WriteOnly Property VersaoApp As String
        Set(ByVal value As String)
            myVersaoApp = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the licence details joined to this machine's equipment row, using the ids set by
    ''' VerificaLicenca. Before that call the ids are Nothing, and they concatenate into the query
    ''' as empty text.
    ''' </summary>
    Public Function Info() As Boolean
        Dim sSql As String = String.Empty

        Dim oDt As DataTable
        Info = False

        sSql = "SELECT isi_Licenca.Licenca_Versao AS Versao, "
        sSql = sSql & " isi_Licenca.Licenca_NPostos AS NumeroPostos, "
        sSql = sSql & " isi_Licenca.Licenca_DataValidade AS DataValidade, "
        sSql = sSql & " isi_Licenca.Licenca_Modulos AS Modulos, "
        sSql = sSql & " isi_Cliente.Cliente_Nome, "
        sSql = sSql & " isi_Distribuidores.Distribuidor_Nome"
        sSql = sSql & " From isi_Equipamentos INNER JOIN isi_Licenca ON isi_Equipamentos.Licenca_Id = isi_Licenca.Licenca_Id AND isi_Equipamentos.Aplicacao_Id = isi_Licenca.Aplicacao_Id INNER JOIN isi_Cliente ON isi_Licenca.Cliente_Id = isi_Cliente.Cliente_Id INNER JOIN isi_Distribuidores ON isi_Licenca.Dist_Id = isi_Distribuidores.Distribuidor_Id"
        sSql = sSql & " WHERE  "


        ' The machine must match on all three hardware ids at once, the same rule Verifica uses to
        ' decide if the equipment is registered.
        sSql = sSql & " (isi_Equipamentos.Aplicacao_Id =" & myCodigoAplicacao & ") "
        sSql = sSql & " And (isi_Equipamentos.Equipamento_Processador_SerialNumber = N'" & myCpuId & "') "
        sSql = sSql & " And (isi_Equipamentos.Equipamento_MotherBoard_SerialNumber = N'" & myMotherBoardId & "') "
        sSql = sSql & " and (isi_Equipamentos.Equipamento_Disco_SerialNumber = N'" & myHdId & "')"
        Dim oAcesso As New AcessoDados
        oAcesso.ConectionString = Lig
        oDt = oAcesso.DataTable_Get(sSql)
        ' Without a matching row, the detail properties keep their previous values and only
        ' Mensagem changes.
        If oDt.Rows.Count = 0 Then
            Info = False
            myMensagem = "Não foi possivel encontrar a licença."
        Else
            Info = True
            ' Columns are read by position, so the indexes 0 to 5 must follow the order of the
            ' SELECT list above.
            myVersao = oDt.Rows(0).Item(0)
            myPostos = oDt.Rows(0).Item(1)
            myDataValidade = oDt.Rows(0).Item(2)
            myModulos = oDt.Rows(0).Item(3)
            myCliente = oDt.Rows(0).Item(4)
            myDistribuidor = oDt.Rows(0).Item(5)
        End If
        oAcesso = Nothing
        oDt = Nothing
    End Function
    ''' <summary>
    ''' Order matters: the hardware ids must be read before GravaAcesso and Verifica, because both
    ''' build their SQL from them.
    ''' </summary>
    Public Function VerificaLicenca() As Boolean
        myCpuId = GetCPUId()
        myMotherBoardId = GetMotherBoard()
        myHdId = GetHDSerial()
        ' Logs every check, even ones that later fail; its result does not affect the return
        ' value.
        GravaAcesso()
        Dim bRet As Boolean = Verifica()
        Return bRet
    End Function

    ''' <summary>
    ''' Counts the machines already registered to the licence for this application. The single COUNT
    ''' cell is converted to Integer implicitly under Option Strict Off.
    ''' </summary>
    Private Function ContaQuantosPostos(ByVal licencaId As Integer) As Integer
        Dim sSql As String = String.Empty
        sSql = "SELECT COUNT(Equipamento_MotherBoard_SerialNumber) FROM isi_Equipamentos WHERE (Aplicacao_Id = " & myCodigoAplicacao & ") AND (Licenca_Id = " & licencaId & ")"
        Dim oDt As DataTable
        Dim oAcesso As New AcessoDados
        oAcesso.ConectionString = Lig
        oDt = oAcesso.DataTable_Get(sSql)
        oAcesso = Nothing
        Return oDt.Rows(0).Item(0)

    End Function

    ''' <summary>
    ''' Returns the ProcessorId of the first processor instance, or "" when there are none. Any
    ''' failure falls back to the host name, so the id is never an exception.
    ''' </summary>
    Private Function GetCPUId() As String
        Dim cpuInfo As String = String.Empty
        Dim temp As String = String.Empty

        Try
            Dim oMc As New ManagementClass("Win32_Processor")
            Dim oMoc As ManagementObjectCollection = oMc.GetInstances()
            For Each oMo As ManagementObject In oMoc
                If cpuInfo = String.Empty Then
                    ' only return cpuInfo from first CPU
                    cpuInfo = oMo.Properties("ProcessorId").Value.ToString
                End If
            Next
            Return cpuInfo
        Catch ex As System.Exception
            Return System.Net.Dns.GetHostName
        End Try
    End Function
    Private Function GetHDSerial() As String
        Try
            Dim oDisk As ManagementObject
            Dim oProp As PropertyData

            ' Binds directly to the C: logical disk. The value is the volume serial number, so
            ' formatting the volume changes it. On failure the host name is used.
            oDisk = New ManagementObject("Win32_LogicalDisk.DeviceID=""C:""")
            oProp = oDisk.Properties("VolumeSerialNumber")
            Return oProp.Value.ToString
        Catch ex As System.Exception
            Return System.Net.Dns.GetHostName
        End Try
    End Function

    ''' <summary>
    ''' Scans baseboard instances until one has a non-blank SerialNumber. If all are blank, the last
    ''' one read is returned, or "" when there are none. Errors fall back to the host name.
    ''' </summary>
    Private Function GetMotherBoard() As String
        Dim ManagObjs As ManagementObjectSearcher
        Try

            Dim ManagObj As Object
            Dim MBoardSerialNR As String = String.Empty
            ManagObjs = New ManagementObjectSearcher("Select * From Win32_BaseBoard")
            For Each ManagObj In ManagObjs.Get
                MBoardSerialNR = ManagObj("SerialNumber").ToString
                ' The comparison is between strings, so it is true for any serial that is not
                ' empty after trimming.
                If Trim(MBoardSerialNR) > "" Then Exit For
            Next
            Return MBoardSerialNR
        Catch ex As System.Exception
            Return System.Net.Dns.GetHostName
        End Try
    End Function
    Private Function GetNomeMaquina() As String
        Return System.Net.Dns.GetHostName
    End Function
    Private Function GetVersaoOS() As String
        Return My.Computer.Info.OSFullName.ToString
    End Function

    ''' <summary>
    ''' Writes one access row for this machine and then raises the application's last-seen version.
    ''' The function returns the result of the second statement only, since it overwrites the first;
    ''' any exception returns False.
    ''' </summary>
    Private Function GravaAcesso() As Boolean
        Dim sSql As String = String.Empty
        Dim oAcesso As New AcessoDados
        oAcesso.ConectionString = Lig
        Try
            sSql = "INSERT INTO dbo.isi_Acesso "
            sSql = sSql & " (Acesso_Processador_SerialNumber, Acesso_MotherBoard_SerialNumber, Acesso_Disco_SerialNumber, Acesso_Data, Aplicacao_Id, Acesso_Versao, Acesso_VersaoOS)"
            sSql = sSql & " VALUES(N'" & myCpuId & "',"
            sSql = sSql & " N'" & myMotherBoardId & "',"
            sSql = sSql & " N'" & myHdId & "',"
            ' The time is built as year-month-day hour:minute:second without zero padding, so 9
            ' o'clock appears as "9" and not "09".
            sSql = sSql & " CONVERT(DATETIME, '" & Year(Now) & "-" & Month(Now) & "-" & DateAndTime.Day(Now) & " " & Hour(Now) & ":" & Minute(Now) & ":" & Second(Now) & "', 102), "
            sSql = sSql & myCodigoAplicacao & ", "
            sSql = sSql & " N'" & myVersaoApp & "', '" & GetVersaoOS() & "')"
            GravaAcesso = oAcesso.ExecutaSql(sSql)
            sSql = "UPDATE isi_Aplicacao "
            sSql = sSql & " SET Aplicacao_UltimaVersao = N'" & myVersaoApp & "' "
            sSql = sSql & " WHERE  (Aplicacao_Id =" & myCodigoAplicacao & ") "
            ' The version is updated only when the new string sorts higher than the stored one;
            ' COALESCE turns a NULL into "", so the first version recorded always wins.
            sSql = sSql & " And ('" & myVersaoApp & "' > COALESCE (Aplicacao_UltimaVersao, ''))"

            GravaAcesso = oAcesso.ExecutaSql(sSql)

        Catch ex As Exception
            GravaAcesso = False
        End Try
        oAcesso = Nothing

        Return GravaAcesso
    End Function

    ''' <summary>
    ''' Links this machine to a licence chosen by the password typed by the user. It fails with a
    ''' Mensagem when the prompt is disabled or left blank, or when the password matches no licence,
    ''' the seat limit would be exceeded or the licence has expired.
    ''' </summary>
    Private Function RegistarEquipamento() As Boolean
        Dim sSenha As String = String.Empty
        Dim sSql As String = String.Empty
        Dim oDt As DataTable
        Dim iNumeroDePostos As Integer = 0
        Dim iNumeroPermitido As Integer = 0
        ' bNaoPedeLicenca makes an unregistered machine fail quietly without showing the prompt;
        ' Mensagem is left unchanged.
        If mybNaoPedelicenca Then
            Return False
        End If
        sSenha = InputBox("Introduza  senha de Licenciamento", "Licenciamento")
        If sSenha.Trim = "" Then
            myMensagem = "Nao foi introduzida a senha de licenciamento"
            Return False
        End If
        ' Doubling single quotes keeps a quote typed in the password inside the N'...' literal.
        sSql = "Select Licenca_Id, Licenca_Versao, Licenca_NPostos, Licenca_DataValidade FROM isi_Licenca WHERE   (Aplicacao_Id = " & myCodigoAplicacao & ") And (Licenca_Senha = N'" & sSenha.Trim.Replace("'", "''") & "')"
        Dim oAcesso As New AcessoDados
        oAcesso.ConectionString = Lig

        oDt = oAcesso.DataTable_Get(sSql)
        If oDt.Rows.Count = 0 Then
            myMensagem = "Licença indicada não existe."
            Return False

        End If
        ' Counts the machine being added: a licence with Licenca_NPostos 3 and 3 registered
        ' machines gives 4 > 3 and is refused, while 2 registered give 3 and are accepted.
        iNumeroDePostos = ContaQuantosPostos(oDt.Rows(0)("Licenca_Id")) + 1
        iNumeroPermitido = oDt.Rows(0)("Licenca_NPostos")
        If iNumeroDePostos > iNumeroPermitido Then
            myMensagem = "Número de postos ultapassado."
            Return False
        End If

        ' A date with no time part converts to midnight, so the licence stops working as soon as
        ' its expiry day begins.
        Dim dDataValidade As Date = CDate(oDt.Rows(0)("Licenca_DataValidade"))
        If Now > dDataValidade Then
            myMensagem = "Data de validade ultrapassada."
            Return False
        End If


        sSql = "INSERT INTO isi_Equipamentos (Aplicacao_Id,Licenca_Id, Equipamento_MotherBoard_SerialNumber, Equipamento_Processador_SerialNumber, Equipamento_Disco_SerialNumber, Equipamento_NomeMaquina)"
        sSql = sSql & " VALUES   "

        ' The new row stores the same three ids that Verifica searches for, so the next check
        ' finds this machine directly. The machine name is stored for reference only.
        sSql = sSql & "(" & myCodigoAplicacao & "," & oDt.Rows(0)("Licenca_Id") & ", N'" & myMotherBoardId & "',  N'" & myCpuId & "', N'" & myHdId & "','" & GetNomeMaquina() & "')"

        oAcesso.ExecutaSql(sSql)
        oAcesso = Nothing
        myMensagem = ""
        Return True
    End Function
    ''' <summary>
    ''' Decides between first registration and a normal licence check, depending on whether this
    ''' exact hardware is already recorded for the application.
    ''' </summary>
    Private Function Verifica() As Boolean
        Dim dvn As DataTable
        Dim oAcesso As New AcessoDados
        Dim sSql As String = String.Empty
        oAcesso.ConectionString = Lig

        sSql = "SELECT Licenca_Id FROM isi_Equipamentos "
        sSql = sSql & " WHERE (Aplicacao_Id =" & myCodigoAplicacao & ") And "
        sSql = sSql & " ((Equipamento_Processador_SerialNumber = N'" & myCpuId & "') "
        sSql = sSql & " and "
        sSql = sSql & " (Equipamento_MotherBoard_SerialNumber = N'" & myMotherBoardId & "') "
        sSql = sSql & " And "
        sSql = sSql & "  (Equipamento_Disco_SerialNumber = N'" & myHdId & "'))"

        dvn = oAcesso.DataTable_Get(sSql)
        If dvn.Rows.Count = 0 Then
            ' Unknown hardware goes to registration, which may prompt the user for the licence
            ' password.
            Verifica = RegistarEquipamento()
        Else
            Verifica = VerificarLicenca(dvn.Rows(0).Item(0))
        End If

        oAcesso = Nothing


    End Function

    ''' <summary>
    ''' Checks only that the linked licence still exists and has not expired. The seat count is
    ''' checked only at registration, so machines that are already registered keep working when
    ''' Licenca_NPostos is lowered.
    ''' </summary>
    Private Function VerificarLicenca(ByVal LicencaId As Integer) As Boolean
        Dim sSql As String = String.Empty
        sSql = "SELECT Licenca_Id, Licenca_Versao, Licenca_NPostos, Licenca_DataValidade FROM isi_Licenca WHERE   (Aplicacao_Id = " & myCodigoAplicacao & ") AND (Licenca_Id = " & LicencaId & ")"

        Dim oAcesso As New AcessoDados
        oAcesso.ConectionString = Lig

        Dim oDt As DataTable
        oDt = oAcesso.DataTable_Get(sSql)
        If oDt.Rows.Count = 0 Then
            myMensagem = "Licença indicada não existe."
            Return False

        End If
        Dim dDataValidade As Date = CDate(oDt.Rows(0)("Licenca_DataValidade"))
        If Now > dDataValidade Then
            myMensagem = "Data de validade ultrapassada."
            Return False
        End If
        Return True
    End Function

    Public Event PedeSenha As EventHandler

    Private myCliente As String
    Private myCodigoAplicacao As Integer
    Private myCpuId As String
    Private myDataValidade As String
    Private myDistribuidor As String
    Private myHdId As String
    Private myMensagem As String = String.Empty
    Private myModulos As String
    ''' <summary>
    ''' Held as Object and concatenated into SQL as text, like the other two ids.
    ''' </summary>
    Private myMotherBoardId As Object
    Private myPostos As String
    Private mySenha As String = String.Empty
    Private mySenhaContinuar As Boolean = False
    Private myVersao As String
    Private myVersaoApp As String
    Private mybNaoPedelicenca As Boolean

End Class

''' <summary>
''' Shows a DataTable in a modal FrmLista grid and returns the record that is current when it
''' closes. Set Titulo and LarguraDaJanela, call Lista_Prepara, then call Lista_Mostra. Each
''' prepared form is shown once.
''' </summary>
Public Class Lista
    ''' <summary>
    ''' Passes straight through to the form, so it works only between Lista_Prepara and
    ''' Lista_Mostra; at other times oFrm is Nothing.
    ''' </summary>
    Public Property Grelha As GridGroupingControl
        Get
            Return oFrm.ListaGrid
        End Get
        Set(value As GridGroupingControl)
            oFrm.ListaGrid = value
        End Set
    End Property
    Public WriteOnly Property LarguraDaJanela As Integer
        Set(ByVal value As Integer)
            myLarguraDaJanela = value
        End Set
    End Property
    Public ReadOnly Property Retorno As Record
        Get
            Return myRecord
        End Get
    End Property


    Public WriteOnly Property Titulo As String
        Set(ByVal value As String)
            myTitulo = value
        End Set
    End Property
    Public Function Lista_Mostra() As Record
        oFrm.ShowDialog()
        ' Takes whatever record is current when the dialog closes; the dialog result is not
        ' checked, so closing the window still returns a record.
        myRecord = oFrm.ListaGrid.Table.CurrentRecord
        ' Drops the form, so showing the list again needs another Lista_Prepara.
        oFrm = Nothing
        Return myRecord

    End Function
    ''' <summary>
    ''' Creates a new form every time, with the title and width set beforehand. Always returns True.
    ''' </summary>
    Public Function Lista_Prepara(oDataTable As DataTable) As Boolean
        oFrm = New FrmLista
        oFrm.Text = myTitulo
        ' Zero, the default, keeps the form's designed width.
        If myLarguraDaJanela > 0 Then
            oFrm.Width = myLarguraDaJanela
        End If
        oFrm.ListaGrid.DataSource = oDataTable

        oFrm.Lista_Act()
        Return True

    End Function

    Private myLarguraDaJanela As Integer
    Private myRecord As Record
    Private myTitulo As String
    Private oFrm As FrmLista

End Class
