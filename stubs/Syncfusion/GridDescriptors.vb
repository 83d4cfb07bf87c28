' Stand-in for the Syncfusion WinForms grouping grid's descriptors, options and event arguments,
' with only the members this project calls. Each one works on the GridGroupingControl it belongs to.
Namespace Windows.Forms.Grid.Grouping

    Public Class GridTableDescriptor
        Private ReadOnly _g As GridGroupingControl
        Private _allowEdit As Boolean = True
        Public ReadOnly Property Columns As GridColumnDescriptorCollection
        Public ReadOnly Property VisibleColumns As GridVisibleColumnCollection
        ' Kept as set: the list grid never adds or removes rows.
        Public Property AllowNew As Boolean
        Public Property AllowRemove As Boolean

        Friend Sub New(g As GridGroupingControl)
            _g = g
            Columns = New GridColumnDescriptorCollection()
            VisibleColumns = New GridVisibleColumnCollection(g)
        End Sub

        ''' <summary>False makes the grid read-only.</summary>
        Public Property AllowEdit As Boolean
            Get
                Return _allowEdit
            End Get
            Set(value As Boolean)
                _allowEdit = value
                _g.Dgv.ReadOnly = Not value
            End Set
        End Property
    End Class

    ''' <summary>Every column of the DataSource, in its order, hidden ones too.</summary>
    Public Class GridColumnDescriptorCollection
        Friend ReadOnly Items As New List(Of GridColumnDescriptor)

        Friend Sub New()
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As GridColumnDescriptor
            Get
                Return Items(index)
            End Get
        End Property

        Public Function GetEnumerator() As GridColumnDescriptorCollectionEnumerator
            Return New GridColumnDescriptorCollectionEnumerator(Items)
        End Function
    End Class

    Public Class GridColumnDescriptorCollectionEnumerator
        Private ReadOnly _items As List(Of GridColumnDescriptor)
        Private _i As Integer = -1

        Friend Sub New(items As List(Of GridColumnDescriptor))
            _items = items
        End Sub

        Public Function MoveNext() As Boolean
            _i += 1
            Return _i < _items.Count
        End Function

        Public ReadOnly Property Current As GridColumnDescriptor
            Get
                Return _items(_i)
            End Get
        End Property
    End Class

    Public Class GridColumnDescriptor
        Private ReadOnly _g As GridGroupingControl
        Private _allowFilter As Boolean
        Friend ReadOnly Col As DataGridViewColumn
        Friend ReadOnly Box As TextBox         ' its box in the filter bar

        Friend Sub New(g As GridGroupingControl, col As DataGridViewColumn, box As TextBox)
            _g = g
            Me.Col = col
            Me.Box = box
        End Sub

        Public Property Width As Integer
            Get
                Return Col.Width
            End Get
            Set(value As Integer)
                Col.Width = value
            End Set
        End Property

        ''' <summary>True puts a box for this column in the filter bar.</summary>
        Public Property AllowFilter As Boolean
            Get
                Return _allowFilter
            End Get
            Set(value As Boolean)
                _allowFilter = value
                _g.LayoutBar()
            End Set
        End Property
    End Class

    Public Class GridVisibleColumnCollection
        Private ReadOnly _g As GridGroupingControl

        Friend Sub New(g As GridGroupingControl)
            _g = g
        End Sub

        ''' <summary>Hides the column; its value stays readable through the Record.</summary>
        Public Sub Remove(name As String)
            Dim d = _g.TableDescriptor.Columns.Items.FirstOrDefault(Function(k) String.Equals(k.Col.Name, name, StringComparison.OrdinalIgnoreCase))
            If d Is Nothing Then Return
            d.Col.Visible = False
            _g.LayoutBar()
            _g.Refill()
        End Sub
    End Class

    Public Class GridTableOptions
        Private ReadOnly _g As GridGroupingControl
        Private _allowSort As Boolean = True
        ''' <summary>Kept as set: one row is selected at a time.</summary>
        Public Property ListBoxSelectionMode As SelectionMode = SelectionMode.One

        Friend Sub New(g As GridGroupingControl)
            _g = g
        End Sub

        ''' <summary>True: a click on a column header sorts by it, a second click reverses.</summary>
        Public Property AllowSortColumns As Boolean
            Get
                Return _allowSort
            End Get
            Set(value As Boolean)
                _allowSort = value
                For Each c As DataGridViewColumn In _g.Dgv.Columns
                    c.SortMode = If(value, DataGridViewColumnSortMode.Programmatic, DataGridViewColumnSortMode.NotSortable)
                Next
            End Set
        End Property

        Public Property SelectionBackColor As Color
            Get
                Return _g.Dgv.DefaultCellStyle.SelectionBackColor
            End Get
            Set(value As Color)
                _g.Dgv.DefaultCellStyle.SelectionBackColor = value
            End Set
        End Property
    End Class

    Public Class GridTable
        Private ReadOnly _g As GridGroupingControl

        Friend Sub New(g As GridGroupingControl)
            _g = g
        End Sub

        ''' <summary>The record of the selected row; Nothing while the user has chosen none.</summary>
        Public ReadOnly Property CurrentRecord As Record
            Get
                Return _g.CurrentRecord()
            End Get
        End Property

        Public Property DefaultRecordRowHeight As Integer
            Get
                Return _g.Dgv.RowTemplate.Height
            End Get
            Set(value As Integer)
                _g.Dgv.RowTemplate.Height = value
                For Each r As DataGridViewRow In _g.Dgv.Rows
                    r.Height = value
                Next
            End Set
        End Property
    End Class

    Public Class GridGroupOptions
        Private ReadOnly _g As GridGroupingControl
        Private _showFilterBar As Boolean
        Public Property ShowCaption As Boolean = True

        Friend Sub New(g As GridGroupingControl)
            _g = g
        End Sub

        ''' <summary>True shows the filter bar; typing in it narrows the rows once GridDynamicFilter
        ''' is wired, otherwise on Enter.</summary>
        Public Property ShowFilterBar As Boolean
            Get
                Return _showFilterBar
            End Get
            Set(value As Boolean)
                _showFilterBar = value
                _g.LayoutBar()
                _g.Refill()
            End Set
        End Property
    End Class

    Public Class GroupDropArea
        Public Property DragColumnHeaderText As String

        Friend Sub New()
        End Sub
    End Class

    Public Class GridTableControlCellClickEventArgs
        Inherits EventArgs

        Friend Sub New()
        End Sub
    End Class

    Public Class GridTableControlControlEventArgs
        Inherits EventArgs

        Friend Sub New()
        End Sub
    End Class

    Public Class GridTableCellStyleInfoEventArgs
        Inherits EventArgs
        Public ReadOnly Property TableCellIdentity As GridCellIdentity
        ''' <summary>Set by the handler; applied to the cell as it is drawn.</summary>
        Public ReadOnly Property Style As New GridCellStyle

        Friend Sub New(rec As Record)
            TableCellIdentity = New GridCellIdentity(rec)
        End Sub
    End Class

    Public Class GridCellIdentity
        Public ReadOnly Property DisplayElement As DisplayElement

        Friend Sub New(rec As Record)
            DisplayElement = New DisplayElement(rec)
        End Sub
    End Class

    Public Class GridCellStyle
        Public ReadOnly Property Font As New GridCellFont
        Public Property TextColor As Color

        Friend Sub New()
        End Sub
    End Class

    Public Class GridCellFont
        Public Property Bold As Boolean

        Friend Sub New()
        End Sub
    End Class

End Namespace
