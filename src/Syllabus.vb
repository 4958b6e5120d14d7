' Holds one syllabus record and builds its public web address from the term and the file name. The
' shared methods delegate to a single SyllabusDL, created on first use and reused across calls.
' The DAL's mapper fills fields that the constructor leaves at defaults.
Imports UW.Instruction

Public Class Syllabus

#Region " Properties "

  Private _SyllabusID As Int32
  Public Property SyllabusID() As Int32
    Get
      Return _SyllabusID
    End Get
    Set(ByVal Value As Int32)
      _SyllabusID = Value
    End Set
  End Property

  Private _Course As Course
  Public Property Course() As Course
    Get
      Return _Course
    End Get
    Set(ByVal Value As Course)
      _Course = Value
    End Set
  End Property

  Private _Instructor As String
  Public Property Instructor() As String
    Get
      Return _Instructor
    End Get
    Set(ByVal Value As String)
      _Instructor = Value
    End Set
  End Property

  Private _Term As Term
  Public Property Term() As Term
    Get
      Return _Term
    End Get
    Set(ByVal Value As Term)
      _Term = Value
    End Set
  End Property

  Private _Filename As String
  Public Property Filename() As String
    Get
      Return _Filename
    End Get
    Set(ByVal Value As String)
      _Filename = Value
    End Set
  End Property

#End Region

#Region " Constuctors "

  Public Sub New()
    ' Term stays Nothing after construction, so WebLink throws NullReferenceException until Term
    ' is set.
    SyllabusID = -1
    Course = Nothing
    Instructor = ""
    Filename = ""
  End Sub

#End Region

#Region " Instance Methods "

  Public Function WebLink() As Uri
    ' A term code T and filename intro.pdf give .../syllabi/T/intro.pdf. The Uri constructor
    ' throws UriFormatException if the joined text is not a valid URI.
    Return New Uri("http://www.department.example/students/courses/syllabi/" & Term.Term & "/" & Filename)
  End Function

#End Region

#Region " Shared Methods "

  Public Shared Function GetSyllabus(syllabusID As Integer) As Syllabus
    Return GetDAL.GetSyllabus(syllabusID)
  End Function

  Public Shared Function GetSyllabiByCourse(course As Course) As SyllabusCollection
    ' The course must not be Nothing, because its CourseID is read before the query runs.
    Return GetDAL.GetSyllabiByCourse(course.CourseID)
  End Function

  Public Shared Function GetSyllabiByTerm(term As Term) As SyllabusCollection
    Return GetDAL.GetSyllabiByTerm(term)
  End Function

  Public Shared Function TermsWithSyllabi() As TermCollection
    ' Returns each term that has at least one syllabus row.
    Return GetDAL.TermsWithSyllabi
  End Function

  Private Shared m_dal As DAL.SyllabusDL = Nothing
  Private Shared Function GetDAL() As DAL.SyllabusDL
    If m_dal Is Nothing Then m_dal = New DAL.SyllabusDL
    Return m_dal
  End Function

#End Region

End Class

''' <summary>
''' FindBySQL fills this collection, in the order the query returned rows.
''' </summary>
Public Class SyllabusCollection
  Inherits ObjectModel.Collection(Of Syllabus)

End Class
