' Copies users and collection categories from the database opened by
' CConnection.SetConnectionMySQL1 into the one opened by CConnection.SetConnectionMySQL2. Each
' routine reads all source rows first, then switches connections before running its lookups and
' inserts. Branch, role and user names are turned into target IDs through hashtables keyed by
' lowercase names. Rows whose Username or Name already exists in the target are skipped and the
' rest are inserted, with counts shown in lbStatus and pbStatus and written through AddLog.
' MigrateUsers then adds a userloclibforcol row pairing each target user whose Role_id is 1 with
' each location_library row.
#Region "Imports"

Imports System.Data
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
#End Region ' Imports

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Miscellaneous"


    ''' <summary>
    ''' Runs in two phases: the users copy, then the userloclibforcol pass. The second phase still
    ''' runs after the first loop ends through Exit For, whether by cancel or by an error shown in a
    ''' message box.
    ''' </summary>
    Private Sub MigrateUsers()

        ' IsCancel is checked before any query, so a cancelled run does no database work here.
        If IsCancel Then Exit Sub

        AddLog("Start migration users")

        Dim dt As DataTable

        Dim insertCount As Integer = 0
        Dim skippedCount As Integer = 0
        Dim errCount As Integer = 0

        'Ambil data users di INLISLite2.1.2
        CConnection.SetConnectionMySQL1(False)
        Dim str As String
        ' The LEFT JOINs keep users with no matching branch, role or loan location. Their names
        ' come back as DBNull, ToString turns them into "", and the hashtable lookups then miss.
        ' Source IDs are not copied; the names are used to find target IDs.
        str = "SELECT users.ID as ID,Username,Password,Fullname,EmailAddress,users.IsActive,Branch_id,Role_id,LocationLoan_id,branchs.Name as BranchName,roles.Name as RoleName,locationloan.Name as LocationLoanName,users.CreateBy,users.CreateDate,users.CreateTerminal,users.UpdateBy,users.UpdateDate,users.UpdateTerminal FROM users LEFT JOIN branchs ON users.Branch_id = branchs.ID LEFT JOIN roles ON users.Role_id = roles.ID LEFT JOIN locationloan ON users.LocationLoan_id = locationloan.ID"
        dt = CCommand.ExecDataAdapter(str, False, False, Nothing)

        'Proses migrasi users
        CConnection.SetConnectionMySQL2(False)
        ' Keys are lowercased on the target side, and the source names are lowercased at 73–75. A
        ' Hashtable compares keys case-sensitively by default, so lowering both sides makes the
        ' match ignore case: "Pusat" in the source and "PUSAT" in the target both become "pusat".
        Dim htBranch As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM branchs")
        Dim htRole As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM roles")
        Dim htLocLibrary As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")
        ' This snapshot is taken before the loop, so users inserted during this run are not in it.
        ' A CreateBy or UpdateBy naming such a user is left out of the insert.
        Dim htUser As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        ' cst holds the column/value pairs for the insert, and cstTemp holds the parameters of the
        ' existence query. Both are reused and cleared on each row.
        Dim cst As New CTwoArraylist
        Dim cstTemp As New CTwoArraylist
        Dim rowCount As Integer = dt.Rows.Count

        Dim i As Integer

        Dim Branch_id As String

        Dim id, Username, Password, Fullname, EmailAddress As String
        Dim IsActive As Boolean
        Dim Role_id As String

        Dim BranchName As String
        Dim RoleName As String
        Dim LocationLoanName As String
        Dim CreateBy, CreateDate As String
        Dim CreateTerminal As String
        Dim UpdateBy, UpdateDate As String
        Dim UpdateTerminal As String


        ' Any exception inside the Try is handled per row, so one bad row does not undo earlier
        ' inserts.
        For i = 0 To rowCount - 1
            If IsCancel Then Exit For
            Try

                id = dt.Rows(i).Item("ID").ToString
                Username = dt.Rows(i).Item("Username").ToString
                Password = dt.Rows(i).Item("Password").ToString
                Fullname = dt.Rows(i).Item("Fullname").ToString
                EmailAddress = dt.Rows(i).Item("EmailAddress").ToString
                IsActive = CUtil.ConvertToBoolean(dt.Rows(i).Item("IsActive").ToString)
                Branch_id = dt.Rows(i).Item("Branch_id").ToString
                Role_id = dt.Rows(i).Item("Role_id").ToString
                BranchName = dt.Rows(i).Item("BranchName").ToString().ToLower
                RoleName = dt.Rows(i).Item("RoleName").ToString.ToLower
                LocationLoanName = dt.Rows(i).Item("LocationLoanName").ToString.ToLower


                ' Lowercased so it matches the htUser keys.
                CreateBy = dt.Rows(i).Item("CreateBy").ToString.ToLower
                CreateDate = dt.Rows(i).Item("CreateDate").ToString
                ' A DBNull date becomes "" and is left out of the insert. Otherwise CDate parses
                ' the string in the current culture and the format keeps only the date, so
                ' "2015-03-07 14:22:00" becomes "2015-03-07". A string that cannot be parsed
                ' throws and is handled by the Catch.
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dt.Rows(i).Item("CreateTerminal").ToString
                UpdateBy = dt.Rows(i).Item("UpdateBy").ToString.ToLower
                UpdateDate = dt.Rows(i).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dt.Rows(i).Item("UpdateTerminal").ToString

                cstTemp.Clear()
                cstTemp.Add("Username", Username)
                ' The check runs against the database on every row, not against a snapshot. If the
                ' source has the same username twice, the second row is skipped because the first
                ' has already been inserted.
                Dim cekData As String = CCommand.ExecScalarWithParameter(cstTemp, "SELECT ID FROM users WHERE Username = " & CConnection.ParameterSymbol & "Username", "")
                If Not String.IsNullOrEmpty(cekData) Then
                    skippedCount += 1
                    lbStatus.Text = "Tabel : users. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0") & _
                                  ". Inserted : " & insertCount.ToString("N0") & ". Skipped : " & skippedCount.ToString("N0") & _
                                  ". Error : " & errCount.ToString("N0")
                    ' rowCount is at least 1 inside the loop, so the division is safe. For
                    ' example, row index 2 of 8 gives 3 / 8 × 100 = 37.5, which CInt rounds to 38.
                    pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
                    lbStatus.Refresh()
                    ' DoEvents lets the form process pending messages so the label and progress
                    ' bar update between rows.
                    Application.DoEvents()

                    ' Continue For skips the shared progress update at the bottom of the loop,
                    ' which is why that update is repeated just above.
                    Continue For
                End If

                cst.Clear()
                cst.Add("Username", Username)
                cst.Add("Password", Password)
                cst.Add("Fullname", Fullname)
                cst.Add("EmailAddress", EmailAddress)
                cst.Add("IsActive", IsActive)

                ' A branch name not found in the target leaves Branch_id out of the insert
                ' entirely.
                If Not htBranch(BranchName) Is Nothing Then
                    cst.Add("Branch_id", htBranch(BranchName))
                End If
                If Not htRole(RoleName) Is Nothing Then
                    cst.Add("Role_id", htRole(RoleName))
                    ' Any role whose name contains "admin", such as "administrator" or
                    ' "superadmin", also gets both password-reset flags.
                    If RoleName.Contains("admin") Then
                        cst.Add("IsCanResetUserPassword", 1)
                        cst.Add("IsCanResetMemberPassword", 1)
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not htUser(CreateBy) Is Nothing Then
                        cst.Add("CreateBy", htUser(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    cst.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    cst.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not htUser(UpdateBy) Is Nothing Then
                        cst.Add("UpdateBy", htUser(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    cst.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    cst.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' A False result is counted as an error instead of raising an exception.
                Dim berhasil As Boolean = CCommand.ExecInsertOrUpdate("users", cst, CCommand.InsertOrUpdate.Insert, "")

                If berhasil Then
                    insertCount += 1
                Else
                    errCount += 1
                End If
            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    errCount += 1
                End If
            End Try
            lbStatus.Text = "Tabel : users. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0") & _
                                ". Inserted : " & insertCount.ToString("N0") & ". Skipped : " & skippedCount.ToString("N0") & _
                                ". Error : " & errCount.ToString("N0")
            pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        AddLog("End migration users")
        AddLog("users result. Inserted : " & insertCount.ToString("N0") & ". Skipped : " & skippedCount.ToString("N0") & ". Error : " & errCount.ToString("N0"))

        'Migrasi ke user rules----------------------------
        AddLog("Checking and creating user rules")
        ' This phase reads both tables from the target, after the copy above has finished.
        Dim dtLocLib As DataTable
        str = "SELECT ID FROM location_library"
        dtLocLib = CCommand.ExecDataAdapter(str, False, False, Nothing)

        str = "SELECT ID FROM users WHERE Role_id = 1"
        dt = CCommand.ExecDataAdapter(str, False, False, Nothing)

        rowCount = dt.Rows.Count
        For i = 0 To rowCount - 1
            If IsCancel Then Exit For
            Try

                Dim User_id, LocLib_id As String

                User_id = dt.Rows(i).Item("ID").ToString
                ' Every qualifying user is paired with every library. For example, 2 users and 3
                ' libraries give up to 6 rows.
                For j As Integer = 0 To dtLocLib.Rows.Count - 1
                    LocLib_id = dtLocLib.Rows(j).Item("ID").ToString

                    cstTemp.Clear()
                    cstTemp.Add("User_id", User_id)
                    cstTemp.Add("LocLib_id", LocLib_id)
                    ' Pairs that already exist are left alone, so running the migration again adds
                    ' only the missing pairs.
                    Dim sdata As String = CCommand.ExecScalarWithParameter(cstTemp, "SELECT User_id FROM userloclibforcol WHERE User_id = " & CConnection.ParameterSymbol & "User_id AND LocLib_id=" & CConnection.ParameterSymbol & "LocLib_id", "")

                    If Not String.IsNullOrEmpty(sdata) Then
                        lbStatus.Text = "Tabel : userloclibforcol. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0")
                        pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
                        lbStatus.Refresh()
                        Application.DoEvents()
                        ' This Continue For applies to the inner j loop, so it moves on to the
                        ' next library for the same user.
                        Continue For
                    Else
                        cst.Clear()
                        cst.Add("User_id", User_id)
                        cst.Add("LocLib_id", LocLib_id)

                        ' The insert result is not checked and no counts are kept for this table.
                        CCommand.ExecInsertOrUpdate("userloclibforcol", cst, CCommand.InsertOrUpdate.Insert, "")
                    End If
                Next

            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                End If
            End Try
            lbStatus.Text = "Tabel : userloclibforcol. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0")
            pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End Checking and creating user rules")

    End Sub

    ''' <summary>
    ''' Follows the same read, switch, check and insert pattern as MigrateUsers. Rows are matched
    ''' only by Name, and the only values mapped to target IDs are CreateBy and UpdateBy.
    ''' </summary>
    Private Sub MigrateCollectionCategorys()

        If IsCancel Then Exit Sub

        AddLog("Start migration collectioncategorys")

        Dim dt As DataTable


        Dim insertCount As Integer = 0
        Dim skippedCount As Integer = 0
        Dim errCount As Integer = 0

        'Ambil data collectioncategorys di INLISLite2.1.2
        CConnection.SetConnectionMySQL1(False)
        Dim str As String
        ' SELECT * returns every column, and the columns are then read by name. A missing column
        ' throws inside the Try block for each row.
        str = "SELECT * FROM collectioncategorys"
        dt = CCommand.ExecDataAdapter(str, False, False, Nothing)

        'Proses migrasi
        CConnection.SetConnectionMySQL2(False)
        ' Read from the target at call time, so any users already inserted there, including those
        ' added by MigrateUsers in an earlier step, can be resolved.
        Dim htUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim cst As New CTwoArraylist
        Dim cstTemp As New CTwoArraylist
        Dim rowCount As Integer = dt.Rows.Count

        Dim i As Integer

        Dim id, Code, Name As String
        Dim CreateBy, CreateDate, CreateTerminal, UpdateBy, UpdateDate, UpdateTerminal As String

        For i = 0 To rowCount - 1
            If IsCancel Then Exit For
            Try

                id = dt.Rows(i).Item("ID").ToString
                Code = dt.Rows(i).Item("Code").ToString
                Name = dt.Rows(i).Item("Name").ToString
                CreateBy = dt.Rows(i).Item("CreateBy").ToString.ToLower
                CreateDate = dt.Rows(i).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dt.Rows(i).Item("CreateTerminal").ToString
                UpdateBy = dt.Rows(i).Item("UpdateBy").ToString.ToLower
                UpdateDate = dt.Rows(i).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dt.Rows(i).Item("UpdateTerminal").ToString

                cstTemp.Clear()
                cstTemp.Add("Name", Name)
                ' Only Name decides whether a row is skipped. A row with a new Code but an
                ' existing Name is not inserted.
                Dim cekData As String = CCommand.ExecScalarWithParameter(cstTemp, "SELECT ID FROM collectioncategorys WHERE Name = " & CConnection.ParameterSymbol & "Name", "")
                If Not String.IsNullOrEmpty(cekData) Then

                    skippedCount += 1
                    lbStatus.Text = "Tabel : collectioncategorys. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0") & _
                                  ". Inserted : " & insertCount.ToString("N0") & ". Skipped : " & skippedCount.ToString("N0") & ". Error : " & _
                                  errCount.ToString("N0")
                    pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
                    lbStatus.Refresh()
                    Application.DoEvents()

                    Continue For
                End If

                cst.Clear()
                cst.Add("Code", Code)
                cst.Add("Name", Name)
                ' Unknown or empty creators are left out rather than stored as raw names.
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not htUsers(CreateBy) Is Nothing Then
                        cst.Add("CreateBy", htUsers(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    cst.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    cst.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not htUsers(UpdateBy) Is Nothing Then
                        cst.Add("UpdateBy", htUsers(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    cst.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    cst.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' A failed insert that returns False counts as an error, the same as in
                ' MigrateUsers.
                Dim berhasil As Boolean = CCommand.ExecInsertOrUpdate("collectioncategorys", cst, CCommand.InsertOrUpdate.Insert, "")

                If berhasil Then

                    insertCount += 1
                Else

                    errCount += 1
                End If
            Catch ex As Exception
                ' Without skip, the loop stops at the first exception. With skip, the exception is
                ' counted and the loop continues.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else

                    errCount += 1
                End If
            End Try
            lbStatus.Text = "Tabel : collectioncategorys. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0") & _
                                ". Inserted : " & insertCount.ToString("N0") & ". Skipped : " & skippedCount.ToString("N0") & ". Error : " & _
                                errCount.ToString("N0")
            pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        ' The summary is logged even after a cancel or early exit, so its counts show how far the
        ' loop got.
        AddLog("End migration collectioncategorys")
        AddLog("collectioncategorys result. Inserted : " & insertCount.ToString("N0") & ". Skipped : " & skippedCount.ToString("N0") & ". Error : " & _
                                errCount.ToString("N0"))

    End Sub

#End Region ' Miscellaneous

End Class
