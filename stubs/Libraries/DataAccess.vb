' Stand-in for the maker's data-access libraries (ITSC.DataAccess, ITSC.DomainModel), which cannot
' be had here: only the members that GARROLIX.Instruction calls, run on a real SqlConnection.

Namespace ITSC.DataAccess
    Public NotInheritable Class SqlHelper
        Private Sub New()
        End Sub

        Public Shared Function ExecuteScalar(connString As String, cmd As SqlCommand) As Object
            Using conn As SqlConnection = Connect(connString, cmd)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(connString As String, cmd As SqlCommand) As Integer
            Using conn As SqlConnection = Connect(connString, cmd)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' The reader closes its connection when it is closed.
        ''' </summary>
        Public Shared Function GetReader(connString As String, cmd As SqlCommand) As SqlDataReader
            Connect(connString, cmd)
            Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
        End Function

        Private Shared Function Connect(connString As String, cmd As SqlCommand) As SqlConnection
            cmd.Connection = New SqlConnection(connString)
            cmd.Connection.Open()
            Return cmd.Connection
        End Function
    End Class

    ''' <summary>
    ''' Finds records through the subclass's connection string and maps each with the given mapper.
    ''' </summary>
    Public MustInherit Class SQLDALBase(Of T)
        Protected MustOverride ReadOnly Property ConnectionStringReadOnly As String

        ''' <returns>The first record mapped, or Nothing when there is none.</returns>
        Protected Function FindByUniqueID(cmd As SqlCommand, mapper As ITSC.DomainModel.MapperBase(Of T)) As T
            Using reader As SqlDataReader = SqlHelper.GetReader(ConnectionStringReadOnly, cmd)
                If reader.Read() Then Return mapper.Map(reader)
            End Using
            Return Nothing
        End Function

        ''' <returns>The collection given, filled with every record mapped.</returns>
        Protected Function FindBySQL(Of TCollection As ICollection(Of T))(cmd As SqlCommand, mapper As ITSC.DomainModel.MapperBase(Of T), collection As TCollection) As TCollection
            Using reader As SqlDataReader = SqlHelper.GetReader(ConnectionStringReadOnly, cmd)
                Do While reader.Read()
                    collection.Add(mapper.Map(reader))
                Loop
            End Using
            Return collection
        End Function
    End Class

    Public NotInheritable Class Null
        Private Sub New()
        End Sub

        Public Shared Function Empty(value As Object) As String
            Return Empty(value, "", "")
        End Function

        ''' <returns>The value as text; ifEmpty when that text is empty, ifNull when the value is NULL.</returns>
        Public Shared Function Empty(value As Object, ifEmpty As String, ifNull As String) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ifNull
            Dim text As String = value.ToString()
            Return If(text = "", ifEmpty, text)
        End Function

        Public Shared Function DBNullOrString(text As String) As Object
            If String.IsNullOrEmpty(text) Then Return DBNull.Value
            Return text
        End Function
    End Class
End Namespace

Namespace ITSC.DomainModel
    Public MustInherit Class MapperBase(Of T)
        Public MustOverride Function Map(record As IDataRecord) As T
    End Class
End Namespace
