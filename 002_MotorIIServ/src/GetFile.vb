''' <summary>
''' Reads a whole file into a byte array, joining folder and file name with Path.Combine; any
''' exception while opening or reading returns Nothing instead of propagating.
''' </summary>
Public Class GetFile

    Public Function ReadVirtualFile(ByVal VirtualPath As String, ByVal FileName As String) As Byte()
        Return ReadFile(System.IO.Path.Combine(VirtualPath, FileName))
    End Function


    Private Shared Function ReadFile(ByVal FilePath As String) As Byte()
        Dim myFile As System.IO.FileStream = Nothing
        Try
            myFile = System.IO.File.Open(FilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)

            Dim FileSize As Long = myFile.Length

            ' now get the bytes from myFileStream object 
            Dim Content(CInt(FileSize - 1)) As Byte
            myFile.Read(Content, 0, CInt(FileSize))

            Return Content
        Catch ex As Exception

            Return Nothing
        Finally
            If Not myFile Is Nothing Then
                myFile.Close()
            End If
        End Try
    End Function

End Class
