Imports System.IO

' A new empty folder under the temp folder for one test.
Public Module TestFolder
    Public Function Create() As String
        Dim l_Folder As String = Path.Combine(Path.GetTempPath(), "RALVONO.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(l_Folder)
        Return l_Folder
    End Function
End Module
