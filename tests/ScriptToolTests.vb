''' <summary>
''' Tests the ScriptToolTests helpers ScriptTool and WebMsgBox by pairing each shared page builder,
''' which calls them during a request, with a Fact that renders that page through Host.Run and
''' inspects the returned HTML. The tests check how quotes, line breaks and backslashes are escaped
''' into JavaScript, how many times a script is registered, and where in the page the scripts end
''' up.
''' </summary>
Public Class ScriptToolTests
    Public Shared Sub OpenPagePage(ByVal p As TestPage)
        p.Out(ScriptTool.OpenPageInFrame("a.aspx?x='1'", "main", p))
        ' This call passes no page and ignores its result, yet the test still finds its script in
        ' the HTML, so this overload registers the script itself; the quote in the frame name is
        ' escaped too.
        ScriptTool.OpenPageInFrame("b.aspx", "fr'1")
        ' Only resizable is set to no; the expected feature string shows scrollbars and menubar as
        ' yes, and toolbar, status and location as no.
        ScriptTool.OpenPageInWindows("c.aspx?n='x'", "w'1", ScriptTool.EnumClass.WindowOpenResizable.no)
    End Sub

    <Fact>
    Public Sub PagesAreOpenedInFramesAndWindows()
        Dim html As String = Host.Run("OpenPagePage.aspx")
        Assert.Contains("[<SCRIPT>OpenPageInFrame(); function OpenPageInFrame(){parent.frames['main'].location='a.aspx?x=\u00271\u0027'; }</SCRIPT>]", html)
        Assert.Contains("<SCRIPT>OpenPageInFrame(); function OpenPageInFrame(){parent.frames['fr\u00271'].location='b.aspx'; }</SCRIPT>", html)
        Assert.Contains("<script>subWin = window.open('c.aspx?n=\u0027x\u0027','w\u00271','resizable=no, scrollbars=yes, menubar=yes, toolbar=no, status=no, location=no'); subWin.focus()</script>", html)
    End Sub

    Public Shared Sub ClosePage(ByVal p As TestPage)
        ' One request can reach up to three closing calls, but the test expects window.close only
        ' once, and the msg or js script appears instead of the default, so the first registration
        ' wins.
        If p.Request("js") IsNot Nothing Then ScriptTool.CloseWebPageNoMsg(p.Request("js"))
        If p.Request("msg") IsNot Nothing Then ScriptTool.CloseWebPageShowMsg(p.Request("msg"))
        ScriptTool.CloseWebPageNoMsg()
    End Sub

    <Fact>
    Public Sub ClosingScriptIsRegisteredOnce()
        Dim html As String = Host.Run("ClosePage.aspx", "msg=Bye+'all'")
        Assert.Contains("alert('Bye \u0027all\u0027');window.opener = null;window.open('','_self');window.close();", html)
        Assert.Single(Text.RegularExpressions.Regex.Matches(html, "window\.close"))
        ' Both checks require the script right after a CDATA opening and a line feed; a supplied
        ' js string replaces the opener-reset sequence, and save() runs before window.close().
        Assert.Contains("CDATA[" & vbLf & "save();window.close();", Host.Run("ClosePage.aspx", "js=save()"))
        Assert.Contains("CDATA[" & vbLf & "window.opener = null;window.open('','_self');window.close();", Host.Run("ClosePage.aspx"))
    End Sub

    Public Shared Sub ScriptRegisterPage(ByVal p As TestPage)
        p.Add(New ScriptManager)
        Dim btn As Button = p.Add(New Button With {.ID = "btnGo"})
        ScriptTool.ScriptRegister.RegisterStartupScript("k1", "start1();")
        ScriptTool.ScriptRegister.RegisterClientScriptBlock("k2", "<script>block2();</script>", False)
        ScriptTool.ScriptRegister.RegisterOnSubmitStatement("k3", "submit3();")
        ScriptTool.ScriptRegister.RegisterClientScriptInclude("k4", "lib4.js")
        ' All three postback references target btnGo, so each yields __doPostBack('btnGo',
        ' argument); only the hyperlink form carries the javascript: prefix.
        p.Out(ScriptTool.ScriptRegister.GetPostBackClientHyperlink(btn, "a5"), ScriptTool.ScriptRegister.GetPostBackEventReference(New PostBackOptions(btn, "a6")),
              ScriptTool.ScriptRegister.GetPostBackEventReference(btn, "a7", False))
    End Sub

    <Fact>
    Public Sub ClientScriptsAreRenderedInThePage()
        Dim html As String = Host.Run("ScriptRegisterPage.aspx")
        Assert.Contains("[javascript:__doPostBack('btnGo','a5')|__doPostBack('btnGo','a6')|__doPostBack('btnGo','a7')]", html)
        Assert.Contains("start1();", html)
        Assert.Contains("<script>block2();</script>", html)
        Assert.Contains("submit3();", html)
        Assert.Contains("<script src=""lib4.js"" type=""text/javascript""></script>", html)
    End Sub

    Public Shared Sub MsgBoxPage(ByVal p As TestPage)
        ' The message holds a double quote, a CRLF, an apostrophe and a backslash, which the
        ' expected output turns into \", \n, \' and \\.
        WebMsgBox.Show("He said ""hi""" & vbCrLf & "it's \o/")
        ' A number argument prefixes the message with that number inside the bracketed label seen
        ' in the expected alert.
        WebMsgBox.Show("Disk full", 12)
        ' A Nothing third argument still gives the same prefixed alert as the two-argument call.
        WebMsgBox.Show("Lost", 13, Nothing)
    End Sub

    <Fact>
    Public Sub MessagesAreQueuedAndWrittenAtUnload()
        ' All three alerts appear in call order inside one script element placed after the closing
        ' form tag at the very end of the page, so the messages are queued and written together.
        Assert.EndsWith("</form><script language='javascript'>alert( ""He said \""hi\""\nit\'s \\o/"" );alert( ""【錯誤號碼：12】Disk full"" );alert( ""【錯誤號碼：13】Lost"" );</script>", Host.Run("MsgBoxPage.aspx"))
    End Sub

    Public Shared Sub PageMsgBoxPage(ByVal p As TestPage)
        p.Add(New ScriptManager)
        ' Passing the page gives single-quoted output with \' and \n, unlike the double-quoted
        ' queued form.
        WebMsgBox.Show("it's" & vbCrLf & "done", p)
    End Sub

    <Fact>
    Public Sub PageMessageIsRegisteredThroughTheScriptManager()
        Assert.Contains("<script>alert('it\'s\ndone');</script>", Host.Run("PageMsgBoxPage.aspx"))
    End Sub
End Class
