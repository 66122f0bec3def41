' Wraps cookie handling for the current HTTP request. Cookies are written and expired through the
' response and read from the request, and every member depends on HttpContext.Current being
' available.
Imports System.Web

Public Class CookiesTool
    ''' <summary>
    ''' 增加Cookie
    ''' </summary>
    ''' <param name="parName">Cookie名</param>
    ''' <param name="parValue">Cookie值</param>
    ''' <param name="parExpireDays">有效期幾天</param>
    ''' <remarks></remarks>
    Public Shared Sub AddCookies(ByVal parName As String, ByVal parValue As String, Optional ByVal parExpireDays As Integer = 1)
        Dim Cookie As New HttpCookie(parName, parValue)
        ' Expiry is counted from the server's local clock. The default of 1 gives a one-day
        ' cookie, and 0 or a negative count gives one that is already expired.
        Cookie.Expires = DateTime.Now.AddDays(parExpireDays)
        HttpContext.Current.Response.Cookies.Add(Cookie)
    End Sub

    ''' <summary>
    ''' 删除Cookie
    ''' </summary>
    ''' <param name="parName">Cookie名</param>
    ''' <remarks></remarks>
    Public Shared Sub DelCookies(ByVal parName As String)
        Dim Cookie As HttpCookie = HttpContext.Current.Request.Cookies(parName)
        ' Only a cookie the browser actually sent can be removed. Setting its expiry a year in the
        ' past and sending it back in the response makes the browser discard it.
        If Not Cookie Is Nothing Then
            Cookie.Expires = DateTime.Now.AddDays(-365)
            HttpContext.Current.Response.Cookies.Add(Cookie)
        End If
    End Sub

    ''' <summary>
    ''' 读取Cookie值
    ''' </summary>
    ''' <param name="parName">Cookie名</param>
    ''' <returns>Cookies值</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCookiesValue(ByVal parName As String) As String
        Dim Cookie As HttpCookie = HttpContext.Current.Request.Cookies(parName)
        If Not Cookie Is Nothing Then
            Return Cookie.Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 判断是否支持Cookies
    ''' </summary>
    ''' <returns>布尔值</returns>
    ''' <remarks></remarks>
    Public Shared Function SupportCookies() As Boolean
        ' Reports the browser-capability flag for cookie support, not whether this request carried
        ' any cookies.
        Return HttpContext.Current.Request.Browser.Cookies
    End Function

End Class
