Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Page

Public Class RepeaterTools

End Class

''' <summary>web端腳本用類 (已不在更新, 請改用MyWebScriptTools組件中的ScriptTool)</summary>
<Obsolete("本組件所有函數已不在更新, 請改用MyWebScriptTools函數。")> _
Public Class ScriptTool

	''' <summary>在一個frame中打開一個頁面</summary>
	''' <param name="parUrl">頁面地址</param>
	''' <param name="parFrameName">frame名稱</param>
    Public Shared Function OpenPageInFrame(ByVal parUrl As String, ByVal parFrameName As String, ByVal parPage As System.Web.UI.Page)
        ' Builds the same script as the Sub overload below but returns it as text instead of
        ' writing it, so the caller decides where it goes in the output. The call to
        ' OpenPageInFrame() comes before the function's declaration and still works because
        ' JavaScript hoists function declarations. JavaScriptStringEncode escapes quotes and
        ' backslashes so each value stays inside its single-quoted literal; for example, a frame
        ' name of main gives parent.frames['main'].location.
        Return "<SCRIPT>OpenPageInFrame(); " & _
            "function OpenPageInFrame(){parent.frames['" & HttpUtility.JavaScriptStringEncode(parFrameName) & "'].location='" & HttpUtility.JavaScriptStringEncode(parUrl) & "'; }</SCRIPT>"
    End Function
	''' <summary>在一個frame中打開一個頁面</summary>
	''' <param name="parUrl">頁面地址</param>
	''' <param name="parFrameName">frame名稱</param>
    Public Shared Sub OpenPageInFrame(ByVal parUrl As String, ByVal parFrameName As String)
        ' Writes straight into the current response instead of registering through ClientScript,
        ' so the script lands wherever the response stands at the moment of the call, ahead of the
        ' page markup when called before rendering; nothing removes duplicates, so each call
        ' writes another block.
        Dim objResponse As HttpResponse = Current.Response
        objResponse.Write("<SCRIPT>OpenPageInFrame(); " & _
            "function OpenPageInFrame(){parent.frames['" & _
            HttpUtility.JavaScriptStringEncode(parFrameName) & "'].location='" & HttpUtility.JavaScriptStringEncode(parUrl) & _
            "'; }</SCRIPT>")
    End Sub
	''' <summary>在一個新窗口中打開一個頁面</summary>
	''' <param name="parUrl">頁面地址</param>
	''' <param name="parWindowsName">新窗口名稱</param>
	''' <param name="parResizable">是否允許改變窗口大小</param>
	''' <param name="parScrollBars">是否顯示滾動條</param>
	''' <param name="parMenuBar">是否顯示菜單欄</param>
	''' <param name="parToolBar">是否顯示工具欄</param>
	''' <param name="parStatus">是否顯示狀態欄</param>
	''' <param name="parLocation">是否顯示地址欄</param>
    Public Shared Sub OpenPageInWindows(ByVal parUrl As String, _
        Optional ByVal parWindowsName As String = Nothing, _
        Optional ByVal parResizable As EnumClass.WindowOpenResizable = EnumClass.WindowOpenResizable.yes, _
        Optional ByVal parScrollBars As EnumClass.WindowOpenScrollBars = EnumClass.WindowOpenScrollBars.yes, _
        Optional ByVal parMenuBar As EnumClass.WindowOpenMenuBar = EnumClass.WindowOpenMenuBar.yes, _
        Optional ByVal parToolBar As EnumClass.WindowOpenToolBar = EnumClass.WindowOpenToolBar.no, _
        Optional ByVal parStatus As EnumClass.WindowOpenStatus = EnumClass.WindowOpenStatus.no, _
        Optional ByVal parLocation As EnumClass.WindowOpenLocation = EnumClass.WindowOpenLocation.no _
        )
        ' The enum arguments reach the window.open feature string through ToString, which yields
        ' the member name, so the defaults give 'resizable=yes, scrollbars=yes, menubar=yes,
        ' toolbar=no, status=no, location=no'. A Nothing window name encodes to an empty string,
        ' giving window.open(url,'',...) and an unnamed window, while a given name reuses an open
        ' window of that name.
        Dim objResponse As HttpResponse = Current.Response
        ' The opened window is held in the global subWin and focused, so a reused named window
        ' comes to the front instead of staying behind the opener.
        objResponse.Write("<script>subWin = window.open('" & HttpUtility.JavaScriptStringEncode(parUrl) & "','" & HttpUtility.JavaScriptStringEncode(parWindowsName) & _
            "','resizable=" & parResizable.ToString & _
            ", scrollbars=" & parScrollBars.ToString & _
            ", menubar=" & parMenuBar.ToString & _
            ", toolbar=" & parToolBar.ToString & _
            ", status=" & parStatus.ToString & _
            ", location=" & parLocation.ToString & _
            "'); subWin.focus()</script>")

    End Sub

	''' <summary>關閉頁面 (不顯示對話框)</summary>
	''' <param name="parJavaScriptFunTxt">在關閉頁面之前執行的js語句</param>
    Public Shared Sub CloseWebPageNoMsg(ByVal parJavaScriptFunTxt As String)
        ' Treats the current handler as the page, which the implicit conversion allows only when a
        ' Page serves the request. The key "close" is shared with the other two close methods and
        ' scoped by the page type, so within one request only the first close registration is
        ' emitted and any later one, even with different text, is skipped.
        Dim objPage As System.Web.UI.Page = HttpContext.Current.Handler
        With objPage.ClientScript
            '腳本鍵
            Dim veriScriptKey As String = "close"
            If (Not .IsStartupScriptRegistered(objPage.GetType, veriScriptKey)) Then
                ' The caller's text runs first, then window.close(); it is inserted without
                ' encoding, so it must be complete JavaScript statements.
                Dim veriScriptTxt As String = parJavaScriptFunTxt & ";window.close();"
                ' True makes the framework wrap the text in script tags; startup scripts are
                ' emitted at the end of the form, so they run after its elements exist.
                .RegisterStartupScript(objPage.GetType, veriScriptKey, veriScriptTxt, True)
            End If
        End With
    End Sub

	''' <summary>關閉頁面 (不顯示對話框)</summary>
    Public Shared Sub CloseWebPageNoMsg()
        Dim objPage As System.Web.UI.Page = HttpContext.Current.Handler
        With objPage.ClientScript
            '腳本鍵
            Dim veriScriptKey As String = "close"
            If (Not .IsStartupScriptRegistered(objPage.GetType, veriScriptKey)) Then
                ' Clearing opener and reopening the current window onto itself with
                ' window.open('','_self') makes it count as a script-opened window, which browsers
                ' generally require before window.close() proceeds without asking the user.
                Dim veriScriptTxt As String = "window.opener = null;" & _
                "window.open('','_self');" & _
                "window.close();"
                .RegisterStartupScript(objPage.GetType, veriScriptKey, veriScriptTxt, True)
            End If
        End With
    End Sub

	''' <summary>關閉頁面 (顯示對話框)</summary>
	''' <param name="parMsgTxt">在關閉頁面之後顯示的文字</param>
    Public Shared Sub CloseWebPageShowMsg(ByVal parMsgTxt As String)
        ' Uses the same "close" key as the other close methods, so whichever registers first in a
        ' request is the one emitted.
        Dim objPage As System.Web.UI.Page = HttpContext.Current.Handler
        With objPage.ClientScript
            '腳本鍵
            Dim veriScriptKey As String = "close"
            If (Not .IsStartupScriptRegistered(objPage.GetType, veriScriptKey)) Then
                ' The alert comes before the close steps and blocks the script, so the window
                ' closes only after the user dismisses it; the message is string-encoded, so
                ' quotes or line breaks stay inside the alert's literal.
                Dim veriScriptTxt As String = "alert('" & HttpUtility.JavaScriptStringEncode(parMsgTxt) & "');" & _
                "window.opener = null;" & _
                "window.open('','_self');" & _
                "window.close();"
                .RegisterStartupScript(objPage.GetType, veriScriptKey, veriScriptTxt, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each member's name is written verbatim into the window.open feature string, so the lowercase
    ''' yes/no names are part of the emitted script and renaming one changes the output.
    ''' </summary>
    Public Class EnumClass
        Enum WindowOpenDirectories
            yes
            no
        End Enum

        Enum WindowOpenLocation
            yes
            no
        End Enum

        Enum WindowOpenMenuBar
            yes
            no
        End Enum

        Enum WindowOpenResizable
            yes
            no
        End Enum

        Enum WindowOpenScrollBars
            yes
            no
        End Enum

        Enum WindowOpenStatus
            yes
            no
        End Enum

        Enum WindowOpenToolBar
            yes
            no
        End Enum
    End Class

    ''' <summary>
    ''' Each operation has two overloads: one takes the target page, the other takes the page from
    ''' HttpContext.Current.Handler and forwards to it, so the short form works only while a Page
    ''' handles the request. Registration goes through the ScriptManager static methods, which
    ''' register with the page's ClientScript on a normal postback and also send the script during
    ''' UpdatePanel partial postbacks; keys are scoped by the page type, so a second registration of
    ''' the same kind and key is ignored.
    ''' </summary>
    Public Class ScriptRegister

		''' <summary>在當前頁面註冊腳本 (值為js腳本)</summary>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parScript">腳本語句</param>
		''' <param name="AddScriptTags">是否加入script標記, 默認為true</param>
        Public Shared Sub RegisterStartupScript(ByVal parKey As String, ByVal parScript As String, Optional ByVal AddScriptTags As Boolean = True)
            Dim veriPage As System.Web.UI.Page = HttpContext.Current.Handler
            RegisterStartupScript(veriPage, parKey, parScript, AddScriptTags)
        End Sub

		''' <summary>在當前頁面註冊腳本 (值為js腳本)</summary>
		''' <param name="parPage">目標Page</param>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parScript">腳本語句</param>
		''' <param name="AddScriptTags">是否加入script標記, 默認為true</param>
        Public Shared Sub RegisterStartupScript(ByRef parPage As System.Web.UI.Page, ByVal parKey As String, ByVal parScript As String, Optional ByVal AddScriptTags As Boolean = True)
            ' With AddScriptTags True the framework adds the script tags itself, so pass False
            ' when parScript already contains them.
            UI.ScriptManager.RegisterStartupScript(parPage, parPage.GetType, parKey, parScript, AddScriptTags)
        End Sub

		''' <summary>向客戶端輸出回傳腳本</summary>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parScript">腳本語句</param>
		''' <param name="AddScriptTags">是否加入script標記, 默認為true</param>
        Public Shared Sub RegisterClientScriptBlock(ByVal parKey As String, ByVal parScript As String, Optional ByVal AddScriptTags As Boolean = True)
            Dim veriPage As System.Web.UI.Page = HttpContext.Current.Handler
            RegisterClientScriptBlock(veriPage, parKey, parScript, AddScriptTags)
        End Sub

		''' <summary>向客戶端輸出回傳腳本</summary>
		''' <param name="parPage">目標Page</param>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parScript">腳本語句</param>
		''' <param name="AddScriptTags">是否加入script標記, 默認為true</param>
        Public Shared Sub RegisterClientScriptBlock(ByRef parPage As System.Web.UI.Page, ByVal parKey As String, ByVal parScript As String, Optional ByVal AddScriptTags As Boolean = True)
            ' Unlike a startup script, a client script block is emitted near the top of the form,
            ' before its controls, which suits function definitions that later markup calls rather
            ' than code that touches elements.
            UI.ScriptManager.RegisterClientScriptBlock(parPage, parPage.GetType, parKey, parScript, AddScriptTags)
        End Sub

		''' <summary>在客戶端註冊一個腳本,該腳本在客戶端點網頁提交時執行 (值為js腳本)</summary>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parScript">腳本語句</param>
        Public Shared Sub RegisterOnSubmitStatement(ByVal parKey As String, ByVal parScript As String)
            Dim veriPage As System.Web.UI.Page = HttpContext.Current.Handler
            RegisterOnSubmitStatement(veriPage, parKey, parScript)
        End Sub

		''' <summary>在客戶端註冊一個腳本,該腳本在客戶端點網頁提交時執行 (值為js腳本)</summary>
		''' <param name="parPage">目標Page</param>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parScript">腳本語句</param>
        Public Shared Sub RegisterOnSubmitStatement(ByRef parPage As System.Web.UI.Page, ByVal parKey As String, ByVal parScript As String)
            ' The statement joins the form's onsubmit handling and runs on each client submit of
            ' the page; it takes no script tags, so parScript must be bare JavaScript.
            UI.ScriptManager.RegisterOnSubmitStatement(parPage, parPage.GetType, parKey, parScript)
        End Sub

		''' <summary>將指定URL指定的一個javascript文件註冊到當前網頁中</summary>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parUrl">腳本地址</param>
        Public Shared Sub RegisterClientScriptInclude(ByVal parKey As String, ByVal parUrl As String)
            Dim veriPage As System.Web.UI.Page = HttpContext.Current.Handler
            RegisterClientScriptInclude(veriPage, parKey, parUrl)
        End Sub

		''' <summary>將指定URL指定的一個javascript文件註冊到當前網頁中</summary>
		''' <param name="parKey">腳本鍵</param>
		''' <param name="parUrl">腳本地址</param>
        Public Shared Sub RegisterClientScriptInclude(ByRef parPage As System.Web.UI.Page, ByVal parKey As String, ByVal parUrl As String)
            ' Emits a script element whose src is parUrl; registering the same key again yields
            ' only one include.
            UI.ScriptManager.RegisterClientScriptInclude(parPage, parPage.GetType, parKey, parUrl)
        End Sub

		''' <summary>返回一個可引發指定伺服器控制項的回傳事件的客戶端腳本函數參考</summary>
		''' <param name="parCtrl">要回傳的控制項</param>
		''' <param name="parArgument">事件的可選自變數</param>
		''' <param name="parRegisterForEventValidation">是否註冊事件驗證</param>
        Public Shared Function GetPostBackClientHyperlink(ByVal parCtrl As System.Web.UI.Control, _
           ByVal parArgument As String, _
           Optional ByVal parRegisterForEventValidation As Boolean = False) As String
            Dim veriPage As System.Web.UI.Page = HttpContext.Current.Handler
            Return GetPostBackClientHyperlink(veriPage, parCtrl, parArgument, parRegisterForEventValidation)
        End Function

        Public Shared Function GetPostBackClientHyperlink(ByRef parPage As System.Web.UI.Page, ByVal parCtrl As System.Web.UI.Control, _
           ByVal parArgument As String, _
           Optional ByVal parRegisterForEventValidation As Boolean = False) As String
            ' Returns a javascript: URL calling __doPostBack with the control's UniqueID and
            ' parArgument, usable as an href; True also registers that control and argument for
            ' event validation so the resulting postback is accepted when validation is on.
            Return parPage.ClientScript.GetPostBackClientHyperlink(parCtrl, parArgument, _
               parRegisterForEventValidation)
        End Function

		''' <summary>返回可使伺服器處理客戶端回傳事件的客戶端事件引用</summary>
		''' <param name="parOptions">PostBackOptions 物件，它定義可回傳至伺服器的客戶端事件或函數。</param>
		''' <param name="parRegisterForEventValidation">是否註冊事件驗證</param>
        Public Shared Function GetPostBackEventReference(ByVal parOptions As System.Web.UI.PostBackOptions, _
          Optional ByVal parRegisterForEventValidation As Boolean = False) As String
            Dim veriPage As System.Web.UI.Page = HttpContext.Current.Handler
            Return GetPostBackEventReference(veriPage, parOptions, parRegisterForEventValidation)
        End Function

        Public Shared Function GetPostBackEventReference(ByRef parPage As System.Web.UI.Page, ByVal parOptions As System.Web.UI.PostBackOptions, _
            Optional ByVal parRegisterForEventValidation As Boolean = False) As String
            ' The PostBackOptions decide whether the reference also runs client validation, posts
            ' to another action URL or calls __doPostBack directly; the result has no javascript:
            ' prefix, so it fits event attributes such as onclick.
            Return parPage.ClientScript.GetPostBackEventReference(parOptions, parRegisterForEventValidation)
        End Function

        Public Shared Function GetPostBackEventReference(ByVal parCtrl As System.Web.UI.Control, _
        ByVal parArgument As String, _
        ByVal parRegisterForEventValidation As Boolean) As String
            Dim veriPage As System.Web.UI.Page = HttpContext.Current.Handler
            Return GetPostBackEventReference(veriPage, parCtrl, parArgument, parRegisterForEventValidation)
        End Function

        Public Shared Function GetPostBackEventReference(ByRef parPage As System.Web.UI.Page, ByVal parCtrl As System.Web.UI.Control, _
        ByVal parArgument As String, _
        ByVal parRegisterForEventValidation As Boolean) As String
            ' Returns a __doPostBack call for the control and argument; with the flag True the
            ' pair is recorded for event validation, and a postback carrying a different argument
            ' would not match it.
            Return parPage.ClientScript.GetPostBackEventReference(parCtrl, parArgument, parRegisterForEventValidation)
        End Function
    End Class

End Class

Public Class SessionTool
	''' <summary>檢察Session (如果Session為空,則轉到首頁去)</summary>
	''' <param name="parWebPage">當前web頁面</param>
	''' <param name="parSession">要檢察的Session</param>
	''' <param name="parReturnUrl">轉到的目標頁面</param>
    Public Shared Sub CheckSession(ByRef parWebPage As Object, ByVal parSession As Object, Optional ByVal parReturnUrl As String = "~/Default.aspx")
        ' parWebPage is late-bound, so any object exposing Response is accepted. A session value
        ' that is Nothing or whose string form is empty triggers the redirect; a stored 0 converts
        ' to "0" and passes.
        If parSession Is Nothing OrElse Convert.ToString(parSession) = "" Then
            ' Response.Redirect with only a URL ends the current response, so code after
            ' CheckSession does not run when it redirects; the "~/" default resolves against the
            ' application root.
            parWebPage.Response.Redirect(parReturnUrl)
        End If
    End Sub

End Class

Public Class srvVariables

	''' <summary>獲取本地機器的ip,  這個函數不適用於客戶端,只適用於服務器端</summary>
    Public Shared Function GetIP4Address() As String
        ' Stays empty when neither lookup yields an IPv4 address.
        Dim IP4Address As String = String.Empty

        ' LOCAL_ADDR is the server address the request arrived on, and Dns.GetHostAddresses
        ' returns an IP literal as itself without querying DNS, so a request over IPv4 returns
        ' that address.
        For Each IPA As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(HttpContext.Current.Request.ServerVariables("LOCAL_ADDR"))

            If IPA.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                IP4Address = IPA.ToString()

                Exit For

            End If

        Next

        ' Reached when the request came over IPv6: the machine's host name is resolved instead and
        ' the first IPv4 address in the returned order is taken.
        If String.IsNullOrEmpty(IP4Address) Then

            For Each IPA As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName())

                If IPA.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                    IP4Address = IPA.ToString()

                    Exit For

                End If

            Next

        End If

        Return IP4Address

    End Function

    Public Shared Function GetIP6Address() As String
        Dim IP6Address As String = String.Empty

        ' Mirrors GetIP4Address with the families swapped: a request over IPv6 returns its own
        ' local address, while one over IPv4 falls through to the host-name lookup.
        For Each IPA As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(HttpContext.Current.Request.ServerVariables("LOCAL_ADDR"))

            If IPA.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 Then

                IP6Address = IPA.ToString()

                Exit For

            End If

        Next

        ' On a host without any IPv6 address the result stays an empty string.
        If String.IsNullOrEmpty(IP6Address) Then

            For Each IPA As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName())

                If IPA.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 Then

                    IP6Address = IPA.ToString()

                    Exit For

                End If

            Next

        End If

        Return IP6Address

    End Function

    'GetClientIP() 用來獲取客戶端的ip
    Public Shared Function GetClientIP() As String
        ' ServerVariables returns Nothing for an absent X-Forwarded-For header, and Nothing equals
        ' "" in VB, so a missing header or one containing "unknown" falls back to REMOTE_ADDR, the
        ' direct peer; Or evaluates both sides, and InStr on Nothing returns 0.
        If HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR") = "" Or InStr(HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR"), "unknown") > 0 Then
            GetClientIP = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
        ElseIf InStr(HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR"), ",") > 0 Then
            ' From a list such as "A, B" the text before the first comma, "A", is returned;
            ' nothing is trimmed, so "A ,B" gives "A " with a trailing space.
            GetClientIP = Mid(HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR"), 1, InStr(HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR"), ",") - 1)
        ElseIf InStr(HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR"), ";") > 0 Then
            ' Semicolon-separated lists are cut the same way, checked only when no comma is
            ' present.
            GetClientIP = Mid(HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR"), 1, InStr(HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR"), ";") - 1)
        Else
            ' A single value is returned whole.
            GetClientIP = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
        End If
    End Function

