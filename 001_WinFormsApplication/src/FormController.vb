' Connects a CategoryForm to a data context: it loads categories into the grid and turns grid
' changes into context calls. Added rows go to context.Add, and removals the user confirms go to
' context.Delete. The save button commits the view's pending edits and then the context. Closing
' the form disposes the context, so it must not be used afterwards.
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Data
Imports System.ComponentModel
Imports NorthwindLibrary
Imports Telerik.OpenAccess

Public Class FormController

    Dim _view As CategoryForm
    Dim context As NorthwindOAEntityDiagrams

    Public Sub New()
        ' Handlers are attached before the category list is bound. The View property creates the
        ' form on first access.
        SubscribeToEvents()

        context = ContextFactory.ObtainContext
        ' ToList reads the categories once. Later changes go through the bound list, not a new
        ' query.
        View.CategorySource = context.Categories.ToList
        View.ConfigureGrid()
    End Sub

    Public ReadOnly Property View() As CategoryForm
        Get
            If _view Is Nothing Then
                _view = New CategoryForm()
            End If
            Return _view
        End Get
    End Property


    'Subscribe to UI events in this method
    Private Sub SubscribeToEvents()
        AddHandler View.DataSourceCollectionChanged, AddressOf View_DataSourceCollectionChanged
        AddHandler View.RowsChanging, AddressOf View_RowsChanging
        AddHandler View.SaveChangesButtonClicked, AddressOf View_SaveChangesButtonClicked
        AddHandler View.CategoryFormClosed, AddressOf View_CategoryFormClosed
    End Sub

    Private Sub View_DataSourceCollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        ' Only additions are handled here. Resets and edits are ignored, and deletions are handled
        ' in View_RowsChanging.
        If e.ListChangedType = ListChangedType.ItemAdded Then
            Dim bindingSource As BindingSource = TryCast(sender, BindingSource)
            ' The bounds check rejects an index outside the list, such as -1.
            If (e.NewIndex >= 0) AndAlso (e.NewIndex < bindingSource.List.Count) Then
                Dim category As Category = TryCast(bindingSource.List(e.NewIndex), Category)
                context.Add(category)
            End If
        End If
    End Sub

    Private Sub View_RowsChanging(ByVal sender As Object, ByVal e As Telerik.WinControls.UI.GridViewCollectionChangingEventArgs)
        If e.Action = Telerik.WinControls.Data.NotifyCollectionChangedAction.Remove Then
            Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show("Do you want to delete this category?", "Warning", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
            ' Any answer other than OK cancels the grid's removal, so neither the row nor the
            ' context changes.
            If Not result = Windows.Forms.DialogResult.OK Then
                e.Cancel = True
                Return
            End If

            Dim selectedCategory = View.SelectedCategory

            If (selectedCategory IsNot Nothing) Then
                context.Delete(selectedCategory)
            End If
        End If
    End Sub

    Private Sub View_SaveChangesButtonClicked(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Committing the view first includes values still in an open cell in the save. A
            ' failure from either call is shown in a message box instead of propagating.
            View.EndEdit()
            context.SaveChanges()
            System.Windows.Forms.MessageBox.Show("Changes were successfully saved.", "Result", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(String.Format("An error occurred during the save operation:" & vbLf & "{0}", ex.Message), "Result", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub View_CategoryFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If context IsNot Nothing Then
            context.Dispose()
        End If
    End Sub

End Class
