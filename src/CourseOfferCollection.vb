Imports Microsoft.VisualBasic
Imports System.Collections.ObjectModel
''' <summary>
''' CourseOffer objects, listing times when the course is offered
''' </summary>
''' <remarks>
''' Sometimes defined as "CourseOfferings" in Microsoft-land, particularly in the SQL database
''' </remarks>
Public Class CourseOfferCollection
    Inherits Collection(Of CourseOffer)

#Region "Custom Methods"
    ''' <summary>
    ''' The complete list of time codes when this course is offered
    ''' </summary>
    ''' <returns>Examples: Fa1, S1</returns>
    ''' <remarks>M</remarks>
    Public Function ToTimeTable() As String
        Dim output As String = ""
        ' Sorts a copy by TermSuffix and leaves the collection's own order unchanged. OrderBy is
        ' stable, so equal suffixes keep their insertion order. An empty collection gives "".
        For Each cOffer As CourseOffer In Me.OrderBy(Function(o As CourseOffer) o.TermSuffix).ToList()
            If output <> "" Then
                output = output & ", "
            End If
            output = output & cOffer.TimeTable
        Next
        Return output
    End Function

    ''' <summary>
    ''' The complete list of times when this course is offered, as lowercase text
    ''' </summary>
    ''' <returns>A long String with each offering of the course comma and space delimited</returns>
    ''' <remarks></remarks>
    Public Function ToText() As String
        Dim output As String = ""
        ' Uses the same ordering as ToTimeTable, so the descriptions line up with the time codes.
        For Each cOffer As CourseOffer In Me.OrderBy(Function(o As CourseOffer) o.TermSuffix).ToList()
            If output <> "" Then
                output = output & ", "
            End If
            output = output & cOffer.Description.ToLower
        Next
        Return output
    End Function
#End Region

End Class
