<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a PUBLIC folder of their own, temporary folders, free ports, the
''' SMTP server, and answers to the dialogs that the code opens.
''' </summary>
Public Module Ajuda
    Private sPublic As String

    Public Function PastaTemporaria() As String
        Dim sPasta As String = Path.Combine(Path.GetTempPath(), "admtools-testes", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sPasta)
        Return sPasta
    End Function

    ''' <summary>
    ''' PUBLIC is where the program and the library keep their settings file and logs.
    ''' </summary>
    Public Sub Preparar()
        If sPublic IsNot Nothing Then Return
        sPublic = PastaTemporaria()
        Environment.SetEnvironmentVariable("PUBLIC", sPublic)
        ' A message box that no test expects is closed after a while, so that a run never hangs
        ' on one; the test then fails on what the code returned.
        Dim oVigia As New Threading.Thread(Sub()
                                               Do
                                                   Threading.Thread.Sleep(15000)
                                                   For Each f As Form In Application.OpenForms.OfType(Of Form).ToList
                                                       If f.GetType.Name = "MessageBoxForm" Then f.BeginInvoke(New Action(AddressOf f.Close))
                                                   Next
                                               Loop
                                           End Sub) With {.IsBackground = True}
        oVigia.Start()
    End Sub

    ''' <summary>
    ''' Runs acao on the first visible form of type T as soon as it shows: this is how the tests
    ''' answer the dialogs that the code opens with ShowDialog. sTipo narrows it to forms whose
    ''' type has that name (the message box's form is not public). Stopping the timer that it
    ''' returns stops the wait.
    ''' </summary>
    Public Function QuandoAbrir(Of T As Form)(ByVal acao As Action(Of T), Optional ByVal sTipo As String = Nothing) As Timer
        Dim oTimer As New Timer With {.Interval = 50}
        Dim lJaAbertas As List(Of T) = Application.OpenForms.OfType(Of T)().ToList
        AddHandler oTimer.Tick, Sub()
                                    Dim oForm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso Not lJaAbertas.Contains(f) AndAlso (sTipo Is Nothing OrElse f.GetType.Name = sTipo))
                                    If oForm Is Nothing Then Return
                                    oTimer.Stop()
                                    oTimer.Dispose()
                                    acao(oForm)
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    ''' <summary>
    ''' Closes the next message box (MsgBox) and counts it in lMensagens.
    ''' </summary>
    Public Function FecharMensagem(ByVal lMensagens As List(Of String)) As Timer
        Return QuandoAbrir(Of Form)(Sub(f)
                                        lMensagens.Add(f.Text)
                                        f.Close()
                                    End Sub, "MessageBoxForm")
    End Function

    ''' <summary>
    ''' The checkout's root folder, where AdmTools.sln is.
    ''' </summary>
    Public Function Raiz() As String
        Dim sPasta As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sPasta, "AdmTools.sln"))
            sPasta = Path.GetDirectoryName(sPasta.TrimEnd("/"c))
        Loop
        Return sPasta
    End Function

    ''' <summary>
    ''' What a user's double-click on a row (from 0) of the list's grid does.
    ''' </summary>
    Public Sub DuploClique(ByVal oGrelha As Control, ByVal iLinha As Integer)
        Dim oTabela As DataGridView = oGrelha.Controls.OfType(Of DataGridView)().First()
        GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oTabela, {New DataGridViewCellEventArgs(0, iLinha)})
    End Sub

    ''' <summary>
    ''' Types into the filter bar over a column of the list's grid; returns the rows then shown.
    ''' </summary>
    Public Function Filtra(ByVal oGrelha As Control, ByVal sColuna As String, ByVal sTexto As String) As Integer
        CType(oGrelha.Controls.Find("filter_" & sColuna, True)(0), TextBox).Text = sTexto
        Return oGrelha.Controls.OfType(Of DataGridView)().First().Rows.Count
    End Function

    Public Function PortaLivre() As Integer
        Dim oEscuta As New TcpListener(IPAddress.Loopback, 0)
        oEscuta.Start()
        PortaLivre = CType(oEscuta.LocalEndpoint, IPEndPoint).Port
        oEscuta.Stop()
    End Function

    ''' <summary>
    ''' Debian's SMTP server on a free port, writing each message that arrives under sPasta/new.
    ''' </summary>
    Public Function ServidorSmtp(ByRef sPasta As String, ByRef iSmtp As Integer) As Process
        iSmtp = PortaLivre()
        sPasta = Path.Combine(PastaTemporaria(), "caixa")
        Dim oSmtp As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & iSmtp & " -c aiosmtpd.handlers.Mailbox " & sPasta) With {.UseShellExecute = False})
        EsperaPorta(iSmtp)
        Return oSmtp
    End Function

    Public Sub EsperaPorta(ByVal iPortaServidor As Integer)
        For i As Integer = 1 To 100
            Try
                Using oCliente As New TcpClient("127.0.0.1", iPortaServidor)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("Nada escuta em " & iPortaServidor)
    End Sub

    ''' <summary>
    ''' The messages that the SMTP server received, each as its text.
    ''' </summary>
    Public Function MensagensRecebidas(ByVal sPasta As String) As List(Of String)
        Return Directory.GetFiles(Path.Combine(sPasta, "new")).Select(Function(f) File.ReadAllText(f)).ToList
    End Function

End Module

''' <summary>
''' Every test class starts from here, so that PUBLIC is set before the code reads it.
''' </summary>
Public MustInherit Class Teste
    Protected Sub New()
        Ajuda.Preparar()
    End Sub
