Imports UW.Instruction

''' <summary>
''' Syllabi.
''' </summary>
<Collection("database")>
Public Class SyllabusTests
    <Fact>
    Public Sub GivesASyllabusWithItsCourseAndLink()
        Dim syllabus As Syllabus = Syllabus.GetSyllabus(3)
        Assert.Equal(220, syllabus.Course.CourseNumber)
        ' The expected link carries the term code in its folder path and ends with the syllabus
        ' file name.
        Assert.Equal("http://www.department.example/students/courses/syllabi/25SP/aa220-25sp.pdf", syllabus.WebLink().ToString())
    End Sub

    <Fact>
    Public Sub GivesACoursesSyllabiNewestTermFirst()
        Dim intro As Course = Course.GetCourse(1)
        ' Syllabi come newest term first, 25SP before 24AU. The lazy Syllabi property must give
        ' the files in the same order.
        Assert.Equal({"25SP", "24AU"}, intro.GetSyllabi().Select(Function(s) s.Term.Term))
        Assert.Equal({"aa110-25sp.pdf", "aa110-24au.pdf"}, intro.Syllabi.Value.Select(Function(s) s.Filename))
    End Sub

    <Fact>
    Public Sub GivesSyllabiByTermAndTheTermsThatHaveThem()
        ' Both results are sorted before comparing, so only their contents are checked: the
        ' syllabi for 25SP, and the set of terms that have any syllabus.
        Assert.Equal({"aa110-25sp.pdf", "aa220-25sp.pdf"}, Syllabus.GetSyllabiByTerm(Term.GetTerm("25SP")).Select(Function(s) s.Filename).OrderBy(Function(f) f))
        Assert.Equal({"24AU", "25SP"}, Syllabus.TermsWithSyllabi().Select(Function(t) t.Term).OrderBy(Function(t) t))
    End Sub
End Class
