''' <summary>
''' Saving, finding and listing courses, and special topics.
''' </summary>
<Collection("database")>
Public Class CourseTests
    ''' <summary>
    ''' Builds an unsaved, inactive course whose offerings are looked up now, by id, from the
    ''' database.
    ''' </summary>
    Private Shared Function NewCourse(number As Short, ParamArray offerIDs As Short()) As Course
        Return New Course With {.CourseNumber = number, .Title = "Wind Tunnels", .IsActive = False,
                                .Offered = Offers(offerIDs)}
    End Function

    ''' <summary>
    ''' With no ids this gives an empty list, which the update test uses to clear a course's
    ''' offerings.
    ''' </summary>
    Private Shared Function Offers(ParamArray offerIDs As Short()) As Lazy(Of CourseOfferCollection)
        Dim list As New CourseOfferCollection
        For Each id As Short In offerIDs
            list.Add(CourseOffer.GetCourseOffer(id))
        Next
        Return New Lazy(Of CourseOfferCollection)(list)
    End Function

    Private Shared Function StoredOfferIDs(course As Course) As Short()
        ' The stored ids are sorted so that the assertions do not depend on the order in which
        ' offerings come back.
        Return CourseOffer.GetCourseOffersByCourse(course.CourseID).Select(Function(o) o.OfferedID).OrderBy(Function(id) id).ToArray()
    End Function

    <Fact>
    Public Sub SaveInsertsANewCourseAndReloadsItWithItsIdDatesAndOfferings()
        Dim saved As Course = Course.Save(NewCourse(901, 1, 3))

        Assert.True(saved.CourseID > 5)
        Assert.Equal("Wind Tunnels", Course.GetCourse(saved.CourseID).Title)
        Assert.Equal(DateTime.Today, saved.DateCreated.Date)
        Assert.Equal(New Short() {1, 3}, StoredOfferIDs(saved))
    End Sub

    <Fact>
    Public Sub SaveUpdatesACourseStampsItAndRewritesItsOfferingsToExactlyTheNewList()
        Dim saved As Course = Course.Save(NewCourse(902, 1, 2))
        ' The pause lets the clock move on, so that DateModified can compare strictly greater than
        ' DateCreated below.
        Threading.Thread.Sleep(20)
        saved.Title = "Wind Tunnel Testing"
        saved.Offered = Offers(2, 3)
        Dim updated As Course = Course.Save(saved)

        Assert.Equal(saved.CourseID, updated.CourseID)
        Assert.Equal("Wind Tunnel Testing", updated.Title)
        Assert.True(updated.DateModified > updated.DateCreated)
        Assert.Equal(New Short() {2, 3}, StoredOfferIDs(updated))

        ' Saving with an empty list must delete every stored offering rather than keep the old
        ' ones.
        updated.Offered = Offers()
        Assert.Empty(StoredOfferIDs(Course.Save(updated)))
    End Sub

    <Fact>
    Public Sub FindsACourseByIdOrNumber()
        Dim intro As Course = Course.GetCourse(1)
        Assert.Equal("Introduction to Flight", intro.Title)
        Assert.True(intro.IsActive)
        Assert.True(intro.HasWebPage)
        Assert.Equal(2, Course.GetCourseByCourseNumber(220).CourseID)
        ' An id that matches no course gives Nothing rather than throwing.
        Assert.Null(Course.GetCourse(0))
    End Sub

    <Fact>
    Public Sub ListsActiveCoursesOrAllByNumber()
        ' 575 appears twice because two active special-topics courses share that number, as the
        ' last test shows.
        Assert.Equal(New Short() {110, 220, 575, 575}, Course.GetActiveCourses().Select(Function(c) c.CourseNumber))
        ' Given a list of numbers, only the active courses among them are returned. 310 exists but
        ' is left out, as the lines below show.
        Assert.Equal(New Short() {110}, Course.GetActiveCourses({"310", "110"}).Select(Function(c) c.CourseNumber))
        Dim all As Short() = Course.GetAllCourses().Select(Function(c) c.CourseNumber).ToArray()
        Assert.Contains(CShort(310), all)
        Assert.Equal(all.OrderBy(Function(n) n), all)
    End Sub

    <Fact>
    Public Sub GivesEverySpecialTopicsCourseOfANumberByTitle()
        Assert.Equal({"Aero System Design: Avionics", "Aero System Design: Rotorcraft"},
                     Course.GetSpecialTopicCourse(575).Select(Function(c) c.Title))
    End Sub
End Class
