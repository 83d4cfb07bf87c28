Imports Geral

''' <summary>
''' Main window: opens the session on the settings file, connects, registers the version, checks
''' the licence, creates the program's tables and offers the jobs in its menu.
''' </summary>
Public Class FrmMain

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = sNomeAplicacao
        AddHandler Application.Idle, AddressOf ReativaJanela
        mySession = New cl_sessao
        ' The same settings file that AcessoDados.ini_Ler builds.
        mySession.FicheiroIni = System.Environment.GetEnvironmentVariable("PUBLIC") + "\LORVENO\" + Application.ProductName + ".isi"

        ' Until the connection opens, the connection dialog is shown; Sair there ends the program.
        Do Until Ligar()
            If Not New cl_SqlConnection().Connection_Show(mySession.FicheiroIni) Then
                Fechar()
                Exit Sub
            End If
        Loop

        Dim sVersao As String = My.Application.Info.Version.ToString
        Call New Sistema().sistema(iNumeroAplicacao, sVersao, mySession.ConnectionString)

        Dim oDados As New CL_Dados
        If oDados.ExisteTabela("velvovo_TES_Valores_New") Then oDados.CriaTabelas_Tes()
        If oDados.ExisteTabela("velvovo_COPE_Bancos") Then oDados.CriaTabelas_Cope_Bancos()
        If oDados.ExisteTabela("velvovo_COPE_Pais_iso3166") Then oDados.CriaTabelas_Cope_iso3166()

        Dim oLicenca As New Licenca
        oLicenca.Aplicacao = iNumeroAplicacao
        oLicenca.VersaoApp = sVersao
        mySession.Licenciado = oLicenca.VerificaLicenca()
        mySession.VersaoDemo = Not mySession.Licenciado
        If Not mySession.Licenciado Then
            MsgBox(oLicenca.Mensagem, MsgBoxStyle.Critical, sNomeAplicacao)
            Fechar()
        End If
    End Sub

    ''' <summary>
    ''' Closes the window. Under Mono the connection dialog, which hides itself, leaves this window
    ''' disabled, and a disabled window does not close.
    ''' </summary>
    Private Sub Fechar()
        Enabled = True
        Close()
    End Sub

    ''' <summary>
    ''' Fills the session's connection from the settings file; False when nothing is configured
    ''' or the server does not answer.
    ''' </summary>
    Private Function Ligar() As Boolean
        Try
            Return New Base().LigacaoBaseDados(mySession.ConnectionString, mySession.Servidor, mySession.SqlUser, mySession.SqlPassword, mySession.NomeBaseDados, mySession.FicheiroIni)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Under Mono a dialog that ends by hiding itself (the list, the SQL connection, the report
    ''' request) leaves the window under it disabled: the newest visible window is enabled again.
    ''' </summary>
    Private Shared Sub ReativaJanela(sender As Object, e As EventArgs)
        Dim oJanela As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
        If oJanela IsNot Nothing AndAlso Not oJanela.Enabled Then oJanela.Enabled = True
    End Sub

    Private Sub mn_Cope_Click(sender As Object, e As EventArgs) Handles mn_Cope.Click
        Using oFrm As New FrmCopeProc
            oFrm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mn_AtualizarTotais_Click(sender As Object, e As EventArgs) Handles mn_AtualizarTotais.Click
        Dim sData As String = New Cl_Listas().DatasProc()
        If sData <> "" Then AtualizaTotais(sData)
    End Sub

    Private Sub mn_LigacaoSql_Click(sender As Object, e As EventArgs) Handles mn_LigacaoSql.Click
        Call New cl_SqlConnection().Connection_Show(mySession.FicheiroIni)
    End Sub

    Private Sub mn_Sair_Click(sender As Object, e As EventArgs) Handles mn_Sair.Click
        Me.Close()
    End Sub
End Class
