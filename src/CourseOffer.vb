Imports Microsoft.VisualBasic
Imports UW.Instruction
Imports GARROLIX.Instruction.DAL
Imports ITSC.CoreServices

''' <summary>
''' Text, Time, Seq # - Represents a time a course is offered
''' </summary>
''' <remarks></remarks>
Public Class CourseOffer
#Region "Fields"
    Private Shared m_dal As CourseOfferDL = Nothing

#End Region

#Region "Properties"
    ''' <summary>
    ''' A description of when this course is offered
    ''' </summary>
    ''' <remarks>
    ''' Examples: Fall, Separate, Springs etc.
    ''' </remarks>
    Public Property Description() As String = ""

    ''' <summary>
    ''' The database key for this offered object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OfferedID As Int16 = -1

    ''' <summary>
    ''' The time offered, made of the Season and TimeCodes
    ''' </summary>
    ''' <remarks>
    ''' Examples: F1, S2, Fa2, Sp2, etc.
    ''' </remarks>
    Public Property TimeTable() As String = ""
    ''' <summary>
    ''' Implied in the description or TimeTable, the season only in terms of time (used for sorting)
    ''' </summary>
    ''' <remarks>M</remarks>
    Public Property TermSuffix() As TermSemester = Nothing
#End Region

#Region "Methods"
    ''' <summary>
    ''' Get a specific offering of a course, if you already have the primary key
    ''' </summary>
    ''' <param name="offeredID">The unique identifier for the course offered</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCourseOffer(offeredID As Int16) As CourseOffer
        ' The key is Int16, so offering IDs only go up to 32767.
        Return CourseOffer.GetDAL().GetCourseOffer(offeredID)
    End Function

    ''' <summary>
    ''' Takes the course's ID rather than a Course object, so a caller can look up offerings from a
    ''' key alone.
    ''' </summary>
    Public Shared Function GetCourseOffersByCourse(courseID As Integer) As CourseOfferCollection
        Return CourseOffer.GetDAL().GetCourseOffersByCourse(courseID)
    End Function
    ''' <summary>
    ''' Get all the possible ways a course was offered in this department
    ''' </summary>
    ''' <returns>A composite of options in which a course has been listed as offered</returns>
    ''' <remarks>called GetCourseOfferings in SQL schema</remarks>
    Public Shared Function GetCourseOffers() As CourseOfferCollection
        ' Returns every offering option recorded in the department, not just the ones for a single
        ' course.
        Return CourseOffer.GetDAL().GetCourseOffers()
    End Function

    ''' <summary>
    ''' Creates one CourseOfferDL on first use and reuses it for every later call.
    ''' </summary>
    Private Shared Function GetDAL() As CourseOfferDL
        If m_dal Is Nothing Then
            m_dal = New CourseOfferDL()
        End If
        Return m_dal
    End Function
#End Region
End Class
