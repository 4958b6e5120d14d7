' Reads and writes course rows in Courses.course and keeps each course's links to offers in
' Courses.course_offered in step with its Offered list. Add and Update fill the same column
' parameters through SetCommonParameters and write the row. They then call SaveOffered, which
' first deletes stale links and then inserts missing ones. Finally they re-read the course through
' GetCourse, so the caller gets what the database now holds. Every read method builds a
' parameterised command and passes it, with a new CourseMapper, to the inherited FindByUniqueID or
' FindBySQL.
Imports ITSC.DataAccess.Null
Imports ITSC.DataAccess
Imports System.Data.SqlClient

Namespace DAL
Public Class CourseDL
    Inherits InstructionDL(Of Course)

#Region " Methods "

    ''' <summary>
    ''' Adds a new course.
    ''' </summary>
    Friend Function Add(ByVal course As Course) As Course
        Dim id As Integer = -1

        Dim sqlCmd As New SqlCommand
        With sqlCmd

            .CommandText = "INSERT INTO [Courses].[course] " _
               & "(courseNo, title, description, crosslist, credits, prereq, " _
               & "breadth, level, hasWeb, " _
               & " isActive, courseMaterials) " _
               & "VALUES (@courseNo, @title, @description, @crosslist, @credits, @prereq, " _
               & " @breadth, @level, @hasWeb, @isActive, @courseMaterials);"

            ' The batched SELECT SCOPE_IDENTITY() returns the identity generated by this INSERT in
            ' the same scope. ExecuteScalar hands that value back as the first column of the first
            ' row. SCOPE_IDENTITY yields a numeric, which is why the result goes through CType to
            ' Integer.
            .CommandText &= "SELECT SCOPE_IDENTITY();"

            Call SetCommonParameters(sqlCmd, course)

            id = CType(SqlHelper.ExecuteScalar(DB.connString_readwrite, sqlCmd), Integer)
        End With

        ' CourseID must be set before SaveOffered, because both its DELETE and its INSERTs are
        ' keyed on it.
        course.CourseID = id
        SaveOffered(course)

        ' Re-reading returns a new Course that carries columns the INSERT does not supply, such as
        ' tmAdd and tmUpdate, instead of the object that was passed in.
        Return GetCourse(id)
    End Function

    Friend Function GetCourse(ByVal courseID As Integer) As Course
        Dim sqlCmd As New SqlCommand
        sqlCmd.CommandText = "SELECT * FROM Courses.course WHERE courseID=@courseID;"

        sqlCmd.Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = courseID

        ' The filter is on the key, so at most one row reaches CourseMapper.
        Return FindByUniqueID(sqlCmd, New CourseMapper)

    End Function

    Private Sub SetCommonParameters(ByRef sqlCmd As SqlCommand, ByVal course As Course)
        With sqlCmd

            .Parameters.Add(New SqlParameter("@courseNo", SqlDbType.Int, 4)).Value = course.CourseNumber
            .Parameters.Add(New SqlParameter("@title", SqlDbType.VarChar, 150)).Value = DBNullOrString(course.Title)
            .Parameters.Add(New SqlParameter("@description", SqlDbType.VarChar, 8000)).Value = DBNullOrString(course.Description)
            .Parameters.Add(New SqlParameter("@crosslist", SqlDbType.VarChar, 50)).Value = DBNullOrString(course.CrossList)
            .Parameters.Add(New SqlParameter("@credits", SqlDbType.VarChar, 5)).Value = DBNullOrString(course.Credits)
            .Parameters.Add(New SqlParameter("@prereq", SqlDbType.VarChar, 255)).Value = DBNullOrString(course.PreRequisites)
            .Parameters.Add(New SqlParameter("@breadth", SqlDbType.VarChar, 10)).Value = DBNullOrString(course.Breadth)
            .Parameters.Add(New SqlParameter("@level", SqlDbType.Char, 2)).Value = DBNullOrString(course.Level)
            ' Starts as DBNull and is replaced by the link's string form only when a link is set,
            ' so a course without a link stores NULL.
            .Parameters.Add(New SqlParameter("@courseMaterials", SqlDbType.VarChar, 255)).Value = DBNull.Value
            If Not course.CourseMaterialsLink Is Nothing Then
                .Parameters("@courseMaterials").Value = course.CourseMaterialsLink.ToString
            End If
            ' Convert.ToInt16 turns True into 1 and False into 0 for the bit column.
            .Parameters.Add(New SqlParameter("@hasWeb", SqlDbType.Bit, 1)).Value = Convert.ToInt16(course.HasWebPage)
            .Parameters.Add(New SqlParameter("@isActive", SqlDbType.Bit, 1)).Value = Convert.ToInt16(course.IsActive)
        End With

    End Sub

    Friend Function Update(ByVal course As Course) As Course
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .CommandText = "UPDATE [Courses].[course] SET " _
               & "courseNo=@courseNo, title=@title, description=@description, crosslist=@crosslist, " _
               & " credits=@credits, prereq=@prereq, breadth=@breadth, " _
               & "level=@level, hasWeb=@hasWeb, isActive=@isActive, " _
               & "courseMaterials=@courseMaterials, " _
               & " tmUpdate=SYSDATETIME() " _
               & "WHERE courseID=@courseID;"

            .Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = course.CourseID

            ' @courseID is added before the shared parameters; parameter order does not matter
            ' because the SQL refers to them by name.
            Call SetCommonParameters(sqlCmd, course)

            SqlHelper.ExecuteNonQuery(DB.connString_readwrite, sqlCmd)

        End With

        ' Offer links are synced only after the row update succeeds, and GetCourse then reloads
        ' them lazily from the links just written.
        Call SaveOffered(course)

        Return GetCourse(course.CourseID)
    End Function

    ''' <summary>
    ''' Removes the course-offered records of a given course that are no longer in its list of offers.
    ''' </summary>
    Private Sub RemoveOffered(ByVal course As Course)
        ' Deletes every link of this course whose offeredID is not in the current list. For
        ' example, offers 2 and 4 produce "... WHERE courseID=@courseID AND
        ' (offeredID<>@offeredID0 AND offeredID<>@offeredID1);".
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .CommandText = "DELETE FROM Courses.course_offered " _
               & "WHERE courseID=@courseID "
            .Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = course.CourseID

            Dim strCriteria As String = ""
            Dim i As Int16
            For i = 0 To course.Offered.Value.Count - 1
                If strCriteria <> "" Then
                    strCriteria &= " AND "
                End If
                strCriteria &= "offeredID<>@offeredID" & i
                ' Each offer gets its own numbered parameter, so the values never enter the SQL
                ' text.
                .Parameters.Add(New SqlParameter("@offeredID" & i, SqlDbType.SmallInt)).Value = course.Offered.Value(i).OfferedID
            Next

            ' With an empty list no filter is appended, so every link of the course is deleted.
            If course.Offered.Value.Count > 0 Then
                .CommandText &= " AND (" & strCriteria & ")"
            End If
            .CommandText &= ";"

        End With

        SqlHelper.ExecuteNonQuery(DB.connString_readwrite, sqlCmd)
    End Sub

    ''' <summary>
    ''' Adds a new record in Courses.course_offered
    ''' </summary>
    Private Sub SaveOffered(ByVal course As Course)
        ' Removing first makes the table end up holding exactly the current list. Stored links 1,
        ' 2 and 3 with a list of 2 and 4 lose 1 and 3 here; then 4 is inserted and 2 is skipped.
        RemoveOffered(course)

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            ' NOT EXISTS turns an insert into a no-op when the pair is already stored, so saving
            ' twice adds no duplicate links.
            .CommandText = "INSERT INTO Courses.course_offered (courseID, offeredID) " _
               & "SELECT @courseID, @offeredID " _
               & "WHERE NOT EXISTS(SELECT * FROM Courses.course_offered " _
               & " WHERE courseID=@courseID AND offeredID=@offeredID);"
            .Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = course.CourseID
            ' One command is reused for all offers; only @offeredID's value changes, and each
            ' offer costs one round trip.
            .Parameters.Add(New SqlParameter("@offeredID", SqlDbType.SmallInt))
            For Each co As CourseOffer In course.Offered.Value
                .Parameters("@offeredID").Value = co.OfferedID
                SqlHelper.ExecuteNonQuery(DB.connString_readwrite, sqlCmd)
            Next
        End With
    End Sub

    Friend Function GetActiveCourses() As CourseCollection
        Dim sqlCmd As New SqlCommand

        ' Only rows with isActive=1, sorted by course number.
        sqlCmd.CommandText = "SELECT * FROM Courses.course " _
           & "WHERE isActive=1 ORDER BY courseNo;"

        Return MyBase.FindBySQL(sqlCmd, New CourseMapper, New CourseCollection)
    End Function

    ''' <summary>
    ''' Returns active courses whose course-numbers are in the supplied array.
    ''' </summary>
    ''' <param name="courseNumArray">The course numbers.</param>
    Friend Function GetActiveCourses(ByVal courseNumArray() As String) As CourseCollection
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .CommandText = "SELECT * FROM Courses.course " _
               & "WHERE isActive=1 "

            Dim strCriteria As String = ""
            Dim t As Int16
            ' The numbers are joined with OR into one parameterised filter. For example, "101" and
            ' "205" give "WHERE isActive=1 AND (courseNo=@courseNo0 OR courseNo=@courseNo1) ORDER
            ' BY courseNo;".
            For t = 0 To courseNumArray.Length - 1
                If strCriteria <> "" Then
                    strCriteria &= " OR "
                End If
                strCriteria &= "courseNo=@courseNo" & t
                .Parameters.Add(New SqlParameter("@courseNo" & t, SqlDbType.VarChar)).Value = courseNumArray(t)
            Next

            .CommandText &= "AND " _
                    & " (" & strCriteria & ")" _
                    & " ORDER BY courseNo;"

        End With

        Return MyBase.FindBySQL(sqlCmd, New CourseMapper, New CourseCollection)
    End Function

    Friend Function GetAllCourses() As CourseCollection
        Dim sqlCmd As New SqlCommand
        sqlCmd.CommandText = "SELECT * FROM Courses.course " _
           & "ORDER BY courseNo;"

        Return MyBase.FindBySQL(sqlCmd, New CourseMapper, New CourseCollection)
    End Function

    ''' <summary>
    ''' For a special-topic course, the number never changes; there may be multiple record in the system.
    ''' </summary>
    ''' <param name="courseNumber">Short course-number.</param>
    Friend Function GetSpecialTopicCourse(ByVal courseNumber As Int16) As CourseCollection
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            ' Several rows can share one special-topic number; the query returns all of them,
            ' ordered by title.
            .CommandText = "SELECT * FROM Courses.course WHERE courseNo=@courseNo ORDER BY title;"
            .Parameters.Add(New SqlParameter("@courseNo", SqlDbType.SmallInt)).Value = courseNumber

            Return MyBase.FindBySQL(sqlCmd, New CourseMapper, New CourseCollection)
        End With
    End Function


    ''' <summary>
    ''' Returns a single record corresponding to the short course-number.
    ''' </summary>
    ''' <param name="courseNumber">Short course-number.</param>
    Friend Function GetCourseByCourseNumber(ByVal courseNumber As Int16) As Course
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            ' TOP 1 keeps the result to a single row for FindByUniqueID. With no ORDER BY, which
            ' of several matching rows comes back is not fixed.
            .CommandText = "SELECT TOP 1 * FROM Courses.course WHERE courseNo=@courseNo;"
            .Parameters.Add(New SqlParameter("@courseNo", SqlDbType.SmallInt)).Value = courseNumber

            Return FindByUniqueID(sqlCmd, New CourseMapper)
        End With
    End Function


#End Region

End Class
End Namespace
