' Makes each request from this WebClient give up after five seconds.
Option Strict On
Imports System.Net
Public Class WebClientWithTimeout
    Inherits WebClient

    Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
        Dim w = MyBase.GetWebRequest(address)
        ' WebRequest.Timeout is in milliseconds, so 5000 means five seconds.
        w.Timeout = 5000
        Return w
    End Function
End Class
