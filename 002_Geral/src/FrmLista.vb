' A record-picker dialog built on a Syncfusion grouping grid. Lista_Act makes the grid read-only
' and single-select, with sorting, a group drop area and a filter bar. Double-clicks hide the form
' rather than close it, so the instance and its grid stay available to the caller. Selected
' records are drawn bold white over the orange selection colour.
Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Grouping
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Geral.Rotinas

Public Class FrmLista

    Dim Rec As Syncfusion.Grouping.Record

    ''' <summary>
    ''' Read-only access to Rec for code outside the form.
    ''' </summary>
    Public ReadOnly Property Retorno As Syncfusion.Grouping.Record
        Get
            Return Rec
        End Get
    End Property
    ''' <summary>
    ''' Always returns True. It only enables filtering on columns the descriptor holds at call time,
    ''' so the grid's columns must exist before the call.
    ''' </summary>
    Public Function Lista_Act() As Boolean

        With ListaGrid
            .GridVisualStyles = Syncfusion.Windows.Forms.GridVisualStyles.Metro
            .EnableAutoSize = True
            .AllowedOptimizations = EngineOptimizations.DisableCounters
            .ShowGroupDropArea = True
            .TableOptions.AllowSortColumns = True
            'Mudar altura da linha
            .Table.DefaultRecordRowHeight = 20
            ' Single selection, combined with the disabled edit, new and remove options below,
            ' makes the grid a pure chooser.
            .TableOptions.ListBoxSelectionMode = SelectionMode.One

            .TableOptions.SelectionBackColor = Color.Orange

            .TableDescriptor.AllowEdit = False
            .TableDescriptor.AllowNew = False
            .TableDescriptor.AllowRemove = False
            .TopLevelGroupOptions.ShowCaption = False
            .GridGroupDropArea.DragColumnHeaderText = "Arraste para aqui para ordenar..."

            ' Wiring the dynamic filter to ListaGrid, together with ShowFilterBar, gives each
            ' filterable column a filter cell.
            Dim MyFilter As New Syncfusion.GridHelperClasses.GridDynamicFilter()

            MyFilter.WireGrid(ListaGrid)

            .TopLevelGroupOptions.ShowFilterBar = True
            'Permitir filtrar nas colunas
            Dim ColEnum As GridColumnDescriptorCollectionEnumerator
            ' The enumerator starts before the first column, so MoveNext runs before each Current
            ' access and the loop ends when it returns False.
            ColEnum = .TableDescriptor.Columns.GetEnumerator
            Do Until ColEnum.MoveNext = False
                ColEnum.Current.AllowFilter = True
            Loop
            .BackColor = Me.BackColor
        End With
        Return True
    End Function

    Private Sub Grid_TableControlCellDoubleClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlCellClickEventArgs)
        Me.Hide()
    End Sub

    Private Sub Lista_frm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Centres on the primary working area. For example, a width of 1920 and a form 500 wide
        ' gives Left = 710.
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
    End Sub

    Private Sub ListaGrid_TableControlCellClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlCellClickEventArgs) Handles ListaGrid.TableControlCellClick

    End Sub

    ''' <summary>
    ''' Hiding keeps the form alive so the caller can still read its state.
    ''' </summary>
    Private Sub ListaGrid_TableControlCellDoubleClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlCellClickEventArgs) Handles ListaGrid.TableControlCellDoubleClick
        Me.Hide()
    End Sub


    Private Sub ListaGrid_QueryCellStyleInfo(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableCellStyleInfoEventArgs) Handles ListaGrid.QueryCellStyleInfo
        '=============================================
        'Grid List
        '=============================================
        'selected record rows in bold white
        If e.TableCellIdentity.DisplayElement.Kind = DisplayElementKind.Record Then
            ' This runs per cell as it is drawn, so only record cells of selected records change;
            ' captions and the filter bar keep their style.
            If e.TableCellIdentity.DisplayElement.GetRecord().IsSelected() Then
                e.Style.Font.Bold = True
                e.Style.TextColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Covers double-clicks that land in the current cell's control rather than the cell itself.
    ''' </summary>
    Private Sub ListaGrid_TableControlCurrentCellControlDoubleClick(sender As System.Object, e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlControlEventArgs) Handles ListaGrid.TableControlCurrentCellControlDoubleClick
        Me.Hide()
    End Sub
End Class
