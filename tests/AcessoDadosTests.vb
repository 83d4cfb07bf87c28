''' <summary>
''' The library's SQL access (AcessoDados, ArquivoDigital, Sistema) against the SQL Server
''' stand-in.
''' </summary>
Public Class AcessoDadosTests
    Inherits Teste
    Implements IDisposable

    Private ReadOnly oBd As New BaseDeDados
    Private ReadOnly oAcesso As New Geral.AcessoDados

    Public Sub New()
        oAcesso.ConectionString = oBd.Ligacao()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oBd.Dispose()
    End Sub

    <Fact>
    Public Sub DataTableSet_InsereEDepoisAtualizaAMesmaLinha()
        ' One connection in the pool: each call must give its connection back.
        oAcesso.ConectionString = oBd.Ligacao() & ";Max Pool Size=1;Connect Timeout=5"
        ' ExecutaSql returns True on success; the key is the pair (Data, Ord), so both
        ' DataTable_Set calls below address one row.
        Assert.True(oAcesso.ExecutaSql("CREATE TABLE [dbo].[Saldos]( [Data] [DateTime] NOT NULL, [Ord] [nvarchar](15) NOT NULL, [Valor] [money] NULL, [Tipo] [smallint] NULL, " &
                                       "CONSTRAINT [PK_Saldos] PRIMARY KEY CLUSTERED ( [Data] ASC, [Ord] ASC )WITH (PAD_INDEX = OFF, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]"))
        ' The same SELECT is given to both DataTable_Set calls, fixing which row each one inserts
        ' or updates.
        Dim sSql As String = "SELECT * FROM Saldos WHERE Data = Convert(DateTime, '2024-03-04', 102) and Ord='01_99'"
        Dim dtNovo As New DataTable
        dtNovo.Columns.Add("Data", GetType(Date))
        dtNovo.Columns.Add("Ord", GetType(String))
        dtNovo.Columns.Add("Valor", GetType(Decimal))
        ' The table has no Tipo column, so the stored row must hold NULL there, as checked below.
        dtNovo.Rows.Add(New Date(2024, 3, 4), "01_99", 1250.5D)
        ' UltimaMensagem is the assert message, so a failed save shows the library's own error
        ' text.
        Assert.True(oAcesso.DataTable_Set(dtNovo, sSql), oAcesso.UltimaMensagem)

        Dim dt As DataTable = oAcesso.DataTable_Get(sSql)
        Assert.Equal(1250.5D, CDec(dt.Rows(0)("Valor")))
        Assert.Equal(New Date(2024, 3, 4), CDate(dt.Rows(0)("Data")))
        Assert.IsType(Of DBNull)(dt.Rows(0)("Tipo"))

        ' Changing Valor on the row read back: the save must update that row and not add a second,
        ' which the count of one row below checks.
        dt.Rows(0)("Valor") = 99.25D
        Assert.True(oAcesso.DataTable_Set(dt, sSql), oAcesso.UltimaMensagem)
        dt = oAcesso.DataTable_Get("SELECT * FROM Saldos")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(99.25D, CDec(dt.Rows(0)("Valor")))

        ' A failing query gives Nothing instead of throwing; a failing statement gives False and
        ' leaves an error text naming the table in UltimaMensagem.
        Assert.Null(oAcesso.DataTable_Get("SELECT * FROM NaoExiste"))
        Assert.False(oAcesso.ExecutaSql("DELETE FROM NaoExiste"))
        Assert.Contains("NaoExiste", oAcesso.UltimaMensagem)
    End Sub

    <Fact>
    Public Sub ExecutaSqlEmTransacao_TudoOuNada()
        ' Both inserts succeed, so both rows must be committed.
        Assert.True(oAcesso.ExecutaSqlEmTransacao(New List(Of String) From {
            "INSERT INTO Bancos (Codigo, Nome) VALUES ('B1', N'Banco Um')",
            "INSERT INTO Bancos (Codigo, Nome) VALUES ('B2', N'Banco Dois')"}))
        Dim lMensagens As New List(Of String)
        ' The second batch fails on the duplicate key B1 and opens one message box titled "Executa
        ' Sql"; FecharMensagem closes it and records that title.
        Ajuda.FecharMensagem(lMensagens)
        Assert.False(oAcesso.ExecutaSqlEmTransacao(New List(Of String) From {
            "INSERT INTO Bancos (Codigo, Nome) VALUES ('B3', N'Banco Tres')",
            "INSERT INTO Bancos (Codigo, Nome) VALUES ('B1', N'Repetido')"}))
        Assert.Equal({"Executa Sql"}, lMensagens)
        ' B3 is absent: the failed batch's first insert was rolled back together with the
        ' duplicate.
        Assert.Equal({"B1", "B2"}, oBd.Le("SELECT Codigo FROM Bancos ORDER BY Codigo").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub BulkSaveEConverteBD_GravamAsLinhas()
        Dim dt As New DataTable("Bancos")
        dt.Columns.Add("Codigo", GetType(String))
        dt.Columns.Add("Nome", GetType(String))
        dt.Rows.Add("B7", "Sete")
        dt.Rows.Add("B8", "Oito")
        ' The rows land in Bancos, the DataTable's name, as the script's last batch reads them
        ' from there.
        Assert.True(oAcesso.DataTable_BulkSave(dt))

        ' A script in batches: each one ends at a line that is just GO.
        Dim sScript As String = Path.Combine(Ajuda.PastaTemporaria(), "converte.sql")
        ' The CREATE TABLE spans two lines of one batch; the third batch copies the bulk-saved
        ' names, so by identity Id the order is uma, Sete, Oito.
        File.WriteAllLines(sScript, {"CREATE TABLE [dbo].[Notas]([Id] [int] IDENTITY(1,1) NOT NULL,", "[Texto] [nvarchar](50) NULL)", "GO", "INSERT INTO Notas (Texto) VALUES (N'uma')", "GO", "INSERT INTO Notas (Texto) SELECT Nome FROM Bancos", "GO"})
        Assert.True(oAcesso.ConverteBD(sScript))
        Assert.Equal({"uma", "Sete", "Oito"}, oBd.Le("SELECT Texto FROM Notas ORDER BY Id").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub Sistema_CriaARegistoEAtualizaAVersao()
        Dim oSistema As New Geral.Sistema
        Assert.True(oSistema.sistema(63, "1.2.3.4", oBd.Ligacao()))
        Assert.Equal("1.02.003.0004", oBd.Le("SELECT versaoEXE FROM isi_sistema WHERE Numero = 63").Rows(0)(0))
        oSistema.sistema(63, "1.10.0.0", oBd.Ligacao())
        Assert.Equal("1.10.000.0000", oBd.Le("SELECT versaoEXE FROM isi_sistema WHERE Numero = 63").Rows(0)(0))
        ' An older program only warns; the stored version stays.
        Dim lMensagens As New List(Of String)
        Ajuda.FecharMensagem(lMensagens)
        oSistema.sistema(63, "1.9.0.0", oBd.Ligacao())
        Assert.Equal({"Atenção"}, lMensagens)
        Assert.Equal("1.10.000.0000", oBd.Le("SELECT versaoEXE FROM isi_sistema WHERE Numero = 63").Rows(0)(0))

        ' The logo goes into the same row, re-encoded as PNG.
        Dim sImagem As String = Path.Combine(Ajuda.PastaTemporaria(), "logo.png")
        Using oImagem As New Drawing.Bitmap(4, 3)
            oImagem.Save(sImagem, Drawing.Imaging.ImageFormat.Png)
        End Using
        Assert.True(oAcesso.Logotipo_Add(sImagem, 63))
        Dim bLogo As Byte() = oBd.Le("SELECT Logotipo FROM isi_sistema WHERE Numero = 63").Rows(0)(0)
        ' These are the first four bytes of the PNG signature, proving the file was stored as PNG.
        Assert.Equal({&H89, &H50, &H4E, &H47}, bLogo.Take(4).Select(Function(b) CInt(b)))
        ' A path with no file gives False.
        Assert.False(oAcesso.Logotipo_Add(sImagem & ".nao", 63))
        ' A file that is no image.
        File.WriteAllText(sImagem, "texto")
        ' Run on a task with a ten-second wait, so a call that hung on a file that is no image
        ' fails the test instead of blocking the run.
        Dim oTarefa As Threading.Tasks.Task(Of Boolean) = Threading.Tasks.Task.Run(Function() oAcesso.Logotipo_Add(sImagem, 63))
        Assert.True(oTarefa.Wait(10000))
        Assert.False(oTarefa.Result)
    End Sub

    <Fact>
    Public Sub ArquivoDigital_DevolveOsMesmosBytes()
        ' One pooled connection and a five-second timeout: a call that kept its connection would
        ' make the next call time out.
        Dim oArquivo As New Geral.ArquivoDigital With {.ConnectionString = oBd.Ligacao() & ";Max Pool Size=1;Connect Timeout=5"}
        Dim sFicheiro As String = Path.Combine(Ajuda.PastaTemporaria(), "contrato.pdf")
        ' Upper bound 20000, so 20001 bytes of random data, repeatable through seed 7.
        Dim bDados(20000) As Byte
        Call New Random(7).NextBytes(bDados)
        File.WriteAllBytes(sFicheiro, bDados)

        Dim lId As Long = oArquivo.Arquivo_Add(sFicheiro)
        Assert.True(lId > 0)
        ' Adding the same file again creates a new record with a larger Id.
        Assert.True(oArquivo.Arquivo_Add(sFicheiro) > lId)
        ' The stored bytes come back in a file whose name ends with the original name, and its
        ' path is returned.
        Dim sDevolvido As String = oArquivo.Arquivo_Get(lId)
        Assert.EndsWith("contrato.pdf", sDevolvido)
        Assert.Equal(bDados, File.ReadAllBytes(sDevolvido))
        ' An Id that does not exist gives an empty string; asked twice, so a connection kept by
        ' the first miss would make the second time out.
        Assert.Equal("", oArquivo.Arquivo_Get(lId + 100))
        Assert.Equal("", oArquivo.Arquivo_Get(lId + 100))
    End Sub
End Class
