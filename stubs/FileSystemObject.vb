' Stand-in for Windows' Scripting.FileSystemObject, the Scripting Runtime's COM class, which is not
' to be had without COM. CreateObject("Scripting.FileSystemObject") finds it by its ProgId. It holds
' only what the program calls: CopyFolder.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    ''' <summary>
    ''' Creates destination and copies every file and sub-folder of source into it, recursively,
    ''' overwriting the files that are already there.
    ''' </summary>
    Public Sub CopyFolder(ByVal source As String, ByVal destination As String)
        Directory.CreateDirectory(destination)
        For Each sourceFile As String In Directory.GetFiles(source)
            File.Copy(sourceFile, Path.Combine(destination, Path.GetFileName(sourceFile)), True)
        Next
        For Each sourceFolder As String In Directory.GetDirectories(source)
            CopyFolder(sourceFolder, Path.Combine(destination, Path.GetFileName(sourceFolder)))
        Next
    End Sub

End Class
