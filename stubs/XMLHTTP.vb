' Stand-in for the COM object Microsoft.XMLHTTP, which Windows alone has: a synchronous
' HTTP request made with the framework's HttpClient.
Imports System.Net.Http

<System.Runtime.InteropServices.ProgId("Microsoft.XMLHTTP")>
Public Class XMLHTTP

    Private request As HttpRequestMessage
    Private response As HttpResponseMessage

    Public ReadOnly Property ReadyState As Integer
        Get
            Return If(response Is Nothing, 1, 4)
        End Get
    End Property

    Public Sub Open(ByVal method As String, ByVal url As String, ByVal async As Boolean, ByVal user As String, ByVal password As String)
        request = New HttpRequestMessage(New HttpMethod(method), url)
        response = Nothing
    End Sub

    Public Sub setRequestHeader(ByVal header As String, ByVal value As String)
        request.Headers.TryAddWithoutValidation(header, value)
    End Sub

    ' Waits for the whole response; a failed connection throws.
    Public Sub Send()
        Using client As New HttpClient()
            response = client.SendAsync(request).GetAwaiter().GetResult()
        End Using
    End Sub

    Public Function getAllResponseHeaders() As String
        Dim lines As New List(Of String)
        For Each header In response.Headers.Concat(response.Content.Headers)
            lines.Add(header.Key & ": " & String.Join(", ", header.Value))
        Next
        Return String.Join(vbCrLf, lines)
    End Function
End Class