End Class

Public Class TreeViewTools

    ''' <summary>演算法: 如果記錄A是記錄B的子記錄, 則記錄A的節點編號(本身的節點編號 + 所有上級節點編號的組合)必須是記錄B的子字符串, 否則會寫入錯誤的值!!</summary>
    ''' <param name="parDT">datatable</param>
    ''' <param name="parNodeColName">節點欄</param>
    ''' <param name="parParentNodeColName">父節點欄位, 默認為父節點欄位+節點欄位的字符串</param>
    ''' <returns>給datatable追加一欄 (追加結果同時覆蓋原datatable)</returns>
    Public Shared Function AddParentCol(ByRef parDT As DataTable, ByVal parNodeColName As String, Optional ByVal parParentNodeColName As String = Nothing) As DataTable
        ' A Nothing table or one lacking the node column is returned unchanged.
        If parDT IsNot Nothing AndAlso parDT.Columns.Contains(parNodeColName) Then
            ' The default name prefixes "Parent", so a node column Code gives ParentCode.
            If parParentNodeColName Is Nothing Then
                parParentNodeColName = "Parent" & parNodeColName
            End If

            ' An existing parent column is reused; only rows where a parent is found are
            ' overwritten, so the others keep their old contents.
            If Not parDT.Columns.Contains(parParentNodeColName) Then
                parDT.Columns.Add(parParentNodeColName, Type.GetType("System.String"))
            End If

            ' Each row scans earlier rows backward and takes the nearest one whose node value is a
            ' prefix of its own, so parents must precede their children. With rows 01, 0101,
            ' 010101, 02: 0101 gets 01, 010101 finds 0101 first, and 02 matches nothing and keeps
            ' a null parent. Equal values also count as prefixes, and a node 10 would take an
            ' earlier 1.
            For i As Integer = 0 To parDT.Rows.Count - 1
                For j As Integer = i - 1 To 0 Step -1
                    ' CStr on a DBNull node value throws, so every row needs a node value; the
                    ' first row never gets a parent because its inner loop is empty.
                    If CStr(parDT.Rows(i).Item(parNodeColName)).StartsWith(CStr(parDT.Rows(j).Item(parNodeColName))) Then
                        parDT.Rows(i).Item(parParentNodeColName) = CStr(parDT.Rows(j).Item(parNodeColName))
                        Exit For
                    End If
                Next
            Next
        End If
        Return parDT
    End Function

End Class

Public Class UploadTool
''' <summary>檢察上傳文件名 (文件名只能包含字母數字和點好, 不得含其他字符)</summary>
	''' <param name="parFileName">文件名</param>
	''' <returns>文件名含有字母數字和點以外的字符時返回True, 否則返回False</returns>
    Public Shared Function CheckUploadFileName(ByVal parFileName As String) As Boolean
        ' .NET character class subtraction: [\W_-[.]] matches any non-word character or underscore
        ' except the dot. Word characters include Unicode letters and digits, so Chinese names
        ' pass; "a_b.txt" or "my file.jpg" returns True, "report1.pdf" returns False.
        Return System.Text.RegularExpressions.Regex.IsMatch(parFileName, "[\W_-[.]]+")
    End Function
''' <summary>返回過濾上傳文件名之後的文件名</summary>
	''' <param name="parFileName">文件名</param>
	''' <returns>會自動去除不合規則的字符</returns>
    Public Shared Function FilterFileName(ByVal parFileName As String) As String
        ' Deletes every run the same pattern matches, so "my file_v2.jpg" becomes "myfilev2.jpg";
        ' dots are kept, including repeated or leading ones.
        Return System.Text.RegularExpressions.Regex.Replace(parFileName, "[\W_-[.]]+", "")
    End Function

End Class
