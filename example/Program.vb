' A short example of a program that uses GARROLIX.Instruction. Start the SQL Server stand-in first,
' as the README says.
Imports UW.Instruction

Module Program
    Sub Main()
        For Each active As Course In Course.GetActiveCourses()
            Console.WriteLine(active.ToStandardCourseInfo(True))
        Next

        ' The offerings are looked up by id before the save. The tests show that Save stores
        ' exactly the ids in this list as the course's offerings.
        Dim offers As New CourseOfferCollection From {CourseOffer.GetCourseOffer(1), CourseOffer.GetCourseOffer(3)}
        Dim saved As Course = Course.Save(New Course With {.CourseNumber = 420, .Title = "Flight Testing", .Credits = "3",
                                                         .IsActive = True, .Offered = New Lazy(Of CourseOfferCollection)(offers)})
        ' The id printed is taken from the course that Save returns. The tests show that this
        ' returned course carries the newly assigned id.
        Console.WriteLine("Saved course " & saved.CourseID & ": " & saved.ToString() & ", offered " & saved.Offered.Value.ToText())

        Dim intro As Course = Course.GetCourseByCourseNumber(110)
        Dim schedule As CourseSchedule = CourseSchedule.GetSchedule(Term.GetTerm("25SP"), intro)
        ' Cast(Of String) throws InvalidCastException if AllInstructors yields anything other than
        ' strings.
        Console.WriteLine("Instructors of " & intro.ToString() & " in " & schedule.Term.Term & ": " &
                          String.Join(", ", schedule.AllInstructors().Cast(Of String)()))

        For Each syllabus As Syllabus In intro.GetSyllabi()
            Console.WriteLine("Syllabus for " & syllabus.Term.Term & ": " & syllabus.WebLink().ToString())
        Next
    End Sub
End Module
