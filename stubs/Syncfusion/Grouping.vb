' Stand-in for the Syncfusion WinForms grouping engine types (Record, display elements, options)
' and the grid's dynamic filter helper, with only the members this project calls.
Namespace Grouping

    ''' <summary>One row of the grid's DataSource.</summary>
    Public Class Record
        Private ReadOnly _g As GridGroupingControl
        Friend ReadOnly Row As DataRow

        Friend Sub New(g As GridGroupingControl, row As DataRow)
            _g = g
            Me.Row = row
        End Sub

        ''' <summary>The value of any column of the DataRow, hidden ones too.</summary>
        Public Function GetValue(columnName As String) As Object
            Return Row(columnName)
        End Function

        ''' <summary>True while this record's row is the grid's selected row.</summary>
        Public Function IsSelected() As Boolean
            Return _g.IsSelectedRecord(Me)
        End Function
    End Class

    ''' <summary>The element a styled cell belongs to; QueryCellStyleInfo is raised for record cells only.</summary>
    Public Class DisplayElement
        Private ReadOnly _rec As Record

        Friend Sub New(rec As Record)
            _rec = rec
        End Sub

        Public ReadOnly Property Kind As DisplayElementKind
            Get
                Return DisplayElementKind.Record
            End Get
        End Property

        Public Function GetRecord() As Record
            Return _rec
        End Function
    End Class

    Public Enum DisplayElementKind
        Record
    End Enum

    Public Enum EngineOptimizations
        DisableCounters
    End Enum

End Namespace

Namespace GridHelperClasses

    ''' <summary>Makes the grid's filter bar narrow the rows as the user types.</summary>
    Public Class GridDynamicFilter
        Public Sub WireGrid(grid As GridGroupingControl)
            grid.Wired = True
        End Sub
    End Class

End Namespace
