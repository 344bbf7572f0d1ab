' Stand-in for the Windows Shell's automation library (Shell32), a COM library that Mono does not
' have: only the members that ServerSettings calls. NameSpace opens a folder or a .zip file, and
' CopyHere of a .zip's items unpacks them into the folder.
Imports System.IO
Imports System.IO.Compression

Namespace Shell32
    Public Class Shell
        Public Function [NameSpace](path As String) As Folder
            If Directory.Exists(path) OrElse File.Exists(path) Then Return New Folder With {.Items = path}
            Return Nothing
        End Function
    End Class

    Public Class Folder
        ''' <summary>The folder's or .zip file's path, standing for all the items in it.</summary>
        Public Property Items As String

        Public Sub CopyHere(source As String, options As Integer)
            ZipFile.ExtractToDirectory(source, Items)
        End Sub
    End Class
End Namespace
