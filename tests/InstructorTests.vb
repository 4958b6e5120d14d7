''' <summary>
''' Instructors from the directory and the work-assignment system, and the listing text with them.
''' </summary>
<Collection("database")>
Public Class InstructorTests
    ''' <summary>
    ''' Assert.Equal compares sequences item by item, so the expected list also fixes the order:
    ''' eligible instructors come back sorted by display name, which makes the first item the one
    ''' checked in detail below.
    ''' </summary>
    <Fact>
    Public Sub EligibleInstructorsAreTheUsersInAnInstructorGroupByName()
        Dim eligible As InstructorCollection = Instructor.EligibleInstructors()
        Assert.Equal({"Ada Lovelace", "Bessie Coleman", "Orville Wright"}, eligible.Select(Function(i) i.displayName))
        Dim ada As Instructor = eligible(0)
        Assert.Equal({"Ada", "Lovelace", "Ada Lovelace", "alovelace@department.example", "alovelace"},
                     {ada.GivenName, ada.Sn, ada.FirstLast, ada.mail, ada.sAMAccountName})
        Assert.Equal(101, ada.UID)
        ' Sorting the group IDs in descending order before comparing means the stored order of
        ' Groups does not matter; only which groups are present is checked.
        Assert.Equal({9, 2}, ada.Groups.Value.OrderByDescending(Function(g) g))
        Assert.True(ada.IsMember(Aero.Department.Faculty))
    End Sub

    <Fact>
    Public Sub ACoursesInstructorsAreItsAssignedUsersInAnInstructorGroup()
        Dim intro As Course = Course.GetCourse(1)
        ' Course 1's instructors are read two ways, through the shared lookup and through the
        ' course's lazily loaded property, and both must give the same UIDs in the same order.
        Assert.Equal({101, 102, 103}, Instructor.InstructorByCourse(intro).Select(Function(i) i.UID))
        Assert.Equal({101, 102, 103}, intro.Instructors.Value.Select(Function(i) i.UID))
    End Sub

    <Fact>
    Public Sub ListingTextLinksFacultyAndStaffAndNamesTheRest()
        ' EndsWith checks only the tail of the listing text. The expected order differs from the
        ' alphabetical one above: the two linked names come first, under different paths, and
        ' Bessie Coleman follows as plain text.
        Assert.EndsWith("<div class=""course_instructors"">Instructors:&nbsp;" &
                        "<a href=""/faculty/alovelace/"">Ada Lovelace</a>, " &
                        "<a href=""/people/owright/"">Orville Wright</a>, Bessie Coleman</div></div>" & vbCrLf & vbCrLf,
                        Course.GetCourse(1).ToStandardCourseInfo(True))
    End Sub
End Class