End Class

''' <summary>
''' A SQL Server stand-in of the test's own, on a new data folder, so that every test starts from
''' the empty databases that the stand-in's schema scripts make.
''' </summary>
Public Class BaseDeDados
    Implements IDisposable

    Private ReadOnly oServidor As Process
    Public ReadOnly Porta As Integer = Ajuda.PortaLivre()

    Public Sub New()
        Dim sExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe")
        oServidor = Process.Start(New ProcessStartInfo("mono", """" & sExe & """ """ & Ajuda.PastaTemporaria() & """ " & Porta) With {.UseShellExecute = False})
        Ajuda.EsperaPorta(Porta)
    End Sub

    Public Function Ligacao(Optional ByVal sBaseDados As String = "DEMO") As String
        Return "Data Source=127.0.0.1," & Porta & ";Initial Catalog=" & sBaseDados & ";Persist Security Info=True;User ID=sa;Password=segredo"
    End Function

    ''' <summary>
    ''' Inserts one row: the column names and their values in turn.
    ''' </summary>
    Public Sub Insere(ByVal sTabela As String, ByVal ParamArray colunasEValores() As Object)
        Using oLigacao As New SqlClient.SqlConnection(Ligacao())
            oLigacao.Open()
            Dim oComando As SqlClient.SqlCommand = oLigacao.CreateCommand()
            Dim lColunas As New List(Of String)
            For i As Integer = 0 To colunasEValores.Length - 1 Step 2
                lColunas.Add(CStr(colunasEValores(i)))
                oComando.Parameters.AddWithValue("@p" & i, colunasEValores(i + 1))
            Next
            oComando.CommandText = "INSERT INTO " & sTabela & " (" & String.Join(",", lColunas) & ") VALUES (" & String.Join(",", lColunas.Select(Function(c, i) "@p" & i * 2)) & ")"
            oComando.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Le(ByVal sSql As String, Optional ByVal sBaseDados As String = "DEMO") As DataTable
        Le = New DataTable
        Using oAdaptador As New SqlClient.SqlDataAdapter(sSql, Ligacao(sBaseDados))
            oAdaptador.Fill(Le)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlClient.SqlConnection.ClearAllPools()
        oServidor.Kill()
    End Sub
End Class
