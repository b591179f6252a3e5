' The persistent classes of the entity sets; EntityDiagrams.rlinq maps each to its table.

Public Class Category
    ''' <summary>
    ''' CategoryID is filled in by the save that follows Add: the tests read a new category back by
    ''' this key without ever setting it.
    ''' </summary>
    Public Property CategoryID As Integer
    Public Property CategoryName As String
    Public Property Description As String
    Public Property Picture As Byte()
End Class

Public Class Customer
    Public Property CustomerID As String
    Public Property CompanyName As String
End Class

Public Class Employee
    Public Property EmployeeID As Integer
    Public Property LastName As String
    Public Property FirstName As String
End Class

''' <summary>
''' No single member identifies a detail; LibraryTests finds one by OrderID and ProductID together.
''' </summary>
Public Class OrderDetail
    Public Property OrderID As Integer
    Public Property ProductID As Integer
    Public Property UnitPrice As Decimal
    Public Property Quantity As Integer
End Class

Public Class Order
    Public Property OrderID As Integer
    Public Property CustomerID As String
    ''' <summary>
    ''' The nullable members come back as Nothing when their column holds no value, so callers must
    ''' check HasValue before using them.
    ''' </summary>
    Public Property EmployeeID As Integer?
    Public Property OrderDate As Date?
    Public Property ShipVia As Integer?
End Class

Public Class Product
    Public Property ProductID As Integer
    Public Property ProductName As String
    Public Property SupplierID As Integer?
    Public Property CategoryID As Integer?
    Public Property UnitPrice As Decimal?
End Class

Public Class Supplier
    Public Property SupplierID As Integer
    Public Property CompanyName As String
End Class

Public Class Shipper
    Public Property ShipperID As Integer
    Public Property CompanyName As String
End Class

Public Class Region
    Public Property RegionID As Integer
    Public Property RegionDescription As String
End Class
