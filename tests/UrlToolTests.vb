''' <summary>
''' Tests UrlTool against real requests run through Host.Run. Each shared page builder calls the
''' tool during a request and prints its results with Out, which the expected strings show as a
''' bracketed, pipe-joined line. The matching Fact asserts on that line or on the raw response, such
''' as a Location header or an auto-posting form. A few assertions call the string-only query
''' helpers directly, with no request.
''' </summary>
Public Class UrlToolTests
    Public Shared Sub UrlFactsPage(ByVal p As TestPage)
        ' PhysicalPath, GetDirectoryName and PhysicalApplicationPath are compared with MapPath
        ' instead of printed, so the output holds True rather than machine-specific paths; the
        ' directory name plus a slash must equal the application root.
        p.Out(UrlTool.GetUrlAddress.ApplicationPath, UrlTool.GetUrlAddress.PhysicalPath = p.Server.MapPath("UrlFactsPage.aspx"), UrlTool.GetUrlAddress.GetDirectoryName & "/" = UrlTool.GetUrlAddress.PhysicalApplicationPath,
              UrlTool.GetUrlAddress.PhysicalApplicationPath = p.Request.MapPath("~/"), UrlTool.GetUrlAddress.GetFileName, UrlTool.GetUrlAddress.CurrentExecutionFilePath, UrlTool.GetUrlAddress.FilePath,
              UrlTool.GetUrlAddress.Path, UrlTool.GetUrlAddress.RawUrl, UrlTool.GetUrlAddress.AbsolutePath, UrlTool.GetUrlAddress.AbsoluteUri, UrlTool.GetUrlAddress.Scheme, UrlTool.GetUrlAddress.Host,
              UrlTool.GetUrlAddress.Port, UrlTool.GetUrlAddress.Authority, UrlTool.GetUrlAddress.LocalPath, UrlTool.GetUrlAddress.PathInfo, UrlTool.GetUrlAddress.PathAndQuery,
              UrlTool.GetUrlAddress.Query, UrlTool.GetUrlAddress.Fragment, String.Join(",", UrlTool.GetUrlAddress.Segments))
    End Sub

    <Fact>
    Public Sub UrlFactsOfTheCurrentRequest()
        Assert.Contains("[/|True|True|True|UrlFactsPage.aspx|/UrlFactsPage.aspx|/UrlFactsPage.aspx|/UrlFactsPage.aspx|/UrlFactsPage.aspx?a=1&b=2|/UrlFactsPage.aspx|" &
                        "http://127.0.0.1/UrlFactsPage.aspx?a=1&b=2|http|127.0.0.1|80|127.0.0.1|/UrlFactsPage.aspx||/UrlFactsPage.aspx?a=1&b=2|?a=1&b=2||/,UrlFactsPage.aspx]",
                        Host.Run("UrlFactsPage.aspx", "a=1&b=2"))
    End Sub

    Public Shared Sub QueryParamsPage(ByVal p As TestPage)
        Dim params As Collections.Specialized.NameValueCollection = UrlTool.GetStringTypeUrlParams()
        p.Out(params.Count, params("name"), params("city"))
    End Sub

    <Fact>
    Public Sub QueryParamsAreDecodedAndRemoved()
        ' Percent-encoded UTF-8 and + both decode, and an encoded & or = inside a value does not
        ' split it, while the raw = at the end of the city value stays part of it.
        Assert.Contains("[2|王 小明|Taipei]", Host.Run("QueryParamsPage.aspx", "name=%E7%8E%8B+%E5%B0%8F%E6%98%8E&city=Taipei"))
        Assert.Contains("[2|a&b=c|YWI=]", Host.Run("QueryParamsPage.aspx", "name=a%26b%3Dc&city=YWI="))
        ' RemoveQueryParam1 drops the pair together with one neighbouring & whether b comes first,
        ' in the middle or last.
        Assert.Equal("http://x/p.aspx?a=1&c=3", UrlTool.RemoveQueryParam1("http://x/p.aspx?a=1&b=2&c=3", "b"))
        Assert.Equal("http://x/p.aspx?c=3", UrlTool.RemoveQueryParam1("http://x/p.aspx?b=2&c=3", "b"))
        Assert.Equal("http://x/p.aspx?a=1", UrlTool.RemoveQueryParam1("http://x/p.aspx?a=1&b=2", "b"))
        ' RemoveQueryParam2 rebuilds the query, so c=x%20y comes back as x+y, and an emptied or
        ' absent query leaves no trailing question mark.
        Assert.Equal("http://x/p.aspx?a=1&c=x+y", UrlTool.RemoveQueryParam2("http://x/p.aspx?a=1&b=2&c=x%20y", "b"))
        Assert.Equal("http://x/p.aspx", UrlTool.RemoveQueryParam2("http://x/p.aspx?b=2", "b"))
        Assert.Equal("http://x/p.aspx", UrlTool.RemoveQueryParam2("http://x/p.aspx", "b"))
    End Sub

    Public Shared Sub PostRedirectPage(ByVal p As TestPage)
        Select Case p.Request("to")
            ' The < in the value is written as &lt; in the hidden input, while > is left as is.
            Case "self" : UrlTool.RedirectUrlByPostMethod.Redirect("Next.aspx", "a=1&b=<2>")
            ' Pairs are split on the given separators ; and :, so a:1;b:2 yields the same a and b
            ' inputs, posted to a _blank target.
            Case "window" : UrlTool.RedirectUrlByPostMethod.OpenInWindows("Next.aspx", "a:1;b:2", ";", ":")
            ' The pair bad has no =, and the expected form stops after a, so c=3 is lost as well.
            Case "frame" : UrlTool.RedirectUrlByPostMethod.OpenInFrame("Next.aspx", "a=1&bad&c=3", "main")
            Case Else
                ' The quotes in Url are written as &quot; in the action attribute, and FormName
                ' replaces the default form name.
                Dim post As New UrlTool.RedirectUrlByPostMethod With {.Url = "Next.aspx?x=""1""", .FormName = "F1"}
                post.Add("who", "Amy")
                post.Post()
        End Select
    End Sub

    <Fact>
    Public Sub PostRedirectWritesAnAutoSubmittingForm()
        ' The form submits itself on body load; it is named AutoPost when no name is given and
        ' targets _self.
        Assert.EndsWith(vbLf & "<html><head></head><body onload=""document.forms['AutoPost'].submit()""><form name=""AutoPost"" method=""post"" action=""Next.aspx"" target=""_self"" >" &
                        "<input name=""a"" type=""hidden"" value=""1""><input name=""b"" type=""hidden"" value=""&lt;2>""></form></body></html>", Host.Run("PostRedirectPage.aspx", "to=self"))
        Assert.Contains("action=""Next.aspx"" target=""_blank"" ><input name=""a"" type=""hidden"" value=""1""><input name=""b"" type=""hidden"" value=""2""></form>", Host.Run("PostRedirectPage.aspx", "to=window"))
        Assert.Contains("<form name=""F1"" method=""post"" action=""Next.aspx?x=&quot;1&quot;"" target=""_self"" ><input name=""who"" type=""hidden"" value=""Amy""></form>", Host.Run("PostRedirectPage.aspx"))
    End Sub

    <Fact>
    Public Sub PostRedirectStopsAtAMalformedPair()
        Assert.Contains("target=""main"" ><input name=""a"" type=""hidden"" value=""1""></form>", Host.Run("PostRedirectPage.aspx", "to=frame"))
    End Sub

    Public Shared Sub GetRedirectPage(ByVal p As TestPage)
        Select Case p.Request("to")
            Case "self" : UrlTool.RedirectUrlByGetMethod.Redirect("Next.aspx?x=0", "a=1&b=2")
            ' Passing True replaces the params with a single MyParams token, which the Else branch
            ' reverses with UrlTokenDecode and MachineKey.Unprotect.
            Case "secret" : UrlTool.RedirectUrlByGetMethod.Redirect("Next.aspx", "a=1&b=2", True)
            Case "window" : UrlTool.RedirectUrlByGetMethod.OpenInWindows("Next.aspx", "a=1", "w1")
            Case "frame" : UrlTool.RedirectUrlByGetMethod.OpenInFrame("Next.aspx", "a=1", "main", True)
            Case Else
                Dim token As String = p.Request("MyParams")
                ' The purpose string must match the one used to protect the token, or Unprotect
                ' throws.
                p.Out(Text.Encoding.UTF8.GetString(Web.Security.MachineKey.Unprotect(Web.HttpServerUtility.UrlTokenDecode(token), "MyParams")))
        End Select
    End Sub

    <Fact>
    Public Sub GetRedirectAppendsTheParams()
        ' The existing query x=0 is kept and the params follow after an &, in a Location header
        ' rooted at /.
        Assert.Contains(vbLf & "Location: /Next.aspx?x=0&a=1&b=2" & vbLf, Host.Run("GetRedirectPage.aspx", "to=self"))
        Assert.Contains("window.open('Next.aspx?a=1','w1','resizable=yes, scrollbars=yes, menubar=yes, toolbar=no, status=no, location=no')", Host.Run("GetRedirectPage.aspx", "to=window"))
        ' The token is captured from the Location header and replayed as MyParams, so the round
        ' trip must give back a=1&b=2.
        Dim token As String = Text.RegularExpressions.Regex.Match(Host.Run("GetRedirectPage.aspx", "to=secret"), "Location: /Next.aspx\?MyParams=([-_A-Za-z0-9]+)\n").Groups(1).Value
        Assert.Contains("[a=1&b=2]", Host.Run("GetRedirectPage.aspx", "MyParams=" & token))
        ' With the flag set, the frame script likewise carries only the MyParams token.
        Assert.Matches("parent.frames\['main'\].location='Next.aspx\?MyParams=[-_A-Za-z0-9]+'", Host.Run("GetRedirectPage.aspx", "to=frame"))
    End Sub

    Public Shared Sub ExecutePage(ByVal p As TestPage)
        ' The params are appended to the inner page's query string, so InnerPage reads who from
        ' QueryString and its output appears in this response.
        UrlTool.ExecuteUrlByGetMethod.Execute("InnerPage.aspx", "who=Amy")
    End Sub

    Public Shared Sub InnerPage(ByVal p As TestPage)
        p.Out("inner", p.Request.QueryString("who"))
    End Sub

    <Fact>
    Public Sub AnotherPageIsExecutedWithTheParams()
        Assert.Contains("[inner|Amy]", Host.Run("ExecutePage.aspx"))
    End Sub

    Public Shared Sub RequestParamsPage(ByVal p As TestPage)
        Dim params As New UrlTool.GetUrlParams
        ' GetUrlParam looks in the query first, so a resolves to 1 even though the posted form
        ' also sends a=form, while b is found only in the form.
        p.Out(params.GetUrlGetParam("a"), params.GetUrlPostParam("b"), params.GetUrlParam("a"), params.GetUrlParam("b"), params.GetUrlGetParams().Count, params.GetUrlPostParams()("a"))
    End Sub

    <Fact>
    Public Sub RequestParamsAreReadFromQueryThenForm()
        ' The last argument is the posted form; GetUrlGetParams counts only the query's single
        ' key.
        Assert.Contains("[1|2|1|2|1|form]", Host.Run("RequestParamsPage.aspx", "a=1", "", "a=form&b=2"))
    End Sub
End Class
