' Shows categories in a Telerik grid bound through a BindingSource, and exposes the grid's inner
' events to an outside controller. Each custom event passes subscriptions straight to a control's
' own event. Handlers therefore run when the binding source, save button, grid or form fires, and
' receive that object as sender. A caller sets CategorySource, then calls ConfigureGrid, and calls
' EndEdit before saving.
Imports System.ComponentModel
Imports NorthwindLibrary
Imports Telerik.WinControls.UI


Public Class CategoryForm

    Public ReadOnly Property SelectedCategory() As Category
        Get
            ' Returns Nothing when no row is current. It also returns Nothing when the current
            ' row's bound item is not a Category, because TryCast yields Nothing instead of
            ' throwing.
            If CategoryRadGridView.CurrentRow Is Nothing Then
                Return Nothing
            Else
                Return TryCast(CategoryRadGridView.CurrentRow.DataBoundItem, Category)
            End If
        End Get
    End Property

    Public Property CategorySource() As IEnumerable(Of Category)
        Get
            ' Gives Nothing if the data source was never set or does not hold a Category sequence.
            Return TryCast(CategoryBindingSource.DataSource, IEnumerable(Of Category))
        End Get
        Set(ByVal value As IEnumerable(Of Category))
            CategoryBindingSource.DataSource = value
            ' The grid is bound to the BindingSource rather than to the list itself. Rows added in
            ' the grid then pass through the source, so its ListChanged event reports them.
            CategoryRadGridView.DataSource = CategoryBindingSource
        End Set
    End Property

    ''' <summary>
    ''' Subscribers receive the BindingSource as sender, and the controller reads the added item
    ''' from it.
    ''' </summary>
    Public Custom Event DataSourceCollectionChanged As ListChangedEventHandler
        AddHandler(ByVal value As ListChangedEventHandler)
            AddHandler CategoryBindingSource.ListChanged, value
        End AddHandler
        RemoveHandler(ByVal value As ListChangedEventHandler)
            RemoveHandler CategoryBindingSource.ListChanged, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        End RaiseEvent
    End Event

    Public Custom Event SaveChangesButtonClicked As EventHandler
        AddHandler(ByVal value As EventHandler)
            AddHandler SaveChangesButton.Click, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler SaveChangesButton.Click, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Public Custom Event RowsChanging As Telerik.WinControls.UI.GridViewCollectionChangingEventHandler
        AddHandler(ByVal value As Telerik.WinControls.UI.GridViewCollectionChangingEventHandler)
            AddHandler CategoryRadGridView.RowsChanging, value
        End AddHandler
        RemoveHandler(ByVal value As Telerik.WinControls.UI.GridViewCollectionChangingEventHandler)
            RemoveHandler CategoryRadGridView.RowsChanging, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As Telerik.WinControls.UI.GridViewCollectionChangingEventArgs)
        End RaiseEvent
    End Event

    Public Custom Event CategoryFormClosed As System.Windows.Forms.FormClosedEventHandler
        AddHandler(ByVal value As System.Windows.Forms.FormClosedEventHandler)
            AddHandler Me.FormClosed, value
        End AddHandler
        RemoveHandler(ByVal value As System.Windows.Forms.FormClosedEventHandler)
            RemoveHandler Me.FormClosed, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        End RaiseEvent
    End Event

    Public Sub ConfigureGrid()
        ' Hides the first and last columns. At least one column must exist, so this runs after
        ' CategorySource is set. With a single column, both indexes refer to the same column.
        Me.CategoryRadGridView.Columns(0).IsVisible = False
        Dim columnCount = CategoryRadGridView.Columns.Count
        Me.CategoryRadGridView.Columns(columnCount - 1).IsVisible = False

        Me.CategoryRadGridView.MasterGridViewTemplate.BestFitColumns()
    End Sub

    Public Sub EndEdit()
        ' The grid is ended first, so a pending cell edit reaches the bound item before the
        ' BindingSource commits it.
        Me.CategoryRadGridView.EndEdit()
        Me.CategoryBindingSource.EndEdit()
    End Sub

End Class
