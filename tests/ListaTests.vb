''' <summary>
''' The list picker (Geral.Lista in FrmLista) and the places that open it: Cl_Listas.Bancos and
''' the request dialog's lookup buttons.
''' </summary>
Public Class ListaTests
    Inherits Teste
    Implements IDisposable

    Private ReadOnly oBd As New BaseDeDados

    Public Sub New()
        oBd.Insere("Bancos", "Codigo", "B1", "Nome", "Banco Um")
        oBd.Insere("Bancos", "Codigo", "B2", "Nome", "Banco Dois")
        oBd.Insere("Bancos", "Codigo", "B3", "Nome", "Caixa Tres")
        ' Cl_Listas and the request dialog reach the database through this shared session.
        AdmTools.mySession = New AdmTools.cl_sessao With {.ConnectionString = oBd.Ligacao()}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oBd.Dispose()
    End Sub

    <Fact>
    Public Sub Lista_FiltraEDevolveALinhaDoDuploClique()
        Dim dt As New DataTable
        dt.Columns.Add("mykey")
        dt.Columns.Add("Nome")
        dt.Rows.Add("K1", "Alfa")
        dt.Rows.Add("K2", "Beta")
        dt.Rows.Add("K3", "Gama")
        Dim oLista As New Geral.Lista With {.Titulo = "Escolha"}
        oLista.Lista_Prepara(dt)
        ' mykey stays in each record but is hidden from the grid, so GetValue still reads it.
        oLista.Grelha.TableDescriptor.VisibleColumns.Remove("mykey")
        Dim iFiltradas As Integer
        ' Lista_Mostra blocks in ShowDialog; the handler filters on "MA" (only Gama contains it,
        ' case ignored), clears the filter, then double-clicks row 1.
        Ajuda.QuandoAbrir(Of Geral.FrmLista)(Sub(f)
                                                 iFiltradas = Ajuda.Filtra(f.ListaGrid, "Nome", "MA")
                                                 Ajuda.Filtra(f.ListaGrid, "Nome", "")
                                                 Ajuda.DuploClique(f.ListaGrid, 1)
                                             End Sub)
        ' The double-clicked row's record comes back: row 1 is K2, Beta.
        Dim oRegisto As Syncfusion.Grouping.Record = oLista.Lista_Mostra()

        Assert.Equal(1, iFiltradas)
        Assert.Equal("K2", oRegisto.GetValue("mykey"))
        Assert.Equal("Beta", oRegisto.GetValue("Nome"))
    End Sub

    <Fact>
    Public Sub Bancos_DevolveOCodigoEscolhidoOuNadaAoFechar()
        ' Row 2 of the three inserted banks is B3.
        Ajuda.QuandoAbrir(Of Geral.FrmLista)(Sub(f) Ajuda.DuploClique(f.ListaGrid, 2))
        Assert.Equal("B3", New AdmTools.Cl_Listas().Bancos())

        ' Closing the list without a choice gives an empty string.
        Ajuda.QuandoAbrir(Of Geral.FrmLista)(Sub(f) f.Close())
        Assert.Equal("", New AdmTools.Cl_Listas().Bancos())
    End Sub

    <Fact>
    Public Sub MapaPedidos_BotaoDePesquisaPreencheOCampo()
        oBd.Insere("Fornec", "Codigo", "F1", "Nome", "Fornecedor Um")
        oBd.Insere("Fornec", "Codigo", "F2", "Nome", "Fornecedor Dois")
        Dim sEscolhido As String = Nothing
        Using oPedido As New Geral.FrmMapaPedidos With {.Conection = oBd.Ligacao()}
            ' A range field: its two lookup queries, one on Bancos and one on Fornec, serve the
            ' lower and upper fields.
            oPedido.CriarCampos("02Fornecedor", "02Fornecedor", Geral.FrmMapaPedidos.TipoCampo.tx_TextBoxRange, "", "", "SELECT Codigo AS mykey, Nome FROM Bancos", "SELECT Codigo AS mykey, Nome FROM Fornec")
            Ajuda.QuandoAbrir(Of Geral.FrmMapaPedidos)(
                Sub(f)
                    ' The upper end of the range looks up its own list.
                    Dim oBotao As Button = f.Controls("bt_02Fornecedor_1")
                    ' The button is made the active control, as a user's click would leave it.
                    f.ActiveControl = oBotao
                    ' Row 1 is F2 in Fornec but B2 in Bancos, so the result shows which query the
                    ' upper end used.
                    Ajuda.QuandoAbrir(Of Geral.FrmLista)(Sub(l) Ajuda.DuploClique(l.ListaGrid, 1))
                    oBotao.PerformClick()
                    sEscolhido = f.Controls("tb_02Fornecedor_1").Text
                    ' Mono leaves the dialog disabled under a list that hid itself; FrmMain enables
                    ' it again in the program, and the test here.
                    f.Enabled = True
                    ' bt_sair ends ShowDialog so that the Using block can close the form.
                    f.bt_sair.PerformClick()
                End Sub)
            oPedido.ShowDialog()
        End Using
        Assert.Equal("F2", sEscolhido)
    End Sub
End Class
