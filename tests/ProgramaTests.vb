Imports System.Xml.Linq

''' <summary>
''' The program's jobs: its start, its tables and reads, the COPE file, the weekly totals, the SQL
''' connection dialog and the licence check, against the SQL Server stand-in.
''' </summary>
Public Class ProgramaTests
    Inherits Teste
    Implements IDisposable

    ''' <summary>
    ''' Database for the test, reached through Ligacao and filled and queried with Insere and Le. It
    ''' is disposed with the test class.
    ''' </summary>
    Private ReadOnly oBd As New BaseDeDados
    ''' <summary>
    ''' Settings file that the session and the connection dialog read and write.
    ''' </summary>
    Private ReadOnly sIni As String = Path.Combine(Ajuda.PastaTemporaria(), "AdmTools.isi")

    Public Sub New()
        ' mySession is shared program state, set again for each test because xUnit builds a new
        ' instance per test.
        AdmTools.mySession = New AdmTools.cl_sessao With {.ConnectionString = oBd.Ligacao(), .FicheiroIni = sIni}
        ' Connection string for the isiLic database, which the licence and FrmMain tests later
        ' query.
        Environment.SetEnvironmentVariable("LICENCA_LIGACAO", oBd.Ligacao("isiLic"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oBd.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the first row only: the named column, or the first column when none is given,
    ''' converted to Decimal.
    ''' </summary>
    Private Shared Function Valor(ByVal dt As DataTable, Optional ByVal sColuna As String = Nothing) As Decimal
        Return CDec(If(sColuna Is Nothing, dt.Rows(0)(0), dt.Rows(0)(sColuna)))
    End Function

    <Fact>
    Public Sub ClDados_CriaAsTabelasELeAsSomas()
        Dim oDados As New AdmTools.CL_Dados
        ' ExisteTabela answers True when the table is missing.
        Assert.True(oDados.ExisteTabela("velvovo_TES_Valores_New"))
        ' Creates the three tables that the asserts below check one by one.
        oDados.CriaTabelas_Tes()
        oDados.CriaTabelas_Cope_Bancos()
        oDados.CriaTabelas_Cope_iso3166()
        Assert.False(oDados.ExisteTabela("velvovo_TES_Valores_New"))
        Assert.False(oDados.ExisteTabela("velvovo_COPE_Bancos"))
        Assert.False(oDados.ExisteTabela("velvovo_COPE_Pais_iso3166"))

        ' Of these rows, 1201's StatAc 4 debit of 7 is never counted. The 1000 of April 2 falls
        ' after both dates. The 30 credit at 15:00 on March 31 falls outside the first date.
        oBd.Insere("MovCtb", "Conta", "1201", "Ano", 2024, "Mes", 3, "DataDoc", New Date(2024, 3, 10), "DbCr", 1, "Valor", 100D, "Nat", 2, "StatAc", 1)
        oBd.Insere("MovCtb", "Conta", "1201", "Ano", 2024, "Mes", 3, "DataDoc", New Date(2024, 3, 31, 15, 0, 0), "DbCr", 2, "Valor", 30D, "Nat", 2, "StatAc", 3)
        oBd.Insere("MovCtb", "Conta", "1201", "Ano", 2024, "Mes", 4, "DataDoc", New Date(2024, 4, 2), "DbCr", 1, "Valor", 1000D, "Nat", 2, "StatAc", 1)
        oBd.Insere("MovCtb", "Conta", "1201", "Ano", 2024, "Mes", 3, "DataDoc", New Date(2024, 3, 2), "DbCr", 1, "Valor", 7D, "Nat", 2, "StatAc", 4)
        oBd.Insere("MovCtb", "Conta", "1202", "Ano", 2024, "Mes", 3, "DataDoc", New Date(2024, 3, 2), "DbCr", 1, "Valor", 9D, "Nat", 2, "StatAc", 1)
        ' Up to the day given, without its later hours, as SQL Server compares datetimes.
        Dim dt As DataTable = oDados.LerValoresContas("Conta = '1201'", "2024-03-31")
        Assert.Equal(100D, Valor(dt, "ValorDeb"))
        Assert.Equal(0D, Valor(dt, "ValorCred"))
        dt = oDados.LerValoresContas("Conta LIKE '12%'", "2024-04-01")
        ' With both accounts and up to April 1, debits are 100 plus 1202's 9, making 109, and the
        ' 30 credit now counts.
        Assert.Equal(109D, Valor(dt, "ValorDeb"))
        Assert.Equal(30D, Valor(dt, "ValorCred"))

        ' For client C1, the 400 falls after the range and the 600, the only row with VlTit, is
        ' left out, leaving 50 less 20. C2 is another client.
        oBd.Insere("Pendente", "TpTerc", 2, "Terceiro", "C1", "TpCnt", 1, "DebCred", 1, "VlPende", 50D, "VlTit", 0D, "DataPgt", New Date(2024, 3, 15))
        oBd.Insere("Pendente", "TpTerc", 2, "Terceiro", "C1", "TpCnt", 1, "DebCred", 2, "VlPende", 20D, "VlTit", 0D, "DataPgt", New Date(2024, 3, 16))
        oBd.Insere("Pendente", "TpTerc", 2, "Terceiro", "C1", "TpCnt", 1, "DebCred", 1, "VlPende", 400D, "VlTit", 0D, "DataPgt", New Date(2024, 4, 15))
        oBd.Insere("Pendente", "TpTerc", 2, "Terceiro", "C1", "TpCnt", 1, "DebCred", 1, "VlPende", 600D, "VlTit", 5D, "DataPgt", New Date(2024, 3, 15))
        oBd.Insere("Pendente", "TpTerc", 2, "Terceiro", "C2", "TpCnt", 1, "DebCred", 1, "VlPende", 800D, "VlTit", 0D, "DataPgt", New Date(2024, 3, 15))
        ' A debit counts for the client and a credit against.
        Assert.Equal(30D, Valor(oDados.LerPendentesClientes(2, "C1", "2024-03-01", "2024-03-31")))

        Dim dtSemana As DataTable = LinhasTes(New Date(2024, 3, 4), {"01_01", 1000D, 0D}, {"01_02", 200D, 100D}, {"01_99", 0D, 0D})
        Assert.True(oDados.GravaValor_New(dtSemana))
        ' Week 1 of 01_01 and 01_02 is 1000 and 200, and week 2 is 0 and 100, so the group 01
        ' totals are 1200 and 100.
        dt = oDados.CalculaTotal("01", "01_99", "2024-03-04")
        Assert.Equal(1200D, Valor(dt, "Semana1"))
        Assert.Equal(100D, Valor(dt, "Semana2"))
        ' Dates come back as dd-MM-yyyy text, the form the list dialog is filtered on below.
        Assert.Equal({"04-03-2024"}, oDados.ListaDatas().Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    ''' <summary>
    ''' Rows of velvovo_TES_Valores_New for one date: Ord, then week 1's value and the value of
    ''' weeks 2 to 5.
    ''' </summary>
    Private Shared Function LinhasTes(ByVal dData As Date, ByVal ParamArray linhas()() As Object) As DataTable
        ' Every column is left as text except Data. Descr is built from Ord, and Tipo and Imp are
        ' both 1.
        Dim dt As New DataTable
        For Each sColuna As String In {"Data", "Ord", "Descr", "Semana1", "Semana2", "Semana3", "Semana4", "Semana5", "Tipo", "Imp"}
            dt.Columns.Add(sColuna)
        Next
        dt.Columns("Data").DataType = GetType(Date)
        For Each l In linhas
            ' l(1) fills Semana1, and l(2) fills Semana2 to Semana5.
            dt.Rows.Add(dData, l(0), "Linha " & l(0), l(1), l(2), l(2), l(2), l(2), 1, 1)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub AtualizaTotais_RefazAsLinhasDerivadasETransportaOSaldo()
        Dim oDados As New AdmTools.CL_Dados
        oDados.CriaTabelas_Tes()
        ' Entered lines of groups 01, 02 and 04. Each 99 line added below is a total that starts
        ' at zero and is recomputed.
        Dim lOrd As New List(Of Object()) From {
            New Object() {"01_01", 1000D, 0D}, New Object() {"01_02", 200D, 100D}, New Object() {"02_01_99", 50D, 50D}, New Object() {"02_02", 25D, 25D},
            New Object() {"04_01_01", 100D, 100D}, New Object() {"04_02_01", 10D, 10D}, New Object() {"04_03_01", 5D, 5D}, New Object() {"04_04_01", 1D, 1D}}
        For Each sDerivada As String In {"01_99", "02_99", "03_99", "04_01_99", "04_02_99", "04_03_99", "04_04_99", "04_99", "05_99"}
            lOrd.Add(New Object() {sDerivada, 0D, 0D})
        Next
        Assert.True(oDados.GravaValor_New(LinhasTes(New Date(2024, 3, 4), lOrd.ToArray)))
        ' An earlier date, so the list holds two dates and the filter has to pick one.
        oDados.GravaValor_New(LinhasTes(New Date(2024, 2, 26), New Object() {"01_01", 1D, 1D}))

        ' As the menu does it: the date is picked from the list of processed dates.
        Ajuda.QuandoAbrir(Of Geral.FrmLista)(Sub(f)
                                                 ' Filters the Data column on March 2024 and
                                                 ' double-clicks the first row left.
                                                 Ajuda.Filtra(f.ListaGrid, "Data", "03-2024")
                                                 Ajuda.DuploClique(f.ListaGrid, 0)
                                             End Sub)
        Dim sData As String = New AdmTools.Cl_Listas().DatasProc()
        Assert.Equal("04-03-2024", sData)
        ' Recomputes the derived lines for that date, carrying each week's closing balance into
        ' the next week's 01_01.
        AdmTools.AtualizaTotais(sData)

        Dim dt As DataTable = oDados.LerValoresTES("2024-03-04")
        ' Returns the five weekly values of one Ord line.
        Dim Semanas = Function(sOrd As String) Enumerable.Range(1, 5).Select(Function(i) CDec(dt.Select("Ord='" & sOrd & "'")(0)("Semana" & i))).ToArray
        ' Week 1: 01_99 = 1000 + 200 = 1200, 02_99 = 50 + 25 = 75, 03_99 = 1275, 04_99 = 100 + 10
        ' + 5 + 1 = 116, and 05_99 = 1159. Week 2 starts 01_01 at 1159 and adds 01_02's 100,
        ' giving 01_99 = 1259. Week 1's own 01_01 is not compared.
        Assert.Equal({1159D, 1218D, 1277D, 1336D}, Semanas("01_01").Skip(1))
        Assert.Equal({1200D, 1259D, 1318D, 1377D, 1436D}, Semanas("01_99"))
        Assert.Equal({75D, 75D, 75D, 75D, 75D}, Semanas("02_99"))
        ' 03_99 is the 01 total plus 02_99.
        Assert.Equal({1275D, 1334D, 1393D, 1452D, 1511D}, Semanas("03_99"))
        Assert.Equal({100D, 100D, 100D, 100D, 100D}, Semanas("04_01_99"))
        Assert.Equal({116D, 116D, 116D, 116D, 116D}, Semanas("04_99"))
        ' 05_99 is 03_99 less 04_99, and each week's is the next week's 01_01.
        Assert.Equal({1159D, 1218D, 1277D, 1336D, 1395D}, Semanas("05_99"))
    End Sub

    <Fact>
    Public Sub Cope_EscreveOFicheiroDoMes()
        Dim oDados As New AdmTools.CL_Dados
        oDados.CriaTabelas_Cope_Bancos()
        oDados.CriaTabelas_Cope_iso3166()
        ' NumContr names the output file and fills npc.
        oBd.Insere("Empresa", "Nome", "Exemplo Lda", "NumContr", "501234567")
        ' Countries are ES and FR in the program's tables and ESP and FRA in the iso3166 table,
        ' and the file shows the latter.
        oBd.Insere("Paises", "Cod", "ES", "CodIntra", "ES")
        oBd.Insere("Paises", "Cod", "FR", "CodIntra", "FR")
        oBd.Insere("velvovo_COPE_Pais_iso3166", "Pais", "ESP", "Nome", "Espanha", "CodSage", "ES")
        oBd.Insere("velvovo_COPE_Pais_iso3166", "Pais", "FRA", "Nome", "França", "CodSage", "FR")
        oBd.Insere("velvovo_COPE_Bancos", "BancoSage", "B1", "CodBanco", "0033")
        oBd.Insere("Clientes", "Codigo", "C1", "Nome", "Cliente Um", "NContrib", "ESX1", "Pais", "ES")
        oBd.Insere("Clientes", "Codigo", "C2", "Nome", "Client Deux", "NContrib", "FR22", "Pais", "FR")
        oBd.Insere("Fornec", "Codigo", "F1", "Nome", "Proveedor", "NContrib", "ESF9", "Pais", "ES")
        ' Receipts from the two clients and a payment to the supplier in March 2024.
        For Each d In {New Object() {2, "C1", 1, 5, 1500.5D, 0.5D, "EUR"}, New Object() {2, "C2", 2, 10, 800D, 0D, "USD"}, New Object() {1, "F1", 3, 12, 300D, 0D, "EUR"}}
            oBd.Insere("DocccCab", "TpTerc", d(0), "TpDoc", "RE", "SeriePgt", "A", "NumDoc", d(2), "Terceiro", d(1), "Data", New Date(2024, 3, d(3)), "Ano", 2024,
                       "VlRegul", d(4), "VlDesc", d(5), "BncEmp", "B1", "Moeda", d(6), "NVias", 0, "AreaG", 6, "NatConta", 1, "SinalCt", 2)
        Next
        ' Invoices before the month's end, which make the positions.
        ' France has one row only, the receipt, so its position shows whether it keeps its own currency.
        For Each d In {New Object() {2, "C1", 1, 2000D, "EUR"}, New Object() {1, "F1", 3, 250D, "EUR"}}
            ' C1's position of 499 is the 2000 invoice less the 1500.5 and 0.5 of its receipt. The
            ' supplier's 50 is the 300 paid less the 250 invoiced.
            oBd.Insere("docgccab", "TpTerc", d(0), "TpDoc", "FA", "Serie", "A", "NumDoc", d(2), "Terceiro", d(1), "Data", New Date(2024, 2, 20), "TotDocMB", d(3),
                       "Moeda", d(4), "NVias", 0, "AreaG", 4, "NatConta", 0, "SinalCt", 1)
        Next

        Dim sPasta As String = Ajuda.PastaTemporaria() & "/"
        Dim lMensagens As New List(Of String)
        Dim sPastaMostrada As String = Nothing
        ' First with no folder, then with no year, then with both; the folder is saved and shown
        ' at the next opening.
        Ajuda.QuandoAbrir(Of AdmTools.FrmCopeProc)(Sub(f)
                                                       f.Tb_Ano.Text = "2024"
                                                       f.Cb_Meses.SelectedIndex = 2
                                                       Ajuda.FecharMensagem(lMensagens)
                                                       f.Bt_Conf.PerformClick()
                                                       f.Tb_Folder.Text = sPasta
                                                       f.Tb_Ano.Text = " "
                                                       Ajuda.FecharMensagem(lMensagens)
                                                       f.Bt_Conf.PerformClick()
                                                       f.Tb_Ano.Text = "2024"
                                                       f.Cb_Meses.SelectedIndex = 2
                                                       Ajuda.FecharMensagem(lMensagens)
                                                       ' The third click has folder, year and month all
                                                       ' set, and writes the file.
                                                       f.Bt_Conf.PerformClick()
                                                       f.Bt_sair.PerformClick()
                                                   End Sub)
        Using f As New AdmTools.FrmCopeProc
            f.ShowDialog()
        End Using
        ' A second opening, only to see which folder it shows.
        Ajuda.QuandoAbrir(Of AdmTools.FrmCopeProc)(Sub(f)
                                                       sPastaMostrada = f.Tb_Folder.Text
                                                       f.Bt_sair.PerformClick()
                                                   End Sub)
        Using f As New AdmTools.FrmCopeProc
            f.ShowDialog()
        End Using

        Assert.Equal(3, lMensagens.Count)
        ' The folder comes back with a backslash appended to the one typed.
        Assert.Equal(sPasta & "\", sPastaMostrada)
        Dim oXml As XDocument = XDocument.Load(Path.Combine(sPasta, "501234567_03_2024.xml"))
        Assert.Equal("501234567", oXml.Root.Element("controlo").Element("reportante").Element("npc").Value)
        Dim lRegistos = oXml.Root.Element("reporte").Elements("registo").ToList
        ' Three flow records, then three month-end positions.
        Assert.Equal({"1", "2", "3", "4", "5", "6"}, lRegistos.Select(Function(r) r.Element("id_reg").Value))
        ' Joins the compared fields. The last is the due date when there is one, otherwise the
        ' counterparty: the three-letter country, an underscore and the tax number.
        Dim Campos = Function(r As XElement) String.Join("|", r.Element("data_ref").Value, r.Descendants("montante").Single.Value, r.Descendants("divisa").Single.Value,
                                                         r.Descendants("cod_estat").Single.Value, r.Descendants("tipo_valor").Single.Value, r.Descendants("pais_contraparte").Single.Value,
                                                         If(r.Descendants("data_vencimento").SingleOrDefault?.Value, r.Descendants("contraparte").Single.Value))
        Dim lEsperados As String() = {
            "20240305|1500.0000|EUR|A1010|E|ESP|ESP_ESX1",
            "20240310|800.0000|USD|A1010|E|FRA|FRA_FR22",
            "20240312|300.0000|EUR|A1010|S|ESP|ESP_ESF9",
            "20240331|499.0000|EUR|N1011|P|ESP|20240430",
            "20240331|800.0000|USD|N2011|P|FRA|20240430",
            "20240331|50.0000|EUR|N2011|P|ESP|20240430"}
        ' Dropping .0000 on both sides makes the comparison independent of how many decimals the
        ' amount is written with.
        Assert.Equal(lEsperados.Select(Function(s) s.Replace(".0000", "")), lRegistos.Select(Function(r) Campos(r).Replace(".0000", "")))
    End Sub
    ''' <summary>
    ''' Fills the SQL connection dialog as a user does: server, user, password (leaving the box
    ''' lists the server's databases), then the database, and Confirmar.
    ''' </summary>
    Private Sub PreencheLigacao(ByVal lBases As List(Of String))
        Ajuda.QuandoAbrir(Of Geral.frmSql)(Sub(f)
                                               ' Server given as host,port, the SQL Server form for
                                               ' a port other than the default.
                                               f.cb_Servidor.Text = "127.0.0.1," & oBd.Porta
                                               f.campo_username.Text = "sa"
                                               f.campo_password.Focus()
                                               f.campo_password.Text = "segredo"
                                               f.cb_BaseDeDados.Focus()
                                               ' Items are read after leaving the password box has
                                               ' filled the list.
                                               lBases.AddRange(f.cb_BaseDeDados.Items.Cast(Of String))
                                               f.cb_BaseDeDados.Text = "DEMO"
                                               f.btConfirmar.PerformClick()
                                           End Sub)
    End Sub

    <Fact>
    Public Sub Ligacao_GravaEMostraOQueGravou()
        Dim lBases As New List(Of String)
        PreencheLigacao(lBases)
        ' Connection_Show opens the dialog that PreencheLigacao fills and returns True after
        ' Confirmar.
        Assert.True(New Geral.cl_SqlConnection().Connection_Show(sIni))
        Assert.Equal({"DEMO", "isiLic"}, lBases)
        Dim oIni As New Geral.ini With {.FicheiroIni = sIni}
        ' The password is not stored as typed.
        Assert.NotEqual("segredo", oIni.Ler("SQL", "Password"))
        Dim sLigacao As String = "", sServidor As String = "", sUser As String = "", sPassword As String = "", sBase As String = ""
        ' LigacaoBaseDados reads the file back, returning the password decoded and the database
        ' chosen.
        Assert.True(New Geral.Base().LigacaoBaseDados(sLigacao, sServidor, sUser, sPassword, sBase, sIni))
        Assert.Equal("segredo|DEMO", sPassword & "|" & sBase)

        ' Opened again, it shows what was saved even though the server browse fails here; a server
        ' that does not answer shows why and keeps the list; Sair leaves the file as it was.
        Dim sAntes As String = File.ReadAllText(sIni)
        Dim sVisto As String = Nothing
        Dim lMensagens As New List(Of String)
        Ajuda.QuandoAbrir(Of Geral.frmSql)(Sub(f)
                                               sVisto = String.Join("|", f.cb_Servidor.Text, f.campo_username.Text, f.campo_password.Text, f.cb_BaseDeDados.Text)
                                               ' A port with nothing listening, so browsing fails
                                               ' and shows one message, which FecharMensagem
                                               ' collects.
                                               f.cb_Servidor.Text = "127.0.0.1," & Ajuda.PortaLivre()
                                               Ajuda.FecharMensagem(lMensagens)
                                               f.campo_password.Focus()
                                               f.cb_BaseDeDados.Focus()
                                               ' The list still holds the 2 databases from before.
                                               sVisto &= "|" & f.cb_BaseDeDados.Items.Count
                                               f.btSair.PerformClick()
                                           End Sub)
        Assert.False(New Geral.cl_SqlConnection().Connection_Show(sIni))
        Assert.Equal("127.0.0.1," & oBd.Porta & "|sa|segredo|DEMO|2", sVisto)
        Assert.Equal({"Ligação ao servidor SQL"}, lMensagens)
        Assert.Equal(sAntes, File.ReadAllText(sIni))
        ' Ligacaodados_Criar opens the same dialog, and Sair makes it return False as well.
        Ajuda.QuandoAbrir(Of Geral.frmSql)(Sub(f) f.btSair.PerformClick())
        Assert.False(New Geral.Base().Ligacaodados_Criar(sIni))
        Assert.Equal(sAntes, File.ReadAllText(sIni))
    End Sub

    <Fact>
    Public Sub Licenca_RecusadaPeloServidorDeLicencas()
        ' Application 63 is asked for, and no licence is found for it.
        Dim oLicenca As New Geral.Licenca With {.Aplicacao = 63, .VersaoApp = "1.0.0.0", .bNaoPedeLicenca = True}
        Assert.False(oLicenca.VerificaLicenca())
        Assert.False(oLicenca.Info())
        Assert.Equal("Não foi possivel encontrar a licença.", oLicenca.Mensagem)
        ' The access was recorded on the stand-in, and no equipment was registered.
        Assert.Equal(1, oBd.Le("SELECT COUNT(*) FROM isi_Acesso WHERE Aplicacao_Id = 63", "isiLic").Rows(0)(0))
        Assert.Equal(0, oBd.Le("SELECT COUNT(*) FROM isi_Equipamentos", "isiLic").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub FrmMain_LigaRegistaCriaTabelasEFechaSemLicenca()
        ' With nothing configured the connection dialog opens; then the licence asks for its
        ' password, gets none, and the program shows why and closes.
        PreencheLigacao(New List(Of String))
        Dim lMensagens As New List(Of String)
        ' For any form of type Form, its caption is recorded, FecharMensagem is armed for the
        ' message that follows, and the form is closed with no password given.
        Ajuda.QuandoAbrir(Of Form)(Sub(f)
                                       lMensagens.Add(f.Text)
                                       Ajuda.FecharMensagem(lMensagens)
                                       f.Close()
                                   End Sub, "Form")
        Dim oMain As New AdmTools.FrmMain
        ' DoEvents lets the start-up run to its end before the checks.
        oMain.Show()
        Application.DoEvents()

        ' The licence form's caption first, then the entry FecharMensagem took from the message
        ' shown.
        Assert.Equal({"Licenciamento", "Adm Tools"}, lMensagens)
        Assert.False(oMain.Visible)
        Assert.False(AdmTools.mySession.Licenciado)
        Assert.True(AdmTools.mySession.VersaoDemo)
        Assert.Equal("DEMO", AdmTools.mySession.NomeBaseDados)
        ' The program registered itself as number 63 in isi_sistema.
        Assert.Equal(1, oBd.Le("SELECT COUNT(*) FROM isi_sistema WHERE Numero = 63").Rows(0)(0))
        Dim lTabelas = oBd.Le("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))
        ' The tables created at start-up must be present, whatever else exists.
        Assert.Subset(lTabelas.ToHashSet, New HashSet(Of String) From {"velvovo_TES_Valores_New", "velvovo_COPE_Bancos", "velvovo_COPE_Pais_iso3166"})
    End Sub
End Class
