' Stand-in for the VB run-time library's GetObject, in the one form Form1 calls: Mono's
' run-time library binds no moniker. As on Windows, the moniker's prefix before ':' names
' the class by its ProgId, and CreateObject makes it. Standing in Form1's own namespace,
' it is found ahead of Microsoft.VisualBasic's.
Friend Module Monikers

    Public Function GetObject(ByVal PathName As String) As Object
        Return CreateObject(Strings.Left(PathName, InStr(PathName, ":") - 1))
    End Function
End Module
