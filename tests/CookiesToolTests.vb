Public Class CookiesToolTests
    Public Shared Sub CookiesPage(ByVal p As TestPage)
        CookiesTool.AddCookies("user", "amy", 2)
        CookiesTool.DelCookies("old")
        CookiesTool.DelCookies("absent")
        p.Response.Write("[" & CookiesTool.GetCookiesValue("old") & "|" & (CookiesTool.GetCookiesValue("absent") Is Nothing) & "]")
    End Sub

    <Fact>
    Public Sub CookiesAreAddedReadAndDeleted()
        Dim response As String = Host.Run("CookiesPage.aspx", "", "Cookie: old=x1")
        Assert.Contains("[x1|True]", response)
        Dim expires As Date = Date.Parse(Text.RegularExpressions.Regex.Match(response, "user=amy; path=/; expires=([^;\n]+)").Groups(1).Value)
        Assert.InRange(expires, Date.Now.AddDays(1.9), Date.Now.AddDays(2.1))
        Assert.True(Date.Parse(Text.RegularExpressions.Regex.Match(response, "old=x1; path=/; expires=([^;\n]+)").Groups(1).Value) < Date.Now.AddDays(-300))
        Assert.DoesNotContain("absent=", response)
    End Sub
End Class
