''' <summary>
''' Keeps process-wide shared state: the current error text, a flag that starts as True, and the
''' log, temp and three connection-settings paths. Each path is the program folder plus a fixed
''' name, so LogPath is e.g. C:\App\Log. GetApplicationDirectoryPath adds the separator when
''' BaseDirectory lacks one.
''' </summary>
Public Class CApplication

    Public Shared CurrentErrorMessage As String = Nothing
    Public Shared IsShowErrorMessage As Boolean = True

    Public Shared LogPath As String = GetApplicationDirectoryPath() & "Log"
    Public Shared LogExt As String = "log"
    Public Shared TempPath As String = GetApplicationDirectoryPath() & "Temp"

    Public Shared ApplicationConnectionPathMySQL1 As String = GetApplicationDirectoryPath() & "ConnectionMySQL1.cfg"
    Public Shared ApplicationConnectionPathMySQL2 As String = GetApplicationDirectoryPath() & "ConnectionMySQL2.cfg"
    Public Shared ApplicationConnectionPathMsSQL As String = GetApplicationDirectoryPath() & "ConnectionMsSQL.cfg"

    ''' <summary>
    ''' The program's folder, ending in a separator.
    ''' </summary>
    Public Shared Function GetApplicationDirectoryPath() As String
        Dim Path As String = AppDomain.CurrentDomain.BaseDirectory
        If Not Path.EndsWith(IO.Path.DirectorySeparatorChar) Then Path &= IO.Path.DirectorySeparatorChar
        Return Path
    End Function

End Class
