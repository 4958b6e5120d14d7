Imports System.Configuration

Namespace DAL
''' <summary>
''' Shared lookups of named connection strings from the application config file. The protected
''' constructor stops direct instantiation.
''' </summary>
Public MustInherit Class DB
#Region " Constructor "
    Protected Sub New()
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Returns the read-write connection string to the instruction database.
    ''' </summary>
    ''' <returns>Returns the read-write connection string to the instruction database.</returns>
    Public Shared Function connString_readwrite() As String
        ' A missing entry throws at the first database call instead of passing Nothing on to the
        ' data layer.
        Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("instruction")
        If cs Is Nothing Then
            Throw New Exception("Connection string ""instruction"" must be defined in the config file")
        Else
            Return cs.ConnectionString
        End If
    End Function

    ''' <summary>
    ''' The connection string to the Work Assignment system.
    ''' </summary>
    Public Shared Function wip_connstring() As String
        ' This is a separate database from the instruction one. InstructorDL reads work
        ' assignments through it.
        Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("wip")
        If cs Is Nothing Then
            Throw New Exception("Connection string ""wip"" must be defined in the config file")
        Else
            Return cs.ConnectionString
        End If
    End Function
#End Region


End Class
End Namespace
