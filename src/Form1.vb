''' <summary>
''' Fetches the current time from a web server's Date response header and saves it to an INI file
''' next to the executable. On load, Button1_Click pings the host through WMI and then sends an
''' uncached, blocking GET request. It cuts the date text out of the response headers, puts it in
''' cserver, and calls Button2_Click to store it under section nettime, key cserver, before closing
''' the form. Button3 reads the stored value back, and GetINI and WriteINI wrap the kernel32 ANSI
''' profile functions.
''' </summary>
Public Class Form1

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim headers
        Dim iPos
        Dim ObjQuery, objItem
        '----------------------------------------------------------------
        Dim sUrl As Object = "http://www.163.com"
        If sUrl <> "" Then
            ' Mid from position 8 drops the seven-character scheme prefix, leaving the host name
            ' for Win32_PingStatus; only the first result is checked, and a null or nonzero
            ' StatusCode ends the handler before any HTTP request.
            ObjQuery = GetObject("winmgmts:\\.\root\cimv2").ExecQuery("Select * From Win32_PingStatus Where Address = '" & Mid(sUrl, 8) & "'")
            For Each objItem In ObjQuery
                If IsDBNull(objItem.StatusCode) OrElse objItem.StatusCode <> 0 Then
                    Exit Sub
                Else
                    Exit For
                End If
            Next
        End If

        '----------------------------------------------------------------
        Dim objHttp
        objHttp = CreateObject("Microsoft.XMLHTTP")
        With objHttp
            ' The False argument makes Send block until the response arrives, so readyState 4
            ' afterwards means the request completed.
            .Open("Get", sUrl, False, "", "")
            ' These headers ask for a fresh response rather than a cached one, so the Date header
            ' reflects the server's current time.
            .setRequestHeader("If-Modified-Since", "0")
            .setRequestHeader("Cache-Control", "no-cache")
            .setRequestHeader("Connection", "close")
            .Send()
            If .Readystate <> 4 Then
            Else
                headers = .getAllResponseHeaders()
                ' Keeps the text after the first comma following "date:", trimmed, up to " GMT",
                ' which drops the weekday name and the zone suffix.
                iPos = InStr(1, headers, "date:", CompareMethod.Text)
                If iPos > 0 Then
                    iPos = InStr(iPos, headers, ",", CompareMethod.Text)
                    headers = Trim(Mid(headers, iPos + 1))
                    iPos = InStr(1, headers, " GMT", CompareMethod.Text)
                    headers = Strings.Left(headers, iPos - 1)
                    cserver.Text = headers
                    ' Saves the value to the INI file before the form closes.
                    Button2_Click(Button2, EventArgs.Empty)
                    Me.Close()
                End If
                objHttp = Nothing
                objItem = Nothing
                ObjQuery = Nothing
            End If
        End With
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            Dim path As String = Application.StartupPath & "\netcfg.ini"
            ' WritePrivateProfileString returns zero on failure, so that case and any exception
            ' both show an error box.
            If WriteINI("nettime", "cserver", cserver.Text, path) = 0 Then MsgBox("错误！！！！")
        Catch ex As Exception
            MsgBox("错误！！！！")
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            Dim path As String = Application.StartupPath & "\netcfg.ini"
            ' Shows the supplied default when the file or key is absent.
            MsgBox(GetINI("nettime", "cserver", "123", path))
        Catch ex As Exception
            MsgBox("错误！！！！")
        End Try
    End Sub

    Public Function GetINI(ByVal Section As String, ByVal KeyName As String, _
                ByVal lpDefault As String, ByVal FileName As String) As String
        Dim buffer As String

        buffer = LSet(buffer, 256)
        GetPrivateProfileString(Section, KeyName, lpDefault, buffer, Len(buffer), FileName)
        GetINI = Strings.Left(buffer, InStr(buffer, Chr(0)) - 1)
    End Function

    Public Function WriteINI(ByVal Section As String, ByVal KeyName As String, _
                ByVal Value As String, ByVal FileName As String) As Long
        WriteINI = WritePrivateProfileString(Section, KeyName, Value, FileName)
    End Function


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs the whole fetch-and-save sequence as soon as the form loads.
        Button1_Click(Button1, EventArgs.Empty)
    End Sub
End Class
