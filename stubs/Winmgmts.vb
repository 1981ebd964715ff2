' Stand-in for WMI (ProgId winmgmts), which is Windows' own: ExecQuery answers the one query
' Form1 makes, "Select * From Win32_PingStatus Where Address = '...'", with a real ping.
Imports System.Net.NetworkInformation

<System.Runtime.InteropServices.ProgId("winmgmts")>
Public Class Winmgmts

    Public Function ExecQuery(ByVal query As String) As PingStatus()
        Dim address As String = Split(query, "'")(1)
        Return {New PingStatus(address)}
    End Function
End Class

Public Class PingStatus

    ' 0 on success, the IP status code otherwise (11010 for a time-out), Null where the
    ' address can't be resolved, as WMI gives it.
    Public ReadOnly StatusCode As Object

    Public Sub New(ByVal address As String)
        Try
            Dim reply As PingReply = New Ping().Send(address)
            StatusCode = CInt(reply.Status)
        Catch ex As Exception
            StatusCode = DBNull.Value
        End Try
    End Sub
End Class
