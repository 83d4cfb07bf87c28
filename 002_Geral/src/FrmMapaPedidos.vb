''' <summary>
''' Builds a form of filter fields at run time and records which output the user picked. Callers
''' call CriarCampos once per field; each call places its controls on the row given by LinhaNumero
''' and then advances it, so fields stack in call order. A text field given a query gets a "..."
''' button whose Tag holds that query; clicking it runs ClickBotoes, which lists the query's rows
''' and writes the chosen key into the paired text box. The output buttons set saida and hide the
''' form instead of closing it, so the caller can still read saida and the field controls
''' afterwards.
''' </summary>
Public Class FrmMapaPedidos
  Inherits System.Windows.Forms.Form
  Public Conection As String
  ''' <summary>
  ''' Set by the output button handlers to a destination value, or to -1 when the user leaves.
  ''' </summary>
  Public saida As Integer
  ''' <summary>
  ''' Each control's Top is the row number times this, e.g. row 3 sits at 90 pixels.
  ''' </summary>
  Private Const AlturaEntreCampos = 30
  Private Const bt_Height As Integer = 22
  Private Const bt_left As Integer = 220
  Private Const bt_width As Integer = 24
  Private Const bt1_left As Integer = 390
  Private Const lb_left As Integer = 10
  Private Const lb_width As Integer = 100
  Private Const lb1_left As Integer = 250
  Private Const lb1_width As Integer = 30
  Private Const txt_left As Integer = 120
  Private Const txt_width As Integer = 100
  Private Const txt1_left As Integer = 290
  ''' <summary>
  ''' Starts at 1, so the first field sits at Top 30 rather than against the form's edge.
  ''' </summary>
  Private Property LinhaNumero As Integer = 1
  Public Enum TipoCampo As Integer
    tx_TextBox = 1
    tx_TextBoxRange = 2
    nu_TextBox = 3
    nu_TextBoxRange = 4
    Data = 5
    DataReange = 6
    Lista = 7
    Logico = 8
    Combo = 9
  End Enum


  ''' <summary>
  ''' Finds its field through ActiveControl, which is the clicked button because it takes focus on
  ''' click; bt_Cliente_1 maps to tb_Cliente_1.
  ''' </summary>
  Public Sub ClickBotoes()
    Dim tb As DataTable
    Dim vp As String = String.Empty
    Dim cur As Syncfusion.Grouping.Record
    Dim l As New Geral.Lista
    Dim result As String = String.Empty
    Dim Dados As New AcessoDados With {
       .ConectionString = Conection
      }
    Dim Coluna As String = Replace(ActiveControl.Name, "bt_", "tb_")

    ' The Tag holds the query that CriarBotao stored. Its result must have a mykey column: that
    ' column is hidden from the grid, but its value is what gets written back.
    tb = Dados.DataTable_Get(Me.ActiveControl.Tag)
    With l
      .Titulo = ""
      .LarguraDaJanela = 650
      .Lista_Prepara(tb)
      .Grelha.TableDescriptor.VisibleColumns.Remove("mykey")
      cur = .Lista_Mostra()
      Try
        result = cur.GetValue("mykey").ToString
      Catch ex As Exception
        ' Closing the list without a choice keeps what the field holds.
        Exit Sub
      End Try
    End With

    ' Only the form's direct controls are searched; if no text box carries the derived name, the
    ' chosen value is dropped.
    For Each ctl In Me.Controls
      If TypeName(ctl) = "TextBox" Then
        If ctl.Name = Coluna Then
          ctl.Text = result
          Exit For
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' sTitulo builds every control name, so it must differ between fields. The first two characters
  ''' of sNome are cut from the label text. All parts of a field share one row because LinhaNumero
  ''' advances once per call. The function returns True whatever its helpers returned.
  ''' </summary>
  Public Function CriarCampos(ByVal sTitulo As String, ByVal sNome As String, ByVal iTipo As TipoCampo, ByVal sTexto As String, ByVal sTexto1 As String, ByVal sLista As String, ByVal sLista1 As String)
    Select Case iTipo
      Case TipoCampo.tx_TextBox
        CriarLabel(sTitulo, sNome, 0)
        CriarTXT(sTitulo, sNome, 0, sTexto)
        If Not sLista = "" Then
          CriarBotao(sTitulo, 0, sLista)
        End If
      Case TipoCampo.tx_TextBoxRange
        ' With sNome "tbData" the label reads "Data de ".
        CriarLabel(sTitulo, sNome & " de ", 0)
        CriarTXT(sTitulo, sNome, 0, sTexto)
        If Not sLista = "" Then CriarBotao(sTitulo, 0, sLista)

        ' The same cut applies here, so "tb até " shows as " até " beside the second box.
        CriarLabel(sTitulo & "_1", Strings.Left(sNome, 2) & " até ", 1)
        ' The "_1" suffix keeps the bt_ to tb_ pairing for the second box's own button.
        CriarTXT(sTitulo & "_1", "", 1, sTexto1)
        If Not sLista1 = "" Then CriarBotao(sTitulo + "_1", 1, sLista1)
      Case TipoCampo.nu_TextBox
      Case TipoCampo.Data
        CriarLabel(sTitulo, sNome, 0)
        CriarData(sTitulo, sNome, 0, sTexto)
      Case TipoCampo.Combo
        CriarLabel(sTitulo, sNome, 0)

        Dim Linhas() As String
        Linhas = Split(sLista, ";")
        Dim Lista As New List(Of String)
        For Each Linha In Linhas
          Lista.Add(Linha)
        Next

        ' lb1_left (250) is passed as the combo's width; the combo itself sits at txt_left.
        CriarCombo(sTitulo, sNome, Lista, lb1_left)
        ' Opens on sTexto when the list holds it. Mono fills a bound combo once it has a BindingContext;
        ' setting an item that it does not hold would leave it empty.
        Dim oCombo As ComboBox = CType(Controls("cb_" & sTitulo), ComboBox)
        oCombo.BindingContext = BindingContext
        If oCombo.Items.Contains(sTexto) Then oCombo.SelectedItem = sTexto

    End Select
    LinhaNumero += 1
    Return True
  End Function
  ''' <summary>
  ''' The strings are bound as DataSource, so the items are exactly the list entries in order.
  ''' </summary>
  Public Function CriarCombo(ByVal sTitulo As String, ByVal sNome As String, ByVal lLista As List(Of String), Optional ByVal iComprimento As Integer = 250) As Boolean
    Try
      Dim comboBoxControl As New ComboBox With {
        .Name = "cb_" & sTitulo,
        .Top = LinhaNumero * AlturaEntreCampos,
        .Width = iComprimento,
        .DataSource = lLista,
        .Left = txt_left
      }
      Controls.Add(comboBoxControl)
      Return True
    Catch ex As Exception
      MsgBox(ex.Message.ToString, vbCritical, "Emissor de Mapas")
      Return False
    End Try
  End Function

  Public Function CriarLabel(ByVal sTitulo As String, ByVal sNome As String, ByVal iPosicao As Integer) As Boolean
    Try
      Dim labelControl As New Label With {
        .Name = "lb_" & sTitulo,
        .Top = LinhaNumero * AlturaEntreCampos,
        .Text = Mid(sNome, 3),
        .Width = lb_width,
        .BorderStyle = BorderStyle.None,
        .Tag = sTitulo
      }
      Controls.Add(labelControl)

      ' Left is set after the control is added; a position other than 0 or 1 leaves it at the
      ' default 0.
      Select Case iPosicao
        Case 0
          labelControl.Left = lb_left
        Case 1
          labelControl.Left = lb1_left
          labelControl.Width = lb1_width
      End Select
      Return True
    Catch ex As Exception
      MsgBox(ex.Message.ToString, vbCritical, "Emissor de Mapas")
      Return False
    End Try
  End Function
  Private Sub add_subject()

  End Sub
  Private Sub bt_conf_Click(sender As Object, e As EventArgs) Handles bt_conf.Click

  End Sub
  Private Sub bt_Ecran_Click(sender As Object, e As EventArgs) Handles bt_Ecran.Click
    ' saida is set before Hide so it is already in place when the form disappears.
    saida = Cristal2013.TipoDestino.Ecran
    Hide()
  End Sub
  Private Sub bt_Excel_Click(sender As Object, e As EventArgs) Handles bt_Excel.Click
    saida = Cristal2013.TipoDestino.Excell
    Hide()
  End Sub
  Private Sub bt_Impressora_Click(sender As Object, e As EventArgs) Handles bt_Impressora.Click
    saida = Cristal2013.TipoDestino.Impressora
    Hide()
  End Sub
  Private Sub bt_Pdf_Click(sender As Object, e As EventArgs) Handles bt_Pdf.Click
    saida = Cristal2013.TipoDestino.Pdf
    Hide()
  End Sub
  Private Sub bt_sair_Click(sender As Object, e As EventArgs) Handles bt_sair.Click
    saida = -1
    Hide()
  End Sub
  Private Sub bt_Word_Click(sender As Object, e As EventArgs) Handles bt_Word.Click
    saida = Cristal2013.TipoDestino.Word
    Hide()
  End Sub

  ''' <summary>
  ''' Top is one pixel above the row so the 22-pixel button lines up with its text box. The handler
  ''' ignores its sender, which is why ClickBotoes relies on ActiveControl.
  ''' </summary>
  Private Function CriarBotao(ByVal sTitulo As String, ByVal iPosicao As Integer, ByVal sSql As String) As Boolean
    Try
      Dim buttonControl As New Button With {
        .Name = "bt_" & sTitulo,
        .Top = (LinhaNumero * AlturaEntreCampos) - 1,
        .Left = bt_left,
        .Height = bt_Height,
        .Width = bt_width,
        .Text = "...",
        .Tag = sSql
      }

      AddHandler buttonControl.Click, Sub()
                                        ClickBotoes()
                                      End Sub

      Controls.Add(buttonControl)

      ' Position 1 moves the button to bt1_left (390), just past the second box, which ends at 290
      ' + 100.
      Select Case iPosicao
        Case 0
          buttonControl.Left = bt_left
        Case 1
          buttonControl.Left = bt1_left
      End Select

      Return True
    Catch ex As Exception
      MsgBox(ex.Message.ToString, vbCritical, "Emissor de Mapas")
      Return False
    End Try
  End Function

  Private Function CriarData(ByVal sTitulo As String, ByVal sNome As String, ByVal iposicao As Integer, ByVal sTexto As String) As Boolean
    Try
      ' If the picker can't read sTexto as a date, the error is shown in a message box, the picker
      ' is not added, and False is returned.
      Dim dateTimePickerControl As New DateTimePicker With {
        .Name = "dt_" & sTitulo,
        .Top = LinhaNumero * AlturaEntreCampos,
        .Format = DateTimePickerFormat.Short,
        .Text = sTexto,
        .Width = txt_width
    }
      Controls.Add(dateTimePickerControl)

      Select Case iposicao
        Case 0
          dateTimePickerControl.Left = txt_left
        Case 1
          dateTimePickerControl.Left = txt1_left
      End Select

      Return True
    Catch ex As Exception
      MsgBox(ex.Message.ToString, vbCritical, "Emissor de Mapas")
      Return False
    End Try
  End Function
  Private Function CriarTXT(ByVal sTitulo As String, ByVal sNome As String, ByVal iposicao As Integer, ByVal sTexto As String) As Boolean
    Try
      ' The tb_ prefix is what ClickBotoes derives from a button name, so text boxes and buttons
      ' of a field must share sTitulo.
      Dim textBoxControl As New TextBox With {
        .Name = "tb_" & sTitulo,
        .Top = LinhaNumero * AlturaEntreCampos,
        .Width = txt_width,
        .Text = sTexto,
        .BorderStyle = BorderStyle.FixedSingle
    }
      Controls.Add(textBoxControl)

      Select Case iposicao
        Case 0
          textBoxControl.Left = txt_left
        Case 1
          textBoxControl.Left = txt1_left
      End Select
      Return True
    Catch ex As Exception
      MsgBox(ex.Message.ToString, vbCritical, "Emissor de Mapas")
      Return False
    End Try
  End Function
  Private Sub FrmMapaPedidos_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' The "/" result is a Double that is rounded when it is assigned, and the form is centred on
    ' the primary screen's working area.
    Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
    Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
  End Sub

  Private Sub FrmMapaPedidos_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    ' Keeps the button panel pinned along the bottom at full width whenever the form resizes.
    With PainelBotoes
      .Left = 0
      .Top = Me.ClientSize.Height - .Height
      .Width = Me.ClientSize.Width
    End With
  End Sub
End Class
