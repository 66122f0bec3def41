''' <summary>
''' Combines hosted-page tests of the session check and client address helpers with direct tests of
''' tree parent codes and upload file names. SessionPage stores either a string or an anonymous
''' object in the session from the query string, then calls CheckSession. AddressPage prints the
''' client, IPv4 and IPv6 addresses, and the tests vary them through Remote-Addr and X-Forwarded-For
''' headers.
''' </summary>
Public Class OtherToolsTests
    Public Shared Sub SessionPage(ByVal p As TestPage)
        If p.Request("user") IsNot Nothing Then p.Session("user") = p.Request("user")
        If p.Request("record") IsNot Nothing Then p.Session("user") = New With {.Name = p.Request("record")}
        ' A redirect is expected for a missing value and for an empty string, while an object
        ' value lets the page continue.
        SessionTool.CheckSession(p, p.Session("user"), "~/Login.aspx")
        p.Out("stayed")
    End Sub

    <Fact>
    Public Sub EmptySessionRedirectsToTheReturnUrl()
        Dim response As String = Host.Run("SessionPage.aspx")
        Assert.StartsWith("302" & vbLf, response)
        ' The Location header shows the ~ path resolved against the application root.
        Assert.Contains(vbLf & "Location: /Login.aspx" & vbLf, response)
        Assert.Contains("[stayed]", Host.Run("SessionPage.aspx", "user=amy"))
        Assert.Contains("Location: /Login.aspx", Host.Run("SessionPage.aspx", "user="))
        Assert.Contains("[stayed]", Host.Run("SessionPage.aspx", "record=amy"))
    End Sub

    Public Shared Sub AddressPage(ByVal p As TestPage)
        Dim ip6 As Net.IPAddress = Nothing
        ' The IPv6 value must be either empty or parseable, and it must differ from the raw client
        ' address.
        p.Out(srvVariables.GetClientIP(), srvVariables.GetIP4Address(), srvVariables.GetIP6Address() = "" OrElse Net.IPAddress.TryParse(srvVariables.GetIP6Address(), ip6), srvVariables.GetIP6Address() <> p.Request.UserHostAddress)
    End Sub

    <Fact>
    Public Sub ClientAddressFollowsTheForwardedForRules()
        Assert.Contains("[127.0.0.1|127.0.0.1|True|True]", Host.Run("AddressPage.aspx"))
        Assert.Contains("[127.0.0.2|127.0.0.1|True|True]", Host.Run("AddressPage.aspx", "", "Remote-Addr: 127.0.0.2"))
        Assert.Contains("[2001:db8::5|127.0.0.1|True|True]", Host.Run("AddressPage.aspx", "", "Remote-Addr: 2001:db8::5"))
        Assert.Contains("[203.0.113.5|", Host.Run("AddressPage.aspx", "", "X-Forwarded-For: 203.0.113.5"))
        ' The first forwarded address is used whether entries are separated by a comma or a
        ' semicolon. When unknown comes first, the direct address is used instead.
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
        ' Each parent is the nearest earlier code that is a prefix of it. 0102 skips 010101 and
        ' 0101 and takes 01, and the top codes 01 and 02 get an empty parent.
        Assert.Equal({"", "01", "0101", "01", "", "02"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("ParentCode") & ""))
    End Sub

    <Fact>
    Public Sub UploadFileNamesWithOtherCharactersAreFoundAndFiltered()
        ' The space and underscore flag the name, while letters, digits and the dot pass, and
        ' FilterFileName strips the flagged characters.
        Assert.True(UploadTool.CheckUploadFileName("my file_1.txt"))
        Assert.False(UploadTool.CheckUploadFileName("report2024.pdf"))
        Assert.Equal("myfile1.txt", UploadTool.FilterFileName("my file_1.txt"))
    End Sub
End Class
