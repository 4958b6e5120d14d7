Imports Microsoft.VisualBasic
Imports ITSC.Common.ID
Imports UW.Instruction
Imports GARROLIX.Instruction.DAL

''' <summary>
''' A course offered by the department
''' </summary>
''' <remarks>
''' The fields stored within this class correspond to the Courses table fields in the database.
''' </remarks>
Public Class Course
    #Region "Fields"
    Private Shared oDL As CourseDL = Nothing
    #End Region

    #Region "Properties"
    ''' <summary>
    ''' The Breadth Area (A, B, C, D)
    ''' </summary>
    ''' <remarks>
    ''' M
    ''' </remarks>
    Public Property Breadth As String = ""

    ''' <summary>
    ''' Get the abbreviation of this course
    ''' </summary>
    ''' <value>"GARROLIX " + course number</value>
    ''' <returns>The abbreviation for the course</returns>
    Public ReadOnly Property Abbrev() As String
        Get
            Return "GARROLIX " & CourseNumber
        End Get
    End Property

    ''' <summary>
    ''' The unique identifier for the course (not necessarily the university's course number)
    ''' </summary>
    ''' <remarks>
    ''' This ID is not guaranteed to be the same across database servers, just locally
    ''' M
    ''' </remarks>
    Public Property CourseID As Integer = -1
    ''' <summary>
    ''' The course number (excluding prefix)
    ''' </summary>
    ''' <remarks>
    ''' M
    ''' </remarks>
    Public Property CourseNumber As Short = 0
    ''' <summary>
    ''' The total amount of credit given for the course
    ''' </summary>
    ''' <remarks>
    ''' M; value can be non-integer
    ''' </remarks>
    Public Property Credits As String = ""
    ''' <summary>
    ''' Other listings under which this course is also offered
    ''' </summary>
    Public Property CrossList As String = ""
    ''' <summary>
    ''' A link to the materials of the course
    ''' </summary>
    Public Property CourseMaterialsLink As Uri = Nothing
    ''' <summary>
    ''' When the course record was created
    ''' </summary>
    Public Property DateCreated As DateTime = DateTime.MinValue
    ''' <summary>
    ''' When the course record was last modified
    ''' </summary>
    Public Property DateModified As DateTime = DateTime.MinValue
    ''' <summary>
    ''' The formal, lengthy description of the course
    ''' </summary>
    ''' <remarks>
    ''' M
    ''' </remarks>
    Public Property Description As String = ""
    ''' <summary>
    ''' Whether or not the course has a web page
    ''' </summary>
    Public Property HasWebPage As Boolean = False
    ''' <summary>
    ''' The instructors of the course
    ''' </summary>
    Public Property Instructors As Lazy(Of InstructorCollection) = Nothing

    ''' <summary>
    ''' Whether or not the course is offered anymore
    ''' </summary>
    ''' <remarks>
    ''' M
    ''' </remarks>
    Public Property IsActive As Boolean = False
    ''' <summary>
    ''' The level of the course
    ''' </summary>
    ''' <remarks>
    ''' M values can be "Lower Level", "Upper Level", or "Graduate Level"
    ''' </remarks>
    Public Property Level As String = ""
    ''' <summary>
    ''' The entire listing of times offered
    ''' </summary>
    ''' <remarks>
    ''' M
    ''' </remarks>
    Public Property Offered As Lazy(Of CourseOfferCollection) = Nothing

    ''' <summary>
    ''' Required knowledge or courses to enroll in the course
    ''' </summary>
    ''' <remarks>
    ''' M
    ''' </remarks>
    Public Property PreRequisites As String = ""
    ''' <summary>
    ''' The title of the course
    ''' </summary>
    ''' <remarks>
    ''' M
    ''' </remarks>
    Public Property Title As String = ""
    ''' <summary>
    ''' The syllabi of the course
    ''' </summary>
    Public Property Syllabi As Lazy(Of SyllabusCollection) = Nothing
    #End Region

    #Region "Readonly Properites"
    ''' <summary>
    ''' Get the full name of hte course, combining abbreviation + number + title
    ''' </summary>
    ''' <value>[Course.Abbrev + Course.CourseNumber + ": " + title]</value>
    ''' <returns>GARROLIX 123: How to build better airplanes</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CourseNumberAndTitle As String
        Get
            ' Builds the same prefix text as Abbrev. For example, CourseNumber 123 with Title
            ' "Flight" gives "GARROLIX 123: Flight".
            Return "GARROLIX " & CourseNumber & ": " & Title
        End Get
    End Property
    #End Region

    #Region "Public Methods"
    ''' <summary>
    ''' Course number and title
    ''' </summary>
    ''' <returns>Course's CourseNumberAndTitle</returns>
    Public Overrides Function ToString() As String
        Return CourseNumberAndTitle
    End Function

    ''' <summary>
    ''' Keeps the first totalCharacters - 3 characters and appends "...", so the result is
    ''' totalCharacters long. For example, a 30-character title with totalCharacters = 10 gives
    ''' 7 characters plus "...". Below 3, only as many dots as fit are kept.
    ''' </summary>
    Public Function TitleAbbreviated(totalCharacters As Short) As String
        If (Me.Title().Length > totalCharacters) Then
            Return (Me.Title.Substring(0, Math.Max(totalCharacters - 3, 0)) & "...").Substring(0, totalCharacters)
        Else
            Return Me.Title
        End If
    End Function

    Public Function ToStandardCourseInfo(printInstructors As Boolean) As String
        Dim html As String = ""
        ' The anchor name is the course number, so a page can jump to a course with a fragment
        ' such as #575.
        html &= "<div class=""course_info""><a name=""" & CourseNumber & """></a>"
        ' The syllabus link uses CourseID rather than the course number, and CourseID is only
        ' unique within one database server.
        html &= "<a href=""/students/courses/syllabi/c" & CourseID & "/"" class=""course_link"">"
        html &= "<span class=""course_title"">GARROLIX " & CourseNumber & "&nbsp;" & Title & "."  'Course title, spanned to be displayed in bold font
        html &= "</a>"
        html &= "</span>&nbsp;"

        html &= Me.ToStandardCourseInfoWithoutTitle()

        ' Instructors stays unloaded unless printInstructors is True. The Value access below
        ' triggers the lazy load.
        If printInstructors And (Not Instructors Is Nothing) Then
            If Instructors.Value.Count > 0 Then
                html &= vbNewLine & "<div class=""course_instructors"">"
                html &= "Instructor"
                ' With two or more instructors the label becomes "Instructors".
                If (Instructors.Value.Count > 1) Then
                    html &= "s"
                End If
                html &= ":&nbsp;"
                For Each teacher As Instructor In Instructors.Value
                    ' IndexOf returns the first matching position, so only the entry at index 0 is
                    ' written without a leading ", ".
                    If Instructors.Value.IndexOf(teacher) <> 0 Then
                        html &= ", "
                    End If
                    If teacher.IsMember(Aero.Department.Faculty) Then
                        html &= "<a href=""/faculty/" & teacher.sAMAccountName & "/"">"
                    ElseIf teacher.IsMember(Aero.Department.Staff) Then
                        html &= "<a href=""/people/" & teacher.sAMAccountName & "/"">"
                    End If

                    html &= teacher.displayName
                    ' Repeats the Faculty/Staff test from the opening branch so that every "<a"
                    ' written above gets its closing tag. Anyone who is in neither group is shown
                    ' as plain text.
                    If (teacher.IsMember(Aero.Department.Faculty) Or teacher.IsMember(Aero.Department.Staff)) Then
                        html &= "</a>"
                    End If
                Next
                html &= "</div>"
            End If
        End If
        html &= "</div>" & vbNewLine & vbNewLine

        Return html
    End Function

    ''' <summary>
    ''' The informational fields, omitting the customary title information
    ''' </summary>
    ''' <returns>The field contact information, pertaining to Offered, Credits, Level, Description, and Prereqs</returns>
    Public Function ToStandardCourseInfoWithoutTitle() As String
        Dim html As String = ""
        If Me.CrossList <> "" Then
            html &= "(" & CrossList & ")&nbsp;&nbsp;"
        End If

        ' Reading Value runs the lazy loader. An empty collection still writes "offered ;".
        If (Not Me.Offered Is Nothing) Then
            html &= "offered " & Offered.Value.ToText() & ";&nbsp;"
        End If

        ' Credits is a string, so non-integer values such as "1.5" appear exactly as stored.
        If "" <> Me.Credits Then
            html &= Credits & "&nbsp;credits&nbsp;"
        End If
        ' Breadth "B" with Level "Upper Level" gives "(B-UpperLevel)". Level alone gives
        ' "(UpperLevel)", and Breadth alone gives "(B-)".
        If ("" <> Me.Breadth) Or ("" <> Me.Level) Then
            html &= "("
            If "" <> Me.Breadth Then
                html &= Breadth & "-"
            End If
            If "" <> Me.Level Then
                html &= Me.Level.Replace(" ", "")
            End If
            html &= ")"
        End If

        ' The description is always appended, even when empty, so the line break and leading space
        ' are always present.
        html &= vbNewLine & "&nbsp;" & Me.Description
        If (Me.PreRequisites <> "") Then
            html &= "&nbsp;Pre-Reqs:&nbsp;" & Me.PreRequisites
        End If

        Return html
    End Function

    ''' <summary>
    ''' Get the syllabi for this course
    ''' </summary>
    ''' <returns>A SyllabusCollection object</returns>
    Public Function GetSyllabi() As SyllabusCollection
        Return Syllabus.GetSyllabiByCourse(Me)
    End Function
    #End Region

    #Region "Shared Methods"
#Region "Save and Retrieval"
    ''' <summary>
    ''' Save a course; if it's new, add it; if it has an ID previously, update it.
    ''' </summary>
    ''' <param name="course">The Course object to add or update</param>
    ''' <returns>The course as saved, reloaded from the database (a new course with its new id).</returns>
    ''' <remarks></remarks>
    Public Shared Function Save(course As Course) As Course
        ' -1 is the only marker for a new course. Any other ID, including 0, is sent to Update.
        If course.CourseID = -1 Then
            Return GetDAL().Add(course)
        Else
            Return GetDAL().Update(course)
        End If
    End Function

    ''' <summary>
    ''' Get a course object
    ''' </summary>
    ''' <param name="courseID">The unique identifier for this course (COURSES.COURSE_ID)</param>
    ''' <returns>A Course object, or Nothing if the ID is less than 1</returns>
    ''' <remarks>
    ''' Tested.OK
    ''' </remarks>
    Public Shared Function GetCourse(courseID As Integer) As Course
        ' IDs below 1 return Nothing without querying the data layer.
        If (courseID < 1) Then
            Return Nothing
        Else
            Return Course.GetDAL().GetCourse(courseID)
        End If
    End Function

    ''' <summary>
    ''' Get a course by its course number
    ''' </summary>
    ''' <param name="courseNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCourseByCourseNumber(courseNumber As Short) As Course
        Return Course.GetDAL().GetCourseByCourseNumber(courseNumber)
    End Function

    ''' <summary>
    ''' Returns the list of all the active courses in this department
    ''' </summary>
    ''' <returns>A CourseCollection object filled with all the active courses.</returns>
    ''' <remarks>Tested.OK</remarks>
    Public Shared Function GetActiveCourses() As CourseCollection
        Return Course.GetDAL().GetActiveCourses()
    End Function


    ''' <summary>
    ''' Filters active courses by the given course numbers, passed as strings.
    ''' </summary>
    Public Shared Function GetActiveCourses(courseNumArray As String()) As CourseCollection
        Return Course.GetDAL().GetActiveCourses(courseNumArray)
    End Function

    ''' <summary>
    ''' Get the list of ALL the courses taught in this department
    ''' </summary>
    ''' <returns>All the courses instructed by the department</returns>
    ''' <remarks>Tested.OK</remarks>
    Public Shared Function GetAllCourses() As CourseCollection
        Return Course.GetDAL().GetAllCourses()
    End Function

    ''' <summary>
    ''' Get the complete list of courses that were official designated to be of "Special Topics" 
    ''' </summary>
    ''' <param name="courseNumber">A special topics course number (i.e., a number that ends in "75")</param>
    ''' <returns>A list of special topics courses</returns>
    ''' <remarks>
    ''' The following courses are guaranteed be on this list, though many more may also qualify. In
    ''' actuality, "Special Topics" courses may be difficult to find a single name for or may appear 
    ''' in other courses like 405 where a "subtitle" is appended to the original course.
    '''     - GARROLIX 575 Aero System Design and Synthesis (Aero/Astro Design Lab): a powerband of 1-, 2-, and 3-credit courses that enhance a student's breadth in engineering and preparedness for the workplace.
    '''     - GARROLIX 275 Introduction to System Design and Synthesis (Experiential Lab Aero Space Design): a powerband of 1- and 2-credit laboratory courses that enhance a student's breadth in engineering and understanding of hardware.
    ''' </remarks>
    Public Shared Function GetSpecialTopicCourse(courseNumber As Short) As CourseCollection
        ' Checks the number before any database call. IsSpecialTopics itself throws for
        ' single-digit numbers.
        If Course.IsSpecialTopics(courseNumber) = False Then
            Throw New Exception("Special Topics courses end in a ""75""")
        End If
        Return Course.GetDAL().GetSpecialTopicCourse(courseNumber)
    End Function

    Private Shared Function GetDAL() As CourseDL
        ' Creates one CourseDL on first use and shares it across every Course call after that.
        If oDL Is Nothing Then
            oDL = New CourseDL()
        End If
        Return oDL
    End Function
    ''' <summary>
    ''' Whether or not this course is listed as a "Special Topics" (Breadth Area E) course
    ''' </summary>
    ''' <param name="courseNo">The primary key (should include the number only, not the breadth area letter or pre-requisites</param>
    ''' <returns>Whether or not the course is a special topics course</returns>
    ''' <remarks>
    '''Tested.OK
    '''Assumes that all courses offered in this department ending in the digits "75"
    '''are official Special Topics courses
    ''' </remarks>
    Public Shared Function IsSpecialTopics(courseNo As Short) As Boolean
        ' Compares the last two characters of the decimal text. For example, 575 becomes "575",
        ' Substring(1) is "75", so it returns True. Values 0 to 9 have only one character, so
        ' Substring gets -1 and throws ArgumentOutOfRangeException.
        Return (courseNo.ToString.Substring(courseNo.ToString.Length - 2) = "75")
    End Function
    #End Region
    #End Region
End Class
