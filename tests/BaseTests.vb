''' <summary>
''' Geral.Base's checks and encoding, and the log file.
''' </summary>
Public Class BaseTests
    Inherits Teste

    <Fact>
    Public Sub VerificaNIF_ValidosEInvalidos()
        Dim oBase As New Geral.Base
        Assert.True(oBase.VerificaNIF("123456789"))
        ' Remainders 0 and 1 both give the check digit 0; remainder 10 gives 1.
        Assert.True(oBase.VerificaNIF("100000010"))
        Assert.True(oBase.VerificaNIF("500000000"))
        Assert.True(oBase.VerificaNIF("600000001"))
        Assert.False(oBase.VerificaNIF("500000001"))
        Assert.False(oBase.VerificaNIF("123456780"))
        Assert.False(oBase.VerificaNIF("12345678"))
        Assert.False(oBase.VerificaNIF("1234567890"))
        Assert.False(oBase.VerificaNIF(""))
        Assert.False(oBase.VerificaNIF("423456789"))
    End Sub

    <Fact>
    Public Sub Encripta_LidoPeloIniComoPassword()
        Dim oBase As New Geral.Base
        Dim sCodificada As String = oBase.Encripta("Pa55word")
        Assert.NotEqual("Pa55word", sCodificada)
        Assert.Equal("Pa55word", oBase.Desencripta(sCodificada))
        ' The settings files keep passwords in this form, and ini reads them back.
        Dim oIni As New Geral.ini
        oIni.FicheiroIni = Path.Combine(Ajuda.PastaTemporaria(), "c.isi")
        oIni.Escrever("Sql", "Password", sCodificada)
        Assert.Equal("Pa55word", oIni.Ler("Sql", "Password", True))
        Assert.Equal("Pa55word", oIni.SQLConnectionInfo().Password)
    End Sub

    <Fact>
    Public Sub LogEscrever_AcrescentaLinhasDatadas()
        Dim oLog As New Geral.Log_file
        Dim sFicheiro As String = Path.Combine(Ajuda.PastaTemporaria(), "isi.log")
        Assert.True(oLog.Log_escrever(sFicheiro, "primeira"))
        Assert.True(oLog.Log_escrever(sFicheiro, "segunda"))
        Dim linhas As String() = File.ReadAllLines(sFicheiro)
        Assert.Equal(2, linhas.Length)
        Assert.EndsWith(":segunda", linhas(1))
        Assert.StartsWith(Date.Today.ToString("d"), linhas(0))

        ' With no file named, the day's file under PUBLIC.
        Assert.True(oLog.Log_escrever("", "do dia"))
        Dim sDoDia As String = Environment.GetEnvironmentVariable("PUBLIC") & "\isiLog_" & Date.Today.ToString("dd-MMM-yyyy") & ".txt"
        Assert.EndsWith(":do dia", File.ReadAllLines(sDoDia).Last)
        ' A path where no file can be written.
        Assert.False(oLog.Log_escrever(Ajuda.PastaTemporaria(), "nada"))
    End Sub
End Class
