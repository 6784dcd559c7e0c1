' Stand-in for Windows' Scripting Runtime (COM ProgId "Scripting.FileSystemObject"),
' which has no COM here. It holds only the member the two boxes call, and answers
' from the real file system.
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    Public Function FileExists(ByVal FileSpec As String) As Boolean
        Return System.IO.File.Exists(FileSpec)
    End Function

End Class
