Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI

'********************************************************************************************************************************************************
'***** Url工具集 *****
'********************************************************************************************************************************************************
Public Class UrlTool
    '******************************
    '***** 取得Url傳值的組 *****
    '******************************
    Public Shared Function GetStringTypeUrlParams() As NameValueCollection
        ' Reads the raw QUERY_STRING server variable rather than Request.QueryString, so the
        ' decoding below always uses UTF-8 whatever encoding the request declares.
        Dim objNVCUrlParams As New NameValueCollection
        Dim arrUrlTemp As String()
        Dim strUrlParamsTemp As String = System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING")

        ' Pieces without "=" are skipped by the check below. Examples are the empty piece from
        ' "a=1&&b=2", a bare "flag", or an empty query string.
        arrUrlTemp = strUrlParamsTemp.Split("&")
        For Each strUrlTemp As String In arrUrlTemp
            ' Splitting with a limit of 2 cuts only at the first "=", so "x=a=b" gives key "x" and
            ' value "a=b". Both parts are URL-decoded as UTF-8, so "+" becomes a space and %XX
            ' sequences are decoded. A repeated key is added again, and reading it by name then
            ' returns its values joined with commas.
            If strUrlTemp.Contains("=") = True Then objNVCUrlParams.Add(HttpUtility.UrlDecode(strUrlTemp.Split({"="c}, 2)(0), System.Text.Encoding.UTF8), HttpUtility.UrlDecode(strUrlTemp.Split({"="c}, 2)(1), System.Text.Encoding.UTF8))
        Next

        ' An empty or "="-free query string gives an empty collection, not Nothing.
        Return objNVCUrlParams
    End Function


    ''' <summary>
    ''' Removes every "name=value" pair for the given name from a URL string, matching the name
    ''' case-sensitively, and keeps the joining "?" or "&amp;" consistent.
    ''' </summary>
    Public Shared Function RemoveQueryParam1(ByVal parUrl As String, ByVal parParamName As String) As String
        ' The pattern matches the leading "?" or "&", the escaped name, "=", the value up to the
        ' next "&", and that "&" if there is one. The evaluator puts back "?" when the pair opened
        ' a longer query, "&" when it sat between two pairs, and nothing when it was last. For
        ' example, "p.aspx?a=1&b=2" minus a gives "p.aspx?b=2", minus b gives "p.aspx?a=1", and
        ' "p.aspx?a=1" minus a gives "p.aspx". Because "=" must follow the name, removing "a"
        ' leaves "ab=5" untouched.
        Return System.Text.RegularExpressions.Regex.Replace(parUrl, "[?&]" + System.Text.RegularExpressions.Regex.Escape(parParamName) + "=[^&]*[&]{0,1}", _
            Function(o As System.Text.RegularExpressions.Match) _
                (If(o.Value.StartsWith("?") AndAlso o.Value.EndsWith("&"), "?", "") +
                If(o.Value.StartsWith("&") AndAlso o.Value.EndsWith("&"), "&", "")))
    End Function


    ''' <summary>
    ''' Removes a key by parsing the query into a collection and rebuilding it, instead of editing
    ''' the text as RemoveQueryParam1 does.
    ''' </summary>
    Public Shared Function RemoveQueryParam2(ByVal url As String, ByVal key As String) As String
        ' The Uri constructor needs an absolute URL; a relative one such as "p.aspx?a=1" throws
        ' UriFormatException.
        Dim objUri As Uri = New Uri(url)

        ' A URL without a query is returned unchanged, which also keeps the Substring below from
        ' running with no "?".
        If String.IsNullOrEmpty(objUri.Query) Then Return url

        ' ParseQueryString decodes keys and values; Remove then drops every value stored under the
        ' key.
        Dim query As NameValueCollection = Web.HttpUtility.ParseQueryString(objUri.Query)
        query.Remove(key)

        Return String.Concat(url.Substring(0, url.IndexOf("?") + If(query.Count > 0, 1, 0)), String.Join("&", query.Cast(Of String).Select(Function(k) String.Format("{0}={1}", k, Web.HttpUtility.UrlEncode(query(k))))), objUri.Fragment)
    End Function


    '******************************
    '***** 取得該網頁Url各項資訊 *****
    '******************************
    Public Class GetUrlAddress
        '***** 受查網頁相對路徑 *****
        Public Shared ReadOnly Property ApplicationPath() As String
            Get
                ' Every property in this class reads HttpContext.Current on each access. They only
                ' return values while a request is being processed; outside one, Current is
                ' Nothing and the read throws.
                Return System.Web.HttpContext.Current.Request.ApplicationPath
            End Get
        End Property

        '***** 受查網頁物件實體路徑 *****
        Public Shared ReadOnly Property PhysicalPath() As String
            Get
                Return System.Web.HttpContext.Current.Request.PhysicalPath
            End Get
        End Property

        '***** 該網頁所在的目錄 *****
        Public Shared ReadOnly Property GetDirectoryName() As String
            Get
                ' Directory part of the physical file path, e.g. "D:\site\app\Default.aspx" gives
                ' "D:\site\app".
                Return System.IO.Path.GetDirectoryName(PhysicalPath)
            End Get
        End Property

        '***** 網頁應用程式所在的根目錄 *****
        Public Shared ReadOnly Property PhysicalApplicationPath() As String
            Get
                Return System.Web.HttpContext.Current.Request.PhysicalApplicationPath
            End Get
        End Property


        '***** 取得網頁檔名 *****
        Public Shared ReadOnly Property GetFileName() As String
            Get
                ' File name with its extension, e.g. "Default.aspx".
                Return System.IO.Path.GetFileName(PhysicalPath)
            End Get
        End Property

        '***** 目前執行中網頁的虛擬路徑 *****
        Public Shared ReadOnly Property CurrentExecutionFilePath() As String
            Get
                ' During Server.Execute or Server.Transfer this gives the page actually executing,
                ' whereas FilePath still names the page originally requested.
                Return System.Web.HttpContext.Current.Request.CurrentExecutionFilePath
            End Get
        End Property

        '***** 目前執行中網頁的虛擬路徑 & pathInfo部分 *****
        Public Shared ReadOnly Property FilePath() As String
            Get
                Return System.Web.HttpContext.Current.Request.FilePath
            End Get
        End Property

        '***** 受查網頁的虛擬路徑 & pathInfo部分 *****
        Public Shared ReadOnly Property Path() As String
            Get
                ' Unlike CurrentExecutionFilePath, this includes any PathInfo after the file name.
                Return System.Web.HttpContext.Current.Request.Path
            End Get
        End Property

        '***** 受查網頁的完整Url(但不含domain部分) *****
        Public Shared ReadOnly Property RawUrl() As String
            Get
                ' The path and query exactly as the client sent them.
                Return System.Web.HttpContext.Current.Request.RawUrl
            End Get
        End Property

        '***** 該網頁url的路徑 *****
        Public Shared ReadOnly Property AbsolutePath() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.AbsolutePath
            End Get
        End Property

        '***** 受查網頁的完整URL *****
        Public Shared ReadOnly Property AbsoluteUri() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.AbsoluteUri
            End Get
        End Property

        '***** 受查網頁的URL協定, 例如 “http” or “https” *****
        Public Shared ReadOnly Property Scheme() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.Scheme
            End Get
        End Property

        '***** 受查網頁的域名 *****
        Public Shared ReadOnly Property Host() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.Host
            End Get
        End Property

        '***** 受查網頁所指定的網域服務埠號 *****
        Public Shared ReadOnly Property Port() As String
            Get
                ' The numeric port as text, e.g. "443" for a default HTTPS request.
                Return CStr(System.Web.HttpContext.Current.Request.Url.Port)
            End Get
        End Property

        '***** 受查網頁的的伺服器Hostname和Port *****
        Public Shared ReadOnly Property Authority() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.Authority
            End Get
        End Property


        '***** 網頁url的路徑 *****
        Public Shared ReadOnly Property LocalPath() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.LocalPath
            End Get
        End Property

        '***** 網頁的資料路徑 *****
        Public Shared ReadOnly Property PathInfo() As String
            Get
                ' The part of the path after the page file, e.g. "/Default.aspx/extra" gives
                ' "/extra"; empty when there is none.
                Return System.Web.HttpContext.Current.Request.PathInfo
            End Get
        End Property

        '***** 網頁url的路徑與參數 *****
        Public Shared ReadOnly Property PathAndQuery() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.PathAndQuery
            End Get
        End Property

        '***** 網頁的參數 *****
        Public Shared ReadOnly Property Query() As String
            Get
                ' Includes the leading "?", and is empty when the URL has no query.
                Return System.Web.HttpContext.Current.Request.Url.Query
            End Get
        End Property

        '***** 網頁url的錨點("#"之後的部分) *****
        Public Shared ReadOnly Property Fragment() As String
            Get
                Return System.Web.HttpContext.Current.Request.Url.Fragment
            End Get
        End Property

        '***** 依Url "/"標記切割網頁的相對路徑 *****
        Public Shared ReadOnly Property Segments() As String()
            Get
                ' For "/app/Default.aspx" the segments are "/", "app/" and "Default.aspx", each
                ' keeping its trailing slash.
                Return System.Web.HttpContext.Current.Request.Url.Segments
            End Get
        End Property
    End Class

    '******************************
    '***** 轉址並傳值的物件 *****
    '******************************
    Public Class RedirectUrlByPostMethod

        ''' <summary>
        ''' Name/value pairs that Post renders as hidden inputs. A name added twice is kept once,
        ''' with its values joined by commas when read.
        ''' </summary>
        Private Inputs As New NameValueCollection    '***** 傳遞的資料 *****
        Public Url As String
        Public Method As String
        Public FormName As String
        ''' <summary>
        ''' Rendered as the form's target attribute: either an EnumTargetType name such as "_blank",
        ''' or a frame or window name.
        ''' </summary>
        Public TargetType As String

        ''' <summary>
        ''' Defaults are an empty action, method post, form name "AutoPost" and target "_self".
        ''' </summary>
        Public Sub New()
            Url = ""
            Method = "post"
            FormName = "AutoPost"
            TargetType = EnumTargetType._self.ToString()
        End Sub

        '***** 新增傳遞的資料 *****
        Public Sub Add(ByVal name As String, ByVal value As String)
            Inputs.Add(name, value)
        End Sub

        '***** 輸出重轉向傳值資料 *****
        Public Sub Post()
            ' Clearing discards any output already buffered, so the response consists only of the
            ' self-submitting form written below.
            System.Web.HttpContext.Current.Response.Clear()
            System.Web.HttpContext.Current.Response.Write("<html><head>")
            ' The form name is JavaScript-string-encoded for the quoted literal inside the script,
            ' then attribute-encoded because that script sits in the onload attribute.
            System.Web.HttpContext.Current.Response.Write(String.Format("</head><body onload=""document.forms['{0}'].submit()"">", HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(FormName))))
            ' Every attribute value is HTML-attribute-encoded, so quotes or "<" in the URL or
            ' names cannot break out of the tag.
            System.Web.HttpContext.Current.Response.Write(String.Format("<form name=""{0}"" method=""{1}"" action=""{2}"" target=""{3}"" >", HttpUtility.HtmlAttributeEncode(FormName), HttpUtility.HtmlAttributeEncode(Method), HttpUtility.HtmlAttributeEncode(Url), HttpUtility.HtmlAttributeEncode(TargetType.ToString())))

            ' Iterates by key index; Inputs(key) returns all values of a repeated name as one
            ' comma-joined string, so each distinct name yields exactly one hidden input.
            For i As Int32 = 0 To Inputs.Keys.Count - 1
                System.Web.HttpContext.Current.Response.Write(String.Format("<input name=""{0}"" type=""hidden"" value=""{1}"">", HttpUtility.HtmlAttributeEncode(Inputs.Keys(i)), HttpUtility.HtmlAttributeEncode(Inputs(Inputs.Keys(i)))))
            Next

            System.Web.HttpContext.Current.Response.Write("</form>")
            System.Web.HttpContext.Current.Response.Write("</body></html>")
            ' Response.End stops the page so nothing after this call is rendered. In ASP.NET it
            ' does so by raising ThreadAbortException, which a caller's catch-all around Post will
            ' see.
            System.Web.HttpContext.Current.Response.End()
        End Sub

        '***** 重轉向傳值資料(POST) *****
        Public Shared Sub Redirect( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            Optional ByVal parParamsSplitFlag As String = "&", _
            Optional ByVal parDataSplitFlag As String = "=" _
        )
            ' Each call builds its own object, so inputs never carry over between redirects.
            Dim objPost As New RedirectUrlByPostMethod
            Dim arrPostData() As String
            Dim arrPostDetailData() As String
            Dim i As Integer

            With objPost
                '***** 目的網頁 *****
                .Url = parTargetUrl

                '***** 開啟視窗之安排 *****
                .TargetType = EnumTargetType._self.ToString()

                '***** 參數與資料之分隔符號 *****
                If parParamsSplitFlag & "" = "" Then parParamsSplitFlag = "&"
                ' Concatenating "" turns Nothing into "", so a Nothing or empty separator falls
                ' back to the default.
                If parDataSplitFlag & "" = "" Then parDataSplitFlag = "="

                '***** 分隔參數 *****
                arrPostData = Split(parUrlParams, parParamsSplitFlag)

                ' A piece with no data separator leaves arrPostDetailData with one element, and
                ' reading index 1 throws. The empty Catch then ends the loop, keeping the pairs
                ' added before it and dropping the rest. For example, "a=1&b&c=3" posts only a=1.
                Try
                    '***** 多筆網頁參數並用POST方法傳值至目的網頁 *****
                    For i = 0 To UBound(arrPostData) Step 1
                        ' Only the first two parts are used, so "a=1=2" posts a with value "1".
                        arrPostDetailData = Split(arrPostData(i), parDataSplitFlag)
                        .Add(arrPostDetailData(0), arrPostDetailData(1))
                    Next i
                Catch
                End Try

                ' Post runs even after a failed piece; an empty parameter string posts a form with
                ' no inputs.
                .Post()
            End With
        End Sub

        '***** 重轉向傳值資料至新視窗顯示(POST) *****
        Public Shared Sub OpenInWindows( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            Optional ByVal parParamsSplitFlag As String = "&", _
            Optional ByVal parDataSplitFlag As String = "=" _
        )
            ' Same steps as Redirect, except the target is "_blank", so the browser posts the form
            ' into a new window.
            Dim objPost As New RedirectUrlByPostMethod
            Dim arrPostData() As String
            Dim arrPostDetailData() As String
            Dim i As Integer

            With objPost
                '***** 目的網頁 *****
                .Url = parTargetUrl

                '***** 開啟視窗之安排 *****
                .TargetType = EnumTargetType._blank.ToString()

                '***** 參數與資料之分隔符號 *****
                If parParamsSplitFlag & "" = "" Then parParamsSplitFlag = "&"
                If parDataSplitFlag & "" = "" Then parDataSplitFlag = "="

                '***** 分隔參數 *****
                arrPostData = Split(parUrlParams, parParamsSplitFlag)

                ' Same truncation rule as in Redirect: parsing stops at the first piece without a
                ' data separator.
                Try
                    '***** 多筆網頁參數並用POST方法傳值至目的網頁 *****
                    For i = 0 To UBound(arrPostData) Step 1
                        arrPostDetailData = Split(arrPostData(i), parDataSplitFlag)
                        .Add(arrPostDetailData(0), arrPostDetailData(1))
                    Next i
                Catch
                End Try

                .Post()
            End With
        End Sub

        '***** 重轉向傳值資料至Frame顯示層(POST) *****
        Public Shared Sub OpenInFrame( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            ByVal parFrameName As String, _
            Optional ByVal parParamsSplitFlag As String = "&", _
            Optional ByVal parDataSplitFlag As String = "=" _
        )
            ' Same steps as Redirect, but the target is the given name, so the form posts into the
            ' frame or window carrying that name.
            Dim objPost As New RedirectUrlByPostMethod
            Dim arrPostData() As String
            Dim arrPostDetailData() As String
            Dim i As Integer

            With objPost
                '***** 目的網頁 *****
                .Url = parTargetUrl

                '***** 開啟視窗之安排 *****
                .TargetType = parFrameName

                '***** 參數與資料之分隔符號 *****
                If parParamsSplitFlag & "" = "" Then parParamsSplitFlag = "&"
                If parDataSplitFlag & "" = "" Then parDataSplitFlag = "="

                '***** 分隔參數 *****
                arrPostData = Split(parUrlParams, parParamsSplitFlag)

                ' Same truncation rule as in Redirect: parsing stops at the first piece without a
                ' data separator.
                Try
                    '***** 多筆網頁參數並用POST方法傳值至目的網頁 *****
                    For i = 0 To UBound(arrPostData) Step 1
                        arrPostDetailData = Split(arrPostData(i), parDataSplitFlag)
                        .Add(arrPostDetailData(0), arrPostDetailData(1))
                    Next i
                Catch
                End Try

                .Post()
            End With
        End Sub

        '***** enum Frame狀態 *****
        Enum EnumTargetType
            ''' <summary>
            ''' ToString on these members gives the HTML target keywords themselves, which is why
            ''' each name starts with an underscore.
            ''' </summary>
            _self               '***** 在目前的框架中開啟 *****
            _blank              '***** 在新窗口開啟 *****
            _parent             '***** 在上層框架中開啟 *****
            _top                '***** 在整個窗口中開啟 *****
        End Enum
    End Class

    '******************************
    '***** GET傳值方法 *****
    '******************************
    Public Class RedirectUrlByGetMethod
        '***** 轉向至目的網頁(不帶入加密參數) *****
        Public Shared Sub Redirect( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String _
        )
            ' Delegates to the overload below with encryption turned off.
            Call Redirect( _
                parTargetUrl, _
                parUrlParams, _
                False _
            )
        End Sub

        '***** 轉向至目的網頁 *****
        Public Shared Sub Redirect( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            ByVal parEncryptParams As Boolean _
        )
            Dim TargetUrl As String = ""

            '***** 合併開啟網址 *****
            TargetUrl = parTargetUrl
            ' Joins with "?" if the target has no query yet and with "&" otherwise: "p.aspx" plus
            ' "a=1" gives "p.aspx?a=1", and "p.aspx?x=1" gives "p.aspx?x=1&a=1". The parameter
            ' text is appended as given, without encoding.
            If TargetUrl.IndexOf("?") < 0 Then
                TargetUrl &= "?"
            Else
                TargetUrl &= "&"
            End If

            '***** 加密參數 *****
            If parEncryptParams = True Then
                ' The whole parameter string becomes a single MyParams value holding
                ' EncryptString's result, so the original names no longer appear in the URL.
                parUrlParams = "MyParams=" + MyEncryptTools.UrlParamsEncryption.EncryptString(parUrlParams)
            End If

            '***** 傳遞參數 *****
            TargetUrl = TargetUrl & parUrlParams

            '***** 開啟視窗 *****
            System.Web.HttpContext.Current.Response.Redirect(TargetUrl)
        End Sub

        '***** 傳遞參數開新視窗(不帶入加密參數) *****
        Public Shared Sub OpenInWindows( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            Optional ByVal parWindowName As String = Nothing, _
            Optional ByVal parResizable As ScriptTool.EnumClass.WindowOpenResizable = ScriptTool.EnumClass.WindowOpenResizable.yes _
            )
            ' Delegates with encryption off; the window name defaults to Nothing and resizing to
            ' yes.
            Call OpenInWindows( _
                parTargetUrl, _
                parUrlParams, _
                parWindowName, _
                parResizable, _
                False _
            )
        End Sub

        '***** 傳遞參數開新視窗 *****
        Public Shared Sub OpenInWindows( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            ByVal parWindowName As String, _
            ByVal parResizable As ScriptTool.EnumClass.WindowOpenResizable, _
            ByVal parEncryptParams As Boolean _
        )
            Dim TargetUrl As String = ""

            '***** 合併開啟網址 *****
            TargetUrl = parTargetUrl
            ' Same "?" or "&" joining rule as in Redirect.
            If TargetUrl.IndexOf("?") < 0 Then
                TargetUrl &= "?"
            Else
                TargetUrl &= "&"
            End If

            '***** 加密參數 *****
            If parEncryptParams = True Then
                ' Same replacement by one MyParams value as in Redirect.
                parUrlParams = "MyParams=" + MyEncryptTools.UrlParamsEncryption.EncryptString(parUrlParams)
            End If

            '***** 傳遞參數 *****
            TargetUrl = TargetUrl & parUrlParams

            '***** 開啟視窗 *****
            ScriptTool.OpenPageInWindows(TargetUrl, parWindowName, parResizable, ScriptTool.EnumClass.WindowOpenScrollBars.yes, ScriptTool.EnumClass.WindowOpenMenuBar.yes, ScriptTool.EnumClass.WindowOpenToolBar.no, ScriptTool.EnumClass.WindowOpenStatus.no, ScriptTool.EnumClass.WindowOpenLocation.no)
        End Sub

        '***** 傳遞參數並於Frame顯示層呈現(不帶入加密參數) *****
        Public Shared Sub OpenInFrame( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            Optional ByVal parFrameName As String = Nothing _
        )
            ' Delegates with encryption off; the frame name defaults to Nothing.
            Call OpenInFrame( _
                parTargetUrl, _
                parUrlParams, _
                parFrameName, _
                False _
            )
        End Sub

        '***** 傳遞參數並於Frame顯示層呈現 *****
        Public Shared Sub OpenInFrame( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String, _
            ByVal parFrameName As String, _
            ByVal parEncryptParams As Boolean _
        )
            Dim TargetUrl As String = ""

            '***** 合併開啟網址 *****
            TargetUrl = parTargetUrl
            ' Same "?" or "&" joining rule as in Redirect.
            If TargetUrl.IndexOf("?") < 0 Then
                TargetUrl &= "?"
            Else
                TargetUrl &= "&"
            End If

            '***** 加密參數 *****
            If parEncryptParams = True Then
                ' Same replacement by one MyParams value as in Redirect.
                parUrlParams = "MyParams=" + MyEncryptTools.UrlParamsEncryption.EncryptString(parUrlParams)
            End If

            '***** 傳遞參數 *****
            TargetUrl = TargetUrl & parUrlParams

            '***** 開啟視窗 *****
            ScriptTool.OpenPageInFrame(TargetUrl, parFrameName)

        End Sub

    End Class


    '******************************
    '***** Server.Execute 執行 *****
    '******************************
    Public Class ExecuteUrlByGetMethod
        '***** 帶入參數執行目的網頁 *****
        Public Shared Sub Execute( _
            ByVal parTargetUrl As String, _
            ByVal parUrlParams As String _
        )
            Dim TargetUrl As String = ""

            '***** 合併開啟網址 *****
            TargetUrl = parTargetUrl
            ' Same "?" or "&" joining as RedirectUrlByGetMethod; the parameters are appended
            ' unencoded.
            If TargetUrl.IndexOf("?") < 0 Then
                TargetUrl &= "?"
            Else
                TargetUrl &= "&"
            End If

            '***** Server.Execute 該頁面 *****
            TargetUrl = TargetUrl & parUrlParams
            ' Server.Execute runs the target page inside the current request and writes its output
            ' into the current response at this point. Control then returns here, unlike a
            ' redirect.
            System.Web.HttpContext.Current.Server.Execute(TargetUrl)

        End Sub
    End Class

    '******************************
    '***** 取得網頁參數 *****
    '******************************
    Public Class GetUrlParams
        ''' <summary>
        ''' Both collections are cached per instance. GetUrlGetParams and GetUrlGetParam overwrite
        ''' the query one with Request.QueryString on every call.
        ''' </summary>
        Private objNVCGetParams As System.Collections.Specialized.NameValueCollection
        Private objNVCPostParams As System.Collections.Specialized.NameValueCollection

        '******************************
        '***** 建構子 *****
        '******************************
        Public Sub New()

        End Sub

        '******************************
        '***** 建構子 *****
        '******************************
        Public Sub New(ByVal parNVCParams As System.Collections.Specialized.NameValueCollection)
            ' Stores the given collection as the query values until a GET method replaces it.
            objNVCGetParams = parNVCParams
        End Sub

        '******************************
        '***** GET 方法 *****
        '******************************
        Public Function GetUrlGetParams() As System.Collections.Specialized.NameValueCollection
            objNVCGetParams = System.Web.HttpContext.Current.Request.QueryString
            Return objNVCGetParams
        End Function

        '******************************
        '***** GET 方法 *****
        '******************************
        Public Function GetUrlGetParam(ByVal parParamName As String) As String
            objNVCGetParams = GetUrlGetParams()
            ' The name is URL-decoded before lookup, so "my%20key" finds the key "my key". A
            ' missing key gives Nothing.
            Return objNVCGetParams(HttpUtility.UrlDecode(parParamName))
        End Function

        '******************************
        '***** POST 方法 *****
        '******************************
        Public Function GetUrlPostParam(ByVal parParamName As String) As String
            ' Request.Form is fetched only on first use and then reused by this instance.
            If objNVCPostParams Is Nothing Then
                objNVCPostParams = GetUrlPostParams()
            End If
            ' Returns Nothing when the form has no such field.
            Return objNVCPostParams(parParamName)
        End Function

        '******************************
        '***** POST 方法 *****
        '******************************
        Public Function GetUrlPostParams() As System.Collections.Specialized.NameValueCollection
            objNVCPostParams = System.Web.HttpContext.Current.Request.Form
            Return objNVCPostParams
        End Function

        '******************************
        '***** GET / POST 皆有 *****
        '******************************
        Public Function GetUrlParam(ByVal parParamName As String) As String
            Dim strParamValue As String

            ' Concatenating "" turns a missing value (Nothing) into "".
            strParamValue = GetUrlGetParam(parParamName) & ""
            ' In Visual Basic a string compared with Nothing is equal when it is "", so the form
            ' is consulted whenever the query value is missing or empty. With "?city=" and a
            ' posted city of TPE, the result is "TPE".
            If strParamValue = Nothing Then
                strParamValue = GetUrlPostParam(parParamName) & ""
            End If

            ' Never Nothing: a name absent from both the query and the form gives "".
            Return strParamValue
        End Function

        '******************************
        '***** 釋放資源 *****
        '******************************
        Public Sub Dispose()
            ' Only drops the cached references; the request collections themselves are unaffected.
            objNVCGetParams = Nothing
            objNVCPostParams = Nothing
        End Sub
    End Class

End Class
'End of Class


'********************************************************************************************************************************************************
'***** WebMsgBox 網頁對話方塊 *****
'********************************************************************************************************************************************************
''' <summary>
''' *** WebMsgBox ***
''' Created Date :  2008-08-22
''' Modify Date  :  2008-08-26
''' </summary>
''' <remarks></remarks>
Public Class WebMsgBox
    ''' <summary>
    ''' The private constructor leaves only the shared members usable.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One table for the whole application domain, shared by all requests. It maps the current
    ''' handler (the page instance) to its queue of pending messages, and an entry lives from that
    ''' page's first Show until its Unload. The synchronized wrapper serializes writers.
    ''' </summary>
    Private Shared m_executingPages As Hashtable = Hashtable.Synchronized(New Hashtable)

    ''' <summary>
    ''' Runs once per page at Unload and turns that page's queued messages into a script block.
    ''' </summary>
    Private Shared Sub ExecutingPage_Unload(ByVal sender As Object, ByVal e As EventArgs)
        If Not (m_executingPages Is Nothing) Then
            ' During Unload the current handler is the unloading page, so this finds the queue its
            ' Show calls filled.
            Dim objQueue As Queue = DirectCast(m_executingPages(HttpContext.Current.Handler), Queue)
            If Not (objQueue Is Nothing) Then
                Dim str As New System.Text.StringBuilder
                str.Append("<script language='javascript'>")

                Dim sMessage As String = ""
                ' The upper bound is read once before the first Dequeue, so the loop empties the
                ' whole queue in the order the messages arrived.
                For i As Integer = 1 To objQueue.Count
                    sMessage = CStr(objQueue.Dequeue())
                    ' Backslashes are escaped first so the backslashes added by the later
                    ' replacements are not doubled. CRLF becomes \n, and both quote kinds are
                    ' escaped before the text goes into a double-quoted literal. For example, say
                    ' "hi" becomes alert( "say \"hi\"" );.
                    sMessage = Trim(sMessage & "").Replace("\", "\\").Replace(vbCrLf, "\n").Replace("""", "\""").Replace("'", "\'")
                    str.Append("alert( """ & sMessage & """ );")
                Next
                str.Append("</script>")
                ' Dropping the entry releases the page from the shared table.
                m_executingPages.Remove(HttpContext.Current.Handler)

                ' Written during Unload, after the page has rendered, so the script follows the
                ' page's markup and shows one alert per message.
                HttpContext.Current.Response.Write(str.ToString)
            End If
        End If
    End Sub

    Public Shared Sub Show(ByVal sMessage As String)
        ' The first message for a page creates its queue and hooks Unload once; later messages
        ' only enqueue, so the handler fires once per page.
        If Not m_executingPages.Contains(HttpContext.Current.Handler) Then
            ' If the handler is not a Page the cast throws; if there is no handler, the message is
            ' dropped.
            Dim objPage As Page = CType(HttpContext.Current.Handler, Page)
            If Not (objPage Is Nothing) Then
                Dim objQueue As New Queue
                objQueue.Enqueue(sMessage)
                m_executingPages.Add(HttpContext.Current.Handler, objQueue)
                AddHandler objPage.Unload, New EventHandler(AddressOf ExecutingPage_Unload)
            End If
        Else
            Dim objQueue As Queue = DirectCast(m_executingPages(HttpContext.Current.Handler), Queue)
            objQueue.Enqueue(sMessage)
        End If
    End Sub

    Public Shared Sub Show(ByVal parMessage As String, ByVal parPage As Page)
        ' Only backslashes, CRLF and single quotes are escaped, because this text sits inside a
        ' single-quoted literal.
        Dim strMessage As String = (parMessage & "").Replace("\", "\\").Replace(vbCrLf, "\n").Replace("'", "\'")
        ' The script is registered with the page under type Page and key "alter". ScriptManager
        ' keeps only the first block with a given type and key, so a second call on the same page
        ' in one request shows nothing.
        System.Web.UI.ScriptManager.RegisterClientScriptBlock(parPage, GetType(Page), "alter", "<script>" & "alert('" & strMessage & "');" & "</script>", False)
    End Sub


    ''' <summary>
    ''' Queues like Show(sMessage), with the number in a bracketed prefix: 12 and "Save failed" give
    ''' "【錯誤號碼：12】Save failed".
    ''' </summary>
    Public Shared Sub Show(ByVal sMessage As String, ByVal parMyMsgNo As Integer)
        If Not m_executingPages.Contains(HttpContext.Current.Handler) Then
            Dim objPage As Page = CType(HttpContext.Current.Handler, Page)
            If Not (objPage Is Nothing) Then
                Dim objQueue As New Queue
                objQueue.Enqueue("【錯誤號碼：" & CStr(parMyMsgNo) & "】" & sMessage)
                m_executingPages.Add(HttpContext.Current.Handler, objQueue)
                AddHandler objPage.Unload, New EventHandler(AddressOf ExecutingPage_Unload)
            End If
        Else
            Dim objQueue As Queue = DirectCast(m_executingPages(HttpContext.Current.Handler), Queue)
            objQueue.Enqueue("【錯誤號碼：" & CStr(parMyMsgNo) & "】" & sMessage)
        End If
    End Sub

    ''' <summary>
    ''' Queues exactly like the overload above, into the same per-page queue.
    ''' </summary>
    Public Shared Sub Show(ByVal sMessage As String, ByVal parMyMsgNo As Integer, ByVal parSqlCn As System.Data.SqlClient.SqlConnection)
        If Not m_executingPages.Contains(HttpContext.Current.Handler) Then
            Dim objPage As Page = CType(HttpContext.Current.Handler, Page)
            If Not (objPage Is Nothing) Then
                Dim objQueue As New Queue
                objQueue.Enqueue("【錯誤號碼：" & CStr(parMyMsgNo) & "】" & sMessage)
                m_executingPages.Add(HttpContext.Current.Handler, objQueue)
                AddHandler objPage.Unload, New EventHandler(AddressOf ExecutingPage_Unload)
            End If
        Else
            Dim objQueue As Queue = DirectCast(m_executingPages(HttpContext.Current.Handler), Queue)
            objQueue.Enqueue("【錯誤號碼：" & CStr(parMyMsgNo) & "】" & sMessage)
        End If
    End Sub

    '***** 建立錯誤訊息資料表 *****
    Private Shared Sub CreateMsgTable(Optional ByVal parSqlCn As System.Data.SqlClient.SqlConnection = Nothing)
        ' Builds one batch holding two CREATE TABLE statements: a main table keyed by errDataNo,
        ' and a detail table keyed by errDataNo and errAnsNo.
        Dim strExecSql As String = ""

        '***** 建立資料表 *****
        '***** 主檔 *****
        strExecSql = "CREATE TABLE [dbo].[sysErrMsgMain]( " & vbCrLf & _
                "       [errDataNo] [int] NOT NULL" & vbCrLf & _
                "       , [errMsgNum] [varchar](10) NULL" & vbCrLf & _
                "       , [errMsg] [varchar](2000) NULL" & vbCrLf & _
                "       , [errMethodName] [varchar](50) NULL" & vbCrLf & _
                "       , [errCateCode] [varchar](5) NULL" & vbCrLf & _
                "       , CONSTRAINT [PK_sysErrMsgMain] PRIMARY KEY CLUSTERED " & vbCrLf & _
                "       (" & vbCrLf & _
                "           [errDataNo](Asc)" & vbCrLf & _
                "        )" & vbCrLf & _
                "       ) ON [PRIMARY]" & vbCrLf

        '***** 明細檔 *****
        strExecSql = strExecSql & " CREATE TABLE [dbo].[sysErrMsgDtl]( " & vbCrLf & _
                "       , [errDataNo] [int] NOT NULL " & vbCrLf & _
                "       , [errAnsNo] [int] NOT NULL " & vbCrLf & _
                "       , [errAnsContent] [varchar](3000) NULL " & vbCrLf & _
                "       , CONSTRAINT [PK_sysErrMsgDtl] PRIMARY KEY CLUSTERED  " & vbCrLf & _
                "       ( " & vbCrLf & _
                "           [errDataNo] ASC " & vbCrLf & _
                "           , [errAnsNo](Asc) " & vbCrLf & _
                "          ) " & vbCrLf & _
                "       ) ON [PRIMARY] " & vbCrLf

        ' Runs the batch without parameters on the given connection. GetDBExec opens the
        ' connection if it is closed and closes it again afterwards.
        Call MyDBTools.DBSQLTool.GetDBExec(strExecSql, Nothing, parSqlCn)

    End Sub

    '***** 新增訊息 *****
    Private Sub InsertMsgTable( _
        ByVal parErrNum As String, _
        ByVal parErrMsg As String, _
        ByVal parErrMethodName As String, _
        ByVal parErrCateCode As String, _
        Optional ByVal parSqlCn As System.Data.SqlClient.SqlConnection = Nothing _
    )
        Dim strExecSql As String = ""
        ' Holds the four parameters so the values reach SQL Server as parameters instead of being
        ' spliced into the statement text.
        Dim objParamCol As New MyDBTools.DBBaseTool.ParameterCollection

        '***** SQL語法 *****
        strExecSql = " Insert Into sysErrMsgMain (" & vbCrLf & _
            "       errMsgNum, errMsg, errMethodName, errCateCode" & vbCrLf & _
            "   ) " & vbCrLf & _
            "   Values(" & vbCrLf & _
            "       @parErrMsgNum, @parErrMsg, @parErrMethodName, @parErrCateCode" & vbCrLf & _
            "   )"

        '***** 參數 *****
        objParamCol.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parErrMsgNum", parErrNum, SqlDbType.VarChar))
        ' GetSqlParameter stores Nothing as DBNull, so a missing message is inserted as NULL.
        objParamCol.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parErrMsg", parErrMsg, SqlDbType.VarChar))
        objParamCol.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parErrMethodName", parErrMethodName, SqlDbType.VarChar))
        objParamCol.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parErrCateCode", parErrCateCode, SqlDbType.VarChar))

        Try
            Call MyDBTools.DBSQLTool.GetDBExec(strExecSql, objParamCol, parSqlCn)

        Catch ex As Data.SqlClient.SqlException
            ' SQL Server error 208 means an invalid object name, here a missing sysErrMsgMain. The
            ' tables are then created and this method calls itself to retry the insert.
            If ex.Number = 208 Then
                Call CreateMsgTable(parSqlCn)
                Call InsertMsgTable(parErrNum, parErrMsg, parErrMethodName, parErrCateCode, parSqlCn)
            Else
                ' Any other SQL error is rethrown with its original stack trace.
                Throw
            End If

        Catch ex As Exception
            ' Non-SQL exceptions are rethrown unchanged, just as if they had not been caught.
            Throw

        End Try


    End Sub

End Class
