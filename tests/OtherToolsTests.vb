Public Class OtherToolsTests
    Public Shared Sub SessionPage(ByVal p As TestPage)
        If p.Request("user") IsNot Nothing Then p.Session("user") = p.Request("user")
        SessionTool.CheckSession(p, p.Session("user"), "~/Login.aspx")
        p.Out("stayed")
    End Sub

    <Fact>
    Public Sub EmptySessionRedirectsToTheReturnUrl()
        Dim response As String = Host.Run("SessionPage.aspx")
        Assert.StartsWith("302" & vbLf, response)
        Assert.Contains(vbLf & "Location: /Login.aspx" & vbLf, response)
        Assert.Contains("[stayed]", Host.Run("SessionPage.aspx", "user=amy"))
        Assert.Contains("Location: /Login.aspx", Host.Run("SessionPage.aspx", "user="))
    End Sub

    Public Shared Sub AddressPage(ByVal p As TestPage)
        Dim ip6 As Net.IPAddress = Nothing
        p.Out(srvVariables.GetClientIP(), srvVariables.GetIP4Address(), srvVariables.GetIP6Address() = "" OrElse Net.IPAddress.TryParse(srvVariables.GetIP6Address(), ip6))
    End Sub

    <Fact>
    Public Sub ClientAddressFollowsTheForwardedForRules()
        Assert.Contains("[127.0.0.1|127.0.0.1|True]", Host.Run("AddressPage.aspx"))
        Assert.Contains("[203.0.113.5|", Host.Run("AddressPage.aspx", "", "X-Forwarded-For: 203.0.113.5"))
        Assert.Contains("[203.0.113.5|", Host.Run("AddressPage.aspx", "", "X-Forwarded-For: 203.0.113.5, 198.51.100.7"))
        Assert.Contains("[203.0.113.5|", Host.Run("AddressPage.aspx", "", "X-Forwarded-For: 203.0.113.5;198.51.100.7"))
        Assert.Contains("[127.0.0.1|", Host.Run("AddressPage.aspx", "", "X-Forwarded-For: unknown, 198.51.100.7"))
    End Sub

    <Fact>
    Public Sub ParentNodeCodeComesFromTheNearestEarlierPrefixRow()
        Dim dt As New DataTable
        dt.Columns.Add("Code")
        For Each code As String In {"01", "0101", "010101", "0102", "02", "0201"}
            dt.Rows.Add(code)
        Next
        TreeViewTools.AddParentCol(dt, "Code")
        Assert.Equal({"", "01", "0101", "01", "", "02"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("ParentCode") & ""))
    End Sub

    <Fact>
    Public Sub UploadFileNamesWithOtherCharactersAreFoundAndFiltered()
        Assert.True(UploadTool.CheckUploadFileName("my file_1.txt"))
        Assert.False(UploadTool.CheckUploadFileName("report2024"))
        Assert.Equal("myfile1txt", UploadTool.FilterFileName("my file_1.txt"))
    End Sub
End Class
