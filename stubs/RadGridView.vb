' Stand-in for Telerik UI for WinForms' RadGridView, which no package registry serves: only the
' members that the project calls, handed on to Windows Forms' DataGridView. It works around the
' faults of Mono's DataGridView: columns made by the grid itself, rows typed into the new row, and
' deletion of selected rows that a handler can cancel.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Telerik.WinControls.Data

Namespace Telerik.WinControls.Data

    Public Enum NotifyCollectionChangedAction
        Remove
    End Enum

End Namespace

Namespace Telerik.WinControls.UI

    Public Delegate Sub GridViewCollectionChangingEventHandler(sender As Object, e As GridViewCollectionChangingEventArgs)

    Public Class GridViewCollectionChangingEventArgs
        Inherits CancelEventArgs

        Public Property Action As NotifyCollectionChangedAction
    End Class

    Public Class GridViewDataColumn
        Inherits DataGridViewTextBoxColumn

        Public Property IsVisible As Boolean
            Get
                Return Visible
            End Get
            Set(value As Boolean)
                Visible = value
            End Set
        End Property
    End Class

    Public Class RadGridView
        Inherits DataGridView

        Public Event RowsChanging As GridViewCollectionChangingEventHandler

        Public Sub New()
            AutoGenerateColumns = False
        End Sub

        ''' <summary>
        ''' The grid is its own root element and template here.
        ''' </summary>
        Public ReadOnly Property RootElement As Control
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property MasterGridViewTemplate As RadGridView
            Get
                Return Me
            End Get
        End Property

        Public Shadows ReadOnly Property Columns As List(Of GridViewDataColumn)
            Get
                Return MyBase.Columns.Cast(Of GridViewDataColumn)().ToList()
            End Get
        End Property

        Public Sub BestFitColumns()
            AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

        ''' <summary>
        ''' One column for each public property of the bound item, in their order.
        ''' </summary>
        Protected Overrides Sub OnDataSourceChanged(e As EventArgs)
            MyBase.Columns.Clear()
            For Each p As PropertyDescriptor In Manager.GetItemProperties()
                MyBase.Columns.Add(New GridViewDataColumn With {.Name = p.Name, .HeaderText = p.Name, .DataPropertyName = p.Name})
            Next
            MyBase.OnDataSourceChanged(e)
        End Sub

        Private ReadOnly Property Manager As CurrencyManager
            Get
                Return DirectCast(BindingContext(DataSource, DataMember), CurrencyManager)
            End Get
        End Property

        Protected Overrides Sub OnUserAddedRow(e As DataGridViewRowEventArgs)
            If DataSource Is Nothing Then MyBase.OnUserAddedRow(e)
        End Sub

        ''' <summary>
        ''' Editing a cell of the new row adds the item to the bound list first.
        ''' </summary>
        Public Overrides Function BeginEdit(selectAll As Boolean) As Boolean
            Dim c = CurrentCell
            If DataSource IsNot Nothing AndAlso c IsNot Nothing AndAlso c.RowIndex = NewRowIndex AndAlso Not c.ReadOnly AndAlso
               (c.EditType IsNot Nothing OrElse TypeOf c Is IDataGridViewEditingCell) Then
                Manager.AddNew()
                Manager.EndCurrentEdit()
            End If
            Return MyBase.BeginEdit(selectAll)
        End Function

        ' Entering the new row sets Position = Count, which is clamped, and the grid bounces back to
        ' the last data row: enter once more.
        Protected Overrides Function SetCurrentCellAddressCore(columnIndex As Integer, rowIndex As Integer, setAnchorCellAddress As Boolean, validateCurrentCell As Boolean, throughMouseClick As Boolean) As Boolean
            Dim ok = MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
            If ok AndAlso DataSource IsNot Nothing AndAlso rowIndex >= 0 AndAlso rowIndex = NewRowIndex AndAlso CurrentCellAddress.Y <> rowIndex Then
                ok = MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
            End If
            Return ok
        End Function

        ''' <summary>
        ''' Delete raises RowsChanging for each selected row, made the current row first, and removes
        ''' the row only when no handler cancelled.
        ''' </summary>
        Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
            If e.KeyCode <> Keys.Delete OrElse IsCurrentCellInEditMode OrElse DataSource Is Nothing OrElse SelectedRows.Count = 0 Then
                Return MyBase.ProcessDataGridViewKey(e)
            End If
            For Each row In SelectedRows.Cast(Of DataGridViewRow)().Where(Function(r) r.Index <> NewRowIndex).ToList()
                MakeCurrent(row.Index)
                Dim args As New GridViewCollectionChangingEventArgs With {.Action = NotifyCollectionChangedAction.Remove}
                RaiseEvent RowsChanging(Me, args)
                If Not args.Cancel Then Manager.RemoveAt(row.Index)
            Next
            Return True
        End Function

        ''' <summary>
        ''' A click on a row header focuses the grid and makes that row the current row.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim hit = HitTest(e.X, e.Y)
            If hit.Type = DataGridViewHitTestType.RowHeader Then
                Focus()
                MakeCurrent(hit.RowIndex)
            End If
        End Sub

        Private Sub MakeCurrent(rowIndex As Integer)
            CurrentCell = Rows(rowIndex).Cells(MyBase.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Visible).Index)
        End Sub

    End Class

End Namespace
