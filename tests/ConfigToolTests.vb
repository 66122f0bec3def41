''' <summary>
''' Checks ConfigTool two ways. AppSettingsPage runs inside the hosted site and prints a setting, a
''' missing key, the full key list and one value. The second test reads a key from a temporary
''' config file, where a key the file lacks comes back as Nothing.
''' </summary>
Public Class ConfigToolTests
    Public Shared Sub AppSettingsPage(ByVal p As TestPage)
        Dim all As Collections.Specialized.NameValueCollection = ConfigTool.GetAllAppSettings()
        p.Out(ConfigTool.GetAppSettingVal("SiteName"), ConfigTool.GetAppSettingVal("Absent") Is Nothing, String.Join(",", all.AllKeys), all("Owner"))
    End Sub

    <Fact>
    Public Sub SettingsAreReadFromTheRunningApplication()
        Assert.Contains("[Test site|True|SiteName,Owner|MyWebTools]", Host.Run("AppSettingsPage.aspx"))
    End Sub

    <Fact>
    Public Sub SettingIsReadFromTheGivenWebConfig()
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "<configuration><appSettings><add key=""SiteName"" value=""Other site"" /></appSettings></configuration>")
        Assert.Equal("Other site", ConfigTool.GetAppSettingVal("SiteName", path))
        Assert.Null(ConfigTool.GetAppSettingVal("Owner", path))
    End Sub
End Class
