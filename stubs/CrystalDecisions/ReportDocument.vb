' A plain stand-in for the Crystal Reports engine, with only the members this project calls; it
' renders plain text. This file: ReportDocument, which loads a report definition of this
' stand-in's own XML design, and exports, prints or shows its text.
'
' Report file (any extension; the project's reports end in .rpt):
'   <report title="Mapa de Vendas">
'     <connection server="(local)" database="Vendas" user="sa" />
'     <parameter name="01Cliente" prompt="01Cliente" kind="String" prompting="Discrete" multiple="false">
'       <default>C001</default>
'     </parameter>
'     <subreport name="Detalhe"> <connection server="(local)" database="Vendas" /> </subreport>
'   </report>
' Only name is required on a parameter. kind is a ParameterValueKind, with or without the
' "Parameter" suffix (default String); prompting a DiscreteOrRangeKind, with or without the
' "Value" suffix (default Discrete); multiple an xs:boolean (default false). Default values are
' kept as text. A subreport holds connections (and may hold subreports) but no parameters.
'
' The text: the title, then per connection its server, database and user as last set, then per
' parameter its current values ("a .. b" for a range), then each subreport, indented.
' Print output goes to <temp>/impressoras/<printer name>.txt ("default.txt" when no printer is named).
Namespace CrystalReports.Engine

    Public Class SummaryInfo
        Public Property ReportTitle As String
    End Class

    Public Class ReportDocument
        Public ReadOnly Property ParameterFields As New ParameterFields
        Public ReadOnly Property DataSourceConnections As New Collection(Of IConnectionInfo)
        Public ReadOnly Property Subreports As New Collection(Of ReportDocument)
        Public ReadOnly Property SummaryInfo As New SummaryInfo
        Private Carregado As Boolean

        ''' <summary>The folder that stands for the printers: one text file per printer name.</summary>
        Friend Shared ReadOnly Property PastaImpressoras As String
            Get
                Return Path.Combine(Path.GetTempPath(), "impressoras")
            End Get
        End Property

        ''' <summary>Throws when the file is missing, is not XML, or is not a report of this design.</summary>
        Public Sub Load(filename As String)
            Close()
            Dim doc As New XmlDocument
            Using s As FileStream = File.OpenRead(filename)
                doc.Load(s)
            End Using
            If doc.DocumentElement.Name <> "report" Then Throw New InvalidDataException("Não é um mapa: " & filename)
            Try
                Ler(doc.DocumentElement)
            Catch
                Close()
                Throw
            End Try
        End Sub

        Private Sub Ler(e As XmlElement)
            Dim t As String = If(e.Name = "subreport", "name", "title")
            If e.HasAttribute(t) Then SummaryInfo.ReportTitle = e.GetAttribute(t)
            For Each c As XmlElement In e.SelectNodes("connection")
                DataSourceConnections.Add(New ConnectionInfo With {.ServerName = c.GetAttribute("server"), .DatabaseName = c.GetAttribute("database"), .UserID = c.GetAttribute("user")})
            Next
            For Each p As XmlElement In e.SelectNodes("parameter")
                If p.GetAttribute("name") = "" Then Throw New InvalidDataException("Parâmetro sem nome no mapa.")
                Dim f As New ParameterField With {
                    .Name = p.GetAttribute("name"),
                    .PromptText = If(p.HasAttribute("prompt"), p.GetAttribute("prompt"), p.GetAttribute("name")),
                    .ParameterValueType = Enumerado(Of ParameterValueKind)(p.GetAttribute("kind"), "Parameter", ParameterValueKind.StringParameter),
                    .PromptingType = Enumerado(Of DiscreteOrRangeKind)(p.GetAttribute("prompting"), "Value", DiscreteOrRangeKind.DiscreteValue),
                    .EnableAllowMultipleValue = p.GetAttribute("multiple") <> "" AndAlso XmlConvert.ToBoolean(p.GetAttribute("multiple"))}
                For Each d As XmlElement In p.SelectNodes("default")
                    f.DefaultValues.AddValue(d.InnerText)
                Next
                ParameterFields.Add(f)
            Next
            For Each s As XmlElement In e.SelectNodes("subreport")
                Dim r As New ReportDocument
                r.Ler(s)
                Subreports.Add(r)
            Next
            Carregado = True
        End Sub

        Private Shared Function Enumerado(Of T)(texto As String, sufixo As String, omissao As T) As T
            If texto = "" Then Return omissao
            If Not texto.EndsWith(sufixo, StringComparison.OrdinalIgnoreCase) Then texto &= sufixo
            Return CType([Enum].Parse(GetType(T), texto, True), T)
        End Function

        ''' <summary>Forgets the loaded report; Load must run again before any output.</summary>
        Public Sub Close()
            ParameterFields.Clear()
            DataSourceConnections.Clear()
            Subreports.Clear()
            SummaryInfo.ReportTitle = Nothing
            Carregado = False
        End Sub

        ''' <summary>The plain text that export, print and the viewer show.</summary>
        Friend Function Texto() As String
            If Not Carregado Then Throw New InvalidOperationException("Nenhum mapa carregado.")
            Dim sb As New StringBuilder
            Escrever(sb, "", "")
            Return sb.ToString()
        End Function

        Private Sub Escrever(sb As StringBuilder, margem As String, prefixo As String)
            sb.AppendLine(margem & prefixo & If(SummaryInfo.ReportTitle, "(sem título)"))
            margem &= "  "
            For Each c As ConnectionInfo In DataSourceConnections
                sb.AppendLine(margem & "Ligação: servidor=" & c.ServerName & "; base de dados=" & c.DatabaseName & "; utilizador=" & c.UserID)
            Next
            For Each f As ParameterField In ParameterFields
                Dim valores As New List(Of String)
                For Each v As ParameterValue In f.CurrentValues
                    valores.Add(v.Render())
                Next
                sb.AppendLine(margem & "Parâmetro " & f.Name & " = " & If(valores.Count = 0, "(sem valor)", String.Join("; ", valores)))
            Next
            For Each s As ReportDocument In Subreports
                s.Escrever(sb, margem, "Subrelatório: ")
            Next
        End Sub

        ''' <summary>Writes the text to the file whatever the format (UTF-8).</summary>
        Public Sub ExportToDisk(formatType As ExportFormatType, fileName As String)
            File.WriteAllText(fileName, Texto(), New UTF8Encoding(False))
        End Sub

        ''' <summary>Only the disk destination exists; the format options are ignored.</summary>
        Public Sub Export(options As ExportOptions)
            Dim d As DiskFileDestinationOptions = If(options Is Nothing, Nothing, TryCast(options.DestinationOptions, DiskFileDestinationOptions))
            If d Is Nothing OrElse options.ExportDestinationType <> ExportDestinationType.DiskFile OrElse String.IsNullOrEmpty(d.DiskFileName) Then
                Throw New ArgumentException("Exportar exige ExportDestinationType.DiskFile e um DiskFileDestinationOptions com DiskFileName.")
            End If
            ExportToDisk(options.ExportFormatType, d.DiskFileName)
        End Sub

        ''' <summary>Prints to the default printer, that is to "default.txt". The page range is ignored.</summary>
        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
            Imprimir("", nCopies)
        End Sub

        ''' <summary>Prints to the printer named in printerSettings, that is to "&lt;PrinterName&gt;.txt".</summary>
        Public Sub PrintToPrinter(printerSettings As PrinterSettings, pageSettings As PageSettings, collated As Boolean)
            If printerSettings Is Nothing Then Imprimir("", 1) Else Imprimir(printerSettings.PrinterName, printerSettings.Copies)
        End Sub

        ' The file is replaced by each job; copies follow one another, split by a form feed.
        Private Sub Imprimir(impressora As String, copias As Integer)
            Dim t As String = Texto()
            If String.IsNullOrWhiteSpace(impressora) Then impressora = "default"
            For Each ch As Char In "\/:*?""<>|" & New String(Path.GetInvalidFileNameChars())
                impressora = impressora.Replace(ch, "_"c)
            Next
            Directory.CreateDirectory(PastaImpressoras)
            Dim sb As New StringBuilder(t)
            For i As Integer = 2 To copias
                sb.Append(vbFormFeed).Append(t)
            Next
            File.WriteAllText(Path.Combine(PastaImpressoras, impressora & ".txt"), sb.ToString(), New UTF8Encoding(False))
        End Sub
    End Class

End Namespace
