' Stand-in for Telerik OpenAccess ORM, which no package registry serves: only the members that the
' project calls. It reads and writes through Npgsql, and PostgreSQL stands in for the SQL Server
' that the "mssql" backend names.
Imports System.Configuration
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq
Imports Npgsql
Imports Telerik.OpenAccess.Metadata

Namespace Telerik.OpenAccess

    Public Class BackendConfiguration
        Public Property Backend As String
    End Class

    Public Interface IObjectScope
        Function IsDirty(persistentObject As Object) As Boolean
    End Interface

    ''' <summary>
    ''' Remembers the values of each object it read, and writes inserts, changed values and deletes
    ''' in one transaction on SaveChanges.
    ''' </summary>
    Public Class OpenAccessContext
        Implements IObjectScope, IDisposable

        Private ReadOnly connection As NpgsqlConnection
        Private ReadOnly metadata As MetadataSource
        Private ReadOnly readValues As New Dictionary(Of Object, Object())
        Private ReadOnly added As New List(Of Object)
        Private ReadOnly deleted As New List(Of Object)

        ''' <summary>
        ''' connection is the name of a connection string in the application's config or, where no
        ''' entry has that name, a connection string itself.
        ''' </summary>
        Public Sub New(connection As String, backendConfiguration As BackendConfiguration, metadataSource As MetadataSource)
            Dim setting = ConfigurationManager.ConnectionStrings(connection)
            Me.connection = New NpgsqlConnection(If(setting Is Nothing, connection, setting.ConnectionString))
            metadata = metadataSource
        End Sub

        Public Function GetAll(Of T As New)() As IQueryable(Of T)
            Return Read(Of T)().AsQueryable()
        End Function

        Private Iterator Function Read(Of T As New)() As IEnumerable(Of T)
            Dim items As New List(Of T)
            Dim map = metadata.Mapping(GetType(T))
            Using command = CreateCommand("SELECT * FROM " & map.@table & " ORDER BY " & map.@key, Nothing),
                  reader = command.ExecuteReader()
                While reader.Read()
                    Dim item As New T()
                    For Each p In GetType(T).GetProperties()
                        Dim value = reader(p.Name)
                        p.SetValue(item, If(IsDBNull(value), Nothing, value))
                    Next
                    items.Add(item)
                End While
            End Using
            For Each item In items
                readValues(item) = ValuesOf(item)
                Yield item
            Next
        End Function

        Public Sub Add(entity As Object)
            added.Add(entity)
        End Sub

        Public Sub Delete(entity As Object)
            If Not added.Remove(entity) Then deleted.Add(entity)
        End Sub

        Public Function GetScope() As IObjectScope
            Return Me
        End Function

        Private Function IsDirtyObject(persistentObject As Object) As Boolean Implements IObjectScope.IsDirty
            Return added.Contains(persistentObject) OrElse deleted.Contains(persistentObject) OrElse IsChanged(persistentObject)
        End Function

        Private Function IsChanged(item As Object) As Boolean
            Return readValues.ContainsKey(item) AndAlso Not readValues(item).SequenceEqual(ValuesOf(item))
        End Function

        ''' <summary>
        ''' When the database refuses any statement, nothing is written, the pending changes stay
        ''' and the database's exception reaches the caller.
        ''' </summary>
        Public Sub SaveChanges()
            Dim updated = readValues.Keys.Where(Function(item) IsChanged(item) AndAlso Not deleted.Contains(item)).ToList()
            If connection.State = ConnectionState.Closed Then connection.Open()
            Using transaction = connection.BeginTransaction()
                For Each item In added
                    Dim map = metadata.Mapping(item.GetType())
                    Dim columns = item.GetType().GetProperties().Where(Function(p) map.@generated <> "true" OrElse Not Keys(map).Contains(p.Name)).ToList()
                    Dim sql = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", map.@table, String.Join(", ", columns.Select(Function(p) p.Name)),
                                            String.Join(", ", columns.Select(Function(p, i) "@v" & i)))
                    Using command = CreateCommand(sql, columns.Select(Function(p) p.GetValue(item)))
                        If map.@generated <> "true" Then
                            command.ExecuteNonQuery()
                        Else
                            command.CommandText &= " RETURNING " & map.@key
                            Dim keyProperty = item.GetType().GetProperty(map.@key)
                            keyProperty.SetValue(item, Convert.ChangeType(command.ExecuteScalar(), keyProperty.PropertyType))
                        End If
                    End Using
                Next
                For Each item In updated
                    Dim map = metadata.Mapping(item.GetType())
                    Dim columns = item.GetType().GetProperties().Where(Function(p) Not Keys(map).Contains(p.Name)).ToList()
                    Dim sql = String.Format("UPDATE {0} SET {1} WHERE {2}", map.@table,
                                            String.Join(", ", columns.Select(Function(p, i) p.Name & " = @v" & i)), KeyCondition(map))
                    Using command = CreateCommand(sql, columns.Select(Function(p) p.GetValue(item)))
                        AddKeyValues(command, item)
                        command.ExecuteNonQuery()
                    End Using
                Next
                For Each item In deleted
                    Dim map = metadata.Mapping(item.GetType())
                    Using command = CreateCommand("DELETE FROM " & map.@table & " WHERE " & KeyCondition(map), Nothing)
                        AddKeyValues(command, item)
                        command.ExecuteNonQuery()
                    End Using
                Next
                transaction.Commit()
            End Using
            For Each item In added.Concat(updated)
                readValues(item) = ValuesOf(item)
            Next
            For Each item In deleted
                readValues.Remove(item)
            Next
            added.Clear()
            deleted.Clear()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            connection.Dispose()
        End Sub

        Private Function CreateCommand(sql As String, values As IEnumerable(Of Object)) As NpgsqlCommand
            If connection.State = ConnectionState.Closed Then connection.Open()
            Dim command As New NpgsqlCommand(sql, connection)
            For Each value In If(values, {})
                command.Parameters.AddWithValue("v" & command.Parameters.Count, If(value, DBNull.Value))
            Next
            Return command
        End Function

        Private Shared Function Keys(map As XElement) As String()
            Return map.@key.Split(","c)
        End Function

        Private Shared Function KeyCondition(map As XElement) As String
            Return String.Join(" AND ", Keys(map).Select(Function(k, i) k & " = @k" & i))
        End Function

        ''' <summary>
        ''' A read object is found by the key values it was read with.
        ''' </summary>
        Private Sub AddKeyValues(command As NpgsqlCommand, item As Object)
            Dim names = item.GetType().GetProperties().Select(Function(p) p.Name).ToList()
            Dim values = If(readValues.ContainsKey(item), readValues(item), ValuesOf(item))
            Dim keyNames = Keys(metadata.Mapping(item.GetType()))
            For i = 0 To keyNames.Length - 1
                command.Parameters.AddWithValue("k" & i, values(names.IndexOf(keyNames(i))))
            Next
        End Sub

        Private Shared Function ValuesOf(item As Object) As Object()
            Return item.GetType().GetProperties().Select(Function(p) p.GetValue(item)).ToArray()
        End Function

    End Class

End Namespace

Namespace Telerik.OpenAccess.Metadata

    Public Class MetadataSource
        ''' <summary>
        ''' Each persistent class's mapping element, with its table, its key column(s) and whether
        ''' the database generates the key.
        ''' </summary>
        Friend ReadOnly Mapping As New Dictionary(Of Type, XElement)
    End Class

    Public Class XmlMetadataSource
        Inherits MetadataSource

        ''' <summary>
        ''' Reads the embedded XML resource of that name from the calling assembly.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function FromAssemblyResource(resourceName As String) As XmlMetadataSource
            Dim assembly = System.Reflection.Assembly.GetCallingAssembly()
            Dim source As New XmlMetadataSource()
            Using stream = assembly.GetManifestResourceStream(resourceName)
                For Each map In XDocument.Load(stream).Root.Elements("class")
                    source.Mapping(assembly.GetType(map.@name, True)) = map
                Next
            End Using
            Return source
        End Function
    End Class

End Namespace
