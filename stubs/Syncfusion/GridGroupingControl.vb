' Stand-in for the Syncfusion WinForms grouping grid (GridGroupingControl), with only the members
' this project calls. It is a standard DataGridView (unbound: one row per DataRow of the DataTable
' given as DataSource, the DataRow kept in a Record in the row's Tag) with a filter bar of text
' boxes above the columns. Sorting and filtering rebuild the rows from the kept records.
Namespace Windows.Forms.Grid.Grouping

    Public Class GridGroupingControl
        Inherits Control
        Implements ISupportInitialize

        Friend WithEvents Dgv As DataGridView
        Private ReadOnly _bar As New Panel With {.Dock = DockStyle.Top, .Height = 22, .Visible = False}
        Private ReadOnly _records As New List(Of Record)
        Private _source As Object
        Private _chosen As Record          ' the record the user last chose, Nothing until then
        Private _userAct, _busy As Boolean
        Private _sortCol As DataGridViewColumn, _sortDesc As Boolean
        Private _bold As Font, _boldBase As Font
        Friend Wired As Boolean

        Public Event TableControlCellClick As EventHandler(Of GridTableControlCellClickEventArgs)
        Public Event TableControlCellDoubleClick As EventHandler(Of GridTableControlCellClickEventArgs)
        Public Event TableControlCurrentCellControlDoubleClick As EventHandler(Of GridTableControlControlEventArgs)
        Public Event QueryCellStyleInfo As EventHandler(Of GridTableCellStyleInfoEventArgs)

        Public ReadOnly Property TableDescriptor As GridTableDescriptor
        Public ReadOnly Property TableOptions As GridTableOptions
        Public ReadOnly Property Table As GridTable
        Public ReadOnly Property TopLevelGroupOptions As GridGroupOptions
        Public ReadOnly Property GridGroupDropArea As New GroupDropArea
        ' Look-only settings, kept as they are set.
        Public Property GridVisualStyles As GridVisualStyles
        Public Property AllowedOptimizations As EngineOptimizations
        ''' <summary>
        ''' Setting this to True in this stub shows nothing. The Syncfusion grid shows a drop area
        ''' above the rows, where column headers can be dragged to group the records.
        ''' </summary>
        Public Property ShowGroupDropArea As Boolean
        Public Property ShowCurrentCellBorderBehavior As GridShowCurrentCellBorder
        Public Property UseRightToLeftCompatibleTextBox As Boolean
        Public Property VersionInfo As String
        Public Property EnableAutoSize As Boolean

        Public Sub New()
            Dgv = New ListGrid(Me)
            TableDescriptor = New GridTableDescriptor(Me)
            TableOptions = New GridTableOptions(Me)
            Table = New GridTable(Me)
            TopLevelGroupOptions = New GridGroupOptions(Me)
            Dgv.Dock = DockStyle.Fill
            Dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Dgv.MultiSelect = False
            Dgv.RowHeadersVisible = False
            Dgv.AllowUserToAddRows = False
            Dgv.AllowUserToDeleteRows = False
            Dgv.AllowUserToResizeRows = False
            Dgv.RowTemplate.Height = 20
            Controls.Add(Dgv)
            Controls.Add(_bar)
        End Sub

        ''' <summary>A DataTable; its rows and columns are shown.</summary>
        Public Property DataSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                _source = value
                Bind()
            End Set
        End Property

        Private Sub Bind()
            _busy = True
            Dgv.Rows.Clear()
            Dgv.Columns.Clear()
            For Each t As Control In _bar.Controls.Cast(Of Control).ToList()
                t.Dispose()
            Next
            TableDescriptor.Columns.Items.Clear()
            _records.Clear()
            _chosen = Nothing
            _sortCol = Nothing
            ' A DataSource that is not a DataTable leaves this stub with no columns and no rows.
            ' The Syncfusion grid also binds to other sources, such as DataViews and lists.
            Dim dt = TryCast(_source, DataTable)
            If dt IsNot Nothing Then
                For Each dc As DataColumn In dt.Columns
                    Dim c As New DataGridViewTextBoxColumn With {.Name = dc.ColumnName, .HeaderText = dc.ColumnName, .ValueType = dc.DataType}
                    c.SortMode = If(TableOptions.AllowSortColumns, DataGridViewColumnSortMode.Programmatic, DataGridViewColumnSortMode.NotSortable)
                    Dim t As New TextBox With {.Name = "filter_" & dc.ColumnName, .Visible = False}
                    Dgv.Columns.Add(c)
                    TableDescriptor.Columns.Items.Add(New GridColumnDescriptor(Me, c, t))
                    AddHandler t.TextChanged, Sub() If Wired Then Refill()
                    AddHandler t.KeyDown, Sub(s, k) If k.KeyCode = Keys.Enter Then Refill()
                    _bar.Controls.Add(t)
                Next
                ' This stub copies the rows once, when DataSource is set. Rows added to or removed
                ' from the DataTable afterwards do not appear until DataSource is set again. The
                ' Syncfusion grid follows the table's list-changed notifications and updates its
                ' rows as the table changes.
                For Each r As DataRow In dt.Rows
                    If r.RowState <> DataRowState.Deleted Then _records.Add(New Record(Me, r))
                Next
            End If
            Refill()
            LayoutBar()
        End Sub

        ' Rebuilds the rows: the kept records, in the chosen order, that match the filter bar.
        Friend Sub Refill()
            _busy = True
            Dim recs As IEnumerable(Of Record) = _records
            If _sortCol IsNot Nothing Then
                Dim i = _sortCol.Index, cmp = Comparer(Of Object).Create(AddressOf CompareValues)
                recs = If(_sortDesc, recs.OrderByDescending(Function(r) r.Row(i), cmp), recs.OrderBy(Function(r) r.Row(i), cmp))
            End If
            Dim filters = (From d In TableDescriptor.Columns.Items
                           Where TopLevelGroupOptions.ShowFilterBar AndAlso d.AllowFilter AndAlso d.Col.Visible AndAlso d.Box.Text <> ""
                           Select d.Col.Index, d.Box.Text).ToList()
            Dgv.Rows.Clear()
            For Each rec In recs
                ' Each filter box in this stub is a plain text box. A row stays only when every
                ' non-empty box's text occurs somewhere in that cell's displayed text, ignoring
                ' case. The Syncfusion filter bar instead offers a drop-down of the column's
                ' distinct values along with custom conditions.
                If filters.All(Function(f) Shown(rec.Row(f.Index)).IndexOf(f.Text, StringComparison.CurrentCultureIgnoreCase) >= 0) Then
                    Dim n = Dgv.Rows.Add(rec.Row.ItemArray)
                    Dgv.Rows(n).Tag = rec
                    Dgv.Rows(n).Height = Dgv.RowTemplate.Height
                End If
            Next
            For Each c As DataGridViewColumn In Dgv.Columns
                If c.SortMode <> DataGridViewColumnSortMode.NotSortable Then c.HeaderCell.SortGlyphDirection = If(c IsNot _sortCol, SortOrder.None, If(_sortDesc, SortOrder.Descending, SortOrder.Ascending))
            Next
            Dim row = Dgv.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) _chosen IsNot Nothing AndAlso r.Tag Is _chosen)
            If row IsNot Nothing Then
                Dgv.CurrentCell = row.Cells(FirstVisibleColumn())
                row.Selected = True
            Else
                Dgv.ClearSelection()
            End If
            _busy = False
        End Sub

        ' The text the DataGridView shows for a value (dates at midnight without the time).
        Private Shared Function Shown(v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return TypeDescriptor.GetConverter(v).ConvertToString(v)
        End Function

        Private Shared Function CompareValues(a As Object, b As Object) As Integer
            Dim na = a Is Nothing OrElse IsDBNull(a), nb = b Is Nothing OrElse IsDBNull(b)
            If na OrElse nb Then Return If(na, 0, 1) - If(nb, 0, 1)
            If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then Return DirectCast(a, IComparable).CompareTo(b)
            Return String.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase)
        End Function

        Private Function FirstVisibleColumn() As Integer
            Dim c = Dgv.Columns.Cast(Of DataGridViewColumn).Where(Function(k) k.Visible).OrderBy(Function(k) k.DisplayIndex).FirstOrDefault()
            Return If(c Is Nothing, 0, c.Index)
        End Function

        ' Places one filter box above each visible column that allows filtering.
        Friend Sub LayoutBar()
            _bar.Visible = TopLevelGroupOptions.ShowFilterBar
            Dim x = -Dgv.HorizontalScrollingOffset + If(Dgv.RowHeadersVisible, Dgv.RowHeadersWidth, 0)
            For Each d In TableDescriptor.Columns.Items.OrderBy(Function(k) k.Col.DisplayIndex)
                d.Box.Visible = d.Col.Visible AndAlso d.AllowFilter
                d.Box.SetBounds(x, 0, d.Col.Width, _bar.Height)
                If d.Col.Visible Then x += d.Col.Width
            Next
        End Sub

        Friend Function CurrentRecord() As Record
            If Dgv.CurrentRow Is Nothing OrElse Not Dgv.CurrentRow.Selected Then Return Nothing
            Return TryCast(Dgv.CurrentRow.Tag, Record)
        End Function

        Friend Function IsSelectedRecord(rec As Record) As Boolean
            Return Dgv.SelectedRows.Count > 0 AndAlso Dgv.SelectedRows(0).Tag Is rec
        End Function

        ' A row becomes selected only by the user's doing; the grid's own first-row selection is undone.
        Private Sub Dgv_SelectionChanged(sender As Object, e As EventArgs) Handles Dgv.SelectionChanged
            If _busy Then Return
            If _userAct OrElse _chosen IsNot Nothing Then
                _chosen = CurrentRecord()
            ElseIf Dgv.SelectedRows.Count > 0 Then
                Dgv.ClearSelection()
            End If
        End Sub

        ' Makes the clicked cell current and its row the selected one, as a mouse press would.
        Private Sub Pick(rowIndex As Integer, colIndex As Integer)
            If rowIndex < 0 OrElse rowIndex >= Dgv.Rows.Count Then Return
            If Dgv.CurrentRow IsNot Nothing AndAlso Dgv.CurrentRow.Index = rowIndex AndAlso Dgv.CurrentRow.Selected Then Return
            _userAct = True
            If colIndex < 0 OrElse colIndex >= Dgv.Columns.Count OrElse Not Dgv.Columns(colIndex).Visible Then colIndex = FirstVisibleColumn()
            Dgv.CurrentCell = Dgv.Rows(rowIndex).Cells(colIndex)
            Dgv.Rows(rowIndex).Selected = True
            _userAct = False
        End Sub

        Private Sub Dgv_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Dgv.CellClick
            If e.RowIndex < 0 Then Return
            Pick(e.RowIndex, e.ColumnIndex)
            RaiseEvent TableControlCellClick(Me, New GridTableControlCellClickEventArgs())
        End Sub

        Private Sub Dgv_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Dgv.CellDoubleClick
            If e.RowIndex < 0 Then Return
            Pick(e.RowIndex, e.ColumnIndex)
            RaiseEvent TableControlCellDoubleClick(Me, New GridTableControlCellClickEventArgs())
        End Sub

        Private Sub Dgv_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Dgv.ColumnHeaderMouseClick
            If Not TableOptions.AllowSortColumns OrElse e.ColumnIndex < 0 OrElse e.Button <> MouseButtons.Left Then Return
            Dim c = Dgv.Columns(e.ColumnIndex)
            _sortDesc = c Is _sortCol AndAlso Not _sortDesc
            _sortCol = c
            Refill()
        End Sub

        ' Edits (when TableDescriptor.AllowEdit) go back to the DataRow.
        Private Sub Dgv_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Dgv.CellValueChanged
            If _busy OrElse e.RowIndex < 0 Then Return
            Try
                Dim v = Dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                DirectCast(Dgv.Rows(e.RowIndex).Tag, Record).Row(e.ColumnIndex) = If(v, DBNull.Value)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub Dgv_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles Dgv.EditingControlShowing
            RemoveHandler e.Control.DoubleClick, AddressOf EditorDoubleClick
            AddHandler e.Control.DoubleClick, AddressOf EditorDoubleClick
        End Sub

        Private Sub EditorDoubleClick(sender As Object, e As EventArgs)
            RaiseEvent TableControlCurrentCellControlDoubleClick(Me, New GridTableControlControlEventArgs())
        End Sub

        ' Raised by the DataGridView for each cell it draws: the handler's style is applied.
        Private Sub Dgv_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Dgv.CellFormatting
            If e.RowIndex < 0 OrElse e.RowIndex >= Dgv.Rows.Count Then Return
            Dim rec = TryCast(Dgv.Rows(e.RowIndex).Tag, Record)
            If rec Is Nothing Then Return
            Dim a As New GridTableCellStyleInfoEventArgs(rec)
            RaiseEvent QueryCellStyleInfo(Me, a)
            If a.Style.Font.Bold Then
                Dim f = If(e.CellStyle.Font, Dgv.Font)
                If _bold Is Nothing OrElse _boldBase IsNot f Then _bold = New Font(f, FontStyle.Bold) : _boldBase = f
                e.CellStyle.Font = _bold
            End If
            If Not a.Style.TextColor.IsEmpty Then
                e.CellStyle.ForeColor = a.Style.TextColor
                e.CellStyle.SelectionForeColor = a.Style.TextColor
            End If
        End Sub

        Private Sub Dgv_Layout(sender As Object, e As EventArgs) Handles Dgv.ColumnWidthChanged, Dgv.Scroll, Dgv.ColumnStateChanged, Dgv.ColumnDisplayIndexChanged
            LayoutBar()
        End Sub

        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            MyBase.OnBackColorChanged(e)
            Dgv.BackgroundColor = BackColor
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Dgv.Focus()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _bold IsNot Nothing Then _bold.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ' The inner grid: notes that a mouse press on a row or a navigation key is the user's choice.
        Private Class ListGrid
            Inherits DataGridView
            Private ReadOnly _o As GridGroupingControl

            Sub New(o As GridGroupingControl)
                _o = o
            End Sub

            Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
                _o._userAct = HitTest(e.X, e.Y).RowIndex >= 0
                MyBase.OnMouseDown(e)
                _o._userAct = False
            End Sub

            Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
                _o._userAct = {Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End}.Contains(e.KeyCode)
                If _o._userAct AndAlso SelectedRows.Count = 0 AndAlso Rows.Count > 0 Then
                    _o.Pick(If(CurrentRow Is Nothing, 0, CurrentRow.Index), -1)   ' the first key selects the current row
                    e.Handled = True
                Else
                    MyBase.OnKeyDown(e)
                End If
                _o._userAct = False
            End Sub
        End Class
    End Class

End Namespace
