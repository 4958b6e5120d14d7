' Stand-in for the maker's directory libraries (ITSC.Intranet, ITSC.CommonObjects), which cannot be
' had here: only the members that GARROLIX.Instruction calls. The directory is read from the tables
' Intranet.users and Intranet.groupMembers through the connection string "intranet".
Imports ITSC.DataAccess

Namespace ITSC.CommonObjects
    Public MustInherit Class Person
        Public MustOverride ReadOnly Property FirstLast As String
    End Class
End Namespace

Namespace ITSC.Intranet
    Public MustInherit Class LDAPPerson
        Inherits ITSC.CommonObjects.Person

        Public Property givenName As String = ""
        Public Property sn As String = ""
        Public Property mail As String = ""

        Public Overrides ReadOnly Property FirstLast As String
            Get
                Return givenName & " " & sn
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The ids of the groups a user belongs to.
    ''' </summary>
    Public Class IntranetGroupCollection
        Inherits ObjectModel.Collection(Of Integer)
    End Class

    Public Class IntranetUserCollection
        Inherits ObjectModel.Collection(Of IntranetUser)
    End Class

    Public Class IntranetUser
        Inherits LDAPPerson

        Public Property UID As Integer = -1
        Public Property sAMAccountName As String = ""
        Public Property displayName As String = ""
        Public Property Groups As Lazy(Of IntranetGroupCollection)

        Public Sub New()
            Groups = New Lazy(Of IntranetGroupCollection)(AddressOf LoadGroups)
        End Sub

        Public Function IsMember(gid As Integer) As Boolean
            Return Groups.Value.Contains(gid)
        End Function

        ''' <returns>The user, or Nothing when the directory has no such UID.</returns>
        Public Shared Function GetIntranetUser(uid As Integer) As IntranetUser
            Dim cmd As New SqlCommand("SELECT * FROM Intranet.users WHERE UID=@UID;")
            cmd.Parameters.Add("@UID", SqlDbType.Int).Value = uid
            Using reader As SqlDataReader = SqlHelper.GetReader(ConnectionString(), cmd)
                If Not reader.Read() Then Return Nothing
                Return New IntranetUser With {.UID = reader("UID"),
                                              .sAMAccountName = Null.Empty(reader("sAMAccountName")),
                                              .displayName = Null.Empty(reader("displayName")),
                                              .givenName = Null.Empty(reader("givenName")),
                                              .sn = Null.Empty(reader("sn")),
                                              .mail = Null.Empty(reader("mail"))}
            End Using
        End Function

        ''' <summary>
        ''' Reads the column "UID" of every row and closes the reader; UIDs not in the directory are
        ''' left out.
        ''' </summary>
        Public Shared Function CollectionByIDs(reader As IDataReader) As IntranetUserCollection
            Dim users As New IntranetUserCollection
            Using reader
                Do While reader.Read()
                    Dim user As IntranetUser = GetIntranetUser(reader("UID"))
                    If user IsNot Nothing Then users.Add(user)
                Loop
            End Using
            Return users
        End Function

        Private Function LoadGroups() As IntranetGroupCollection
            Dim cmd As New SqlCommand("SELECT GID FROM Intranet.groupMembers WHERE UID=@UID;")
            cmd.Parameters.Add("@UID", SqlDbType.Int).Value = UID
            Dim gids As New IntranetGroupCollection
            Using reader As SqlDataReader = SqlHelper.GetReader(ConnectionString(), cmd)
                Do While reader.Read()
                    gids.Add(reader("GID"))
                Loop
            End Using
            Return gids
        End Function

        Private Shared Function ConnectionString() As String
            Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("intranet")
            If cs Is Nothing Then Throw New Exception("Connection string ""intranet"" must be defined in the config file")
            Return cs.ConnectionString
        End Function
    End Class
End Namespace
