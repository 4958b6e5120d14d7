Imports UW.Instruction

''' <summary>
''' Offerings, schedules and sections.
''' </summary>
<Collection("database")>
Public Class ScheduleTests
    <Fact>
    Public Sub GivesOfferingsActiveOnlyUnlessByCourse()
        ' Offering 2 is looked up directly, so its description and term suffix are checked without
        ' any filter applied.
        Dim winter As CourseOffer = CourseOffer.GetCourseOffer(2)
        Assert.Equal("Winter", winter.Description)
        Assert.Equal(TermSemester.Winter, winter.TermSuffix)
        ' The full listing leaves out the Summer offering, yet the by-course query below still
        ' returns it. This contrast is what the test name means by filtering to active offerings
        ' unless the lookup is by course.
        Assert.DoesNotContain("Summer", CourseOffer.GetCourseOffers().Select(Function(o) o.Description))
        Assert.Equal({"Spring", "Summer"}, CourseOffer.GetCourseOffersByCourse(2).Select(Function(o) o.Description))
        ' ToText joins the offered terms in lowercase, separated by a comma and a space, in the
        ' order they are stored.
        Assert.Equal("winter, autumn", Course.GetCourse(1).Offered.Value.ToText())
    End Sub

    <Fact>
    Public Sub GivesAScheduleWithItsCourseAndSections()
        Dim schedule As CourseSchedule = CourseSchedule.GetSchedule(Term.GetTerm("25SP"), Course.GetCourse(1))
        Assert.Equal(1, schedule.ScheduleID)
        Assert.Equal("Introduction to Flight", schedule.Course.Title)
        Assert.Equal(4, schedule.Sections.Count)
        ' Looking the schedule up by ID alone still loads its term, and this one belongs to 24AU
        ' rather than 25SP.
        Assert.Equal("24AU", CourseSchedule.GetSchedule(2).Term.Term)
    End Sub

    <Fact>
    Public Sub AllInstructorsDropsRepeatsAndBlanks()
        Dim schedule As CourseSchedule = CourseSchedule.GetSchedule(1)
        ' The names are cast to String and sorted before comparing, so order is not under test.
        ' The check is that repeated and blank instructor names are left out.
        Assert.Equal({"Ada Lovelace", "Orville Wright"}, schedule.AllInstructors().Cast(Of String)().OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub GivesSectionsAndLoadsASectionsSchedule()
        Dim section As CourseSection = CourseSection.GetSection(5)
        Assert.Equal("MW", section.Days)
        ' The section's schedule is loaded lazily and read through Value. That schedule then
        ' yields only the one section, at AER 120.
        Assert.Equal(2, section.Schedule.Value.ScheduleID)
        Assert.Equal({"AER 120"}, CourseSection.GetSectionsBySchedule(section.Schedule.Value).Select(Function(s) s.Place))
    End Sub
End Class
