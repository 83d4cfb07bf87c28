' Builds a monthly XML report with root element BOP_CO for a chosen bank, year and month, and
' saves it in a folder remembered in an ini file. On load the form reads the company name and tax
' number, fills the month list and restores the saved folder. Confirming checks the folder and
' year, saves the folder, then calls DeterminaData, which sets three date fields. The per-country
' client and supplier positions and the bank receipts and payments are then read using those
' dates. If any of the three tables has rows, one registo is written per row, numbered in one
' sequence across all three sections.
Imports System.Xml
Imports Geral

Public Class FrmCopeProc
    ''' <summary>
    ''' Set to True by both the exit button and the Closing handler.
    ''' </summary>
    Private myQueroSair As Boolean = False
    ''' <summary>
    ''' Data access object used to read the company record, receipts and payments, and the client
    ''' and supplier balances.
    ''' </summary>
    Private oDados As New CL_Dados
    ''' <summary>
    ''' Filled by LerEmpresa. Both fields are empty when no company row exists.
    ''' </summary>
    Private sNomeEmpresa As String
    ''' <summary>
    ''' Used twice: as the prefix of the output file name and as the npc element of the report.
    ''' </summary>
    Private sNIFEmpresa As String
    ''' <summary>
    ''' Set by DeterminaData in yyyy-MM-dd form and passed to the balance queries as the cut-off
    ''' date.
    ''' </summary>
    Private sDataLimite As String
    ''' <summary>
    ''' Set by DeterminaData in yyyyMMdd form as the last day of the chosen month, and written as
    ''' data_ref for client and supplier rows.
    ''' </summary>
    Private sDataRef As String
    ''' <summary>
    ''' Set by DeterminaData in yyyyMMdd form one month after sDataRef, and written as
    ''' data_vencimento.
    ''' </summary>
    Private sDataVto As String

    Private Sub FrmCopeProc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Centres the form on the screen's working area, using integer division.
        Me.Top = My.Computer.Screen.WorkingArea.Height \ 2 - Me.Height \ 2
        Me.Left = My.Computer.Screen.WorkingArea.Width \ 2 - Me.Width \ 2
        Me.Icon = FrmMain.Icon
        ' Lets the form's KeyDown handler see Enter and Escape before the focused control does,
        ' which the keyboard navigation below depends on.
        Me.KeyPreview = True
        LerEmpresa()
        ' LimpaForm does not touch the folder box, so ColocaLocal can restore the folder
        ' afterwards without it being cleared.
        LimpaForm()
        ColocaLocal()
    End Sub
    Sub LimpaForm()
        ' Clearing first keeps the list at twelve months when LimpaForm runs again after
        ' processing.
        Cb_Meses.Items.Clear()
        Cb_Meses.Items.Add("Janeiro")
        Cb_Meses.Items.Add("Fevereiro")
        Cb_Meses.Items.Add("Março")
        Cb_Meses.Items.Add("Abril")
        Cb_Meses.Items.Add("Maio")
        Cb_Meses.Items.Add("Junho")
        Cb_Meses.Items.Add("Julho")
        Cb_Meses.Items.Add("Agosto")
        Cb_Meses.Items.Add("Setembro")
        Cb_Meses.Items.Add("Outubro")
        Cb_Meses.Items.Add("Novembro")
        Cb_Meses.Items.Add("Dezembro")
        ' The list index is zero-based while Month returns 1 to 12. For example, March gives 3 and
        ' selects index 2, and Bt_Conf adds 1 back to get 3.
        Cb_Meses.SelectedIndex = DateAndTime.Month(Date.Now) - 1
        Tb_Ano.Text = CStr(DateAndTime.Year(Date.Now))
        Tb_Banco.Text = ""
        Desc_Banco.Text = ""
        Tb_Banco.Select()
    End Sub

    Private Sub FrmCopeProc_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves to the next control by sending Tab. SuppressKeyPress stops the key from also
        ' reaching the focused control.
        If e.KeyData = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send("{TAB}")
        End If
        If e.KeyData = Keys.Escape Then
            e.SuppressKeyPress = True
            ' Shift+Tab moves focus back one control.
            SendKeys.Send("+{TAB}")
        End If
    End Sub

    Private Sub Bt_sair_Click(sender As Object, e As EventArgs) Handles Bt_sair.Click
        myQueroSair = True
        Me.Close()
    End Sub

    Private Sub FrmCopeProc_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        myQueroSair = True
        ' Closing is never cancelled.
        e.Cancel = False
    End Sub
    Private Sub Tb_Ano_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Tb_Ano.KeyPress
        ' Letters, punctuation and symbols are blocked, but digits and control keys such as
        ' Backspace pass. Spaces and pasted text can still get through, which is why Bt_Conf
        ' checks the year again with IsNumeric.
        If Char.IsPunctuation(e.KeyChar) Or Char.IsLetter(e.KeyChar) Or Char.IsSymbol(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub
    Sub LerEmpresa()
        ' Only the first row is used.
        Dim dt As DataTable = oDados.LerEmpresa
        If dt.Rows.Count > 0 Then
            sNomeEmpresa = dt.Rows(0).Item("Nome").ToString
            sNIFEmpresa = dt.Rows(0).Item("NumContr").ToString
        Else
            sNomeEmpresa = ""
            sNIFEmpresa = ""
        End If
    End Sub

    Private Sub bt_Bancos_Click(sender As Object, e As EventArgs) Handles bt_Bancos.Click
        Dim oListas As New Cl_Listas
        Dim BancosSel As String = String.Empty
        BancosSel = oListas.Bancos
        ' A string comparison with an empty string is true for any non-empty selection. The Tab
        ' then leaves the box, which runs the bank validation and fills the description.
        If BancosSel > "" Then
            Tb_Banco.Text = BancosSel.ToString
            Tb_Banco.Select()
            SendKeys.Send("{TAB}")
        Else
            Tb_Banco.Select()
        End If

        oListas = Nothing
    End Sub

    Private Sub Tb_Banco_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Tb_Banco.Validating
        Dim ListVal As List(Of String)
        Dim oValida As New Cl_Validacoes

        ' If the first element is "0", the description is cleared. Otherwise the second element
        ' holds the bank description. e.Cancel is never set to True, so focus can leave the box in
        ' either case.
        ListVal = oValida.Bancos(Tb_Banco.Text)
        If ListVal(0) = "0" Then
            Desc_Banco.Text = ""
        Else
            Desc_Banco.Text = ListVal(1)
            e.Cancel = False
        End If
    End Sub

    Private Sub Bt_Conf_Click(sender As Object, e As EventArgs) Handles Bt_Conf.Click
        Dim DtRecPag As DataTable
        Dim sPaisPRT As String = "PT"
        Dim sFicheiro As String
        ' A single counter across the three loops, so ids run 1, 2, 3 … through receipts and
        ' payments, then clients, then suppliers.
        Dim iIdReg As Short
        Dim sCampoTxt As String
        ' These tables are replaced inside BuildDataTableClientes through the ByRef parameter.
        Dim dtClientes As New DataTable
        Dim dtFornecedores As New DataTable

        If Tb_Folder.Text = "" Then
            MsgBox("Pasta obrigatória!", MsgBoxStyle.Information, sNomeAplicacao)
            Exit Sub
        End If
        ' The year is converted to Short below, so an empty or non-numeric year stops here.
        If Not IsNumeric(Tb_Ano.Text) Then
            MsgBox("Ano obrigatório!", MsgBoxStyle.Information, sNomeAplicacao)
            Exit Sub
        End If

        ' The folder is saved before any reading, so it persists even when no file is produced.
        GravaLocal()
        ' DeterminaData must run before the position reads and the XML writing, because they use
        ' sDataLimite, sDataRef and sDataVto.
        DeterminaData(Tb_Ano.Text, Cb_Meses.SelectedIndex + 1)
        LerPosicaoClientes(Tb_Banco.Text, sDataLimite, sPaisPRT, dtClientes)
        LerPosicaoFornecedores(Tb_Banco.Text, sDataLimite, sPaisPRT, dtFornecedores)
        ' Receipts and payments are filtered by year and month, while the balances above use the
        ' sDataLimite cut-off.
        DtRecPag = oDados.LerRecPag(Tb_Banco.Text, Tb_Ano.Text, Cb_Meses.SelectedIndex + 1, sPaisPRT)

        ' The file is written only when at least one of the three tables has rows.
        If DtRecPag.Rows.Count > 0 Or dtClientes.Rows.Count > 0 Or dtFornecedores.Rows.Count > 0 Then
            Dim settings As New XmlWriterSettings()
            settings.Indent = True

            ' The folder ends in a backslash, because EscolheFolder and ColocaLocal both append
            ' one. The month is padded, so month 3 becomes "003" and then "03", giving
            ' NIF_03_year.xml.
            sFicheiro = Tb_Folder.Text + sNIFEmpresa + "_" + Strings.Right("00" + CStr(Cb_Meses.SelectedIndex + 1), 2) + "_" + Tb_Ano.Text + ".xml"

            Using writer As XmlWriter = XmlWriter.Create(sFicheiro, settings)
                writer.WriteStartDocument()
                ' The layout is BOP_CO containing controlo (reportante/npc and periodorep/ano,
                ' mes), followed by reporte holding one registo per data row.
                writer.WriteStartElement("BOP_CO")

                writer.WriteStartElement("controlo")
                writer.WriteStartElement("reportante")
                writer.WriteStartElement("npc")
                writer.WriteString(sNIFEmpresa)
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteStartElement("periodorep")
                writer.WriteStartElement("ano")
                writer.WriteString(Tb_Ano.Text)
                writer.WriteEndElement()
                writer.WriteStartElement("mes")
                ' Unlike the file name, the month here is written without padding: "3", not "03".
                writer.WriteString(CStr(Cb_Meses.SelectedIndex + 1))
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndElement()

                writer.WriteStartElement("reporte")
                iIdReg = 0

                ' One registo per receipt or payment, dated by that row's own Data value.
                For Each dr As DataRow In DtRecPag.Rows
                    iIdReg = iIdReg + 1
                    writer.WriteStartElement("registo")
                    writer.WriteStartElement("id_reg")
                    writer.WriteString(CStr(iIdReg))
                    writer.WriteEndElement()
                    sCampoTxt = Format(dr("Data"), "yyyyMMdd")
                    writer.WriteStartElement("data_ref")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    writer.WriteStartElement("reg")
                    writer.WriteStartElement("cope")
                    sCampoTxt = "C"
                    writer.WriteStartElement("natureza_registo")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    ' The amount is turned into text using the current culture, and any comma is
                    ' swapped for a dot. For example, "1234,5" becomes "1234.5".
                    sCampoTxt = Replace(dr("VlRegul"), ",", ".")
                    writer.WriteStartElement("montante")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = dr("Moeda")
                    writer.WriteStartElement("divisa")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = "A1010"
                    writer.WriteStartElement("cod_estat")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    ' Rows of Tipo "F" are written as S; every other Tipo is written as E.
                    If dr("Tipo") = "F" Then
                        sCampoTxt = "S"
                    Else
                        sCampoTxt = "E"
                    End If
                    writer.WriteStartElement("tipo_valor")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = "I"
                    writer.WriteStartElement("tipo_conta")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = dr("CodBanco")
                    writer.WriteStartElement("id_banco")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = dr("Pais")
                    writer.WriteStartElement("pais_contraparte")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    ' The counterparty is the country code and the tax number joined by an
                    ' underscore.
                    sCampoTxt = dr("Pais") & "_" & dr("Ncontrib")
                    writer.WriteStartElement("contraparte")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                Next

                'Clientes
                For Each dr As DataRow In dtClientes.Rows
                    iIdReg = iIdReg + 1
                    writer.WriteStartElement("registo")
                    writer.WriteStartElement("id_reg")
                    writer.WriteString(CStr(iIdReg))
                    writer.WriteEndElement()
                    sCampoTxt = sDataRef
                    writer.WriteStartElement("data_ref")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    writer.WriteStartElement("reg")
                    writer.WriteStartElement("cope")
                    sCampoTxt = "C"
                    writer.WriteStartElement("natureza_registo")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    ' The amount is written without its sign. The sign chooses the statistical
                    ' code below instead.
                    sCampoTxt = Replace(Math.Abs(dr("Total")), ",", ".")
                    writer.WriteStartElement("montante")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = dr("Moeda")
                    writer.WriteStartElement("divisa")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    ' A positive total gives N1011, otherwise N2011. Zero totals never reach here,
                    ' because the aggregation drops them.
                    If dr("Total") > 0 Then
                        sCampoTxt = "N1011"
                    Else
                        sCampoTxt = "N2011"
                    End If
                    writer.WriteStartElement("cod_estat")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = "P"
                    writer.WriteStartElement("tipo_valor")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = "X"
                    writer.WriteStartElement("tipo_conta")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = dr("Pais")
                    writer.WriteStartElement("pais_contraparte")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = sDataVto
                    writer.WriteStartElement("data_vencimento")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    ' The counterparty is written as an empty element for balance rows.
                    sCampoTxt = ""
                    writer.WriteStartElement("contraparte")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                Next

                'Fornecedores
                For Each dr As DataRow In dtFornecedores.Rows
                    iIdReg = iIdReg + 1
                    writer.WriteStartElement("registo")
                    writer.WriteStartElement("id_reg")
                    writer.WriteString(CStr(iIdReg))
                    writer.WriteEndElement()
                    sCampoTxt = sDataRef
                    writer.WriteStartElement("data_ref")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    writer.WriteStartElement("reg")
                    writer.WriteStartElement("cope")
                    sCampoTxt = "C"
                    writer.WriteStartElement("natureza_registo")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = Replace(Math.Abs(dr("Total")), ",", ".")
                    writer.WriteStartElement("montante")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = dr("Moeda")
                    writer.WriteStartElement("divisa")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    ' For suppliers, a positive total gives N2011 and a negative one gives N1011.
                    If dr("Total") > 0 Then
                        sCampoTxt = "N2011"
                    Else
                        sCampoTxt = "N1011"
                    End If
                    writer.WriteStartElement("cod_estat")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = "P"
                    writer.WriteStartElement("tipo_valor")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = "X"
                    writer.WriteStartElement("tipo_conta")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = dr("Pais")
                    writer.WriteStartElement("pais_contraparte")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = sDataVto
                    writer.WriteStartElement("data_vencimento")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    sCampoTxt = ""
                    writer.WriteStartElement("contraparte")
                    writer.WriteString(sCampoTxt)
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                Next

                ' Closes reporte and then BOP_CO.
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Flush()
                writer.Close()
            End Using
        End If

        ' The message appears even when no file was written. LimpaForm then resets the month and
        ' year to today and clears the bank, but keeps the folder.
        MsgBox("Processamento Concluído!", MsgBoxStyle.Information, sNomeAplicacao)
        LimpaForm()
    End Sub

    ''' <summary>
    ''' Bt_Conf passes the year text and the month number, which are converted implicitly to Short.
    ''' </summary>
    Public Sub DeterminaData(iAno As Short, iMes As Short)
        Dim dDataInicio As Date
        Dim dDataFim As Date

        ' "01-01-" reads the same whether the culture puts the day or the month first.
        dDataInicio = CDate("01-01-" + CStr(iAno))
        ' Adding iMes months to the first of January gives the first day of the next month, so
        ' month 12 gives the first of January of the following year.
        dDataFim = DateAdd(DateInterval.Month, iMes, dDataInicio)
        sDataLimite = Format(dDataFim, "yyyy-MM-dd")
        ' Month 2 gives the last day of February (28 or 29). Month 12 gives 31 December.
        dDataFim = DateAdd(DateInterval.Day, -1, dDataFim)
        sDataRef = Format(dDataFim, "yyyyMMdd")
        ' DateAdd keeps the day number and caps it at the month's end. So after 28 February the
        ' due date is 28 March, and after 31 January it is the last day of February.
        dDataFim = DateAdd(DateInterval.Month, 1, dDataFim)
        sDataVto = Format(dDataFim, "yyyyMMdd")
    End Sub

    ''' <summary>
    ''' Control-break aggregation: consecutive rows with the same Pais are summed into one output
    ''' row carrying the currency of that group's last row. A country that reappears later, not next
    ''' to its earlier rows, produces a second output row.
    ''' </summary>
    Public Sub LerPosicaoClientes(sBnc As String, sDatalimite As String, sPaisPRT As String, ByRef myDtClientes As DataTable)
        Dim DtPos As DataTable
        Dim newRow As DataRow
        ' The start marker stops the first data row from emitting an empty group.
        Dim sPaisAtu As String = "&&T"
        Dim dTotalPais As Decimal
        Dim sMoedaAtu As String = ""

        ' Replaces the caller's table with a fresh three-column table.
        BuildDataTableClientes(myDtClientes)
        ' The closing row below is added by position, so the returned table's first three columns
        ' must be country, total and currency.
        DtPos = oDados.LerClientesAc(sBnc, sDatalimite, sPaisPRT)
        ' A closing row of no country makes the loop add the last country's total too.
        DtPos.Rows.Add("&&F", 0, "")

        For Each dr As DataRow In DtPos.Rows
            ' Traced with ES 10, ES -4, FR 5 and then the closing row. The first ES row takes the
            ' Else branch because of the start marker, giving a total of 10. The second ES row
            ' brings it to 6. FR emits ES 6 and restarts at 5. The closing row emits FR 5 and is
            ' itself never emitted.
            If dr("Pais") <> sPaisAtu And sPaisAtu <> "&&T" Then
                ' Countries whose rows net to zero are left out of the report.
                If dTotalPais <> 0 Then
                    newRow = myDtClientes.NewRow()
                    newRow("Pais") = sPaisAtu
                    newRow("Total") = dTotalPais
                    newRow("Moeda") = sMoedaAtu
                    myDtClientes.Rows.Add(newRow)
                End If
                dTotalPais = dr("Total")
                sPaisAtu = dr("Pais")
                sMoedaAtu = dr("Moeda")
            Else
                dTotalPais += dr("Total")
                sPaisAtu = dr("Pais")
                sMoedaAtu = dr("Moeda")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same aggregation as the client version, over supplier balances.
    ''' </summary>
    Public Sub LerPosicaoFornecedores(sBnc As String, sDatalimite As String, sPaisPRT As String, ByRef myDtFornecedores As DataTable)
        Dim DtPos As DataTable
        Dim newRow As DataRow
        Dim sPaisAtu As String = "&&T"
        Dim dTotalPais As Decimal
        Dim sMoedaAtu As String = ""
        ' Reuses the client table builder, since both results have the same columns.
        BuildDataTableClientes(myDtFornecedores)
        DtPos = oDados.LerFornecedoresAc(sBnc, sDatalimite, sPaisPRT)
        ' A closing row of no country makes the loop add the last country's total too.
        DtPos.Rows.Add("&&F", 0, "")

        For Each dr As DataRow In DtPos.Rows
            If dr("Pais") <> sPaisAtu And sPaisAtu <> "&&T" Then
                If dTotalPais <> 0 Then
                    newRow = myDtFornecedores.NewRow()
                    newRow("Pais") = sPaisAtu
                    newRow("Total") = dTotalPais
                    newRow("Moeda") = sMoedaAtu
                    myDtFornecedores.Rows.Add(newRow)
                End If
                dTotalPais = dr("Total")
                sPaisAtu = dr("Pais")
                sMoedaAtu = dr("Moeda")
            Else
                dTotalPais += dr("Total")
                sPaisAtu = dr("Pais")
                sMoedaAtu = dr("Moeda")
            End If
        Next
    End Sub

    ''' <summary>
    ''' ByRef is needed because the method assigns a new table to the caller's variable instead of
    ''' changing the one passed in.
    ''' </summary>
    Public Sub BuildDataTableClientes(ByRef dt As DataTable)
        dt = New DataTable()
        dt.Columns.Add("Pais", GetType(String))
        dt.Columns.Add("Total", GetType(Decimal))
        dt.Columns.Add("Moeda", GetType(String))
    End Sub

    Private Sub Bt_Folder_Click(sender As Object, e As EventArgs) Handles Bt_Folder.Click
        EscolheFolder()
    End Sub

    Sub EscolheFolder()
        ' The box is enabled only while the dialog runs. Otherwise it stays disabled, so the
        ' folder changes only through this dialog or the ini file.
        Tb_Folder.Enabled = True
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Tb_Folder.Text = FolderBrowserDialog1.SelectedPath
            ' The file name is built by plain concatenation, so a trailing backslash is ensured
            ' here.
            If Mid$(Tb_Folder.Text, Len(Tb_Folder.Text), 1) <> "\" Then
                Tb_Folder.Text = Tb_Folder.Text + "\"
            End If
        Else
            ' Cancelling clears the folder, so Bt_Conf refuses to run until a folder is chosen
            ' again.
            Tb_Folder.Text = ""
        End If
        Tb_Folder.Enabled = False
    End Sub
    Sub GravaLocal()
        Dim myIni As New ini
        myIni.FicheiroIni = mySession.FicheiroIni
        ' Stores the folder under section Diversos, key Local, of the session's ini file.
        ' ColocaLocal reads back that same key.
        myIni.Escrever("Diversos", "Local", Tb_Folder.Text, False)
        myIni = Nothing
    End Sub
    Sub ColocaLocal()
        Dim myIni As New ini
        Dim sTexto As String
        myIni.FicheiroIni = mySession.FicheiroIni
        sTexto = myIni.Ler("Diversos", "Local", False)
        myIni = Nothing
        ' When nothing is stored, the folder box keeps its current text.
        If sTexto <> "" Then
            Tb_Folder.Text = sTexto
            If Mid$(Tb_Folder.Text, Len(Tb_Folder.Text), 1) <> "\" Then
                Tb_Folder.Text = Tb_Folder.Text + "\"
            End If
        End If
        Tb_Folder.Enabled = False
    End Sub

End Class
