' A plain stand-in for the Crystal Reports engine, with only the members this project calls; it
' renders plain text. This file: the shared option classes, enums, parameters and connections.
Namespace [Shared]

    Public Enum ParameterValueKind
        NumberParameter
        CurrencyParameter
        BooleanParameter
        DateParameter
        StringParameter
        DateTimeParameter
        TimeParameter
    End Enum

    Public Enum DiscreteOrRangeKind
        DiscreteValue
        RangeValue
        DiscreteAndRangeValue
    End Enum

    Public Enum RangeBoundType
        NoBound
        BoundExclusive
        BoundInclusive
    End Enum

    ''' <summary>Every format gets the same plain text; the format only names the caller's intent.</summary>
    Public Enum ExportFormatType
        NoFormat
        PortableDocFormat
        WordForWindows
        Excel
        ExcelWorkbook
    End Enum

    Public Enum ExportDestinationType
        NoDestination
        DiskFile
    End Enum

    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property ExportDestinationType As ExportDestinationType
        ''' <summary>Kept but not used: the text has no pages.</summary>
        Public Property ExportFormatOptions As Object
        ''' <summary>A DiskFileDestinationOptions for ExportDestinationType.DiskFile.</summary>
        Public Property DestinationOptions As Object
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class PdfRtfWordFormatOptions
        Public Property FirstPageNumber As Integer
        Public Property LastPageNumber As Integer
        Public Property UsePageRange As Boolean
    End Class

    Public Class ExcelFormatOptions
    End Class

    Public Interface IConnectionInfo
        ReadOnly Property ServerName As String
        Sub SetConnection(server As String, database As String, user As String, password As String)
        Sub SetLogon(user As String, password As String)
    End Interface

    ''' <summary>One data connection of a report. The password is kept but never rendered.</summary>
    Friend Class ConnectionInfo
        Implements IConnectionInfo
        Public Property ServerName As String Implements IConnectionInfo.ServerName
        Public Property DatabaseName As String
        Public Property UserID As String
        ''' <summary>
        ''' The password can only be set, through SetConnection or SetLogon, and never read back,
        ''' unlike Crystal Reports, whose ConnectionInfo has a public Password property.
        ''' </summary>
        Private Password As String

        Public Sub SetConnection(server As String, database As String, user As String, password As String) Implements IConnectionInfo.SetConnection
            ServerName = server
            DatabaseName = database
            SetLogon(user, password)
        End Sub

        Public Sub SetLogon(user As String, password As String) Implements IConnectionInfo.SetLogon
            UserID = user
            Me.Password = password
        End Sub
    End Class

    Public MustInherit Class ParameterValue
        Friend MustOverride Function Render() As String

        Friend Shared Function Texto(v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return "(nada)"
            If TypeOf v Is Date Then
                Dim d As Date = v
                Return d.ToString(If(d.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture)
            End If
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class ParameterDiscreteValue
        Inherits ParameterValue
        Public Property Value As Object

        Friend Overrides Function Render() As String
            Return Texto(Value)
        End Function
    End Class

    Public Class ParameterRangeValue
        Inherits ParameterValue
        Public Property StartValue As Object
        Public Property EndValue As Object
        Public Property LowerBoundType As RangeBoundType
        Public Property UpperBoundType As RangeBoundType

        Friend Overrides Function Render() As String
            Return Texto(StartValue) & " .. " & Texto(EndValue)
        End Function
    End Class

    Public Class ParameterValues
        Inherits Collection(Of ParameterValue)

        Public Sub AddValue(value As Object)
            Add(New ParameterDiscreteValue With {.Value = value})
        End Sub

        Public Sub AddRange(startValue As Object, endValue As Object, lowerBound As RangeBoundType, upperBound As RangeBoundType)
            Add(New ParameterRangeValue With {.StartValue = startValue, .EndValue = endValue, .LowerBoundType = lowerBound, .UpperBoundType = upperBound})
        End Sub
    End Class

    Public Class ParameterField
        Public Property Name As String
        Public Property PromptText As String
        Public Property ParameterValueType As ParameterValueKind
        Public Property PromptingType As DiscreteOrRangeKind
        Public Property EnableAllowMultipleValue As Boolean
        Public ReadOnly Property DefaultValues As New ParameterValues
        Public ReadOnly Property CurrentValues As New ParameterValues
    End Class

    Public Class ParameterFields
        Inherits Collection(Of ParameterField)

        ''' <summary>The field of the main report (reportName "") with this name, ignoring case; Nothing when there is none.
        ''' Subreports have no parameters here, so any other reportName finds nothing.</summary>
        Public Function Find(name As String, reportName As String) As ParameterField
            ' Unlike Crystal Reports, which searches the parameters of the named subreport, this
            ' stub never finds a field for a non-empty reportName.
            If Not String.IsNullOrEmpty(reportName) Then Return Nothing
            For Each f As ParameterField In Me
                If String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return Nothing
        End Function
    End Class

End Namespace
