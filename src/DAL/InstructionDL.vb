Namespace DAL
Public MustInherit Class InstructionDL(Of T)
    Inherits ITSC.DataAccess.SQLDALBase(Of T)

#Region " Constructor "
    Protected Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Methods "
    Protected Overrides ReadOnly Property ConnectionStringReadOnly() As String
        Get
            ' Reads also use the read-write connection string, because the config file defines no
            ' separate read-only entry.
            Return DB.connString_readwrite
        End Get
    End Property

#End Region

End Class
End Namespace
