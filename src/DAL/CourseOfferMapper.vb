
' Turns one row of Courses.offered into a CourseOffer. It casts the term column to the
' TermSemester enumeration, and all four columns must hold non-null values.
Namespace DAL
Public Class CourseOfferMapper
    Inherits ITSC.DomainModel.MapperBase(Of CourseOffer)

#Region " Methods "

    Public Overrides Function Map(ByVal record As IDataRecord) As CourseOffer
        Return New CourseOffer With {.OfferedID = record("offeredID"),
                                     .Description = record("descr"),
                                     .TermSuffix = CType(record("term"), UW.Instruction.TermSemester),
                                     .TimeTable = record("timetable")}
    End Function

#End Region

End Class
End Namespace
