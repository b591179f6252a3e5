Imports System.Reflection
Imports NorthwindLibrary
Imports Telerik.WinControls.UI
Imports WinFormsApplication

''' <summary>
''' Opens the window as Program does and answers its message boxes from a timer.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Open sets controller and grid, so every test calls Open before touching them; Dispose closes
    ''' the view only if Open ran.
    ''' </summary>
    Private controller As FormController
    Private grid As RadGridView
    ''' <summary>
    ''' Each action that raises a message box first enqueues one reply here; shown collects each
    ''' box's text in the order the timer closed the boxes.
    ''' </summary>
    Private ReadOnly answers As New Queue(Of DialogResult)
    Private ReadOnly shown As New List(Of String)
    ''' <summary>
    ''' The timer ticks inside a modal box's message loop too, so boxes raised within Save or
    ''' PressDelete get answered instead of blocking the test.
    ''' </summary>
    Private WithEvents answerTimer As New Timer With {.Interval = 100}

    Private Sub Open()
        controller = New FormController()
        grid = controller.View.Controls.OfType(Of RadGridView)().Single()
        controller.View.Show()
        ' Pumps pending messages so the window has finished showing before the tests use the grid.
        Application.DoEvents()
        answerTimer.Start()
    End Sub

    Private Sub AnswerTimer_Tick(sender As Object, e As EventArgs) Handles answerTimer.Tick
        ' Any open form other than CategoryForm counts as a message box; the list is copied first
        ' because closing a form changes OpenForms.
        For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) TypeOf f IsNot CategoryForm).ToList()
            shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            ' Each box takes the oldest queued reply, so replies must be enqueued in the order the
            ' boxes will appear.
            box.DialogResult = answers.Dequeue()
            box.Close()
        Next
    End Sub

    Private Sub Save()
        answers.Enqueue(DialogResult.OK)
        ' Single requires the view to have exactly one Button, which is the save button.
        controller.View.Controls.OfType(Of Button)().Single().PerformClick()
    End Sub

    Private Sub PressDelete(rowIndex As Integer, answer As DialogResult)
        ' Only the given row is selected, so Delete acts on that row alone.
        grid.ClearSelection()
        grid.Rows(rowIndex).Selected = True
        answers.Enqueue(answer)
        ' ProcessDataGridViewKey is protected, so it is reached by reflection; with a bound source
        ' and a selected row it raises RowsChanging, whose confirmation box receives answer.
        GetType(RadGridView).GetMethod("ProcessDataGridViewKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Delete)})
    End Sub

    Private Function SavedNames() As List(Of String)
        ' A fresh context reads what the database holds, not what the window's context has in
        ' memory.
        Using context = ContextFactory.ObtainContext()
            Return context.Categories.Select(Function(c) c.CategoryName).ToList()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        answerTimer.Dispose()
        controller?.View.Close()
    End Sub

    <Fact>
    Public Sub WindowListsTheCategoriesAndClosingClosesTheContext()
        Open()
        Assert.Equal({"CategoryName", "Description"}, grid.Columns.Where(Function(c) c.IsVisible).Select(Function(c) c.Name))
        ' Cell 1 holds CategoryName because column 0 is the hidden CategoryID; the empty new row
        ' is left out.
        Assert.Equal(SavedNames(), grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(1).Value)))

        controller.View.Close()
        ' The controller's context is private, so reflection fetches it to prove that closing the
        ' window disposed it.
        Dim context = DirectCast(GetType(FormController).GetField("context", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(controller), NorthwindOAEntityDiagrams)
        Assert.Throws(Of ObjectDisposedException)(Sub() context.Categories.ToList())
    End Sub

    <Fact>
    Public Sub DescriptionBeingEditedIsSaved()
        Open()
        ' Row 3 is the category with CategoryID 4; the end of the test puts its Description back
        ' to Cheeses.
        grid.CurrentCell = grid.Rows(3).Cells("Description")
        grid.BeginEdit(True)
        grid.EditingControl.Text = "Cheeses and more"
        Save()
        Assert.Equal("Changes were successfully saved.", shown.Single())
        Assert.Equal("Cheeses and more", LibraryTests.ReadCategory(4).Description)

        Using context = ContextFactory.ObtainContext()
            ' Restores the seeded value so later tests, which run one at a time against the same
            ' database, see unchanged data.
            context.Categories.Single(Function(c) c.CategoryID = 4).Description = "Cheeses"
            context.SaveChanges()
        End Using
    End Sub

    <Fact>
    Public Sub CategoryTypedIntoTheNewRowIsInsertedWithItsKey()
        Open()
        grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells("CategoryName")
        grid.BeginEdit(True)
        grid.EditingControl.Text = "Snacks"
        ' Moving the current cell off the new row commits the typed name to the bound list before
        ' saving.
        grid.CurrentCell = grid.Rows(0).Cells("CategoryName")
        Save()
        ' The inserted category is last in the source, and the save has given it its generated
        ' key.
        Dim snacks = controller.View.CategorySource.Last()
        Assert.Equal("Snacks", LibraryTests.ReadCategory(snacks.CategoryID).CategoryName)

        Using context = ContextFactory.ObtainContext()
            context.Delete(context.Categories.Single(Function(c) c.CategoryID = snacks.CategoryID))
            context.SaveChanges()
        End Using
    End Sub

    <Fact>
    Public Sub DeletionAsksFirstAndIsSavedOnlyWhenAnsweredOK()
        Using context = ContextFactory.ObtainContext()
            context.Add(New Category With {.CategoryName = "Snacks"})
            context.SaveChanges()
        End Using
        Open()
        ' Row 8 is the Snacks row added above, after the eight seeded categories; Cancel keeps all
        ' nine.
        PressDelete(8, DialogResult.Cancel)
        Assert.Equal("Do you want to delete this category?", shown.Single())
        Assert.Equal(9, controller.View.CategorySource.Count())

        PressDelete(8, DialogResult.OK)
        Save()
        Assert.Equal("Changes were successfully saved.", shown.Last())
        Assert.DoesNotContain("Snacks", SavedNames())
        Assert.Equal(8, SavedNames().Count)
    End Sub

    <Fact>
    Public Sub RefusedSaveShowsTheDatabaseError()
        Open()
        ' Row 0 is Beverages, which other rows refer to, so the database refuses the delete and
        ' the save fails.
        PressDelete(0, DialogResult.OK)
        Save()
        ' The failure box shows a fixed prefix, a line feed, then the database's message.
        Assert.StartsWith("An error occurred during the save operation:" & vbLf, shown.Last())
        Assert.Contains("foreign key", shown.Last())
        Assert.Contains("Beverages", SavedNames())
    End Sub

End Class
