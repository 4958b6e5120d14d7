' Stand-in for the maker's university library (UW.Instruction) and department constants (Aero),
' which cannot be had here: only the members that GARROLIX.Instruction calls.

Namespace UW.Instruction
    ''' <summary>
    ''' The part of the year a course is offered in, numbered as the offered.term column stores it.
    ''' </summary>
    Public Enum TermSemester
        Winter = 1
        Spring = 2
        Summer = 3
        Autumn = 4
    End Enum

    Public Class Term
        ''' <summary>
        ''' The four-character term code.
        ''' </summary>
        Public Property Term As String = ""

        Public Shared Function GetTerm(code As String) As Term
            Return New Term With {.Term = code}
        End Function

        ''' <summary>
        ''' Reads the column "term" of every row and closes the reader.
        ''' </summary>
        Public Shared Function GetTerms(reader As IDataReader) As TermCollection
            Dim terms As New TermCollection
            Using reader
                Do While reader.Read()
                    terms.Add(GetTerm(reader("term").ToString()))
                Loop
            End Using
            Return terms
        End Function
    End Class

    Public Class TermCollection
        Inherits ObjectModel.Collection(Of Term)
    End Class
End Namespace

Namespace Aero
    ''' <summary>
    ''' The directory's group ids of the department's faculty and staff.
    ''' </summary>
    Public NotInheritable Class Department
        Public Const Faculty As Integer = 2
        Public Const Staff As Integer = 3

        Private Sub New()
        End Sub
    End Class
End Namespace
