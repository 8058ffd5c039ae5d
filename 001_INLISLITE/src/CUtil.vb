' Shared helpers for whitespace cleanup, error reporting, daily logging, loose boolean parsing and
' SHA-1 hex hashing. RaiseMessage may show a message box, stores the text in
' CApplication.CurrentErrorMessage and then logs it through CreateLog. RaiseMessageNoMessage only
' stores the text. CreateLog relies on CApplication.LogPath and LogExt being set.
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.IO


Public Class CUtil

    Public Shared Function CollapseSpaces(ByVal value As String) As String
        Dim result As String = Regex.Replace(value, "\s+", " ") ' turn whitespace into single spaces

        'if string only has space(s), replace it to empty string
        result = result.Trim

        ' After the collapse and trim, a lone dash or dash-comma counts as empty, so "  -,  "
        ' becomes "".
        If result = "-" OrElse result = "-," OrElse result = "-, " Then
            result = ""
        End If
        Return result
    End Function

    Shared Sub RaiseMessage(ByVal MessageContent As String)

        If CApplication.IsShowErrorMessage Then
            MsgBox(MessageContent)
        End If

        CApplication.CurrentErrorMessage = MessageContent

        CreateLog(MessageContent)
    End Sub

    Shared Sub RaiseMessageNoMessage(ByVal MessageContent As String)

        CApplication.CurrentErrorMessage = MessageContent

    End Sub

    Shared Sub CreateLog(ByVal LogEntry As String)
        Dim FilePath As String
        Dim LogDir As String

        ' Any failure in creating the folder or writing the file is swallowed, so logging never
        ' throws to the caller.
        Try

            LogDir = CApplication.LogPath

            If Not (System.IO.Directory.Exists(CApplication.LogPath)) Then
                System.IO.Directory.CreateDirectory(CApplication.LogPath)
            End If

            ' The file name is the current date in yyyyMMdd form, so all entries from one day go
            ' to one file.
            FilePath = (LogDir & "\" & Format(Now.Date, "yyyyMMdd") & "." & CApplication.LogExt)

            LogEntry = Format(Now, "yyyy-MM-dd HH:mm:ss") & " : " & LogEntry & "***" & vbNewLine

            System.IO.File.AppendAllText(FilePath, LogEntry)

            Application.DoEvents()
            Exit Sub
        Catch ex As Exception
        End Try

    End Sub


    Shared Function ConvertToBoolean(ByVal Value As Object) As Boolean

        If Value Is Nothing OrElse String.IsNullOrEmpty(Value.ToString()) Then
            Return False
        End If

        ' Only Nothing, empty text, "false" in any letter case, or "0" give False; any other text,
        ' such as "no", gives True.
        If Value.ToString().ToLower() = "false" OrElse Value.ToString() = "0" Then
            Return False
        Else
            Return True
        End If

    End Function


    Shared Function getSHA1Hash(ByVal strToHash As String) As String

        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim bytesToHash() As Byte

        ' ASCII encoding turns any non-ASCII character into '?' before hashing.
        bytesToHash = System.Text.Encoding.ASCII.GetBytes(strToHash)

        bytesToHash = sha1Obj.ComputeHash(bytesToHash)

        Dim strResult As String = ""

        For Each b As Byte In bytesToHash
            ' Each byte becomes two lowercase hex digits, so the result is always 40 characters
            ' long.
            strResult += b.ToString("x2")
        Next

        Return strResult

    End Function

End Class
