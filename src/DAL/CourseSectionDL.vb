' Reads section rows from Courses.sections, either one by key or all rows under a schedule, and
' maps them with CourseSectionMapper.
Imports ITSC.DataAccess.Null
Imports ITSC.DataAccess
Imports System.Data.SqlClient

Namespace DAL
Public Class CourseSectionDL
    Inherits InstructionDL(Of CourseSection)

#Region " Methods "
    Friend Function GetSection(ByVal sectionID As Integer) As CourseSection
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            ' The key column is named sectionsID, while the parameter is @sectionID.
            .CommandText = "SELECT * FROM Courses.sections WHERE sectionsID=@sectionID;"

            .Parameters.Add(New SqlParameter("@sectionID", SqlDbType.Int)).Value = sectionID

            Return FindByUniqueID(sqlCmd, New CourseSectionMapper)
        End With
    End Function

    Friend Function GetSectionsBySchedule(ByVal scheduleID As Integer) As CourseSectionCollection
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            ' CourseScheduleMapper calls this for every schedule it maps.
            .CommandText = "SELECT * FROM Courses.sections WHERE scheduleID=@scheduleID;"

            .Parameters.Add(New SqlParameter("@scheduleID", SqlDbType.Int)).Value = scheduleID

            Return FindBySQL(sqlCmd, New CourseSectionMapper, New CourseSectionCollection)
        End With
    End Function

#End Region

End Class
End Namespace
