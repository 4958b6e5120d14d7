Imports UW.Instruction

''' <summary>
''' The course listing text, for a course made here (no database).
''' </summary>
Public Class CourseTextTests
    Private Shared Function FlightMechanics() As Course
        ' The offerings are given Autumn first, so the test proves the text puts them in term
        ' order: Winter (1) comes before Autumn (4).
        Dim offers As New CourseOfferCollection From {
            New CourseOffer With {.Description = "Autumn", .TimeTable = "A1", .TermSuffix = TermSemester.Autumn},
            New CourseOffer With {.Description = "Winter", .TimeTable = "W2", .TermSuffix = TermSemester.Winter}}
        Return New Course With {.CourseID = 7, .CourseNumber = 410, .Title = "Flight Mechanics",
                                .CrossList = "ME 410", .Credits = "4", .Breadth = "B", .Level = "UG",
                                .Description = "Stability and control.", .PreRequisites = "GARROLIX 310",
                                .Offered = New Lazy(Of CourseOfferCollection)(Function() offers)}
    End Function

    <Fact>
    Public Sub ListingTextNamesTheCourseAndItsOfferingsInTermOrder()
        Dim c As Course = FlightMechanics()
        ' &nbsp; joins the parts of the line, and vbCrLf separates the heading line from the
        ' description and prerequisites.
        Dim info As String = "(ME 410)&nbsp;&nbsp;offered winter, autumn;&nbsp;4&nbsp;credits&nbsp;(B-UG)" &
            vbCrLf & "&nbsp;Stability and control.&nbsp;Pre-Reqs:&nbsp;GARROLIX 310"

        Assert.Equal("GARROLIX 410: Flight Mechanics", c.ToString())
        Assert.Equal("GARROLIX 410", c.Abbrev)
        ' The timetable codes also follow term order, so W2 (Winter) comes before A1 (Autumn).
        Assert.Equal("W2, A1", c.Offered.Value.ToTimeTable())
        Assert.Equal(info, c.ToStandardCourseInfoWithoutTitle())
        Assert.Equal("<div class=""course_info""><a name=""410""></a>" &
                     "<a href=""/students/courses/syllabi/c7/"" class=""course_link"">" &
                     "<span class=""course_title"">GARROLIX 410&nbsp;Flight Mechanics.</a></span>&nbsp;" &
                     info & "</div>" & vbCrLf & vbCrLf, c.ToStandardCourseInfo(False))
    End Sub

    <Fact>
    Public Sub TitleIsAbbreviatedOnlyWhenLonger()
        Dim c As Course = FlightMechanics()
        ' A limit of 6 keeps 3 characters plus "...". A limit of 0 gives an empty string. A limit
        ' of 16, which equals the title's length, leaves the title whole.
        Assert.Equal("Fli...", c.TitleAbbreviated(6))
        Assert.Equal("", c.TitleAbbreviated(0))
        Assert.Equal("Flight Mechanics", c.TitleAbbreviated(16))
    End Sub

    <Fact>
    Public Sub SpecialTopicsAreTheNumbersEndingIn75()
        Assert.True(Course.IsSpecialTopics(575))
        Assert.False(Course.IsSpecialTopics(110))
        ' A number that does not end in 75 makes GetSpecialTopicCourse throw a plain Exception
        ' with this message.
        Dim refused As Exception = Assert.Throws(Of Exception)(Function() Course.GetSpecialTopicCourse(110))
        Assert.Equal("Special Topics courses end in a ""75""", refused.Message)
    End Sub
End Class
