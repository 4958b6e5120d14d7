Imports System.Configuration

''' <summary>
''' The connection strings come from the program's config.
''' </summary>
<Collection("database")>
Public Class SettingsTests
    <Fact>
    Public Sub ReadsTheConnectionStringsAndNamesAMissingOne()
        ' Each accessor must return the string for its own catalog, so mixing up the two
        ' connection names shows here.
        Assert.Contains("Initial Catalog=instruction", DAL.DB.connString_readwrite())
        Assert.Contains("Initial Catalog=wip", DAL.DB.wip_connstring())

        ' The wip entry is removed from the saved config file, and the section is refreshed so the
        ' next read sees it as missing. The error message must then quote the missing name.
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim wip As String = config.ConnectionStrings.ConnectionStrings("wip").ConnectionString
        config.ConnectionStrings.ConnectionStrings.Remove("wip")
        config.Save()
        ConfigurationManager.RefreshSection("connectionStrings")
        Try
            Dim missing As Exception = Assert.Throws(Of Exception)(Function() DAL.DB.wip_connstring())
            Assert.Contains("""wip""", missing.Message)
        Finally
            config.ConnectionStrings.ConnectionStrings.Add(New ConnectionStringSettings("wip", wip))
            config.Save()
            ConfigurationManager.RefreshSection("connectionStrings")
        End Try
    End Sub
End Class
