Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Starts the SQL Server stand-in in-process, at the port the tests' connection strings name, with
''' the library's schema, the other systems' tables and the example's data.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Private ReadOnly server As New SqlServerStandIn.Server()

    Public Sub New()
        Dim root As String = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..")
        For Each script As String In {"src/Schema.sql", "stubs/Systems.sql", "example/Data.sql"}
            server.RunScript(Path.Combine(root, script))
        Next
        Dim source As String = New SqlConnectionStringBuilder(DAL.DB.connString_readwrite()).DataSource
        server.Start(Integer.Parse(source.Split(","c)(1)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
    End Sub
End Class

<CollectionDefinition("database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of StandInFixture)
End Class
