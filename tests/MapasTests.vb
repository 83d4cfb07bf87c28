''' <summary>
''' The report runner Geral.Cristal2013 on the sample report of the report engine's stand-in,
''' and the request dialog's lookup button.
''' </summary>
Public Class MapasTests
    Inherits Teste

    ''' <summary>
    ''' Printed output for the default printer is written here. The tests read it to see what would
    ''' have printed.
    ''' </summary>
    Private ReadOnly sImpresso As String = Path.Combine(Path.GetTempPath(), "impressoras", "default.txt")

    ''' <summary>
    ''' Each call deletes the previous printout first, so File.Exists and ReadAllText reflect only
    ''' this test's run. The report folder ends in a slash, as it does in the tests that replace
    ''' PercursoMapa.
    ''' </summary>
    Private Function NovoMapa(ByVal sNome As String) As Geral.Cristal2013
        If File.Exists(sImpresso) Then File.Delete(sImpresso)
        Return New Geral.Cristal2013 With {
            .PercursoMapa = Path.Combine(Ajuda.Raiz(), "stubs", "CrystalDecisions", "sample") & "/",
            .NomeDoMapa = sNome,
            .SqlServidor = "127.0.0.1", .SqlNomeBaseDados = "DEMO", .SqlUser = "sa", .SqlPassword = "segredo"}
    End Function

    <Fact>
    Public Sub ExtraiMapa_ParaAImpressora_ComOQueOPedidoMostra()
        Dim oMapa As Geral.Cristal2013 = NovoMapa("Vendas.rpt")
        Dim sAno As String = Nothing
        Dim iLoja As Integer
        ' Reads the request form's starting values before changing anything, then fills the fields
        ' and prints. Each control is found by its prefix plus the parameter name.
        Ajuda.QuandoAbrir(Of Geral.FrmMapaPedidos)(Sub(f)
                                                       sAno = f.Controls("tb_04Ano").Text
                                                       iLoja = CType(f.Controls("cb_03Loja"), ComboBox).SelectedIndex
                                                       f.Controls("tb_01Cliente").Text = "C042"
                                                       CType(f.Controls("cb_03Loja"), ComboBox).SelectedIndex = 2
                                                       f.Controls("tb_05Fornecedor").Text = "F001"
                                                       ' The _1 box is the upper end of the range, printed
                                                       ' as F001 .. F009.
                                                       f.Controls("tb_05Fornecedor_1").Text = "F009"
                                                       ' Index 1 of the state combo prints as Pendentes.
                                                       CType(f.Controls("cb_06Estado"), ComboBox).SelectedIndex = 1
                                                       f.bt_Impressora.PerformClick()
                                                   End Sub)
        Assert.True(oMapa.ExtraiMapa())

        Assert.Equal(Now.Year.ToString, sAno)
        ' A combo without a default opens on its first item.
        Assert.Equal(0, iLoja)
        Dim sTexto As String = File.ReadAllText(sImpresso)
        Assert.Contains("Mapa de Vendas", sTexto)
        Assert.Contains("servidor=127.0.0.1; base de dados=DEMO; utilizador=sa", sTexto)
        Assert.Contains("Parâmetro 01Cliente = C042", sTexto)
        ' 02Data is left untouched and prints its default, the first day of the current month.
        Assert.Contains("Parâmetro 02Data = " & DateSerial(Now.Year, Now.Month, 1).ToString("yyyy-MM-dd"), sTexto)
        ' The store combo prints the index chosen, 2.
        Assert.Contains("Parâmetro 03Loja = 2", sTexto)
        Assert.Contains("Parâmetro 04Ano = " & Now.Year, sTexto)
        Assert.Contains("Parâmetro 05Fornecedor = F001 .. F009", sTexto)
        Assert.Contains("Parâmetro 06Estado = Pendentes", sTexto)
    End Sub

    <Fact>
    Public Sub ExtraiMapa_OsCombosAbremNoValorPorDefeitoECadaCampoTemASuaLinha()
        Dim sPasta As String = Ajuda.PastaTemporaria() & "/"
        ' A report with 01Loja, numeric with defaults 0 and 1; 02Pais, text with defaults AZO and
        ' PRT; and 03Nota, a free text parameter.
        File.WriteAllText(sPasta & "Pedido.rpt", "<report title=""Pedido""><connection server=""(local)"" database=""DEMO"" />" &
            "<parameter name=""01Loja"" prompt=""01Loja"" kind=""Number""><default>0</default><default>1</default></parameter>" &
            "<parameter name=""02Pais"" prompt=""02Pais"" kind=""String""><default>AZO</default><default>PRT</default></parameter>" &
            "<parameter name=""03Nota"" prompt=""03Nota"" kind=""String"" /></report>")
        ' The companion text file gives 01Loja the labels Lisboa;Porto with Porto as default, and
        ' gives 02Pais the default PRT.
        File.WriteAllText(sPasta & "Pedido.txt", "[01Loja]" & vbLf & "ValorPorDefeito=Porto" & vbLf & "Lista=Lisboa;Porto" & vbLf & "[02Pais]" & vbLf & "ValorPorDefeito=PRT" & vbLf)
        Dim oMapa As Geral.Cristal2013 = NovoMapa("Pedido.rpt")
        oMapa.PercursoMapa = sPasta
        Dim lTopos As New List(Of Integer)
        Ajuda.QuandoAbrir(Of Geral.FrmMapaPedidos)(Sub(f)
                                                       lTopos.AddRange({"lb_01Loja", "lb_02Pais", "lb_03Nota"}.Select(Function(n) f.Controls(n).Top))
                                                       f.Controls("tb_03Nota").Text = "urgente"
                                                       f.bt_Impressora.PerformClick()
                                                   End Sub)
        Assert.True(oMapa.ExtraiMapa())

        ' One label per parameter, 30 pixels apart, starting at 30.
        Assert.Equal({30, 60, 90}, lTopos)
        Dim sTexto As String = File.ReadAllText(sImpresso)
        ' Porto is the second label of Lisboa;Porto, so the value printed is the second default,
        ' 1.
        Assert.Contains("Parâmetro 01Loja = 1", sTexto)
        Assert.Contains("Parâmetro 02Pais = PRT", sTexto)
        Assert.Contains("Parâmetro 03Nota = urgente", sTexto)
    End Sub

    <Fact>
    Public Sub ExtraiMapa_SemLigacaoTerminaComFalso()
        Dim oMapa As Geral.Cristal2013 = NovoMapa("Vendas.rpt")
        ' With an empty password and a settings file the test never writes, the report has nothing
        ' to log in with.
        oMapa.SqlPassword = ""
        oMapa.FicheiroIni = Path.Combine(Ajuda.PastaTemporaria(), "vazio.isi")
        Dim lEventos As New List(Of String)
        ' Progress messages and the end event are collected in the order they fire.
        AddHandler oMapa.Mapa_Progresso, Sub(s) lEventos.Add(s)
        AddHandler oMapa.Mapa_Termina, Sub(b) lEventos.Add("Termina:" & b)
        Dim lMensagens As New List(Of String)
        Ajuda.FecharMensagem(lMensagens)
        Assert.False(oMapa.ExtraiMapa())
        Assert.Single(lMensagens)
        ' The run stops at the database step, and the end event reports False.
        Assert.Equal({"Abrir Mapa", "Ligar o mapa a base de dados", "Termina:False"}, lEventos)
    End Sub

    <Fact>
    Public Sub ExecutaMapa_TomaOsValoresDeParametros()
        Dim oMapa As Geral.Cristal2013 = NovoMapa("Vendas.rpt")
        oMapa.Destino = Geral.Cristal2013.TipoDestino.Impressora
        ' Filling Parametros skips the request form. Names match regardless of case and row order.
        ' Each value goes in the column for its kind: a number in 1, a date in 2, text in 3 and a
        ' range's upper end in 7.
        Dim p As DataTable = oMapa.Parametros
        ' Row order differs from the report's on purpose: each parameter finds its own row.
        p.Rows.Add("06ESTADO", Nothing, Nothing, "Satisfeitos")
        p.Rows.Add("05FORNECEDOR", Nothing, Nothing, "F100", Nothing, Nothing, Nothing, "F200")
        ' 04ANO is 2023 here, where the form would default to the current year.
        p.Rows.Add("04ANO", 2023)
        p.Rows.Add("03LOJA", 1)
        p.Rows.Add("02DATA", Nothing, New Date(2024, 3, 1))
        p.Rows.Add("01CLIENTE", Nothing, Nothing, "C007")
        Assert.True(oMapa.ExecutaMapa())

        Dim sTexto As String = File.ReadAllText(sImpresso)
        Assert.Contains("Parâmetro 01Cliente = C007", sTexto)
        Assert.Contains("Parâmetro 02Data = 2024-03-01", sTexto)
        Assert.Contains("Parâmetro 03Loja = 1", sTexto)
        Assert.Contains("Parâmetro 04Ano = 2023", sTexto)
        Assert.Contains("Parâmetro 05Fornecedor = F100 .. F200", sTexto)
        Assert.Contains("Parâmetro 06Estado = Satisfeitos", sTexto)
    End Sub

    <Fact>
    Public Sub ExecutaMapa_ImpressoraEscolhida_CancelarNaoImprime()
        ' Cancel in the printer dialog returns False and prints nothing. OK returns True and the
        ' printout exists.
        For Each bImprime As Boolean In {False, True}
            Dim oMapa As Geral.Cristal2013 = NovoMapa("Vendas.rpt")
            oMapa.Destino = Geral.Cristal2013.TipoDestino.Impressora
            oMapa.PodeMudarImpressora = True
            oMapa.Parametros.Rows.Add("01CLIENTE", Nothing, Nothing, "C007")
            ' The printer dialog is matched by its type name and answered by button caption.
            Ajuda.QuandoAbrir(Of Form)(Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text = If(bImprime, "OK", "Cancel")).PerformClick(), "DialogForm")
            Assert.Equal(bImprime, oMapa.ExecutaMapa())
            Assert.Equal(bImprime, File.Exists(sImpresso))
        Next
    End Sub

    <Fact>
    Public Sub ExecutaMapa_ParaPdf_MapaSemTitulo()
        Dim sPasta As String = Ajuda.PastaTemporaria() & "/"
        ' A report with a connection but no title and no parameters.
        File.WriteAllText(sPasta & "SemTitulo.rpt", "<report><connection server=""(local)"" database=""DEMO"" /></report>")
        Dim oMapa As Geral.Cristal2013 = NovoMapa("SemTitulo.rpt")
        oMapa.PercursoMapa = sPasta
        oMapa.Destino = Geral.Cristal2013.TipoDestino.Pdf
        Dim sProposto As String = Nothing
        ' The save dialog proposes a name. With no title, that name is just the extension.
        Ajuda.QuandoAbrir(Of Form)(Sub(f)
                                       Dim oNome As ComboBox = f.Controls.OfType(Of ComboBox).First(Function(c) c.Text.EndsWith(".pdf"))
                                       sProposto = oNome.Text
                                       oNome.Text = sPasta & "mapa.pdf"
                                       f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                                   End Sub, "DialogForm")
        Assert.True(oMapa.ExecutaMapa())
        Assert.Equal(".pdf", sProposto)
        Assert.True(File.Exists(sPasta & "mapa.pdf"))
    End Sub

    <Fact>
    Public Sub Cristal_ImprimeSemPerguntarPorParametro()
        If File.Exists(sImpresso) Then File.Delete(sImpresso)
        ' Cristal takes the full report path in NomeDoMapa, and no folder is set apart from it.
        Dim oMapa As New Geral.Cristal With {.NomeDoMapa = Path.Combine(Ajuda.Raiz(), "stubs", "CrystalDecisions", "sample", "Vendas.rpt")}
        Dim lMensagens As New List(Of String)
        ' The message watcher is stopped right after the run, so only this run's messages count.
        Dim oVigia As Timer = Ajuda.FecharMensagem(lMensagens)
        Assert.True(oMapa.ExtraiMapa())
        oVigia.Stop()
        Assert.Empty(lMensagens)
        ' The value is printed without the request form opening, and no message was shown.
        Assert.Contains("Parâmetro 01Cliente = 123456789", File.ReadAllText(sImpresso))
    End Sub

    <Fact>
    Public Sub Inicializar_FalsoParaUmMapaQueNaoExiste()
        Dim lMensagens As New List(Of String)
        Ajuda.FecharMensagem(lMensagens)
        ' A missing report shows one message and returns False, while the sample report
        ' initialises.
        Assert.False(NovoMapa("NaoExiste.rpt").Inicializar())
        Assert.Single(lMensagens)
        Assert.True(NovoMapa("Vendas.rpt").Inicializar())
    End Sub
End Class
