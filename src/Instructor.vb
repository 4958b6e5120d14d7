' Wraps an IntranetUser as an Instructor and exposes its directory attributes, casting the wrapped
' user to LDAPPerson or Person where needed. The shared functions fetch candidate users through
' one lazily created InstructorDL. InstructorCollection.ToInstructorCollection then keeps only
' users in at least one group from InstructorGIDs. That shared group list is read both by the DAL
' query and by the filter.
Imports ITSC.Intranet
Imports ITSC.CommonObjects

Public Class Instructor

#Region " Properties "

  ''' <summary>
  ''' The array is public, shared and mutable, so editing it changes both which users
  ''' EligibleInstructors asks for and which users the collection filter keeps.
  ''' </summary>
  Public Shared InstructorGIDs() As Integer = {9, 21}

  Public ReadOnly Property displayName As String
    Get
      Return User.displayName
    End Get
  End Property

  Public ReadOnly Property GivenName As String
    Get
      ' CType throws InvalidCastException if the wrapped user is not an LDAPPerson, and the same
      ' holds for mail and Sn.
      Return CType(User, LDAPPerson).givenName
    End Get
  End Property

  Public ReadOnly Property FirstLast As String
    Get
      Return CType(User, Person).FirstLast
    End Get
  End Property

  Public ReadOnly Property Groups As Lazy(Of ITSC.Intranet.IntranetGroupCollection)
    Get
      Return User.Groups
    End Get
  End Property

  Public ReadOnly Property mail As String
    Get
      Return CType(User, LDAPPerson).mail
    End Get
  End Property

  Private m_user As IntranetUser = Nothing
  Private ReadOnly Property User As IntranetUser
    Get
      Return m_user
    End Get
  End Property

  Public ReadOnly Property sAMAccountName As String
    Get
      Return User.sAMAccountName
    End Get
  End Property

  Public ReadOnly Property Sn As String
    Get
      Return CType(User, LDAPPerson).sn
    End Get
  End Property

  Public ReadOnly Property UID As Integer
    Get
      Return User.UID
    End Get
  End Property

#End Region

#Region " Constructors "

  ''' <summary>
  ''' The user is a fresh IntranetUser rather than Nothing, so the properties read an unpopulated
  ''' user instead of throwing NullReferenceException.
  ''' </summary>
  Public Sub New()
    m_user = New IntranetUser
  End Sub

  Public Sub New(ByVal user As IntranetUser)
    m_user = user
  End Sub

#End Region

#Region " Instance Methods "

  Public Function IsMember(GID As Integer) As Boolean
    Return User.IsMember(GID)
  End Function

#End Region

#Region " Shared Functions "

  Public Shared Function EligibleInstructors() As InstructorCollection
    Return GetDAL.GetInstructors(InstructorGIDs)
  End Function

  Public Shared Function InstructorCollectionByIDs(ByVal reader As IDataReader) As InstructorCollection
    Return InstructorCollection.ToInstructorCollection(IntranetUser.CollectionByIDs(reader))
  End Function

  ''' <summary>
  ''' Users linked to the course still go through the group filter, so anyone outside InstructorGIDs
  ''' is dropped from the result.
  ''' </summary>
  Public Shared Function InstructorByCourse(ByVal course As Course) As InstructorCollection
    Return Instructor.InstructorCollectionByIDs(GetDAL.InstructorsForCourse(course.CourseID))
  End Function

  Private Shared m_dal As DAL.InstructorDL = Nothing
  Private Shared Function GetDAL() As DAL.InstructorDL
    ' The first call creates the InstructorDL, and every later call reuses that instance.
    If m_dal Is Nothing Then m_dal = New DAL.InstructorDL
    Return m_dal
  End Function

#End Region

End Class

Public Class InstructorCollection
  Inherits ObjectModel.Collection(Of Instructor)

#Region " Creators "

  Public Shared Function ToInstructorCollection(ByVal coll As IntranetUserCollection) As InstructorCollection
    Dim ic As New InstructorCollection

    Dim isMember As Boolean
    For Each user As IntranetUser In coll

      isMember = False
      For Each gid As Integer In Instructor.InstructorGIDs
        ' Or is not short-circuiting, so IsMember runs for every group. With groups {9, 21} and a
        ' user only in 9, isMember becomes True at 9, stays True at 21, and the user is added.
        isMember = isMember Or user.IsMember(gid)
      Next

      If isMember Then ic.Add(New Instructor(user))

    Next

    Return ic
  End Function

#End Region

End Class

Public Class CourseSectionCollection
  Inherits ObjectModel.Collection(Of CourseSection)

End Class
