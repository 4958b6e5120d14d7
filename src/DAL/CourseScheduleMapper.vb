
' Builds a CourseSchedule from a schedule row and loads its course and its sections eagerly, so
' each mapped row costs two further queries. Sections point back to their schedule only through a
' Lazy, so this eager load does not recurse.
Namespace DAL
Public Class CourseScheduleMapper
    Inherits ITSC.DomainModel.MapperBase(Of CourseSchedule)

#Region " Methods "
    Public Overrides Function Map(ByVal record As IDataRecord) As CourseSchedule
        Return New CourseSchedule With {.ScheduleID = record("scheduleID"),
                                        .Term = UW.Instruction.Term.GetTerm(record("term").ToString),
                                        .Course = Course.GetCourse(record("courseID")),
                                        .Sections = (New CourseSectionDL).GetSectionsBySchedule(record("scheduleID"))}
    End Function
#End Region

End Class
End Namespace
