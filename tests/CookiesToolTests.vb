''' <summary>
''' Runs the cookie helpers inside the hosted site and checks the raw response. CookiesPage adds a
''' two-day cookie, deletes a cookie the request sent and one it never sent, and then prints what it
''' reads back. A second class checks that cookie support follows what ASP.NET derives from the
''' User-Agent.
''' </summary>
Public Class CookiesToolTests
    Public Shared Sub CookiesPage(ByVal p As TestPage)
        CookiesTool.AddCookies("user", "amy", 2)
        CookiesTool.DelCookies("old")
        CookiesTool.DelCookies("absent")
        p.Response.Write("[" & CookiesTool.GetCookiesValue("old") & "|" & (CookiesTool.GetCookiesValue("absent") Is Nothing) & "]")
    End Sub

    <Fact>
    Public Sub CookiesAreAddedReadAndDeleted()
        ' The Cookie header sends old=x1, so the read after DelCookies still gives x1. The
        ' deletion shows up only as an old=x1 header dated more than 300 days back, and absent,
        ' which was never sent, gets no header at all.
        Dim response As String = Host.Run("CookiesPage.aspx", "", "Cookie: old=x1")
        Assert.Contains("[x1|True]", response)
        Dim expires As Date = Date.Parse(Text.RegularExpressions.Regex.Match(response, "user=amy; path=/; expires=([^;\n]+)").Groups(1).Value)
        Assert.InRange(expires, Date.Now.AddDays(1.9), Date.Now.AddDays(2.1))
        Assert.True(Date.Parse(Text.RegularExpressions.Regex.Match(response, "old=x1; path=/; expires=([^;\n]+)").Groups(1).Value) < Date.Now.AddDays(-300))
        Assert.DoesNotContain("absent=", response)
    End Sub
End Class

Public Class CookieSupportTests
    Public Shared Sub SupportCookiesPage(ByVal p As TestPage)
        p.Out(CookiesTool.SupportCookies())
    End Sub

    <Fact>
    Public Sub CookieSupportFollowsTheBrowserCapabilities()
        Assert.Contains("[True]", Host.Run("SupportCookiesPage.aspx", "", "User-Agent: Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US; rv:1.9.0.1) Gecko/2008070208 Firefox/3.0.1"))
        Assert.Contains("[False]", Host.Run("SupportCookiesPage.aspx", "", "User-Agent: curl/8.0"))
    End Sub
End Class
