Imports Microsoft.VisualBasic
Imports UW.Instruction
Imports GARROLIX.Instruction.DAL
Imports System.Collections.Specialized
''' <summary>
''' The meeting times that a course professes to meet on, subject to time change by instructor.
''' </summary>
''' <remarks></remarks>
Public Class CourseSchedule
#Region "Fields"
    Private Shared m_dal As CourseScheduleDL = Nothing

#End Region

#Region "Properties"
    Public Property ScheduleID As Integer = -1
    Public Property Term As Term = Nothing
    Public Property [Course] As Course = Nothing
    Public Property Sections As CourseSectionCollection = Nothing
#End Region

#Region "Methods"
    ''' <summary>
    ''' Get a list of the instructors that teach this course in a given Term
    ''' </summary>
    ''' <returns>As stringCollection, an array-like list of Strings, containing instructors.</returns>
    ''' <remarks></remarks>
    Public Function AllInstructors() As StringCollection
        ' Both Term and Course must be set before calling. Only the course's ID is passed to the
        ' data layer.
        Return GetDAL().AllInstructors(Me.Term, Me.[Course].CourseID)
    End Function

    Public Shared Function GetSchedule(scheduleID As Integer) As CourseSchedule
        Return CourseSchedule.GetDAL().GetSchedule(scheduleID)
    End Function

    Public Shared Function GetSchedule(term As Term, course As Course) As CourseSchedule
        ' Only course.CourseID is used, so course must not be Nothing.
        Return CourseSchedule.GetDAL().GetSchedule(term, course.CourseID)
    End Function

    ''' <summary>
    ''' One shared CourseScheduleDL is created on first use and reused after that.
    ''' </summary>
    Private Shared Function GetDAL() As CourseScheduleDL
        If m_dal Is Nothing Then
            m_dal = New CourseScheduleDL()
        End If
        Return m_dal
    End Function
#End Region
End Class
