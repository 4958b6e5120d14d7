' Turns one row of Courses.sections into a CourseSection. The parent schedule is loaded lazily
' because CourseScheduleMapper loads its sections eagerly, and loading the schedule here as well
' would loop back and forth without end.
Imports ITSC.DataAccess.Null

Namespace DAL
Public Class CourseSectionMapper
    Inherits ITSC.DomainModel.MapperBase(Of CourseSection)

#Region " Methods "
    Public Overrides Function Map(ByVal record As IDataRecord) As CourseSection
        Dim section As New CourseSection
        With section
            .SectionID = record("sectionsID")
            ' The id is copied into a local so the lazy closure does not depend on the record
            ' after the reader moves on.
            Dim schedID As Integer = record("scheduleID")
            .Schedule = New Lazy(Of CourseSchedule)(Function() (New CourseScheduleDL).GetSchedule(schedID))
            .Time = Empty(record("theTime"))
            .Days = Empty(record("theDays"))
            .Place = Empty(record("place"))
            .Instructor = Empty(record("instructor"))

        End With
        Return section
    End Function
#End Region

End Class
End Namespace
