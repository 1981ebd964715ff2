Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text

' Runs as the README's test command runs it: under an X display, with the hosts file beside
' this one pointing www.163.com at 127.0.0.1.
Public Class Form1Tests

    ' The path as Form1 names it, and the same file as this machine names it.
    Private ReadOnly FormPath As String = Application.StartupPath & "\netcfg.ini"
    Private ReadOnly IniFile As String = Path.Combine(Application.StartupPath, "netcfg.ini")

    ' Raises an event of a control that is not shown, as PerformClick does not: showing Form1
    ' would fetch the network time.
    Private Shared Sub Raise(ByVal control As Control, ByVal method As String)
        ' The On methods are protected, so NonPublic Or Instance is needed to reach them on the
        ' control's runtime type; each call passes EventArgs.Empty as the event's argument.
        control.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub SavedValueComesBackFromGetINI()
        ' Starts the save with no file present; File.Delete does nothing when the file is absent.
        File.Delete(IniFile)
        Using form As New Form1()
            form.cserver.Text = "15 Dec 2026 10:20:30"
            ' The click stores cserver's text in the file; GetINI then reads it back, with "123"
            ' as the fallback.
            Raise(form.Button2, "OnClick")
            Assert.Equal("15 Dec 2026 10:20:30", form.GetINI("nettime", "cserver", "123", FormPath))
        End Using
    End Sub

    <Fact>
    Public Sub SecondSaveReplacesTheFirstAndKeepsOtherLines()
        ' Seeds a cserver key in another section and a NetTime header that differs from nettime
        ' only in case, followed by a blank line and a later section.
        File.WriteAllLines(IniFile, {"[other]", "cserver=a", "[NetTime]", "keep=1", "", "[last]"})
        Using form As New Form1()
            form.cserver.Text = "first"
            Raise(form.Button2, "OnClick")
            form.cserver.Text = "second"
            Raise(form.Button2, "OnClick")
            ' Only one cserver line is added to NetTime, placed after keep=1 and before the blank
            ' line, and it holds the second value; the header keeps its case and [other]'s cserver
            ' is untouched.
            Assert.Equal({"[other]", "cserver=a", "[NetTime]", "keep=1", "cserver=second", "", "[last]"}, File.ReadAllLines(IniFile))
            Assert.Equal("second", form.GetINI("nettime", "cserver", "123", FormPath))
        End Using
    End Sub

    <Fact>
    Public Sub AbsentFileOrKeyGivesTheDefault()
        Using form As New Form1()
            File.Delete(IniFile)
            Assert.Equal("123", form.GetINI("nettime", "cserver", "123", FormPath))
            File.WriteAllLines(IniFile, {"[other]", "cserver=a", "[nettime]", "keep=1"})
            ' A cserver key under another section does not count, so the default comes back.
            Assert.Equal("123", form.GetINI("nettime", "cserver", "123", FormPath))
        End Using
    End Sub

    ' Answers one request on 127.0.0.1 port 80 with the given text.
    Private Shared Function Serve(ByVal answer As String) As Task
        Dim listener As New TcpListener(IPAddress.Loopback, 80)
        ' Listening starts before the task runs, so the form's request cannot arrive before the
        ' socket is open.
        listener.Start()
        Return Task.Run(
            Sub()
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim request As New StringBuilder()
                    Dim buffer(4095) As Byte
                    ' Reads until the blank line that ends the request headers; any body is not
                    ' read.
                    Do
                        request.Append(Encoding.ASCII.GetString(buffer, 0, stream.Read(buffer, 0, buffer.Length)))
                    Loop Until request.ToString().Contains(vbCrLf & vbCrLf)
                    Dim bytes As Byte() = Encoding.ASCII.GetBytes(answer)
                    stream.Write(bytes, 0, bytes.Length)
                End Using
                ' Frees port 80 so the next test can listen on it.
                listener.Stop()
            End Sub)
    End Function

    <Fact>
    Public Sub ServerDateIsSavedAndTheFormCloses()
        File.Delete(IniFile)
        ' From "Tue, 15 Dec 2026 10:20:30 GMT" the file is expected to hold "15 Dec 2026
        ' 10:20:30", without the weekday and zone.
        Dim server As Task = Serve("HTTP/1.1 200 OK" & vbCrLf & "Date: Tue, 15 Dec 2026 10:20:30 GMT" & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
        Dim form As New Form1()
        ' Windows raises Load before the form is visible.
        Raise(form, "OnLoad")
        ' Wait returns False after 10 seconds, so a request that never comes fails the test
        ' instead of hanging.
        Assert.True(server.Wait(10000))
        ' The form has closed itself after saving, so no Using disposes it.
        Assert.True(form.IsDisposed)
        Assert.Equal({"[nettime]", "cserver=15 Dec 2026 10:20:30"}, File.ReadAllLines(IniFile))
    End Sub

    <Fact>
    Public Sub AnswerWithoutDateLeavesTheFileUnwrittenAndTheFormOpen()
        File.Delete(IniFile)
        Dim server As Task = Serve("HTTP/1.1 404 Not Found" & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
        Using form As New Form1()
            ' Show raises Load, which makes the request.
            form.Show()
            Assert.True(server.Wait(10000))
            Assert.False(form.IsDisposed)
            ' An answer without a Date header leaves no file behind.
            Assert.False(File.Exists(IniFile))
        End Using
    End Sub
End Class
