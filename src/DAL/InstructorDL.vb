' Finds instructors in two sources. InstructorsForCourse reads user ids from the work-assignment
' database and returns an open reader. GetInstructors reads the members of the given intranet
' groups and builds one Instructor per user through IntranetUser.GetIntranetUser.
Imports ITSC.DataAccess
Imports System.Data.SqlClient

Namespace DAL
Public Class InstructorDL
    Inherits InstructionDL(Of Instructor)

#Region " Methods "

    ''' <summary>
    ''' Returns the instructors associated with the course in the work-assignment system.
    ''' </summary>
    ''' <param name="courseID">course's ID</param>
    ''' <returns>IDataReader</returns>
    Public Function InstructorsForCourse(ByVal courseID As Integer) As IDataReader
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .CommandText = "SELECT userID AS UID " _
               & "FROM WIP.courses AS courses " _
               & "WHERE courseID=@courseID;"
            .Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = courseID

            ' The reader is returned still open, so the caller must close or dispose it to release
            ' its connection.
            Return SqlHelper.GetReader(DB.wip_connstring, sqlCmd)
        End With

    End Function

    ''' <summary>
    ''' Returns a collection of all instructors belonging to any of the given groups.
    ''' </summary>
    ''' <param name="arGroupID">Array of ints</param>
    ''' <returns>InstructorCollection</returns>
    Public Function GetInstructors(ByVal arGroupID() As Int32) As InstructorCollection
        Dim instrColl As New InstructorCollection
        ' An empty array returns the empty collection without running a query.
        If arGroupID.Count > 0 Then

            Dim sqlCriteria As String = ""
            For Each groupID As Int32 In arGroupID
                If sqlCriteria <> "" Then
                    sqlCriteria &= " OR "
                End If
                ' The ids are Int32, so each one is concatenated as digits only. For example, 3
                ' and 7 give "GID=3 OR GID=7".
                sqlCriteria &= "GID=" & groupID
            Next

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                ' The DISTINCT subquery lists a user who belongs to several of the groups only
                ' once, and the rows come back ordered by displayName.
                .CommandText = "SELECT users.[UID] " _
                   & "FROM Intranet.users AS users " _
                   & "INNER JOIN (SELECT DISTINCT UID " _
                   & "FROM Intranet.groupMembers " _
                   & "WHERE " & sqlCriteria & ") AS  gmem " _
                   & "on users.UID=gmem.UID " _
                   & "ORDER BY displayName;"
                Using reader As SqlDataReader = SqlHelper.GetReader(DB.connString_readwrite, sqlCmd)
                    Do While reader.Read
                        ' Each row triggers a separate GetIntranetUser lookup, so the cost grows
                        ' with the number of members.
                        instrColl.Add(New Instructor(ITSC.Intranet.IntranetUser.GetIntranetUser(Convert.ToInt32(reader("uid")))))
                    Loop
                End Using
            End With

        End If
        Return instrColl

    End Function

#End Region

End Class
End Namespace
