Imports NorthwindLibrary

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test opens its own context, and ReadCategory opens yet another, so every check sees only
''' committed rows; the tests run one at a time because they all change one shared database.
''' </summary>
Public Class LibraryTests

    <Fact>
    Public Sub EachEntitySetReadsItsSeededRows()
        Using context = ContextFactory.ObtainContext()
            ' Counts of seeded rows, in the order the sets are listed; they hold only if every
            ' other test puts the data back.
            Assert.Equal({8, 2, 2, 3, 2, 4, 2, 3, 4}, {context.Categories.Count(), context.Customers.Count(), context.Employees.Count(),
                                                      context.OrderDetails.Count(), context.Orders.Count(), context.Products.Count(),
                                                      context.Suppliers.Count(), context.Shippers.Count(), context.Regions.Count()})
            Assert.Equal("Cheeses", context.Categories.ToList()(3).Description)
            Assert.Equal(20, context.OrderDetails.Single(Function(d) d.OrderID = 1 AndAlso d.ProductID = 3).Quantity)
        End Using
    End Sub

    <Fact>
    Public Sub FilterAddedBeforeTheQueryRunsReturnsOnlyMatchingRows()
        Using context = ContextFactory.ObtainContext()
            Assert.Equal({"Condiments", "Confections"}, context.Categories.Where(Function(c) c.CategoryName.StartsWith("Con")).Select(Function(c) c.CategoryName))
        End Using
    End Sub

    <Fact>
    Public Sub AddEditAndDeleteAreSavedAndLeaveNothingDirty()
        Dim snacks As New Category With {.CategoryName = "Snacks"}
        Using context = ContextFactory.ObtainContext()
            context.Add(snacks)
            Assert.True(context.IsDirty(snacks))
            context.SaveChanges()
            Assert.False(context.GetInternalScope().IsDirty(snacks))
            ' The save assigned CategoryID, and ReadCategory looks the row up through a separate
            ' context.
            Assert.Equal("Snacks", ReadCategory(snacks.CategoryID).CategoryName)

            snacks.Description = "Chips and nuts"
            Assert.True(context.IsDirty(snacks))
            context.SaveChanges()
            Assert.Equal("Chips and nuts", ReadCategory(snacks.CategoryID).Description)

            context.Delete(snacks)
            context.SaveChanges()
            ' ReadCategory gives Nothing here because SingleOrDefault finds no row with that key.
            Assert.Null(ReadCategory(snacks.CategoryID))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedSaveWritesNothingAndKeepsThePendingChanges()
        Using context = ContextFactory.ObtainContext()
            Dim snacks As New Category With {.CategoryName = "Snacks"}
            Dim beverages = context.Categories.First()
            context.Add(snacks)
            context.Delete(beverages)
            ' Deleting the first category breaks a foreign key, so the save throws and the Snacks
            ' insert is not kept either.
            Assert.Contains("foreign key", Assert.ThrowsAny(Of Exception)(Sub() context.SaveChanges()).Message)
            ' Both changes stay pending after the failed save.
            Assert.True(context.IsDirty(snacks) AndAlso context.IsDirty(beverages))
        End Using
        Using context = ContextFactory.ObtainContext()
            ' A new context still sees the eight seeded categories, so the failed save wrote
            ' nothing.
            Assert.Equal(8, context.Categories.Count())
        End Using
    End Sub

    ''' <summary>
    ''' Opening a separate context means the result reflects only committed rows; an unknown id
    ''' returns Nothing.
    ''' </summary>
    Friend Shared Function ReadCategory(id As Integer) As Category
        Using context = ContextFactory.ObtainContext()
            Return context.Categories.SingleOrDefault(Function(c) c.CategoryID = id)
        End Using
    End Function

End Class
