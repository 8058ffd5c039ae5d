' Copies branch, role and library-location records from a source MySQL database into a target one,
' and offers connection tests, connection settings, a photo folder picker and a cancel button.
' Each migration routine reads its whole source table into a DataTable over the first connection.
' It then switches the shared CConnection to the second connection, so every lookup and insert
' after that goes to the target. Rows are checked by Name against the target, and creator and
' updater user names are mapped to target user IDs. Work runs on the UI thread; AddLog and the
' per-row DoEvents calls keep the window responsive, so the IsCancel flag set by the cancel button
' or by closing the form can stop a loop between rows.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub btConnectionTest1_Click(sender As Object, e As EventArgs) Handles btConnectionTest1.Click
        ' Switches the shared connection and then tests it; each migration sets its own connection
        ' before use, so the switch does not affect a later run, and a target that was selected is
        ' selected again, so a run that let this click in goes on writing to the target.
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        If CCommand.TestConnection Then
            MsgBox("Koneksi berhasil", MsgBoxStyle.Information)
        Else
            MsgBox("Koneksi gagal!" & vbCrLf & CApplication.CurrentErrorMessage, MsgBoxStyle.Critical)
        End If
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
    End Sub

    ''' <summary>
    ''' Unlike the first test button, this one does not restore the earlier connection, so the
    ''' shared connection stays on the second server after the test.
    ''' </summary>
    Private Sub btConnectionTest2_Click(sender As Object, e As EventArgs) Handles btConnectionTest2.Click
        CConnection.SetConnectionMySQL2(False)
        If CCommand.TestConnection Then
            MsgBox("Koneksi berhasil", MsgBoxStyle.Information)
        Else
            MsgBox("Koneksi gagal!" & vbCrLf & CApplication.CurrentErrorMessage, MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        ' Only sets the flag; each migration loop reads it at its top and before each row, so a
        ' row already in progress finishes first.
        IsCancel = True
    End Sub


    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Setting the flag here lets a migration loop that is still pumping messages through
        ' DoEvents stop at its next row check.
        IsCancel = True
    End Sub

    Private Sub SettingKoneksi1ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingKoneksi1ToolStripMenuItem.Click
        ' Show opens the settings window non-modally, so this form and any running migration stay
        ' usable while it is open.
        Dim frm As New FormSettingKoneksi1
        frm.Show()
    End Sub

    Private Sub SettingKoneksi2ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingKoneksi2ToolStripMenuItem.Click
        Dim frm As New FormSettingKoneksi2
        frm.Show()
    End Sub

    Private Sub btPickFotoFolder_Click(sender As Object, e As EventArgs) Handles btPickFotoFolder.Click
        Dim dialog As New FolderBrowserDialog
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The chosen path is only placed in the text box; nothing else in this form reads it.
            txtSourceFoto.Text = dialog.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to the log box and mirrors the text in the status label.
    ''' Assigning the whole Text property again rewrites the full log on every call. The progress
    ''' bar is reset to zero, so each new log line also marks the start of a fresh progress count.
    ''' DoEvents is needed because the callers run long loops on the UI thread; without it the
    ''' window would not repaint and the cancel button could not be clicked.
    ''' </summary>
    Private Sub AddLog(Text As String)
        With rtbInfo
            .Text += Now & " : " & Text & vbCrLf
        End With
        pbStatus.Value = 0
        lbStatus.Text = Text
        lbStatus.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Copies branchs rows from the source into the target table of the same name. A row counts as
    ''' Inserted, Skipped (name already in the target, or marked deleted) or Errored (insert
    ''' returned False, or an exception while skipping errors is allowed).
    ''' </summary>
    Private Sub MigrateBranchs()
        If IsCancel Then Exit Sub

        AddLog("Start migration branchs")

        'Load Datas
        CConnection.SetConnectionMySQL1(False)
        Dim dtItems As DataTable = CCommand.ExecDataAdapter("SELECT * FROM branchs", False, False, Nothing)
        ' From here on, all lookups and inserts in this method use the second connection, so the
        ' duplicate check and the insert both hit the target.
        CConnection.SetConnectionMySQL2(False)

        'Variables
        Dim HT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim Values, Parameters As CTwoArraylist
        Dim RowCount, Inserted, Skipped, Errored As Integer
        Dim ItemID, Code, Name, CreateBy, CreateDate, CreateTerminal, UpdateBy, UpdateDate, UpdateTerminal, ItemCheck As String
        Dim IsDelete As Boolean

        'Get Count
        RowCount = dtItems.Rows.Count
        Inserted = 0
        Skipped = 0
        Errored = 0

        'Inserting Datas
        Values = New CTwoArraylist
        Parameters = New CTwoArraylist
        ' With zero source rows the loop body never runs, so the progress division by RowCount
        ' below is never reached.
        For i As Integer = 0 To RowCount - 1

            If IsCancel Then Exit For

            Try
                'Get Values 
                ItemID = dtItems.Rows(i)("ID").ToString
                Code = dtItems.Rows(i)("Code").ToString
                Name = dtItems.Rows(i)("Name").ToString

                IsDelete = CUtil.ConvertToBoolean(dtItems.Rows(i)("IsDelete").ToString)
                ' ToString on a DBNull value yields an empty string, so a missing user or date
                ' becomes empty and the matching column is left out of the insert.
                CreateBy = dtItems.Rows(i)("CreateBy").ToString.ToLower
                CreateDate = dtItems.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    ' CDate parses the text by the current culture and the format keeps the date
                    ' only, dropping any time of day. Text that cannot be parsed throws and lands
                    ' in the Catch block for this row.
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dtItems.Rows(i)("CreateTerminal").ToString
                UpdateBy = dtItems.Rows(i)("UpdateBy").ToString.ToLower
                UpdateDate = dtItems.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dtItems.Rows(i)("UpdateTerminal").ToString


                'Check First
                Parameters.Clear()
                Parameters.Add("Name", Name)
                ' Duplicates are found by Name only; a row whose Code already exists under another
                ' name is still inserted. The empty default means "no match", so any returned ID
                ' counts as already present. A branch marked deleted is skipped as well.
                ItemCheck = CCommand.ExecScalarWithParameter(Parameters, "SELECT ID FROM branchs WHERE Name = " & CConnection.ParameterSymbol & "Name", "")
                If IsDelete OrElse Not String.IsNullOrEmpty(ItemCheck) Then
                    Skipped += 1
                    lbStatus.Text = "Tabel : branchs. " & (i + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0")
                    ' Progress is the share of rows handled so far. With 3 rows, the first gives
                    ' 1/3*100 = 33.33, which CInt rounds to 33, and the last gives 100.
                    pbStatus.Value = CInt(((i + 1) / RowCount) * 100)
                    lbStatus.Refresh()
                    Application.DoEvents()

                    Continue For
                End If

                'Insert
                Values.Clear()
                Values.Add("Code", Code)
                Values.Add("Name", Name)
                If Not String.IsNullOrEmpty(CreateBy) Then
                    ' A user name with no match in the target is dropped silently, so the insert
                    ' goes ahead without CreateBy rather than failing.
                    If HT(CreateBy) IsNot Nothing Then
                        Values.Add("CreateBy", HT(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    Values.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    Values.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If HT(UpdateBy) IsNot Nothing Then
                        Values.Add("UpdateBy", HT(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    Values.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    Values.Add("UpdateTerminal", UpdateTerminal)
                End If
                ' A False result counts as an error but is not logged; only exceptions reach
                ' AddLog.
                If CCommand.ExecInsertOrUpdate("branchs", Values, CCommand.InsertOrUpdate.Insert, "") Then
                    Inserted += 1
                Else
                    Errored += 1
                End If

            Catch ex As Exception
                ' With the skip-errors box cleared, the first exception shows a message and ends
                ' the loop. The end and result log lines below are still written, and the later
                ' migrations still run unless cancelled.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    Errored += 1
                End If
            End Try

            lbStatus.Text = "Tabel : branchs. " & (i + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0")
            ' The counters shown here include the current row, because they are updated before
            ' this status line is built.
            pbStatus.Value = CInt(((i + 1) / RowCount) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        AddLog("End migration branchs")
        ' The three totals can add up to less than RowCount when the loop was cancelled or stopped
        ' by an error.
        AddLog("branchs result. Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Copies roles the same way as branches, with two differences: there is no deleted-row skip,
    ''' so every source row whose Name is not yet in the target is inserted, and IsActive and
    ''' Application_id are carried over.
    ''' </summary>
    Private Sub MigrateRoles()
        If IsCancel Then Exit Sub

        AddLog("Start migration roles")

        'Load Datas
        CConnection.SetConnectionMySQL1(False)
        Dim dtItems As DataTable = CCommand.ExecDataAdapter("SELECT * FROM roles", False, False, Nothing)
        CConnection.SetConnectionMySQL2(False)

        'Variables
        Dim HT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim Values, Parameters As CTwoArraylist
        Dim RowCount, Inserted, Skipped, Errored As Integer
        Dim ItemID, Code, Name, CreateBy, CreateDate, CreateTerminal, UpdateBy, UpdateDate, UpdateTerminal, ItemCheck, Application_id As String
        Dim IsActive As Boolean

        'Get Count
        RowCount = dtItems.Rows.Count
        Inserted = 0
        Skipped = 0
        Errored = 0

        'Inserting Datas
        Values = New CTwoArraylist
        Parameters = New CTwoArraylist
        For i As Integer = 0 To RowCount - 1

            If IsCancel Then Exit For

            Try
                'Get Values 
                ItemID = dtItems.Rows(i)("ID").ToString
                Code = dtItems.Rows(i)("Code").ToString
                Name = dtItems.Rows(i)("Name").ToString


                ' The flag is always written, so a role that is inactive in the source stays
                ' inactive in the target.
                IsActive = CUtil.ConvertToBoolean(dtItems.Rows(i)("IsActive").ToString)
                ' The value is copied as text without being mapped, so it must already match an ID
                ' that is valid in the target.
                Application_id = dtItems.Rows(i)("Application_id").ToString
                CreateBy = dtItems.Rows(i)("CreateBy").ToString.ToLower
                CreateDate = dtItems.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dtItems.Rows(i)("CreateTerminal").ToString
                UpdateBy = dtItems.Rows(i)("UpdateBy").ToString.ToLower
                UpdateDate = dtItems.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dtItems.Rows(i)("UpdateTerminal").ToString


                'Check First
                Parameters.Clear()
                Parameters.Add("Name", Name)
                ' As with branches, only Name is matched; a role whose Code is already in the
                ' target under another name is still inserted.
                ItemCheck = CCommand.ExecScalarWithParameter(Parameters, "SELECT ID FROM roles WHERE Name = " & CConnection.ParameterSymbol & "Name", "")
                If Not String.IsNullOrEmpty(ItemCheck) Then
                    Skipped += 1
                    lbStatus.Text = "Tabel : roles. " & (i + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0")
                    pbStatus.Value = CInt(((i + 1) / RowCount) * 100)
                    lbStatus.Refresh()
                    Application.DoEvents()

                    Continue For
                End If

                'Insert
                Values.Clear()
                Values.Add("Code", Code)
                Values.Add("Name", Name)
                Values.Add("IsActive", IsActive)
                If Not String.IsNullOrEmpty(Application_id) Then
                    Values.Add("Application_id", Application_id)
                End If

                If Not String.IsNullOrEmpty(CreateBy) Then
                    If HT(CreateBy) IsNot Nothing Then
                        Values.Add("CreateBy", HT(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    Values.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    Values.Add("CreateTerminal", CreateTerminal)
                End If

                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If HT(UpdateBy) IsNot Nothing Then
                        Values.Add("UpdateBy", HT(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    Values.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    Values.Add("UpdateTerminal", UpdateTerminal)
                End If
                If CCommand.ExecInsertOrUpdate("roles", Values, CCommand.InsertOrUpdate.Insert, "") Then
                    Inserted += 1
                Else
                    Errored += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    Errored += 1
                End If
            End Try

            lbStatus.Text = "Tabel : roles. " & (i + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0")
            pbStatus.Value = CInt(((i + 1) / RowCount) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        AddLog("End migration roles")
        AddLog("roles result. Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Fills location_library in the target from the source locationloan table. Unless Append is
    ''' checked, the target tables are emptied first. A default row is added when the table is still
    ''' empty at the end.
    ''' </summary>
    Private Sub MigrateLocationLibrary()
        If IsCancel Then Exit Sub

        AddLog("Start migration location_library")

        ' The target connection must be active before the deletes, because the previous migration
        ' may have left the shared connection on either server.
        CConnection.SetConnectionMySQL2(False)


        ' With Append cleared, the target table is rebuilt from scratch, so the duplicate check
        ' below only sees rows inserted during this same run. The three other tables are emptied
        ' first, before location_library itself.
        If Not cbAppend.Checked Then
            AddLog("Start Deleting location_library")
            CCommand.ExecNonQuery("DELETE FROM tujuan_kunjungan", Nothing)
            CCommand.ExecNonQuery("DELETE FROM locations", Nothing)
            CCommand.ExecNonQuery("DELETE FROM memberguesses", Nothing)
            CCommand.ExecNonQuery("DELETE FROM location_library", Nothing)
            AddLog("End Deleting location_library")
        End If

        'Load Datas
        CConnection.SetConnectionMySQL1(False)
        ' Source rows come from a table with another name; only Code, Name and the audit columns
        ' are carried over to location_library.
        Dim dtItems As DataTable = CCommand.ExecDataAdapter("SELECT * FROM locationloan", False, False, Nothing)
        CConnection.SetConnectionMySQL2(False)

        'Variables
        Dim HT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim Values, Parameters As CTwoArraylist
        Dim RowCount, RowCountCheck, Inserted, Skipped, Errored As Integer
        Dim ItemID, Code, Name, CreateBy, CreateDate, CreateTerminal, UpdateBy, UpdateDate, UpdateTerminal, ItemCheck As String

        'Get Count
        RowCount = dtItems.Rows.Count
        Inserted = 0
        Skipped = 0
        Errored = 0

        'Inserting Datas
        Values = New CTwoArraylist
        Parameters = New CTwoArraylist
        For i As Integer = 0 To RowCount - 1

            If IsCancel Then Exit For

            Try
                'Get Values 
                ItemID = dtItems.Rows(i)("ID").ToString
                Code = dtItems.Rows(i)("Code").ToString
                Name = dtItems.Rows(i)("Name").ToString

                CreateBy = dtItems.Rows(i)("CreateBy").ToString.ToLower
                CreateDate = dtItems.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dtItems.Rows(i)("CreateTerminal").ToString
                UpdateBy = dtItems.Rows(i)("UpdateBy").ToString.ToLower
                UpdateDate = dtItems.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dtItems.Rows(i)("UpdateTerminal").ToString


                'Check First
                Parameters.Clear()
                Parameters.Add("Name", Name)
                ItemCheck = CCommand.ExecScalarWithParameter(Parameters, "SELECT ID FROM location_library WHERE Name = " & CConnection.ParameterSymbol & "Name", "")
                If Not String.IsNullOrEmpty(ItemCheck) Then
                    Skipped += 1
                    lbStatus.Text = "Tabel : location_library. " & (i + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0")
                    pbStatus.Value = CInt(((i + 1) / RowCount) * 100)
                    lbStatus.Refresh()
                    Application.DoEvents()

                    Continue For
                End If

                'Insert
                Values.Clear()
                Values.Add("Code", Code)
                Values.Add("Name", Name)
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If HT(CreateBy) IsNot Nothing Then
                        Values.Add("CreateBy", HT(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    Values.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    Values.Add("CreateTerminal", CreateTerminal)
                End If

                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If HT(UpdateBy) IsNot Nothing Then
                        Values.Add("UpdateBy", HT(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    Values.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    Values.Add("UpdateTerminal", UpdateTerminal)
                End If
                If CCommand.ExecInsertOrUpdate("location_library", Values, CCommand.InsertOrUpdate.Insert, "") Then
                    Inserted += 1
                Else
                    Errored += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    Errored += 1
                End If
            End Try

            lbStatus.Text = "Tabel : location_library. " & (i + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0")
            pbStatus.Value = CInt(((i + 1) / RowCount) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next


        'membuat default
        RowCountCheck = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM location_library", "0"))
        ' This branch runs whenever the table is still empty: for example when the source had no
        ' rows, or when every row failed, or when the run was cancelled before the first insert.
        If RowCountCheck = 0 Then
            Values.Clear()
            Values.Add("Code", "PD")
            Values.Add("Name", "Perpustakaan Daerah")
            ' The result of this insert is not checked and does not change the Inserted count
            ' reported below.
            CCommand.ExecInsertOrUpdate("location_library", Values, CCommand.InsertOrUpdate.Insert, "")
        End If

        AddLog("End migration location_library")
        AddLog("location_library result. Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errored.ToString("N0"))
    End Sub

End Class
