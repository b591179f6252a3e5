Imports Telerik.OpenAccess
Imports Telerik.OpenAccess.Metadata

Public Class NorthwindOAEntityDiagrams
    Inherits OpenAccessContext

    ''' <summary>
    ''' Name of the connection string entry in the application configuration file, used when no
    ''' connection string is passed.
    ''' </summary>
    Private Shared connectionStringName As String = "NorthwindOAEntityDiagrams"
    ''' <summary>
    ''' Every instance built without an explicit backend shares this one object, so changing its
    ''' settings affects all of them.
    ''' </summary>
    Private Shared backend As BackendConfiguration = GetBackendConfiguration()
    Private Shared metadataSource As MetadataSource = XmlMetadataSource.FromAssemblyResource("EntityDiagrams.rlinq")

#Region "Constructors"

    ''' <summary>
    ''' Constructor that uses the default connectionstring from the application configuration file.
    ''' </summary>
    Public Sub New()
        MyBase.New(connectionStringName, backend, metadataSource)
    End Sub

    ''' <summary>
    ''' Constructor that allow passing a custom connection string instead of using the default from the application configuration file.
    ''' </summary>
    Public Sub New(ByVal connection As String)
        MyBase.New(connection, backend, metadataSource)
    End Sub

    ''' <summary>
    ''' Keeps the default connection string but replaces the shared backend for this instance only.
    ''' </summary>
    Public Sub New(ByVal backendConfiguration As BackendConfiguration)
        MyBase.New(connectionStringName, backendConfiguration, metadataSource)
    End Sub

    ''' <summary>
    ''' The parameter shadows the shared field, so the caller's metadata is used here, together with
    ''' the shared backend.
    ''' </summary>
    Public Sub New(ByVal connection As String, ByVal metadataSource As MetadataSource)
        MyBase.New(connection, backend, metadataSource)
    End Sub

    Public Sub New(ByVal connection As String, ByVal backendConfiguration As BackendConfiguration, ByVal metadataSource As MetadataSource)
        MyBase.New(connection, backendConfiguration, metadataSource)
    End Sub

#End Region

    ''' <summary>
    ''' Returns a query rather than loaded rows, so callers can add filters before it runs.
    ''' </summary>
    Public ReadOnly Property Categories() As IQueryable(Of Category)
        Get
            Return Me.GetAll(Of Category)()
        End Get
    End Property

    Public ReadOnly Property Customers() As IQueryable(Of Customer)
        Get
            Return Me.GetAll(Of Customer)()
        End Get
    End Property

    Public ReadOnly Property Employees() As IQueryable(Of Employee)
        Get
            Return Me.GetAll(Of Employee)()
        End Get
    End Property

    Public ReadOnly Property OrderDetails() As IQueryable(Of OrderDetail)
        Get
            Return Me.GetAll(Of OrderDetail)()
        End Get
    End Property

    Public ReadOnly Property Orders() As IQueryable(Of Order)
        Get
            Return Me.GetAll(Of Order)()
        End Get
    End Property

    Public ReadOnly Property Products() As IQueryable(Of Product)
        Get
            Return Me.GetAll(Of Product)()
        End Get
    End Property

    Public ReadOnly Property Suppliers() As IQueryable(Of Supplier)
        Get
            Return Me.GetAll(Of Supplier)()
        End Get
    End Property

    Public ReadOnly Property Shippers() As IQueryable(Of Shipper)
        Get
            Return Me.GetAll(Of Shipper)()
        End Get
    End Property

    Public ReadOnly Property Regions() As IQueryable(Of Region)
        Get
            Return Me.GetAll(Of Region)()
        End Get
    End Property

#Region "BackendConfiguration"

    Public Shared Function GetBackendConfiguration() As BackendConfiguration
        Dim config As New BackendConfiguration()
        ' Selects the SQL Server backend; all other backend settings keep their defaults.
        config.Backend = "mssql"
        Return config
    End Function

#End Region

    ''' <summary>
    ''' Returns the object scope used by the generated API to manage the Telerik OpenAccess runtime.
    ''' </summary>
    Public Function GetInternalScope() As IObjectScope
        Return MyBase.GetScope()
    End Function

    ''' <summary>
    ''' Returns whether persistentObject has unsaved changes in the object scope.
    ''' </summary>
    ''' <param name="persistentObject">A persistent object to be checked.</param>
    Public Function IsDirty(persistentObject As Object) As Boolean
        Return MyBase.GetScope().IsDirty(persistentObject)
    End Function

End Class
