''' <summary>
''' The settings file: Geral.ini and AcessoDados read back what they write, through the INI
''' stand-in that replaces the Windows functions.
''' </summary>
Public Class IniTests
    Inherits Teste

    <Fact>
    Public Sub Ini_LeOQueEscreve_SimplesEEncriptado()
        ' The folder "pasta nova" does not exist yet, so Escrever must create it.
        Dim sFicheiro As String = Path.Combine(Ajuda.PastaTemporaria(), "pasta nova", "teste.isi")
        Dim oIni As New Geral.ini
        oIni.FicheiroIni = sFicheiro
        Assert.True(oIni.Escrever("SQL", "Servidor", "127.0.0.1,1433"))
        oIni.Escrever("SQL", "Empresa", "DEMO")
        oIni.Escrever("SQL", "Username", "sa")
        ' Section and key in other case, with True so the value is encoded; the later Servidor
        ' write replaces the first.
        oIni.Escrever("sql", "password", "segredo", True)
        oIni.Escrever("SQL", "Servidor", "outro")

        Assert.Equal("outro", oIni.Ler("Sql", "SERVIDOR"))
        Assert.Equal("segredo", oIni.Ler("SQL", "Password", True))
        ' Without the flag Ler returns the encoded text as stored.
        Assert.NotEqual("segredo", oIni.Ler("SQL", "Password"))
        Assert.Equal("", oIni.Ler("SQL", "NaoExiste"))
        ' Writes under SQL, sql and Sql all went into a single section header.
        Assert.Equal(1, File.ReadAllLines(sFicheiro).Count(Function(l) l.Trim.ToUpper = "[SQL]"))

        Dim oInfo = oIni.SQLConnectionInfo()
        Assert.Equal("outro", oInfo.Servidor)
        Assert.Equal("DEMO", oInfo.BaseDeDados)
        Assert.Equal("sa", oInfo.Utilizador)
        Assert.Equal("segredo", oInfo.Password)
        ' The connection string is built from the same section's keys.
        Assert.Contains("data source=outro; initial catalog=DEMO;", oIni.Get_ConnectionString("SQL"))
        Assert.Contains("password=segredo;", oIni.Get_ConnectionString("SQL"))
    End Sub

    <Fact>
    Public Sub AcessoDados_IniLerEscrever()
        Dim oAcesso As New Geral.AcessoDados
        ' No file is named here; keys match whatever their case, and a missing one gives an empty
        ' string.
        Assert.True(oAcesso.ini_Escrever("Diversos", "Local", "/tmp/cope/"))
        Assert.Equal("/tmp/cope/", oAcesso.ini_Ler("diversos", "LOCAL"))
        Assert.Equal("", oAcesso.ini_Ler("Diversos", "Outro"))
    End Sub
End Class
