' Reads offers from Courses.offered and returns them as CourseOffer objects through
' CourseOfferMapper. The three queries select one offer by its id, all active offers, or the
' offers linked to a course. The by-course query reaches Courses.offered through the
' Courses.course_offered link table, which CourseDL's SaveOffered keeps up to date.
Imports ITSC.DataAccess.Null
Imports ITSC.DataAccess
Imports System.Data.SqlClient

Namespace DAL
Public Class CourseOfferDL
    Inherits InstructionDL(Of CourseOffer)

#Region " Methods "
    Friend Function GetCourseOffer(ByVal offerID As Int16) As CourseOffer
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .CommandText = "SELECT * FROM Courses.offered WHERE offeredID=@offeredID;"

            ' The Int16 argument is widened into an Int parameter.
            .Parameters.Add(New SqlParameter("@offeredID", SqlDbType.Int)).Value = offerID

            Return FindByUniqueID(sqlCmd, New CourseOfferMapper)
        End With
    End Function

    ''' <summary>
    ''' Returns a collection of all active course-offers.
    ''' </summary>
    Friend Function GetCourseOffers() As CourseOfferCollection
        Dim sqlCmd As New SqlCommand
        ' Only active offers are returned, and there is no ORDER BY, so the order is whatever the
        ' database yields.
        sqlCmd.CommandText = "SELECT * FROM Courses.offered " _
           & "WHERE isActive=1;"

        Return MyBase.FindBySQL(sqlCmd, New CourseOfferMapper, New CourseOfferCollection)
    End Function

    ''' <summary>
    ''' Returns a collection of offers associated with the given course.
    ''' </summary>
    ''' <param name="courseID">Integer course-id.</param>
    ''' <remarks>This is a new function for version 1.2.0.0</remarks>
    Friend Function GetCourseOffersByCourse(ByVal courseID As Integer) As CourseOfferCollection
        Dim sqlCmd As New SqlCommand
        ' The inner join keeps only offers that have a link row for this course. It applies no
        ' isActive filter, so inactive offers still linked to the course are included.
        sqlCmd.CommandText = "SELECT offered.* " _
           & "FROM Courses.offered as offered " _
           & "INNER JOIN Courses.course_offered as c_o ON offered.offeredID=c_o.offeredID " _
           & "WHERE courseID=@courseID;"

        sqlCmd.Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = courseID
        Return MyBase.FindBySQL(sqlCmd, New CourseOfferMapper, New CourseOfferCollection)
    End Function

#End Region

End Class
End Namespace
