' Stand-in for the maker's MyEncryptTools component, which is not in this repository: only the
' member that src/ calls. The text is protected with the application's machine key and made safe
' for a URL, so MachineKey.Unprotect(HttpServerUtility.UrlTokenDecode(x), "MyParams") reads it back.
Imports System.Web

Namespace MyEncryptTools
    Public Class UrlParamsEncryption
        Public Shared Function EncryptString(ByVal parText As String) As String
            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(parText & "")
            Return HttpServerUtility.UrlTokenEncode(Security.MachineKey.Protect(bytes, "MyParams"))
        End Function
    End Class
End Namespace
