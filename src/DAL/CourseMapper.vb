' Builds a Course from one row of Courses.course, so the query must return every column read here,
' which is why callers use SELECT *. Plain columns are copied at once. Offers, instructors and
' syllabi are wrapped in Lazy, so each is fetched by its own query only when its Value is first
' read.
Imports ITSC.DataAccess.Null

Namespace DAL
Public Class CourseMapper
    Inherits ITSC.DomainModel.MapperBase(Of Course)

#Region " Methods "
    Public Overrides Function Map(ByVal record As IDataRecord) As Course
        Dim crs As New Course
        With crs
            ' The id is copied into a local because the lazy Offered closure runs later, when the
            ' data record has usually moved on or been closed.
            Dim crsID As Integer = record("courseID")
            .CourseID = crsID
            .Breadth = Empty(record("breadth"))
            If Not DBNull.Value.Equals(record("courseMaterials")) Then
                ' A non-null value that is not a valid absolute URI makes the Uri constructor
                ' throw, which fails the whole mapping.
                .CourseMaterialsLink = New Uri(record("courseMaterials"))
            End If

            .CourseNumber = Empty(record("courseNo"), "", "---")
            .Credits = Empty(record("credits"))
            .CrossList = Empty(record("crosslist"))
            .Description = Empty(record("description"))

            ' A NULL in hasWeb maps to False. isActive, tmAdd and tmUpdate have no such check and
            ' are assigned as they come.
            If DBNull.Value.Equals(record("hasWeb")) Then
                .HasWebPage = False
            Else
                .HasWebPage = record("hasWeb")
            End If

            .IsActive = record("isActive")
            .Level = Empty(record("level"))
            .Offered = New Lazy(Of CourseOfferCollection)(Function() CourseOffer.GetCourseOffersByCourse(crsID))

            .PreRequisites = Empty(record("prereq"))
            .Title = Empty(record("title"))

            ' These closures capture the Course being built, so the lookups receive the finished
            ' object when they eventually run.
            .Instructors = New Lazy(Of InstructorCollection)(Function() Instructor.InstructorByCourse(crs))
            .Syllabi = New Lazy(Of SyllabusCollection)(Function() Syllabus.GetSyllabiByCourse(crs))

            .DateCreated = record("tmAdd")
            .DateModified = record("tmUpdate")

        End With
        Return crs
    End Function
#End Region

End Class
End Namespace
