' Static file-system helpers: they create the folder at CApplication.TempPath, split backslash
' paths into directory, name or extension, launch a URL or file through the shell, delete files
' whose names hold some text, and read a file into a byte array. The methods share no state and
' need no call order. CreateTempFolder and DeleteFiles swallow errors silently, while FileToByte
' shows the message and returns Nothing.
Imports System.Data.OleDb
Imports System.IO
Public Class CInputOutput
    Public Shared Sub CreateTempFolder()
        Try
            If Not System.IO.Directory.Exists(CApplication.TempPath) Then
                System.IO.Directory.CreateDirectory(CApplication.TempPath)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Function GetDirectoryName(Input As String) As String
        ' Keeps every segment but the last, each followed by a backslash, so "C:\a\b.txt" gives
        ' "C:\a\"; input with no backslash leaves the loop empty and returns Nothing.
        Dim DirectorySplit() As String = Strings.Split(Input, "\")

        Dim i As Integer = 0
        Dim Result As String = Nothing
        For i = 0 To DirectorySplit.Length - 2
            Result += DirectorySplit(i) + "\"
        Next

        Return Result
    End Function

    Public Shared Function GetDirectoryPath(ByVal Path As String) As String
        ' Drops characters from the end until a backslash is last, so the input must contain one.
        While Not Path.EndsWith("\")
            Path = Path.Remove(Path.Length - 1, 1)
        End While

        Return Path
    End Function

    Public Shared Function GetFileExtension(ByVal Path As String) As String
        If Not Path.Contains(".") Then
            Return Nothing
        End If

        Dim Temp() As String = Strings.Split(Path, ".")
        If Temp.Length > 1 Then
            Return Temp(Temp.Length - 1)
        End If

        Return Nothing
    End Function

    Public Shared Function GetFileNameOnly(ByVal Path As String, Optional WithExtension As Boolean = False) As String
        Dim Temp() As String = Strings.Split(Path, "\")

        If WithExtension = True Then
            Return Temp(Temp.Length - 1)
        Else
            ' Takes the text before the first dot, so "a.b.txt" gives "a".
            Return Strings.Split(Temp(Temp.Length - 1), ".")(0)
        End If
    End Function

    Public Shared Sub RunURL(ByVal URL As String)
        System.Diagnostics.Process.Start(URL)
    End Sub

    Public Shared Sub DeleteFiles(ByVal DirectoryPath As String, ByVal ContainsFileText As String)
        Dim FileDirectory() As String = Directory.GetFiles(DirectoryPath)
        For i As Integer = 0 To FileDirectory.Length - 1
            ' Each file gets its own Try, so one failed delete does not stop the rest; the match
            ' is case-sensitive and checks the file name only.
            Try
                If File.Exists(FileDirectory(i)) AndAlso Path.GetFileName(FileDirectory(i)).Contains(ContainsFileText) Then
                    File.Delete(FileDirectory(i))
                End If
            Catch : End Try
        Next
    End Sub

    Public Shared Function FileToByte(ByVal Filename As String) As Byte()
        Dim Result As Byte() = Nothing
        Try
            ' Files of 2 GB or more overflow CInt, which lands in the Catch and returns Nothing;
            ' Using closes the file on that path too.
            Using fs As FileStream = New FileStream(Filename, FileMode.Open, FileAccess.Read)
                Result = New Byte(CInt(fs.Length()) - 1) {}
                fs.Read(Result, 0, fs.Length)
            End Using
        Catch ex As Exception
            Result = Nothing
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
        Return Result
    End Function

End Class
