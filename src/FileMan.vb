Imports System.IO

Public Class FileMan
    Public localPath As String = ""

    Public Sub New(path)
        localPath = path
    End Sub

    ''' <summary>
    ''' Returns only files written strictly after lastProcessedFileDateTime, oldest first. Any
    ''' error, such as a missing folder, yields an empty list instead of an exception.
    ''' </summary>
    Public Function CheckForNewFile(ByVal fileType As String, ByVal ExcludedFiles As String, ByVal lastProcessedFileDateTime As DateTime) As List(Of FileSystemInfo)

        Dim fileList As New List(Of FileSystemInfo)

        Try
            Dim directoryInfo As DirectoryInfo = New DirectoryInfo(localPath)

            If directoryInfo IsNot Nothing Then
                ' Both tests are substring matches: f.Extension must be non-empty and occur within
                ' fileType (".csv" inside ".csv;.txt"), and a name is skipped if it occurs anywhere
                ' in ExcludedFiles.
                fileList = directoryInfo.GetFileSystemInfos("*.*").Where(Function(f) (f.Extension <> "" And fileType.Contains(f.Extension) And (f.Attributes And FileAttributes.Directory) <> FileAttributes.Directory And (f.LastWriteTime > lastProcessedFileDateTime) And (Not ExcludedFiles.Contains(f.Name)))).OrderBy(Function(f) f.LastWriteTime).ToList
                If fileList Is Nothing Then fileList = New List(Of FileSystemInfo)
            End If

        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try

        Return fileList
    End Function

    Public Function ReadAllBytes(ByVal filenamepath As String) As Byte()
        Return File.ReadAllBytes(filenamepath)
    End Function

    Public Sub ReadBinaryII(ByVal file_name As String)

        ' Name of binary file

        Dim binary_fi As New FileInfo(file_name)

        Dim numBytes As Integer = binary_fi.Length

        Dim fs As New FileStream(file_name, FileMode.Open)

        ' Create a new binary reader to read the file.   

        Dim br As New BinaryReader(fs)

        ' Set the seek pointer to the beginning of the stream.   

        fs.Position = 0

        Dim data As Byte() = br.ReadBytes(numBytes)

        ' Using the binary reader, read from the file until   

        ' you reach the end of the file.   

        br.Close()

        fs.Dispose()

    End Sub

End Class
