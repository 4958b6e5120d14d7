' Reads schedule rows from Courses.schedule, looked up by id or by term and course, and maps them
' with CourseScheduleMapper. AllInstructors collects the distinct instructor names from the
' sections under a course's schedule for a term, reading them directly with a data reader.
Imports ITSC.DataAccess
Imports System.Data.SqlClient

Namespace DAL
Public Class CourseScheduleDL
    Inherits InstructionDL(Of CourseSchedule)

#Region " Methods "
    Friend Function GetSchedule(ByVal scheduleID As Integer) As CourseSchedule
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .CommandText = "SELECT * FROM courses.schedule WHERE scheduleID=@scheduleID;"

            .Parameters.Add(New SqlParameter("@scheduleID", SqlDbType.Int)).Value = scheduleID

            Return FindByUniqueID(sqlCmd, New CourseScheduleMapper)
        End With
    End Function

    Friend Function GetSchedule(ByVal term As UW.Instruction.Term, ByVal courseID As Integer) As CourseSchedule
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            ' Term and course together are expected to match at most one schedule, because the
            ' result goes to FindByUniqueID.
            .CommandText = "SELECT * FROM Courses.schedule WHERE term=@term AND courseID=@courseID;"

            ' term.Term supplies the four-character term code stored in the term column.
            .Parameters.Add(New SqlParameter("@term", SqlDbType.Char, 4)).Value = term.Term
            .Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = courseID

            Return FindByUniqueID(sqlCmd, New CourseScheduleMapper)
        End With
    End Function

    ''' <summary>
    ''' Returns a distinct list of all instructors who taught a section of this course in some term.
    ''' </summary>
    Friend Function AllInstructors(ByVal term As UW.Instruction.Term, ByVal courseID As Integer) As System.Collections.Specialized.StringCollection
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .CommandText = "SELECT DISTINCT sections.instructor " _
                   & "FROM Courses.schedule As schedule " _
                   & "INNER JOIN Courses.sections AS sections " _
                   & " ON schedule.scheduleID=sections.scheduleID " _
                   & "WHERE schedule.term=@term AND schedule.courseID=@courseID;"
            .Parameters.Add(New SqlParameter("@term", SqlDbType.Char, 4)).Value = term.Term
            .Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = courseID

            Dim arList As New System.Collections.Specialized.StringCollection
            ' The Using block closes the reader and its connection even if reading throws. The
            ' connection string comes from the ConnectionStringReadOnly property in InstructionDL.
            Using reader As SqlDataReader = SqlHelper.GetReader(ConnectionStringReadOnly, sqlCmd)
                Do While reader.Read
                    ' DISTINCT is applied in SQL, but blank names are removed here: a name that is
                    ' empty after Empty and Trim is not added, and kept names are stored
                    ' untrimmed.
                    If ITSC.DataAccess.Null.Empty(reader("instructor")).Trim.Length > 0 Then
                        arList.Add(reader("instructor"))
                    End If
                Loop
            End Using

            Return arList
        End With
    End Function

#End Region

End Class
End Namespace
