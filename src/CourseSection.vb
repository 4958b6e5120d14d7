Imports Microsoft.VisualBasic
Imports UW.Instruction
Imports GARROLIX.Instruction.DAL
''' <summary>
''' A specific schedule for a course offered for a given semester
''' </summary>
''' <remarks>
''' A course section is an element in a Course Schedule
''' </remarks>
Public Class CourseSection
#Region "Fields"
    Private Shared m_dal As CourseSectionDL = Nothing

#End Region

#Region "Properties"
    Public Property SectionID As Integer = -1
    ''' <summary>
    ''' The course schedule for this term, type of course, etc.
    ''' </summary>
    ''' <value>A CourseSchedule object</value>
    ''' <returns>Get the course description, dates offered, time offered, which term</returns>
    ''' <remarks>This is lazy-loaded</remarks>
    Public Property Schedule() As Lazy(Of CourseSchedule) = Nothing
    Public Property Time As String = ""
    Public Property Days As String = ""
    Public Property Place As String = ""
    Public Property Instructor As String = ""
#End Region

#Region "Methods"
    Public Shared Function GetSection(sectionID As Integer) As CourseSection
        Return CourseSection.GetDAL().GetSection(sectionID)
    End Function

    Public Shared Function GetSectionsBySchedule(schedule As CourseSchedule) As CourseSectionCollection
        ' Only ScheduleID is read, so schedule must not be Nothing. An unsaved schedule still has
        ' ID -1.
        Return CourseSection.GetDAL().GetSectionsBySchedule(schedule.ScheduleID)
    End Function

    ''' <summary>
    ''' One shared CourseSectionDL is created on first use and reused after that.
    ''' </summary>
    Private Shared Function GetDAL() As CourseSectionDL
        If m_dal Is Nothing Then
            m_dal = New CourseSectionDL()
        End If
        Return m_dal
    End Function
#End Region
End Class
