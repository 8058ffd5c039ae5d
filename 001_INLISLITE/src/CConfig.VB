Public Class CConfig

    Public Shared SavedKeyApplicationSetting As String = "Vf7XM5hX/WmmAEwGtWmo92Iif030zDClzFZINgrsMD4="
    Public Shared SavedIVApplicationSetting As String = "lwzk1KQ1poJOhDKZJEQ3Aw=="

    Public Shared Function GetApplicationConfigHT(ByVal Path As String) As Hashtable
        Dim Hashtable As New Hashtable
        Try
            Dim fileReader As String
            fileReader = System.IO.File.ReadAllText(Path)
            CCryptography.Rijndael.Key = Convert.FromBase64String(SavedKeyApplicationSetting)
            CCryptography.Rijndael.IV = Convert.FromBase64String(SavedIVApplicationSetting)
            fileReader = CCryptography.Rijndael.Decrypt(fileReader, "", "")

            Dim Line(), LineSplit() As String
            Line = Strings.Split(fileReader, vbLf)

            LineSplit = Nothing

            For i As Integer = 0 To Line.Length - 1
                If (Line(i).Contains("=")) Then
                    LineSplit = Strings.Split(Line(i), "=")
                    Hashtable.Add(LineSplit(0), LineSplit(1))
                End If
            Next

        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
        End Try
        Return Hashtable
    End Function

    Public Shared Function GetApplicationConfigDT(ByVal Path As String) As DataTable
        Dim DataTable As New DataTable
        DataTable.Columns.Add("ConfigName")
        DataTable.Columns.Add("ConfigValue")
        Try
            Dim fileReader As String
            fileReader = System.IO.File.ReadAllText(Path)
            CCryptography.Rijndael.Key = Convert.FromBase64String(SavedKeyApplicationSetting)
            CCryptography.Rijndael.IV = Convert.FromBase64String(SavedIVApplicationSetting)
            fileReader = CCryptography.Rijndael.Decrypt(fileReader, "", "")

            Dim Line(), LineSplit() As String
            Line = Strings.Split(fileReader, vbLf)

            LineSplit = Nothing

            For i As Integer = 0 To Line.Length - 1
                If (Line(i).Contains("=")) Then
                    LineSplit = Strings.Split(Line(i), "=")

                    Dim dr As DataRow
                    dr = DataTable.NewRow
                    dr("ConfigName") = LineSplit(0)
                    dr("ConfigValue") = LineSplit(1)
                    DataTable.Rows.Add(dr)
                End If
            Next

        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
        End Try
        Return DataTable
    End Function

    Public Shared Function GetApplicationConfig(ByVal Path As String, ByVal ParameterName As String) As String
        Dim Result As String = Nothing

        Try
            Dim fileReader As String
            fileReader = System.IO.File.ReadAllText(Path)
            CCryptography.Rijndael.Key = Convert.FromBase64String(SavedKeyApplicationSetting)
            CCryptography.Rijndael.IV = Convert.FromBase64String(SavedIVApplicationSetting)
            fileReader = CCryptography.Rijndael.Decrypt(fileReader, "", "")

            Dim Line(), LineSplit() As String
            Line = Strings.Split(fileReader, vbLf)

            LineSplit = Nothing

            For i As Integer = 0 To Line.Length - 1
                If (Line(i).Contains(ParameterName)) Then
                    LineSplit = Strings.Split(Line(i), "=")
                    Return LineSplit(1)
                End If
            Next

        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
        End Try
        Return Result
    End Function

    Public Shared Function SetApplicationConfig(ByVal Path As String, ByVal ParameterName As String, ByVal ParameterValue As String) As Boolean
        Try
            Dim Lines() As String
            Dim TargetLine As String
            Dim Pos As Integer
            Dim TargetLs() As String
            TargetLine = System.IO.File.ReadAllText(Path)

            TargetLine = CCryptography.Rijndael.Decrypt(TargetLine, SavedKeyApplicationSetting, SavedIVApplicationSetting)
            Lines = Strings.Split(TargetLine, vbLf)
            For Pos = 0 To Lines.Length - 1
                If Lines(Pos).Contains(ParameterName) Then
                    TargetLs = Strings.Split(Lines(Pos), "=") ' break a particular line into pieces
                    TargetLine = TargetLine.Replace(Lines(Pos), TargetLs(0) & "=" & ParameterValue) ' build a new line

                    System.IO.File.WriteAllText(Path, CCryptography.Rijndael.Encrypt(TargetLine, SavedKeyApplicationSetting, SavedIVApplicationSetting, "", ""))
                    Exit For
                End If
            Next
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
            Return False
        End Try

        Return True
    End Function

    Public Shared Function SaveApplicationConfig(ByVal Path As String, ByVal TableData As DataTable) As String
        Dim Result As String = Nothing
        Dim sb As New System.Text.StringBuilder
        Try
            CCryptography.Rijndael.Key = Convert.FromBase64String(SavedKeyApplicationSetting)
            CCryptography.Rijndael.IV = Convert.FromBase64String(SavedIVApplicationSetting)

            For i As Integer = 0 To TableData.Rows.Count - 1
                sb.Append(TableData.Rows(i)(0) & "=" & TableData.Rows(i)(1) & vbLf)
            Next
            Result = CCryptography.Rijndael.Encrypt(sb.ToString, "", "", "", "")
            System.IO.File.WriteAllText(Path, Result)

        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
        End Try

        Return Result
    End Function

End Class
