Imports Microsoft.VisualBasic
Imports System.Collections.ObjectModel
''' <summary>
''' A collection of course objects
''' </summary>
''' <remarks></remarks>
Public Class CourseCollection
    Inherits Collection(Of Course)
End Class
