Imports MARC

Partial Public Class Form1
  Inherits System.Windows.Forms.Form

#Region "Methods"

  ''' <summary>
  ''' Copies collection media rows from the table read through SetConnectionMySQL1 into the
  ''' collectionmedias table reached through SetConnectionMySQL2, matching by Name. A row whose Name
  ''' already exists in the target is skipped. Otherwise the worksheet and user references are
  ''' resolved to target IDs, and the row is inserted. Inserted, skipped and failed rows are
  ''' counted, shown in lbStatus and pbStatus, and written to the log.
  ''' </summary>
  Private Sub MigrateCollectionMedias()
    If IsCancel Then Return

    AddLog("Start migration collectionmedias")

    ' The source query must run while the first connection is selected. Every later query and
    ' insert in this method runs after the switch to the second connection.
    CConnection.SetConnectionMySQL1(False)

    ' The LEFT JOIN keeps media rows that have no worksheet. For those rows WorksheetName is
    ' DBNull, so ToString gives an empty string, and that key is not expected to be found in the
    ' target lookup.
    Dim SQL As String = _
      "SELECT collectionmedias.*, worksheets.Name as WorksheetName FROM collectionmedias " & _
      "LEFT JOIN worksheets ON collectionmedias.Worksheet_id = worksheets.ID"

    Dim IsError As Boolean = False
    Dim DT As DataTable = CCommand.ExecDataAdapter(SQL, IsError, False, Nothing)

    ' Both lookup tables are built after this switch, so they hold the target's IDs, not the
    ' source's.
    CConnection.SetConnectionMySQL2(False)

    ' UserName is lowered in SQL so that it can match the CreateBy and UpdateBy values, which are
    ' lowered in code before the lookup.
    Dim htUserName As Hashtable = CCommand.ExecDataReaderHT( _
      "SELECT LOWER(UserName),ID FROM users")

    Dim htWorksheetName As Hashtable = CCommand.ExecDataReaderHT( _
      "SELECT LOWER(Name),ID FROM worksheets")

    Dim AL As New CTwoArraylist
    Dim AL2 As New CTwoArraylist
    Dim RowCount As Integer = DT.Rows.Count
    Dim RowIndex As Integer
    Dim InsertCount, SkipCount, ErrorCount As Integer
    InsertCount = 0 : SkipCount = 0 : ErrorCount = 0

    ' With an empty source table, RowCount is 0 and the loop body never runs, so the progress
    ' division below is never reached.
    For RowIndex = 0 To RowCount - 1
      ' IsCancel is read again before each row. Rows inserted before cancelling stay in the
      ' target, and the end-of-migration log lines are still written.
      If IsCancel Then Exit For

      Try
        Dim strCode As String = DT.Rows(RowIndex).Item("Code").ToString
        Dim strName As String = DT.Rows(RowIndex).Item("Name").ToString
        Dim strWorksheet As String = DT.Rows(RowIndex).Item("WorksheetName").ToString.ToLower
        ' The source worksheet "berkas komputer" is looked up under the target name "sumber
        ' elektronik", so its rows still get a Worksheet_id.
        If strWorksheet = "berkas komputer" Then strWorksheet = "sumber elektronik"
        Dim strCreateBy As String = DT.Rows(RowIndex).Item("CreateBy").ToString.ToLower
        Dim strCreateDate As String = DT.Rows(RowIndex).Item("CreateDate").ToString
        ' CDate parses the text by the current culture, and the format keeps only the date. A
        ' value carrying a 14:30 time is stored without it. Text that CDate cannot parse throws,
        ' and the Catch below handles it.
        If Not String.IsNullOrEmpty(strCreateDate) Then strCreateDate = String.Format("{0:yyyy-MM-dd}", CDate(strCreateDate))
        Dim strCreateTerminal As String = DT.Rows(RowIndex).Item("CreateTerminal").ToString
        Dim strUpdateBy As String = DT.Rows(RowIndex).Item("UpdateBy").ToString.ToLower
        Dim strUpdateDate As String = DT.Rows(RowIndex).Item("UpdateDate").ToString
        If Not String.IsNullOrEmpty(strUpdateDate) Then strUpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(strUpdateDate))
        Dim strUpdateTerminal As String = DT.Rows(RowIndex).Item("UpdateTerminal").ToString

        ' AL2 is reused for every row, so it is cleared before the single Name parameter is added.
        AL2.Clear()
        AL2.Add("Name", strName)

        ' An empty result means the Name is not yet in the target. If two source rows share a
        ' Name, the first is inserted and the second is counted as skipped.
        Dim strExistingData As String = CCommand.ExecScalarWithParameter( _
          AL2, _
          "SELECT Name FROM collectionmedias WHERE Name = " & CConnection.ParameterSymbol & "Name", _
          "")

        If Not String.IsNullOrEmpty(strExistingData) Then
          SkipCount += 1

          ' The status line is updated here because Continue For jumps past the update at the
          ' bottom of the loop.
          lbStatus.Text = "Tabel : collectionmedias. " & (RowIndex + 1).ToString("N0") & " of " & RowCount.ToString("N0") & _
            ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & _
            ". Error : " & ErrorCount.ToString("N0")
          ' VB's / divides as floating point before CInt rounds. With 8 rows, the first gives
          ' 1/8*100 = 12.5, which CInt rounds to even, 12.
          pbStatus.Value = CInt((RowIndex + 1) / RowCount * 100)
          lbStatus.Refresh() : Application.DoEvents()

          Continue For
        End If

        AL.Clear()
        AL.Add("Code", strCode)
        AL.Add("Name", strName)
        ' If the worksheet name is not found in the target, Worksheet_id is left out of the insert
        ' rather than set to a guessed value.
        If Not htWorksheetName(strWorksheet) Is Nothing Then AL.Add("Worksheet_id", htWorksheetName(strWorksheet))
        ' If the user is not found in the target, CreateBy is left out of the insert. UpdateBy
        ' below follows the same rule.
        If Not String.IsNullOrEmpty(strCreateBy) Then
          If Not htUserName(strCreateBy) Is Nothing Then AL.Add("CreateBy", htUserName(strCreateBy))
        End If
        If Not String.IsNullOrEmpty(strCreateDate) Then AL.Add("CreateDate", strCreateDate)
        If Not String.IsNullOrEmpty(strCreateTerminal) Then AL.Add("CreateTerminal", strCreateTerminal)
        If Not String.IsNullOrEmpty(strUpdateBy) Then
          If Not htUserName(strUpdateBy) Is Nothing Then AL.Add("UpdateBy", htUserName(strUpdateBy))
        End If
        If Not String.IsNullOrEmpty(strUpdateDate) Then AL.Add("UpdateDate", strUpdateDate)
        If Not String.IsNullOrEmpty(strUpdateTerminal) Then AL.Add("UpdateTerminal", strUpdateTerminal)

        ' A False result counts as an error but adds no log line, unlike an exception.
        If CCommand.ExecInsertOrUpdate("collectionmedias", AL, CCommand.InsertOrUpdate.Insert, "") Then
          InsertCount += 1
        Else
          ErrorCount += 1
        End If

      Catch ex As Exception
        AddLog(ex.Message)

        ' If cbIsSkipError is unchecked, the first exception stops the whole table. That row is
        ' not added to ErrorCount, and the status line keeps its previous value.
        If Not cbIsSkipError.Checked Then
          MsgBox(ex.Message, MsgBoxStyle.Critical)
          Exit For
        End If

        ' If cbIsSkipError is checked, the row is counted as an error and the loop moves on to the
        ' next row.
        ErrorCount += 1
      End Try

      lbStatus.Text = "Tabel : collectionmedias. " & (RowIndex + 1).ToString("N0") & " of " & RowCount.ToString("N0") & _
        ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & _
        ". Error : " & ErrorCount.ToString("N0")
      pbStatus.Value = CInt((RowIndex + 1) / RowCount * 100)
      ' DoEvents lets the form repaint and handle pending input between rows.
      lbStatus.Refresh() : Application.DoEvents()
    Next
    AddLog("End migration collectionmedias")
    ' This summary is written even after a cancel or a stop on error, so its counts can cover
    ' fewer rows than the source holds.
    AddLog("collectionmedias result. Inserted : " & InsertCount.ToString("N0") & _
      ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0"))
  End Sub

  ''' <summary>
  ''' Copies collection source rows into the collectionsources table using the same steps as the
  ''' media migration: skip if the Name exists, map users to target IDs, insert, and count. It has
  ''' no worksheet mapping.
  ''' </summary>
  Private Sub MigrateCollectionSources()

    If IsCancel Then Return

    AddLog("Start migration collectionsources")
    CConnection.SetConnectionMySQL1(False)

    Dim SQL As String = "SELECT * FROM collectionsources"

    Dim IsError As Boolean = False
    Dim DT As DataTable = CCommand.ExecDataAdapter(SQL, IsError, False, Nothing)

    CConnection.SetConnectionMySQL2(False)

    ' Only users need mapping here. Lowered names in SQL match the lowered CreateBy and UpdateBy
    ' values.
    Dim htUserName As Hashtable = CCommand.ExecDataReaderHT( _
      "SELECT LOWER(UserName),ID FROM users")

    Dim AL As New CTwoArraylist
    Dim AL2 As New CTwoArraylist
    Dim RowCount As Integer = DT.Rows.Count
    Dim RowIndex As Integer
    Dim InsertCount, SkipCount, ErrorCount As Integer
    InsertCount = 0 : SkipCount = 0 : ErrorCount = 0

    For RowIndex = 0 To RowCount - 1
      If IsCancel Then Exit For

      Try
        Dim strCode As String = DT.Rows(RowIndex).Item("Code").ToString
        Dim strName As String = DT.Rows(RowIndex).Item("Name").ToString
        Dim strCreateBy As String = DT.Rows(RowIndex).Item("CreateBy").ToString.ToLower
        Dim strCreateDate As String = DT.Rows(RowIndex).Item("CreateDate").ToString
        ' Same date handling as for media: the time is dropped, and text that cannot be parsed
        ' goes to the Catch.
        If Not String.IsNullOrEmpty(strCreateDate) Then strCreateDate = String.Format("{0:yyyy-MM-dd}", CDate(strCreateDate))
        Dim strCreateTerminal As String = DT.Rows(RowIndex).Item("CreateTerminal").ToString
        Dim strUpdateBy As String = DT.Rows(RowIndex).Item("UpdateBy").ToString.ToLower
        Dim strUpdateDate As String = DT.Rows(RowIndex).Item("UpdateDate").ToString
        If Not String.IsNullOrEmpty(strUpdateDate) Then strUpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(strUpdateDate))
        Dim strUpdateTerminal As String = DT.Rows(RowIndex).Item("UpdateTerminal").ToString

        AL2.Clear()
        AL2.Add("Name", strName)

        Dim strExistingData As String = CCommand.ExecScalarWithParameter( _
          AL2, _
          "SELECT Name FROM collectionsources WHERE Name = " & CConnection.ParameterSymbol & "Name", _
          "")

        ' The check matches on Name only. A row whose Code differs but whose Name exists is still
        ' skipped.
        If Not String.IsNullOrEmpty(strExistingData) Then
          SkipCount += 1

          lbStatus.Text = "Tabel : collectionsources. " & (RowIndex + 1).ToString("N0") & " of " & RowCount.ToString("N0") & _
            ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & _
            ". Error : " & ErrorCount.ToString("N0")
          pbStatus.Value = CInt((RowIndex + 1) / RowCount * 100)
          lbStatus.Refresh() : Application.DoEvents()

          Continue For
        End If

        AL.Clear()
        AL.Add("Code", strCode)
        AL.Add("Name", strName)
        If Not String.IsNullOrEmpty(strCreateBy) Then
          If Not htUserName(strCreateBy) Is Nothing Then AL.Add("CreateBy", htUserName(strCreateBy))
        End If
        If Not String.IsNullOrEmpty(strCreateDate) Then AL.Add("CreateDate", strCreateDate)
        If Not String.IsNullOrEmpty(strCreateTerminal) Then AL.Add("CreateTerminal", strCreateTerminal)
        If Not String.IsNullOrEmpty(strUpdateBy) Then
          If Not htUserName(strUpdateBy) Is Nothing Then AL.Add("UpdateBy", htUserName(strUpdateBy))
        End If
        If Not String.IsNullOrEmpty(strUpdateDate) Then AL.Add("UpdateDate", strUpdateDate)
        If Not String.IsNullOrEmpty(strUpdateTerminal) Then AL.Add("UpdateTerminal", strUpdateTerminal)

        ' Code and Name are always sent. The audit columns are sent only when they are present
        ' and, for users, only when they resolve to a target ID.
        If CCommand.ExecInsertOrUpdate("collectionsources", AL, CCommand.InsertOrUpdate.Insert, "") Then
          InsertCount += 1
        Else
          ErrorCount += 1
        End If

      Catch ex As Exception
        AddLog(ex.Message)

        ' If cbIsSkipError is unchecked, this ends the loop, but the result log lines below still
        ' run.
        If Not cbIsSkipError.Checked Then
          MsgBox(ex.Message, MsgBoxStyle.Critical)
          Exit For
        End If

        ErrorCount += 1
      End Try

      lbStatus.Text = "Tabel : collectionsources. " & (RowIndex + 1).ToString("N0") & " of " & RowCount.ToString("N0") & _
        ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & _
        ". Error : " & ErrorCount.ToString("N0")
      ' Same progress rule as above. The last row always gives (RowCount/RowCount)*100 = 100.
      pbStatus.Value = CInt((RowIndex + 1) / RowCount * 100)
      lbStatus.Refresh() : Application.DoEvents()
    Next
    AddLog("End migration collectionsources")
    AddLog("collectionsources result. Inserted : " & InsertCount.ToString("N0") & _
      ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0"))


  End Sub

  ''' <summary>
  ''' Copies collection status rows into collectionstatus, matching by Name only. No Code column is
  ''' copied, and no worksheet is resolved.
  ''' </summary>
  Private Sub MigrateCollectionStatus()
    If IsCancel Then Return

    AddLog("Start migration collectionstatus")
    CConnection.SetConnectionMySQL1(False)

    Dim SQL As String = "SELECT * FROM collectionstatus"

    Dim IsError As Boolean = False
    Dim DT As DataTable = CCommand.ExecDataAdapter(SQL, IsError, False, Nothing)

    CConnection.SetConnectionMySQL2(False)

    Dim htUserName As Hashtable = CCommand.ExecDataReaderHT( _
      "SELECT LOWER(UserName),ID FROM users")

    Dim AL As New CTwoArraylist
    Dim AL2 As New CTwoArraylist
    Dim RowCount As Integer = DT.Rows.Count
    Dim RowIndex As Integer
    Dim InsertCount, SkipCount, ErrorCount As Integer
    InsertCount = 0 : SkipCount = 0 : ErrorCount = 0

    For RowIndex = 0 To RowCount - 1
      If IsCancel Then Exit For

      Try
        Dim strName As String = DT.Rows(RowIndex).Item("Name").ToString
        ' In this source table the creator column is read as CreatedBy. It is still written to the
        ' target as CreateBy.
        Dim strCreateBy As String = DT.Rows(RowIndex).Item("CreatedBy").ToString.ToLower
        Dim strCreateDate As String = DT.Rows(RowIndex).Item("CreateDate").ToString
        If Not String.IsNullOrEmpty(strCreateDate) Then strCreateDate = String.Format("{0:yyyy-MM-dd}", CDate(strCreateDate))
        Dim strCreateTerminal As String = DT.Rows(RowIndex).Item("CreateTerminal").ToString
        Dim strUpdateBy As String = DT.Rows(RowIndex).Item("UpdateBy").ToString.ToLower
        Dim strUpdateDate As String = DT.Rows(RowIndex).Item("UpdateDate").ToString
        If Not String.IsNullOrEmpty(strUpdateDate) Then strUpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(strUpdateDate))
        Dim strUpdateTerminal As String = DT.Rows(RowIndex).Item("UpdateTerminal").ToString

        AL2.Clear()
        AL2.Add("Name", strName)

        Dim strExistingData As String = CCommand.ExecScalarWithParameter( _
          AL2, _
          "SELECT Name FROM collectionstatus WHERE Name = " & CConnection.ParameterSymbol & "Name", _
          "")

        ' An existing Name is counted as skipped. The status line is refreshed here because
        ' Continue For skips the update at the end of the loop.
        If Not String.IsNullOrEmpty(strExistingData) Then
          SkipCount += 1

          lbStatus.Text = "Tabel : collectionstatus. " & (RowIndex + 1).ToString("N0") & " of " & RowCount.ToString("N0") & _
            ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & _
            ". Error : " & ErrorCount.ToString("N0")
          pbStatus.Value = CInt((RowIndex + 1) / RowCount * 100)
          lbStatus.Refresh() : Application.DoEvents()

          Continue For
        End If

        AL.Clear()
        ' Name is the only column always sent. User IDs, dates and terminals are added only when
        ' the source has them and, for users, only when they resolve.
        AL.Add("Name", strName)
        If Not String.IsNullOrEmpty(strCreateBy) Then
          If Not htUserName(strCreateBy) Is Nothing Then AL.Add("CreateBy", htUserName(strCreateBy))
        End If
        If Not String.IsNullOrEmpty(strCreateDate) Then AL.Add("CreateDate", strCreateDate)
        If Not String.IsNullOrEmpty(strCreateTerminal) Then AL.Add("CreateTerminal", strCreateTerminal)
        If Not String.IsNullOrEmpty(strUpdateBy) Then
          If Not htUserName(strUpdateBy) Is Nothing Then AL.Add("UpdateBy", htUserName(strUpdateBy))
        End If
        If Not String.IsNullOrEmpty(strUpdateDate) Then AL.Add("UpdateDate", strUpdateDate)
        If Not String.IsNullOrEmpty(strUpdateTerminal) Then AL.Add("UpdateTerminal", strUpdateTerminal)

        ' A False return counts as an error with no log line. An exception is logged in the Catch
        ' instead.
        If CCommand.ExecInsertOrUpdate("collectionstatus", AL, CCommand.InsertOrUpdate.Insert, "") Then
          InsertCount += 1
        Else
          ErrorCount += 1
        End If

      Catch ex As Exception
        AddLog(ex.Message)

        If Not cbIsSkipError.Checked Then
          MsgBox(ex.Message, MsgBoxStyle.Critical)
          Exit For
        End If

        ' This is reached only when skipping errors is enabled. The row is counted and the loop
        ' continues with the next one.
        ErrorCount += 1
      End Try

      lbStatus.Text = "Tabel : collectionstatus. " & (RowIndex + 1).ToString("N0") & " of " & RowCount.ToString("N0") & _
        ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & _
        ". Error : " & ErrorCount.ToString("N0")
      pbStatus.Value = CInt((RowIndex + 1) / RowCount * 100)
      lbStatus.Refresh() : Application.DoEvents()
    Next
    AddLog("End migration collectionstatus")
    ' The counts summarize only the rows processed before the loop ended, whether it ended
    ' normally, by cancel, or on an error.
    AddLog("collectionstatus result. Inserted : " & InsertCount.ToString("N0") & _
      ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0"))
  End Sub

#End Region

End Class
