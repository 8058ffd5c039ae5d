' Copies rows for three areas (collection requests, stock-taking headers and their details) from
' the database reached by SetConnectionMySQL1 into the one reached by SetConnectionMySQL2, and
' offers buttons that start each run and link labels that show source row counts. Each migrate
' routine reads the whole source table into a DataTable, switches the shared connection to the
' target, optionally empties the target table, and builds name-to-ID lookups from target tables.
' It then inserts row by row, keeping source IDs, skipping IDs already present and replacing user,
' location, status and rule values with the matching target IDs. Progress, counts and errors go to
' lbStatus, pbStatus and AddLog, and the shared IsCancel flag stops a run between rows.
Imports System.Data.OleDb
Imports MySql.Data
Imports MySql.Data.MySqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Migrate Usulan Koleksi"

    ''' <summary>
    ''' Migrates requestcatalog rows, returning at once when IsCancel is already set, for example
    ''' when an earlier step in the same click was cancelled.
    ''' </summary>
    Private Sub MigrateUsulanKoleksi()
        If IsCancel Then Exit Sub
        AddLog("Start migration requestcatalog")
        ' CCommand uses whichever connection CConnection last selected, so the read must happen
        ' before the switch to the target connection below.
        CConnection.SetConnectionMySQL1(False)
        Dim stTable As String = "SELECT * FROM requestcatalog"
        Dim dt As DataTable = CCommand.ExecDataAdapter(stTable, False, False, Nothing)

        ' Every CCommand call from here on, including the delete, the duplicate checks and the
        ' lookups, runs against the target database.
        CConnection.SetConnectionMySQL2(False)

        ' Unless append mode is ticked, the target table is emptied first; after that, a skip can
        ' only come from a duplicate ID within the source data itself.
        If Not cbAppend.Checked Then
            AddLog("Start Deleting requestcatalog")
            CCommand.ExecNonQuery("DELETE FROM requestcatalog", Nothing)
            AddLog("End Deleting requestcatalog")
        End If
        ' Lookup from lowercased target UserName to target user ID; source CreateBy and UpdateBy
        ' are lowercased before lookup so names that differ only in case still match.
        Dim htUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim Values As New CTwoArraylist
        Dim Parameters As New CTwoArraylist

        ' With zero rows the loop body never runs, so the progress division by count below is
        ' never reached with count at zero.
        Dim count = dt.Rows.Count
        Dim inserted = 0
        Dim skipped = 0
        Dim err = 0

        ' Each row is counted exactly once as inserted, skipped or error, except a row whose
        ' exception ends the loop when skip-error is off.
        For nRow As Integer = 0 To count - 1
            If IsCancel Then Exit For
            Try
                ' A DBNull column gives an empty string through ToString, which the IsNullOrEmpty
                ' checks below treat as no value.
                Dim ID As String = dt.Rows(nRow).Item("ID").ToString
                Dim RequestType As String = dt.Rows(nRow).Item("Type").ToString
                Dim Title As String = dt.Rows(nRow).Item("Title").ToString
                Dim Subject As String = dt.Rows(nRow).Item("Subject").ToString
                Dim Author As String = dt.Rows(nRow).Item("Author").ToString
                Dim PublishLocation As String = dt.Rows(nRow).Item("PublishLocation").ToString
                Dim PublishYear As String = dt.Rows(nRow).Item("PublishYear").ToString
                Dim Publisher As String = dt.Rows(nRow).Item("Publisher").ToString
                Dim Comments As String = dt.Rows(nRow).Item("Comments").ToString
                Dim MemberNo As String = dt.Rows(nRow).Item("MemberID").ToString
                Dim CallNumber As String = dt.Rows(nRow).Item("CallNumber").ToString
                Dim ControlNumber As String = dt.Rows(nRow).Item("ControlNumber").ToString
                Dim DateRequest As String = dt.Rows(nRow).Item("DateRequest").ToString
                ' The source value is turned into text and parsed back with CDate under the
                ' current culture, then kept as date only; a value of 5 March 2020 at 14:30
                ' becomes 2020-03-05. Text CDate cannot parse throws and lands in the Catch below.
                If Not String.IsNullOrEmpty(DateRequest) Then
                    DateRequest = String.Format("{0:yyyy-MM-dd}", CDate(DateRequest))
                End If
                Dim Status As String = dt.Rows(nRow).Item("Status").ToString
                Dim WorksheetID As String = dt.Rows(nRow).Item("WorksheetID").ToString
                ' Lowercased to match the keys of htUsers, which were built from LOWER(UserName).
                Dim CreateBy As String = dt.Rows(nRow).Item("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(nRow).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                Dim CreateTerminal As String = dt.Rows(nRow).Item("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(nRow).Item("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(nRow).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                Dim UpdateTerminal As String = dt.Rows(nRow).Item("UpdateTerminal").ToString

                Dim Check As String
                Parameters.Clear()
                Parameters.Add("ID", ID)
                ' Duplicate check against the target by the source ID; an empty result means the
                ' ID is not there yet and the row goes on to insert.
                Check = CCommand.ExecScalarWithParameter(Parameters, "SELECT ID FROM requestcatalog WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                If Not String.IsNullOrEmpty(Check) Then
                    skipped += 1
                    ' The skip path updates the status itself because Continue For jumps past the
                    ' status update at the end of the loop body.
                    lbStatus.Text = "Tabel : requestcatalog. " & (nRow + 1).ToString("N0") & " of " & count.ToString("N0") & ". Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0")
                    ' The division yields a Double that is converted to the Integer progress
                    ' value; with count 3 after the first row, 1 / 3 * 100 = 33.33 becomes 33, and
                    ' the last row always gives 100.
                    pbStatus.Value = ((nRow + 1) / count) * 100
                    lbStatus.Refresh()
                    ' Lets pending form events run during the loop, so the label repaints and any
                    ' handler that sets IsCancel takes effect at the next row.
                    Application.DoEvents()
                    Continue For
                End If

                Parameters.Clear()
                Parameters.Add("MemberNo", MemberNo)
                ' The source MemberID value is used as a MemberNo to find the member ID in the
                ' target members table; an empty result leaves MemberID out of the insert.
                Dim MemberID As String = CCommand.ExecScalarWithParameter(Parameters, "SELECT ID FROM members WHERE MemberNo = " & CConnection.ParameterSymbol & "MemberNo", "")

                Values.Clear()
                ' ID is inserted as it stands, so the target row keeps the source key and the
                ' duplicate check above stays meaningful on later runs.
                Values.Add("ID", ID)
                Values.Add("Type", RequestType)
                Values.Add("Title", Title)
                Values.Add("Subject", Subject)
                Values.Add("Author", Author)
                Values.Add("PublishLocation", PublishLocation)
                Values.Add("PublishYear", PublishYear)
                Values.Add("Publisher", Publisher)
                Values.Add("Comments", Comments)
                If Not String.IsNullOrEmpty(MemberID) Then
                    Values.Add("MemberID", MemberID)
                End If
                Values.Add("CallNumber", CallNumber)
                Values.Add("ControlNumber", ControlNumber)
                ' Columns with no value are left out of Values rather than written as empty
                ' strings, so the target falls back to whatever it does for an omitted column.
                If Not String.IsNullOrEmpty(DateRequest) Then
                    Values.Add("DateRequest", DateRequest)
                End If
                Values.Add("Status", Status)
                Values.Add("WorksheetID", WorksheetID)
                ' A user name with no match in the target users table leaves CreateBy unset
                ' instead of failing the row.
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If htUsers(CreateBy) IsNot Nothing Then
                        Values.Add("CreateBy", htUsers(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    Values.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    Values.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If htUsers(UpdateBy) IsNot Nothing Then
                        Values.Add("UpdateBy", htUsers(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    Values.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    Values.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' A False result counts as an error but, unlike an exception, writes nothing to
                ' the log.
                Dim ret As Boolean = CCommand.ExecInsertOrUpdate("requestcatalog", Values, CCommand.InsertOrUpdate.Insert, "")
                If ret Then
                    inserted += 1
                Else
                    err += 1
                End If
            Catch ex As Exception
                ' With skip-error on, the message is logged and the loop moves on; with it off,
                ' the message box is shown and the loop ends, though the end-of-run log lines
                ' below still run.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    err += 1
                End If
            End Try

            lbStatus.Text = "Tabel : requestcatalog. " & (nRow + 1).ToString("N0") & " of " & count.ToString("N0") & ". Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0")
            pbStatus.Value = ((nRow + 1) / count) * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        ' The final counts are logged whether the loop finished, was cancelled or stopped on an
        ' error.
        AddLog("End migration requestcatalog")
        AddLog("requestcatalog result. Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Clears IsCancel so a cancel from an earlier run does not stop this one; the completion
    ''' message is shown even when the run stopped early.
    ''' </summary>
    Private Sub btUsulanKoleksi_Click(sender As Object, e As EventArgs) Handles btUsulanKoleksi.Click
        IsCancel = False
        MigrateUsulanKoleksi()

        MsgBox("Migrasi Usulan Koleksi selesai", MsgBoxStyle.Information)
    End Sub

    Private Sub LinkLabel10_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel10.LinkClicked
        ' Remembers which connection was active so the count query on the source can switch back
        ' afterwards.
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        ' The second argument is passed as the result to use when the query returns nothing, so
        ' the count shows 0 in that case.
        Dim ct = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM users", "0"))
        ' Only MySQL2 is restored; after this handler the active connection is MySQL1 unless it
        ' was MySQL2 before.
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        MsgBox("Jumlah Data Users : " & ct.ToString("N0"), MsgBoxStyle.Information)
    End Sub

#End Region

#Region "Migrate Users"

    ''' <summary>
    ''' Runs branches, then roles, then users in that order, each checking IsCancel on entry, so a
    ''' cancel during one step prevents the later steps.
    ''' </summary>
    Private Sub btMigrateUsers_Click(sender As Object, e As EventArgs) Handles btMigrateUsers.Click
        IsCancel = False
        MigrateBranchs()
        MigrateRoles()
        MigrateUsers()

        MsgBox("Migrasi Users selesai", MsgBoxStyle.Information)
    End Sub

#End Region

#Region "Stock Opname"

    Private Sub LinkLabel11_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel11.LinkClicked
        ' Same pattern as the other count links: query the source, then restore the target
        ' connection only if it was active before.
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        Dim ct = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM stockopnamedetail", "0"))
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        MsgBox("Jumlah Data stockopnamedetail : " & ct.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Migrates stockopname header rows with the same read, switch, optional delete, duplicate
    ''' check and insert flow as requestcatalog.
    ''' </summary>
    Private Sub MigrateStockOpnameHeader()
        If IsCancel Then Exit Sub
        AddLog("Start migration stockopname")
        CConnection.SetConnectionMySQL1(False)
        Dim stTable As String = "SELECT * FROM stockopname"
        ' Read in full from the source before the connection is switched to the target.
        Dim dt As DataTable = CCommand.ExecDataAdapter(stTable, False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)

        If Not cbAppend.Checked Then
            AddLog("Start Deleting stockopname")
            CCommand.ExecNonQuery("DELETE FROM stockopname", Nothing)
            AddLog("End Deleting stockopname")
        End If
        ' Built from the target, so user names that exist only in the source leave CreateBy and
        ' UpdateBy unset.
        Dim htUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim Values As New CTwoArraylist
        Dim Parameters As New CTwoArraylist

        Dim count = dt.Rows.Count
        Dim inserted = 0
        Dim skipped = 0
        Dim err = 0

        For nRow As Integer = 0 To count - 1
            If IsCancel Then Exit For
            Try
                Dim ID As String = dt.Rows(nRow).Item("ID").ToString
                Dim ProjectName As String = dt.Rows(nRow).Item("ProjectName").ToString
                ' TglMulai goes through the same text-to-CDate-to yyyy-MM-dd conversion as the
                ' audit dates, and an unparsable value fails the row in the Catch.
                Dim TglMulai As String = dt.Rows(nRow).Item("TglMulai").ToString
                If Not String.IsNullOrEmpty(TglMulai) Then
                    TglMulai = String.Format("{0:yyyy-MM-dd}", CDate(TglMulai))
                End If
                Dim Tahun As String = dt.Rows(nRow).Item("Tahun").ToString
                Dim Koordinator As String = dt.Rows(nRow).Item("Koordinator").ToString
                Dim Keterangan As String = dt.Rows(nRow).Item("Keterangan").ToString
                Dim CreateBy As String = dt.Rows(nRow).Item("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(nRow).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                Dim CreateTerminal As String = dt.Rows(nRow).Item("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(nRow).Item("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(nRow).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                Dim UpdateTerminal As String = dt.Rows(nRow).Item("UpdateTerminal").ToString

                Dim Check As String
                Parameters.Clear()
                Parameters.Add("ID", ID)
                ' Skips rows whose ID is already in the target stockopname table, which makes a
                ' re-run in append mode insert only new rows.
                Check = CCommand.ExecScalarWithParameter(Parameters, "SELECT ID FROM stockopname WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                If Not String.IsNullOrEmpty(Check) Then
                    skipped += 1
                    lbStatus.Text = "Tabel : stockopname. " & (nRow + 1).ToString("N0") & " of " & count.ToString("N0") & ". Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0")
                    pbStatus.Value = ((nRow + 1) / count) * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                Values.Clear()
                Values.Add("ID", ID)
                Values.Add("ProjectName", ProjectName)
                ' An empty start date is left out of the insert rather than stored as text.
                If Not String.IsNullOrEmpty(TglMulai) Then
                    Values.Add("TglMulai", TglMulai)
                End If
                Values.Add("Tahun", Tahun)
                Values.Add("Koordinator", Koordinator)
                Values.Add("Keterangan", Keterangan)
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If htUsers(CreateBy) IsNot Nothing Then
                        Values.Add("CreateBy", htUsers(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    Values.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    Values.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If htUsers(UpdateBy) IsNot Nothing Then
                        Values.Add("UpdateBy", htUsers(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    Values.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    Values.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' Inserts the header with its source ID so that detail rows, which copy
                ' StockOpnameID unchanged, point at the same header key in the target.
                Dim ret As Boolean = CCommand.ExecInsertOrUpdate("stockopname", Values, CCommand.InsertOrUpdate.Insert, "")
                If ret Then
                    inserted += 1
                Else
                    err += 1
                End If
            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    err += 1
                End If
            End Try

            lbStatus.Text = "Tabel : stockopname. " & (nRow + 1).ToString("N0") & " of " & count.ToString("N0") & ". Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0")
            pbStatus.Value = ((nRow + 1) / count) * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration stockopname")
        AddLog("stockopname result. Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Migrates stockopnamedetail rows, translating locations, statuses and collection rules by
    ''' name from source IDs to target IDs.
    ''' </summary>
    Private Sub MigrateStockOpnameDetail()
        If IsCancel Then Exit Sub
        AddLog("Start migration stockopnamedetail")
        CConnection.SetConnectionMySQL1(False)
        ' The LEFT JOINs add the source location and rule names beside their IDs; a missing match
        ' yields DBNull, which later becomes an empty name and leaves the target column unset.
        Dim stTable As String = "SELECT stockopnamedetail.*, l1.Name as PrevLocationName, l2.Name as CurrentLocationName, cr1.Name as PrevCollectionRuleName, cr2.Name as CurrentCollectionRuleName FROM stockopnamedetail " & _
            "LEFT JOIN locations l1 ON stockopnamedetail.PrevLocationID = l1.ID " & _
            "LEFT JOIN locations l2 ON stockopnamedetail.CurrentLocationID = l2.ID " & _
            "LEFT JOIN collectionrules cr1 ON stockopnamedetail.PrevCollectionRuleID = cr1.ID " & _
            "LEFT JOIN collectionrules cr2 ON stockopnamedetail.CurrentCollectionRuleID = cr2.ID"
        Dim dt As DataTable = CCommand.ExecDataAdapter(stTable, False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)

        If Not cbAppend.Checked Then
            AddLog("Start Deleting stockopnamedetail")
            CCommand.ExecNonQuery("DELETE FROM stockopnamedetail", Nothing)
            AddLog("End Deleting stockopnamedetail")
        End If
        ' Four lookups keyed by lowercased name, all read from the target once before the loop
        ' rather than per row.
        Dim htStatuss As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectionstatus")
        Dim htLocations As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM locations")
        Dim htCollectionRules As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectionrules")
        Dim htUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim Values As New CTwoArraylist
        Dim Parameters As New CTwoArraylist

        Dim count = dt.Rows.Count
        Dim inserted = 0
        Dim skipped = 0
        Dim err = 0

        For nRow As Integer = 0 To count - 1
            If IsCancel Then Exit For
            Try
                Dim ID As String = dt.Rows(nRow).Item("ID").ToString
                Dim StockOpnameID As String = dt.Rows(nRow).Item("StockOpnameID").ToString
                Dim CollectionID As String = dt.Rows(nRow).Item("CollectionID").ToString
                Dim PrevLocationID As String = dt.Rows(nRow).Item("PrevLocationID").ToString
                Dim CurrentLocationID As String = dt.Rows(nRow).Item("CurrentLocationID").ToString
                ' Names are lowercased to match the LOWER(Name) keys; for example a source
                ' location named Gudang A is looked up as gudang a.
                Dim PrevLocationName As String = dt.Rows(nRow).Item("PrevLocationName").ToString.ToLower
                Dim CurrentLocationName As String = dt.Rows(nRow).Item("CurrentLocationName").ToString.ToLower
                ' The status columns are taken as text from the source row and translated through
                ' htStatuss into the target collectionstatus IDs.
                Dim PrevCollectionStatus As String = dt.Rows(nRow).Item("PrevCollectionStatus").ToString.ToLower
                Dim CurrentCollectionStatus As String = dt.Rows(nRow).Item("CurrentCollectionStatus").ToString.ToLower
                Dim PrevCollectionRuleID As String = dt.Rows(nRow).Item("PrevCollectionRuleID").ToString
                Dim CurrentCollectionRuleID As String = dt.Rows(nRow).Item("CurrentCollectionRuleID").ToString
                Dim PrevCollectionRuleName As String = dt.Rows(nRow).Item("PrevCollectionRuleName").ToString.ToLower
                Dim CurrentCollectionRuleName As String = dt.Rows(nRow).Item("CurrentCollectionRuleName").ToString.ToLower
                Dim CreateBy As String = dt.Rows(nRow).Item("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(nRow).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                Dim CreateTerminal As String = dt.Rows(nRow).Item("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(nRow).Item("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(nRow).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                Dim UpdateTerminal As String = dt.Rows(nRow).Item("UpdateTerminal").ToString

                Dim Check As String
                Parameters.Clear()
                Parameters.Add("ID", ID)
                ' Duplicate check by detail ID in the target table, same as for headers.
                Check = CCommand.ExecScalarWithParameter(Parameters, "SELECT ID FROM stockopnamedetail WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                If Not String.IsNullOrEmpty(Check) Then
                    skipped += 1
                    lbStatus.Text = "Tabel : stockopnamedetail. " & (nRow + 1).ToString("N0") & " of " & count.ToString("N0") & ". Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0")
                    pbStatus.Value = ((nRow + 1) / count) * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                Values.Clear()
                Values.Add("ID", ID)
                Values.Add("StockOpnameID", StockOpnameID)
                ' StockOpnameID and CollectionID are copied as they are, with no lookup, so they
                ' rely on the source and target sharing those IDs.
                Values.Add("CollectionID", CollectionID)
                ' The target location ID comes from the joined source name, not the source ID; an
                ' unknown or blank name leaves PrevLocationID out.
                If Not String.IsNullOrEmpty(PrevLocationName) Then
                    If htLocations(PrevLocationName) IsNot Nothing Then
                        Values.Add("PrevLocationID", htLocations(PrevLocationName))
                    End If
                End If
                If Not String.IsNullOrEmpty(CurrentLocationName) Then
                    If htLocations(CurrentLocationName) IsNot Nothing Then
                        Values.Add("CurrentLocationID", htLocations(CurrentLocationName))
                    End If
                End If
                ' The source status text is stored under the target column name PrevStatusID,
                ' holding the target status ID found by name.
                If Not String.IsNullOrEmpty(PrevCollectionStatus) Then
                    If htStatuss(PrevCollectionStatus) IsNot Nothing Then
                        Values.Add("PrevStatusID", htStatuss(PrevCollectionStatus))
                    End If
                End If
                If Not String.IsNullOrEmpty(CurrentCollectionStatus) Then
                    If htStatuss(CurrentCollectionStatus) IsNot Nothing Then
                        Values.Add("CurrentStatusID", htStatuss(CurrentCollectionStatus))
                    End If
                End If
                ' Collection rules follow the same name-based translation as locations, through
                ' htCollectionRules.
                If Not String.IsNullOrEmpty(PrevCollectionRuleName) Then
                    If htCollectionRules(PrevCollectionRuleName) IsNot Nothing Then
                        Values.Add("PrevCollectionRuleID", htCollectionRules(PrevCollectionRuleName))
                    End If
                End If
                If Not String.IsNullOrEmpty(CurrentCollectionRuleName) Then
                    If htCollectionRules(CurrentCollectionRuleName) IsNot Nothing Then
                        Values.Add("CurrentCollectionRuleID", htCollectionRules(CurrentCollectionRuleName))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If htUsers(CreateBy) IsNot Nothing Then
                        Values.Add("CreateBy", htUsers(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    Values.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    Values.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If htUsers(UpdateBy) IsNot Nothing Then
                        Values.Add("UpdateBy", htUsers(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    Values.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    Values.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' As in the other routines, a False result counts as an error without a log line.
                Dim ret As Boolean = CCommand.ExecInsertOrUpdate("stockopnamedetail", Values, CCommand.InsertOrUpdate.Insert, "")
                If ret Then
                    inserted += 1
                Else
                    err += 1
                End If
            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    err += 1
                End If
            End Try

            lbStatus.Text = "Tabel : stockopnamedetail. " & (nRow + 1).ToString("N0") & " of " & count.ToString("N0") & ". Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0")
            pbStatus.Value = ((nRow + 1) / count) * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration stockopnamedetail")
        AddLog("stockopnamedetail result. Inserted : " & inserted.ToString("N0") & ". Skipped : " & skipped.ToString("N0") & ". Error : " & err.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Clears IsCancel and runs headers before details, so detail rows are inserted after the
    ''' headers they reference by StockOpnameID.
    ''' </summary>
    Private Sub btMigrateStockOpname_Click(sender As Object, e As EventArgs) Handles btMigrateStockOpname.Click
        IsCancel = False
        ' A cancel during the header step also makes the detail step return at its first IsCancel
        ' check.
        MigrateStockOpnameHeader()
        MigrateStockOpnameDetail()

        MsgBox("Migrasi Stock Opname selesai", MsgBoxStyle.Information)
    End Sub

#End Region

#Region "Migrate Holidays"

    ''' <summary>
    ''' Shows the number of holiday rows in the source database.
    ''' </summary>
    Private Sub LinkLabel12_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel12.LinkClicked
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        Dim ct = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM holidays", "0"))
        ' Restores MySQL2 only when it was the active connection before the count.
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        MsgBox("Jumlah Data Hari Libur : " & ct.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Clears IsCancel, runs the holiday migration and then shows the completion message regardless
    ''' of how the run ended.
    ''' </summary>
    Private Sub btMigrateHolidays_Click(sender As Object, e As EventArgs) Handles btMigrateHolidays.Click
        IsCancel = False
        MigrateHolidays()

        MsgBox("Migrasi Hari Libur selesai", MsgBoxStyle.Information)
    End Sub

#End Region

End Class
