' Reads syllabus rows from the Courses.syllabus table and turns them into Syllabus objects. Each
' lookup builds a parameterised SqlCommand and passes it, with a SyllabusMapper, to the inherited
' FindByUniqueID or FindBySQL helpers, which call Map once per row. The term listing reads a plain
' reader into Term.GetTerms instead. For each row, the mapper resolves the related Course and Term
' through their own lookups.
Imports System.Data
Imports System.Data.SqlClient
Imports ITSC.DataAccess
Imports ITSC.DomainModel
Imports UW.Instruction

Namespace DAL
Public Class SyllabusDL
  Inherits InstructionDL(Of Syllabus)

#Region " Read Functions (static) "

  Public Function GetSyllabus(syllabusID As Integer) As Syllabus
    Dim sql As New SqlCommand
    sql.CommandText = "SELECT * FROM Courses.syllabus WHERE syllabusID=@syllabusID;"

    sql.Parameters.Add(New SqlParameter("@syllabusID", SqlDbType.Int)).Value = syllabusID

    Return Me.FindByUniqueID(sql, New SyllabusMapper())
  End Function

  Public Function GetSyllabiByCourse(courseID As Integer) As SyllabusCollection
    Dim sql As New SqlCommand
    ' Callers receive the collection sorted on the stored term value, highest first, compared as
    ' the column's type.
    sql.CommandText = "SELECT * FROM Courses.syllabus WHERE courseID=@courseID ORDER BY term DESC;"

    sql.Parameters.Add(New SqlParameter("@courseID", SqlDbType.Int)).Value = courseID

    Return Me.FindBySQL(sql, New SyllabusMapper, New SyllabusCollection)
  End Function

  Public Function GetSyllabiByTerm(term As Term) As SyllabusCollection
    Dim sql As New SqlCommand
    sql.CommandText = "SELECT * FROM Courses.syllabus WHERE term=@term;"

    ' The parameter is a fixed four-character CHAR, filled from term.Term.
    sql.Parameters.Add(New SqlParameter("@term", SqlDbType.Char, 4)).Value = term.Term

    Return Me.FindBySQL(sql, New SyllabusMapper, New SyllabusCollection)
  End Function

  Friend Function TermsWithSyllabi() As TermCollection
    Dim sql As New SqlCommand
    sql.CommandText = "SELECT DISTINCT term FROM Courses.syllabus;"

    ' The rows here are bare terms, not syllabi, so no mapper is used. The reader goes straight to
    ' Term.GetTerms over the read-only connection, and DISTINCT yields each term once.
    Return Term.GetTerms(SqlHelper.GetReader(ConnectionStringReadOnly, sql))
  End Function

#End Region

End Class

Public Class SyllabusMapper
  Inherits MapperBase(Of Syllabus)

#Region " Populate Method "

  ''' <summary>
  ''' Each row triggers a Course.GetCourse and a Term.GetTerm call, so mapping N rows performs N of
  ''' each lookup.
  ''' </summary>
  Public Overrides Function Map(record As IDataRecord) As Syllabus
    Dim s As New Syllabus

    s.SyllabusID = record.Item("syllabusID")
    s.Course = Course.GetCourse(record.Item("courseID"))
    s.Instructor = Null.Empty(record.Item("instructor"), "", "")
    s.Term = Term.GetTerm(record.Item("term").ToString)
    s.Filename = Null.Empty(record.Item("filename"), "", "")

    Return s
  End Function

#End Region

End Class
End Namespace
