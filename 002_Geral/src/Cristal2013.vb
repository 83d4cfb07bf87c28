' Loads a Crystal Reports file, binds it and its subreports to a SQL Server database, gives its
' parameters values and sends it to screen, printer, PDF, Excel or Word. Every run first loads the
' report (ExisteMapa), then binds it (LigarMapa), then fills parameters, then calls one To_ output
' method, all on the shared myMapa document. ExecutaMapa takes values from the Parametros table
' with no parameter window. ExtraiMapa sorts the parameter names, builds a prompt window from them
' and from an ini file named after the report, reads the window's controls back into the report
' and reports progress through the three events. Properties are write-only setters and must be set
' before either run.
Imports Geral.ini
Public Class Cristal2013
    ''' <summary>
    ''' Shown by ExisteMapa when Load throws, followed by the full path it tried in brackets.
    ''' </summary>
    Private Const ErrosCrystal_001 As String = "O mapa indicado não existe"
    ''' <summary>
    ''' Shown by LigarMapa when any of the four SQL values is blank after reading the ini file, or
    ''' when binding a connection throws.
    ''' </summary>
    Private Const ErrosCrystal_002 As String = "Não foi possivel ligar o mapa a base de dados !"

    Public ParametrosLIvres As New List(Of String)


    ''' <summary>
    ''' Raised only by ExtraiMapa: Inicia once, Progresso per stage, and Termina once with the
    ''' result on every path out, including errors.
    ''' </summary>
    Public Event Mapa_Inicia()
    Public Event Mapa_Progresso(ByVal sMensagem As String)
    Public Event Mapa_Termina(ByVal bResult As Boolean)


    Private ReadOnly myNomeExcel As String
    Private ReadOnly myNomePdf As String
    ''' <summary>
    ''' Connection string for AcessoDados queries (SELECT defaults and combo lists) and the prompt
    ''' window. It is separate from the four SQL values that LigarMapa gives the report.
    ''' </summary>
    Private myconection As String
    Private myFicheiroIni As String
    ''' <summary>
    ''' Pedir asks the user for a destination. ConstroiJanela overwrites this with the window's
    ''' choice.
    ''' </summary>
    Private myDestino As TipoDestino
    Private myImpressora As String
    Private myJanelaMae As Object
    ''' <summary>
    ''' One document shared by every method. Load, connection, parameter values and export all act
    ''' on it in turn, and the file exports close it.
    ''' </summary>
    Private myMapa As New CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private myMapaParametros As DataTable
    Private myNomeMapa As String
    Private myNomeParametros As String
    ''' <summary>
    ''' Report parameter names in sorted order, filled by OrdenarParametros and walked by
    ''' ConstroiJanela to lay out the prompt fields.
    ''' </summary>
    Private myParametros() As String
    Private myPercursoMapa As String
    ''' <summary>
    ''' True shows a PrintDialog. False prints to NomeImpressora.
    ''' </summary>
    Private myPodeMudarImpressora As Boolean
    Private mySqlNomeBaseDados As String
    Private mySqlPassword As String
    Private mySqlServidor As String
    Private mySqlUser As String

    ''' <summary>
    ''' Both windows return an integer that is stored straight into myDestino, so their codes are
    ''' read as these members, e.g. 3 as Pdf and 5 as Word.
    ''' </summary>
    Public Enum TipoDestino As Integer
        Pedir = 0
        Ecran
        Impressora
        Pdf
        Excell
        Word
    End Enum

    ''' <summary>
    ''' Used for the default and list queries of the prompt window, not for the report's own data.
    ''' </summary>
    Public WriteOnly Property Connection As String
        Set(value As String)
            myconection = value
        End Set
    End Property

    ''' <summary>
    ''' Ini file that LigarMapa reads section "Sql" from when the SQL properties are not set or are
    ''' blank.
    ''' </summary>
    Public WriteOnly Property FicheiroIni As String
        Set(value As String)
            myFicheiroIni = value
        End Set
    End Property
    Public WriteOnly Property Destino() As TipoDestino
        Set(ByVal value As TipoDestino)
            myDestino = value
        End Set
    End Property


    Public WriteOnly Property JanelaMae As Object
        Set(value As Object)
            myJanelaMae = value
        End Set
    End Property
    ''' <summary>
    ''' Also derives the per-report settings file name: "Vendas.rpt" gives "Vendas.txt", which
    ''' ConstroiJanela opens from PercursoMapa.
    ''' </summary>
    Public WriteOnly Property NomeDoMapa() As String
        Set(ByVal value As String)
            myNomeMapa = value
            myNomeParametros = Replace(myNomeMapa, ".rpt", ".txt")
        End Set
    End Property

    Public WriteOnly Property NomeImpressora As String
        Set(value As String)
            myImpressora = value
        End Set
    End Property
    ''' <summary>
    ''' Table read by ExecutaMapa, with one row per value. Parametro holds the name; v* columns hold
    ''' a single value or the lower end of a range, and v1* columns hold the upper end. The getter
    ''' creates the empty table on first use, so callers can add rows without building it
    ''' themselves.
    ''' </summary>
    Public Property Parametros() As DataTable
        Get
            If IsNothing(myMapaParametros) Then

                myMapaParametros = New DataTable("Parametros")
                myMapaParametros.Columns.Add("Parametro", GetType(String))
                myMapaParametros.Columns.Add("vNumero", GetType(Integer))
                myMapaParametros.Columns.Add("vData", GetType(Date))
                myMapaParametros.Columns.Add("vTexto", GetType(String))
                myMapaParametros.Columns.Add("vBoolean", GetType(Boolean))
                myMapaParametros.Columns.Add("v1Numero", GetType(Integer))
                myMapaParametros.Columns.Add("v1Data", GetType(Date))
                myMapaParametros.Columns.Add("v1Texto", GetType(String))
                myMapaParametros.Columns.Add("v1Boolean", GetType(Boolean))

            End If
            Return myMapaParametros

        End Get
        Set(ByVal value As DataTable)
            myMapaParametros = value
        End Set
    End Property

    ''' <summary>
    ''' Prefixed to the file names with no separator added, so it must end with one, e.g. "Mapas\"
    ''' with "Vendas.rpt" loads "Mapas\Vendas.rpt".
    ''' </summary>
    Public WriteOnly Property PercursoMapa() As String
        Set(ByVal value As String)
            myPercursoMapa = value
        End Set

    End Property

    Public WriteOnly Property PodeMudarImpressora() As Boolean
        Set(ByVal value As Boolean)
            myPodeMudarImpressora = value
        End Set
    End Property

    ''' <summary>
    ''' When SqlServidor is never set, LigarMapa replaces all four SQL values with the ones in
    ''' FicheiroIni.
    ''' </summary>
    Public WriteOnly Property SqlNomeBaseDados() As String
        Set(ByVal value As String)
            mySqlNomeBaseDados = value
        End Set
    End Property

    Public WriteOnly Property SqlPassword() As String
        Set(ByVal value As String)
            mySqlPassword = value
        End Set
    End Property

    Public WriteOnly Property SqlServidor() As String
        Set(ByVal value As String)
            mySqlServidor = value
        End Set
    End Property

    Public WriteOnly Property SqlUser() As String
        Set(ByVal value As String)
            mySqlUser = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the report with no parameter window, taking values from Parametros. Returns True only
    ''' when the chosen output succeeds. Any exception is shown as a message and gives False.
    ''' </summary>
    Public Function ExecutaMapa() As Boolean
        Try

            If Not ExisteMapa() Then Return False
            If Not LigarMapa() Then Return False

            If Not AtribuirParametros() Then Return False

            ' frmDestino returns the chosen destination in saida. If it is left at -1, no case
            ' below matches and the function returns False with no output.
            If myDestino = TipoDestino.Pedir Then
                Dim frm As New frmDestino
                frm.saida = -1
                frm.ShowDialog()
                myDestino = frm.saida
                frm = Nothing
            End If

            Select Case myDestino
                Case TipoDestino.Ecran
                    If To_Ecran() Then Return True Else Return False
                Case TipoDestino.Impressora
                    If To_Printer() Then Return True Else Return False
                Case TipoDestino.Pdf
                    If To_PDF() Then Return True Else Return False
                Case TipoDestino.Excell
                    If To_Excell() Then Return True Else Return False
                Case TipoDestino.Word
                    If to_word() Then Return True Else Return False

            End Select

        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical, "Rotina ExecutaMapa")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Interactive run. Parameters come from the prompt window built by ConstroiJanela, and that
    ''' window also picks the destination. Every exit raises Mapa_Termina with the result. An empty
    ''' progress message before a successful end clears the caller's status text.
    ''' </summary>
    Public Function ExtraiMapa() As Boolean
        RaiseEvent Mapa_Inicia()

        Try
            RaiseEvent Mapa_Progresso("Abrir Mapa")
            If Not ExisteMapa() Then
                RaiseEvent Mapa_Termina(False)
                Return False
            End If
            RaiseEvent Mapa_Progresso("Ligar o mapa a base de dados")
            If Not LigarMapa() Then
                RaiseEvent Mapa_Termina(False)
                Return False
            End If


            ' Sorting must come before ConstroiJanela, which reads myParametros and would find it
            ' empty otherwise.
            RaiseEvent Mapa_Progresso("Ordenar parametros")
            OrdenarParametros()
            RaiseEvent Mapa_Progresso("Desenha janela")

            ' False here means the user closed the prompt window without choosing an output.
            If ConstroiJanela() Then
                RaiseEvent Mapa_Progresso("Extrair mapa")

                ' myDestino now holds the window's choice, set at the end of ConstroiJanela.
                Select Case myDestino
                    Case TipoDestino.Ecran
                        If To_Ecran() Then
                            RaiseEvent Mapa_Progresso("")
                            RaiseEvent Mapa_Termina(True)
                            Return True
                        Else
                            RaiseEvent Mapa_Termina(False)
                            Return False
                        End If
                    Case TipoDestino.Impressora
                        If To_Printer() Then
                            RaiseEvent Mapa_Progresso("")
                            RaiseEvent Mapa_Termina(True)
                            Return True
                        Else
                            RaiseEvent Mapa_Termina(False)
                            Return False
                        End If
                    Case TipoDestino.Pdf
                        If To_PDF() Then
                            RaiseEvent Mapa_Progresso("")
                            RaiseEvent Mapa_Termina(True)
                            Return True
                        Else
                            RaiseEvent Mapa_Termina(False)
                            Return False
                        End If
                    Case TipoDestino.Excell
                        If To_Excell() Then
                            RaiseEvent Mapa_Progresso("")
                            RaiseEvent Mapa_Termina(True)
                            Return True
                        Else
                            RaiseEvent Mapa_Termina(False)
                            Return False
                        End If
                    Case TipoDestino.Word
                        If to_word() Then
                            RaiseEvent Mapa_Progresso("")
                            RaiseEvent Mapa_Termina(True)
                            Return True
                        Else
                            RaiseEvent Mapa_Termina(False)
                            Return False
                        End If

                End Select
            Else
                RaiseEvent Mapa_Termina(False)
                Return False
            End If


        Catch ex As Exception
            ' Errors from any stage, including the parameter window, end here: the message is
            ' shown, also sent as progress, and the run ends with False.
            MsgBox(ex.Message.ToString())
            RaiseEvent Mapa_Progresso(ex.Message.ToString())
            RaiseEvent Mapa_Termina(False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gives each report parameter a value without showing a dialog, taking the values from
    ''' Parametros by upper-cased name. An error shows a message and returns False, so ExecutaMapa
    ''' makes no output.
    ''' </summary>
    Private Function AtribuirParametros() As Boolean
        Dim sTipo As String

        Try
            For Each parameterField As CrystalDecisions.Shared.ParameterField In myMapa.ParameterFields
                Dim row() As DataRow
                Try
                    ' The name is upper-cased before filtering, e.g. a parameter "DataIni" gives
                    ' the filter "Parametro='DATAINI' ".
                    row = myMapaParametros.Select("Parametro='" & parameterField.Name.ToUpper & "' ")
                Catch ex As Exception
                    row = Nothing
                End Try

                ' The columns that hold this kind of value: vNumero, vData, vTexto or vBoolean, and
                ' the v1 column of the same kind for the upper end of a range.
                Select Case parameterField.ParameterValueType()
                    Case CrystalDecisions.Shared.ParameterValueKind.NumberParameter, CrystalDecisions.Shared.ParameterValueKind.CurrencyParameter
                        sTipo = "Numero"
                    Case CrystalDecisions.Shared.ParameterValueKind.BooleanParameter
                        sTipo = "Boolean"
                    Case CrystalDecisions.Shared.ParameterValueKind.DateParameter, CrystalDecisions.Shared.ParameterValueKind.DateTimeParameter, CrystalDecisions.Shared.ParameterValueKind.TimeParameter
                        sTipo = "Data"
                    Case CrystalDecisions.Shared.ParameterValueKind.StringParameter
                        sTipo = "Texto"
                    Case Else
                        MsgBox("parameterField.ParameterValueType=" & parameterField.ParameterValueType, MsgBoxStyle.OkOnly)
                        Continue For
                End Select

                ' One value a row. A parameter that allows several values takes every row with its
                ' name; any other takes the first.
                For Each linha As DataRow In row
                    If parameterField.PromptingType = CrystalDecisions.Shared.DiscreteOrRangeKind.RangeValue Then
                        parameterField.CurrentValues.AddRange(linha.Item("v" & sTipo), linha.Item("v1" & sTipo), CrystalDecisions.Shared.RangeBoundType.BoundInclusive, CrystalDecisions.Shared.RangeBoundType.BoundInclusive)
                    Else
                        parameterField.CurrentValues.AddValue(linha.Item("v" & sTipo))
                    End If
                    If Not parameterField.EnableAllowMultipleValue Then Exit For
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.Message.ToString(), MsgBoxStyle.OkOnly)
            Return False
        End Try


        Return True

    End Function
    ''' <summary>
    ''' Turns an ini default into text for a prompt field. Empty and fixed keywords give "" or a
    ''' computed date or year. Text starting with SELECT is run as a query and gives the first
    ''' column of its first row, or "" when there are no rows. Anything else is returned unchanged.
    ''' An error shows a message and gives "".
    ''' </summary>
    Private Function CalculaValorPorDefeito(ByVal sValor As String) As String
        Try
            Select Case (sValor)
                Case ""
                    Return ""
                Case "PRIMEIRODIAANO"
                    ' Dates are formatted in the current culture's short date format, e.g.
                    ' PRIMEIRODIAMES gives day 1 of the current month.
                    Return FormatDateTime(DateSerial(Now.Year, 1, 1), DateFormat.ShortDate)
                Case "PRIMEIRODIAMES"
                    Return FormatDateTime(DateSerial(Now.Year, Now.Month, 1), DateFormat.ShortDate)
                Case "DATAHOJE"
                    Return FormatDateTime(DateTime.Now, DateFormat.ShortDate)
                Case "ANO"
                    Return Now.Year.ToString


                Case Else

                    ' The query runs on the Connection string, not on the report's SQL values.
                    If Left(sValor, 6) = "SELECT" Then
                        Dim acesso As New AcessoDados
                        acesso.ConectionString = myconection
                        Dim r As DataTable = acesso.DataTable_Get(sValor)

                        If r.Rows.Count = 0 Then
                            CalculaValorPorDefeito = ""
                        Else
                            CalculaValorPorDefeito = r.Rows(0).Item(0)
                        End If
                        acesso = Nothing
                    Else
                        Return sValor
                    End If
            End Select
            ' Reached only from the SELECT branch, which sets the function's implicit return value
            ' instead of returning.
            Return CalculaValorPorDefeito
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & vbNewLine & "Função: CalculaValorPorDefeito")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Builds the FrmMapaPedidos prompt window with one field per report parameter and shows it
    ''' modally. It then copies each control's value into the matching report parameter. Returns
    ''' False if the window ends with saida still -1. Otherwise it stores the chosen destination in
    ''' myDestino and returns True. ExtraiMapa must call OrdenarParametros first.
    ''' </summary>
    Private Function ConstroiJanela() As Boolean

        Dim frm As New FrmMapaPedidos
        frm.Conection = myconection

        If myMapa.SummaryInfo.ReportTitle Is Nothing Then
            frm.Text = ""
        Else
            frm.Text = myMapa.SummaryInfo.ReportTitle.ToString()
        End If
        Dim valor As String
        Dim valor1 As String

        Dim data As Date = Now.Date
        Dim data1 As Date = Now.Date
        Dim sValorPorDefeito As String = String.Empty
        Dim sValorPorDefeito1 As String = String.Empty
        Dim sLista As String = String.Empty
        Dim sLista1 As String = String.Empty
        Dim pLivre As Integer = 0

        Dim myIni As New ini
        ' Per-parameter settings come from the report's .txt file: a section named after the
        ' parameter with keys ValorPorDefeito, Lista, and ValorPorDefeito1 and Lista1 for the
        ' upper end of a range.
        myIni.FicheiroIni = myPercursoMapa & myNomeParametros

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim opcoes As String = String.Empty

        ' Fields are created in sorted name order, so a two-digit name prefix sets their order in
        ' the window.
        For i = 0 To myParametros.Count - 1
            Dim parameterField As CrystalDecisions.Shared.ParameterField = myMapa.ParameterFields.Find(myParametros(i), "")
            ' The first two characters of every parameter name must be digits. "07Loja" gives 7,
            ' and a name like "Loja" makes Convert.ToInt32 throw, which ExtraiMapa reports.
            pLivre = Convert.ToInt32(Left(myParametros(i), 2))

            Select Case parameterField.ParameterValueType

                Case CrystalDecisions.Shared.ParameterValueKind.NumberParameter

                    ' A number parameter with values listed in the report gets a combo. Without
                    ' them it gets a text box.
                    If parameterField.DefaultValues.Count > 0 Then

                        sValorPorDefeito = CalculaValorPorDefeito(myIni.Ler(parameterField.Name, "ValorPorDefeito", False))
                        sLista = myIni.Ler(parameterField.Name, "Lista", False)

                        ' do tipo combo
                        frm.CriarCampos(myParametros(i), parameterField.PromptText.ToString, FrmMapaPedidos.TipoCampo.Combo, sValorPorDefeito, "", sLista, "")
                    Else

                        sValorPorDefeito = CalculaValorPorDefeito(myIni.Ler(parameterField.Name, "ValorPorDefeito", False))

                        sLista = myIni.Ler(parameterField.Name, "Lista", False)

                        frm.CriarCampos(myParametros(i), parameterField.PromptText.ToString, FrmMapaPedidos.TipoCampo.tx_TextBox, sValorPorDefeito, "", sLista, "")

                    End If

                ' Only plain date parameters get a field. Date-time and time parameters get none
                ' here.
                Case CrystalDecisions.Shared.ParameterValueKind.DateParameter

                    sValorPorDefeito = CalculaValorPorDefeito(myIni.Ler(parameterField.Name, "ValorPorDefeito", False))
                    frm.CriarCampos(myParametros(i), parameterField.PromptText.ToString, FrmMapaPedidos.TipoCampo.Data, sValorPorDefeito, "", "", "")


                Case CrystalDecisions.Shared.ParameterValueKind.StringParameter

                    ' A single string range gets two text boxes, each with its own default and
                    ' list keys.
                    If parameterField.PromptingType = CrystalDecisions.Shared.DiscreteOrRangeKind.RangeValue Then
                        If parameterField.EnableAllowMultipleValue Then

                        Else

                            sValorPorDefeito = CalculaValorPorDefeito(myIni.Ler(parameterField.Name, "ValorPorDefeito", False))
                            sValorPorDefeito1 = CalculaValorPorDefeito(myIni.Ler(parameterField.Name, "ValorPorDefeito1", False))
                            sLista = myIni.Ler(parameterField.Name, "Lista", False)
                            sLista1 = myIni.Ler(parameterField.Name, "Lista1", False)
                            frm.CriarCampos(myParametros(i), parameterField.PromptText.ToString, FrmMapaPedidos.TipoCampo.tx_TextBoxRange, sValorPorDefeito, sValorPorDefeito1, sLista, sLista1)

                        End If
                    Else


                        If parameterField.EnableAllowMultipleValue Then

                        Else
                            ' More than one default value in the report means a combo. Its entries
                            ' come from the report unless the ini gives a Lista query.
                            If parameterField.DefaultValues.Count > 1 Then

                                sValorPorDefeito = CalculaValorPorDefeito(myIni.Ler(parameterField.Name, "ValorPorDefeito", False))

                                sLista = myIni.Ler(parameterField.Name, "Lista", False)


                                Dim Valores As New List(Of String)()

                                'em caso de careddRange não funciona muito bem
                                If sLista.ToString = "" Then
                                    For Each item As CrystalDecisions.Shared.ParameterDiscreteValue In parameterField.DefaultValues
                                        Valores.Add(item.Value)
                                    Next
                                Else

                                    ' The Lista text is a query, and @PL@ in it is replaced with
                                    ' this parameter's free value.
                                    Valores = ListaDeValoresPorDefeito(sLista, ParametrosLIvres(pLivre).ToString)

                                End If

                                ' Entries are passed joined with ";", e.g. defaults A and B become
                                ' "A;B".
                                frm.CriarCampos(myParametros(i), parameterField.PromptText.ToString, FrmMapaPedidos.TipoCampo.Combo, sValorPorDefeito, "", String.Join(";", Valores), "")

                                Valores = Nothing

                            Else
                                sValorPorDefeito = CalculaValorPorDefeito(myIni.Ler(parameterField.Name, "ValorPorDefeito", False))
                                sLista = myIni.Ler(parameterField.Name, "Lista", False)

                                frm.CriarCampos(myParametros(i), parameterField.PromptText.ToString, FrmMapaPedidos.TipoCampo.tx_TextBox, sValorPorDefeito, "", sLista, "")

                            End If
                        End If
                    End If
            End Select
        Next

        ' The window's height is fitted to the lowest label plus 150 pixels, e.g. a last label at
        ' top 210 gives a height of 360.
        Dim LinhaMax As Integer = 0
        For Each controlo As Control In frm.Controls
            If TypeOf controlo Is Label Then
                If controlo.Top > LinhaMax Then
                    LinhaMax = controlo.Top
                End If
            End If
        Next
        With frm
            .Height = LinhaMax + 150
        End With
        ' -1 is the "no choice" marker. The window is expected to set saida to a TipoDestino value
        ' when the user picks an output.
        frm.saida = -1
        frm.ShowDialog()

        If frm.saida = -1 Then
            Return False
        Else


            ' Second pass over the report's own parameter list. Values are matched to controls by
            ' name: "tb_" for text boxes, "cb_" for combos, "dt_" for date pickers, plus the
            ' parameter name.
            For Each parameterField As CrystalDecisions.Shared.ParameterField In myMapa.ParameterFields

                valor = ""
                valor1 = ""
                Select Case parameterField.ParameterValueType

                    Case CrystalDecisions.Shared.ParameterValueKind.NumberParameter

                        If parameterField.PromptingType = CrystalDecisions.Shared.DiscreteOrRangeKind.RangeValue Then
                            If parameterField.EnableAllowMultipleValue Then
                                parameterField.CurrentValues.AddValue(100.0)
                            Else
                                parameterField.CurrentValues.AddRange(0.0, 100.0, CrystalDecisions.Shared.RangeBoundType.BoundInclusive, CrystalDecisions.Shared.RangeBoundType.BoundInclusive)
                            End If
                        Else

                            For Each cnt In frm.Controls

                                If TypeName(cnt) = "TextBox" Then
                                    If cnt.Name = "tb_" & parameterField.Name Then

                                        valor = cnt.text

                                        Exit For
                                    End If
                                ElseIf TypeName(cnt) = "ComboBox" Then
                                    If cnt.Name = "cb_" & parameterField.Name Then

                                        ' The combo gives the report the entry's position, not its
                                        ' text: picking the third entry passes "2".
                                        valor = cnt.SelectedIndex.ToString

                                    End If
                                End If
                            Next
                            parameterField.CurrentValues.AddValue(valor)

                        End If

                    Case CrystalDecisions.Shared.ParameterValueKind.CurrencyParameter
                        parameterField.CurrentValues.AddValue(2)

                    Case CrystalDecisions.Shared.ParameterValueKind.BooleanParameter
                        parameterField.CurrentValues.AddValue(True)


                    Case CrystalDecisions.Shared.ParameterValueKind.DateParameter
                        For Each cnt In frm.Controls

                            If TypeName(cnt) = "DateTimePicker" Then
                                If cnt.Name = "dt_" & parameterField.Name Then
                                    ' The picker's value (Mono gives no text once the dialog has
                                    ' ended). When no picker matches, data keeps today's date
                                    ' from its declaration, or the date read for an earlier date
                                    ' parameter.
                                    data = cnt.Value
                                    Exit For
                                End If
                            End If
                        Next
                        parameterField.CurrentValues.AddValue(data)

                    Case CrystalDecisions.Shared.ParameterValueKind.StringParameter


                        If parameterField.PromptingType = CrystalDecisions.Shared.DiscreteOrRangeKind.RangeValue Then
                            If parameterField.EnableAllowMultipleValue Then

                            Else
                                ' The lower end is read from tb_<name> and the upper end from
                                ' tb_<name>_1. A missing box leaves "" for that end.
                                For Each cnt In frm.Controls

                                    If TypeName(cnt) = "TextBox" Then
                                        If cnt.Name = "tb_" & parameterField.Name Then

                                            valor = cnt.text

                                            Exit For
                                        End If
                                    End If
                                Next
                                For Each cnt In frm.Controls

                                    If TypeName(cnt) = "TextBox" Then
                                        If cnt.Name = "tb_" & parameterField.Name & "_1" Then

                                            valor1 = cnt.text

                                            Exit For
                                        End If
                                    End If
                                Next

                                parameterField.CurrentValues.AddRange(valor, valor1, CrystalDecisions.Shared.RangeBoundType.BoundInclusive, CrystalDecisions.Shared.RangeBoundType.BoundInclusive)
                            End If
                        Else
                            If parameterField.EnableAllowMultipleValue Then
                                parameterField.CurrentValues.AddValue(1)
                                parameterField.CurrentValues.AddValue(2)
                                parameterField.CurrentValues.AddValue(3)
                            Else
                                ' For a text box or combo, the visible text is passed. An
                                ' unmatched name passes "".
                                For Each cnt In frm.Controls

                                    If TypeName(cnt) = "TextBox" Then
                                        If cnt.Name = "tb_" & parameterField.Name Then

                                            valor = cnt.text

                                            Exit For
                                        End If
                                    ElseIf TypeName(cnt) = "ComboBox" Then
                                        If cnt.Name = "cb_" & parameterField.Name Then

                                            valor = cnt.text

                                            Exit For
                                        End If

                                    End If
                                Next

                                parameterField.CurrentValues.AddValue(valor)

                            End If
                        End If

                    Case CrystalDecisions.Shared.ParameterValueKind.DateTimeParameter


                        parameterField.CurrentValues.AddValue(Now)

                    Case CrystalDecisions.Shared.ParameterValueKind.TimeParameter
                        parameterField.CurrentValues.AddValue(Now)

                    Case Else
                        MsgBox("parameterField.ParameterValueType=" & parameterField.ParameterValueType, MsgBoxStyle.OkOnly)
                End Select
            Next

            ' The window's integer code is kept as the destination used by ExtraiMapa.
            myDestino = frm.saida
            frm = Nothing
            Return True
        End If
    End Function
    ''' <summary>
    ''' Loads the report from PercursoMapa and NomeDoMapa. Any load error counts as a missing
    ''' report: the path is shown and it returns False.
    ''' </summary>
    Private Function ExisteMapa() As Boolean
        Try
            myMapa.Load(myPercursoMapa & myNomeMapa)

            Return True
        Catch ex As Exception
            MsgBox(ErrosCrystal_001 & "(" & vbNewLine & myPercursoMapa & myNomeMapa & ") !", MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Makes sure the four SQL values are set, reading them from section "Sql" of FicheiroIni when
    ''' needed, then applies them to every data source connection. Returns False with a message if
    ''' any value is blank or a connection cannot be set.
    ''' </summary>
    Private Function LigarMapa() As Boolean
        ' When no server was given through the properties, all four values come from the ini file.
        ' Any of them left blank stops the run.
        If mySqlServidor Is Nothing Then
            Dim ini As New ini
            ini.FicheiroIni = myFicheiroIni

            Dim sqlinfo As sqlC = ini.SQLConnectionInfo("Sql", "Servidor", "Empresa", "Username", "Password")

            mySqlServidor = sqlinfo.Servidor
            mySqlNomeBaseDados = sqlinfo.BaseDeDados
            mySqlUser = sqlinfo.Utilizador
            mySqlPassword = sqlinfo.Password
            ini = Nothing

            If mySqlServidor.Trim = "" Or mySqlNomeBaseDados.Trim = "" Or mySqlUser.Trim = "" Or mySqlPassword.Trim = "" Then
                MsgBox(ErrosCrystal_002, MsgBoxStyle.Critical, "Cristal 2013")
                Return False
            End If
        End If
        ' Values set through the properties but partly blank are also replaced as a whole from the
        ' ini file.
        If mySqlServidor.Trim = "" Or mySqlNomeBaseDados.Trim = "" Or mySqlUser.Trim = "" Or mySqlPassword.Trim = "" Then

            Dim ini As New ini
            ini.FicheiroIni = myFicheiroIni

            Dim sqlinfo As sqlC = ini.SQLConnectionInfo("Sql", "Servidor", "Empresa", "Username", "Password")

            mySqlServidor = sqlinfo.Servidor
            mySqlNomeBaseDados = sqlinfo.BaseDeDados
            mySqlUser = sqlinfo.Utilizador
            mySqlPassword = sqlinfo.Password
            ini = Nothing

            If mySqlServidor.Trim = "" Or mySqlNomeBaseDados.Trim = "" Or mySqlUser.Trim = "" Or mySqlPassword.Trim = "" Then
                MsgBox(ErrosCrystal_002, MsgBoxStyle.Critical, "Cristal 2013")
                Return False
            End If

        End If

        Try
            Dim ci As CrystalDecisions.Shared.IConnectionInfo
            ' The credentials are applied to every data source connection of the main report.
            For Each ci In myMapa.DataSourceConnections()
                ci.SetConnection(mySqlServidor, mySqlNomeBaseDados, mySqlUser, mySqlPassword)
            Next

            ' Each subreport keeps its own connections, so they are set separately. Without this
            ' the subreports would use the connection saved in the file.
            For Each rd As CrystalDecisions.CrystalReports.Engine.ReportDocument In myMapa.Subreports
                For Each ci In rd.DataSourceConnections
                    ci.SetConnection(mySqlServidor, mySqlNomeBaseDados, mySqlUser, mySqlPassword)
                Next
            Next
            Return True
        Catch ex As Exception
            MsgBox(ErrosCrystal_002 & vbNewLine & ex.Message.ToString(), MsgBoxStyle.Critical, "Erro")
            Return False
        End Try


    End Function
    Private Function ListaDeValoresPorDefeito(ByVal sValor As String, ByVal sParametroLivre As String) As List(Of String)

        Dim acesso As New AcessoDados
        acesso.ConectionString = myconection
        If InStr(sValor, "@PL@") > 0 Then
            sValor = Replace(sValor, "@PL@", Replace(sParametroLivre, "'", "''"))
        End If

        Dim rCombo As DataTable

        Dim Valores As New List(Of String)()
        Try

            rCombo = acesso.DataTable_Get(sValor)
            For Each Row As DataRow In rCombo.Rows
                Valores.Add(Row(0).ToString)
            Next
            acesso = Nothing
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
            Return Valores

        End Try
        Return Valores

    End Function
    ''' <summary>
    ''' Copies every parameter name of the loaded report into myParametros and sorts them. This sets
    ''' both the window's field order and the order in which pLivre indices are read.
    ''' </summary>
    Private Sub OrdenarParametros()
        Dim nParametro As Integer = 0
        Dim parameterField As CrystalDecisions.Shared.ParameterField

        ReDim myParametros(myMapa.ParameterFields.Count - 1)

        For Each parameterField In myMapa.ParameterFields
            myParametros(nParametro) = parameterField.Name.ToString()
            nParametro = nParametro + 1
        Next
        ' Array.Sort compares whole strings, so "10X" sorts before "2Y". Prefixes need the same
        ' digit count to sort by number.
        Array.Sort(myParametros)


    End Sub

    ''' <summary>
    ''' Shows the report in a FrmVisu viewer. The viewer opens without blocking and keeps using
    ''' myMapa, so the document is not closed here.
    ''' </summary>
    Private Function To_Ecran() As Boolean

        Dim nFrm As New FrmVisu
        nFrm.WindowState = FormWindowState.Normal


        Try
            nFrm.Cristal.ReportSource = myMapa  'ligar o report ao cristal
            If myMapa.SummaryInfo.ReportTitle Is Nothing Then
                nFrm.Text = ""
            Else
                nFrm.Text = myMapa.SummaryInfo.ReportTitle.ToString()
            End If

            nFrm.Show()
        Catch ex As Exception
            MsgBox("Erro ao visualizar o mapa !" & vbNewLine & ex.Message.ToString(), MsgBoxStyle.Critical)
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Asks for a file name and exports to an Excel workbook. Cancelling returns False without
    ''' exporting.
    ''' </summary>
    Private Function To_Excell() As Boolean
        Try
            Dim FileDialog As New SaveFileDialog
            With FileDialog
                .AddExtension = True
                .DefaultExt = ".xlsx"
                .Filter = "Ficheiro Excel|*.xlsx"
                .FilterIndex = 0
                .RestoreDirectory = True
                ' A report with no title gives the default name ".xlsx", because & treats Nothing
                ' as empty.
                .FileName = myMapa.SummaryInfo.ReportTitle & ".xlsx"
            End With
            If FileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                myMapa.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.ExcelWorkbook, FileDialog.FileName)
                ' The document is closed after export, so another output needs the report loaded
                ' again through ExisteMapa.
                myMapa.Close()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox("Erro ao exportar o mapa !" & vbNewLine & ex.Message.ToString(), MsgBoxStyle.Critical, "Erro")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as To_Excell, but for a PDF file.
    ''' </summary>
    Private Function To_PDF() As Boolean
        Dim CrExportOptions As New CrystalDecisions.Shared.ExportOptions
        Dim CrPdfRtfWordFormatOptions As New CrystalDecisions.Shared.PdfRtfWordFormatOptions
        Dim CrPdfRtfWordDiskOptions As New CrystalDecisions.Shared.DiskFileDestinationOptions
        Try
            Dim FileDialog As New SaveFileDialog
            With FileDialog
                .AddExtension = True
                .DefaultExt = ".PDF"
                .Filter = "Ficheiro PDF|*.PDF"
                .FilterIndex = 0
                .RestoreDirectory = True
                .FileName = myMapa.SummaryInfo.ReportTitle & ".pdf"
            End With
            If FileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                myMapa.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, FileDialog.FileName)
                myMapa.Close()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox("Erro ao exportar o mapa !" & vbNewLine & ex.Message.ToString(), MsgBoxStyle.Critical, "Erro")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Prints with the chosen or the fixed printer, then closes the document. Print errors show a
    ''' message and return False.
    ''' </summary>
    Private Function To_Printer() As Boolean


        Try
            Dim printerSettings As New System.Drawing.Printing.PrinterSettings
            Dim pageSettings As New System.Drawing.Printing.PageSettings
            If myPodeMudarImpressora Then
                Dim prtdgl As New PrintDialog
                ' Cancelling the print dialog prints nothing.
                If prtdgl.ShowDialog() <> DialogResult.OK Then Return False
                printerSettings.PrinterName = prtdgl.PrinterSettings.PrinterName
                pageSettings.PrinterSettings = prtdgl.PrinterSettings

            Else
                ' With no dialog, the printer name comes from NomeImpressora. Only the printer
                ' name is set; page settings stay at their defaults.
                printerSettings.PrinterName = myImpressora
            End If

            myMapa.PrintToPrinter(printerSettings, pageSettings, False)
            myMapa.Close()
            Return True
        Catch ex As Exception
            MsgBox("Erro ao imprimir o mapa !" & vbNewLine & ex.Message.ToString(), MsgBoxStyle.Critical)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same flow as To_Excell, but for a Word document.
    ''' </summary>
    Private Function to_word() As Boolean
        Try
            Dim FileDialog As New SaveFileDialog
            With FileDialog
                .AddExtension = True
                .DefaultExt = ".docx"
                .Filter = "Ficheiro Word|*.docx"
                .FilterIndex = 0
                .RestoreDirectory = True
                .FileName = myMapa.SummaryInfo.ReportTitle & ".docx"
            End With
            If FileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                myMapa.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.WordForWindows, FileDialog.FileName)
                myMapa.Close()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox("Erro ao exportar o mapa !" & vbNewLine & ex.Message.ToString(), MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Only loads the report file. Returns whether it was found, without binding or filling
    ''' parameters.
    ''' </summary>
    Public Function Inicializar() As Boolean

        Dim bInic As Boolean = False
        bInic = ExisteMapa()


        Return bInic

    End Function
End Class
