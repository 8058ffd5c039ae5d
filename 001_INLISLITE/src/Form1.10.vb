' Copies three tables row by row from the database selected by SetConnectionMySQL1 into the one
' selected by SetConnectionMySQL2, keeping the source IDs of the main rows: catalog file records,
' history records, and worksheets with their field links. Each migration method loads the whole
' source table into a DataTable and builds a map from lowercased user name to user ID out of the
' target users table. It then inserts one row per source row through CCommand.ExecInsertOrUpdate,
' reusing a CTwoArraylist of column/value pairs. The active connection is shared state, so the
' code switches it before each batch of reads or writes. Progress goes to lbStatus, pbStatus and
' AddLog, and the shared IsCancel flag stops a run between rows.
Imports MySql.Data.MySqlClient
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports MARC

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Migrates catalogfiles in one of two modes. With cbAppend unchecked, it empties the target
    ''' table first and inserts every source row. With cbAppend checked, it keeps existing target
    ''' rows and skips any source row whose ID is already present. Inserted, skipped and failed rows
    ''' are counted separately for the status line and the final log entry.
    ''' </summary>
    Private Sub MigrateCatalogFiles()

        ' Returns at once while a cancel is pending, so nothing is read or deleted once IsCancel
        ' is set.
        If IsCancel Then Return

        AddLog("Start migration catalogfiles")

        ' Selects the target before the delete and the users lookup. Both must run against the
        ' database being filled.
        CConnection.SetConnectionMySQL2(False)
        ' In replace mode the delete must finish before the loop, because the per-row existence
        ' check below only runs in append mode.
        If Not cbAppend.Checked Then
            AddLog("Start Deleting catalogfiles")
            CCommand.ExecNonQuery("DELETE FROM catalogfiles", Nothing)
            AddLog("End Deleting catalogfiles")
        End If
        ' Maps lowercased user name to the target user's ID, so the source's user-name columns
        ' become target IDs. A name with no match leaves its ...By columns out of the insert.
        Dim htUserVersion As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        ' Switches to the source only long enough to load every catalogfiles row, then back to the
        ' target so all later inserts land there.
        CConnection.SetConnectionMySQL1(False)
        Dim dt As DataTable = CCommand.ExecDataAdapter("SELECT * FROM catalogfiles", False, False, Nothing)
        CConnection.SetConnectionMySQL2(False)
        Dim Parameters As New CTwoArraylist
        Dim AssignQuery As New CTwoArraylist
        ' The row count also divides the progress value. With zero rows the loop body never runs,
        ' so there is no division by zero.
        Dim iData As Integer = dt.Rows.Count
        Dim iInserted As Integer = 0
        Dim iSkipped As Integer = 0
        Dim iError As Integer = 0
        For i As Integer = 0 To iData - 1
            If IsCancel Then Exit For
            Try
                Dim ID As String
                Dim Catalog_id As String
                Dim FileURL As String
                Dim FileFlash As String
                Dim IsPublish As String
                Dim CreateBy As String
                Dim CreateDate As String
                Dim CreateTerminal As String


                ' Each value goes through ToString, so a DBNull column becomes an empty string,
                ' which the IsNullOrEmpty checks below treat as absent.
                ID = dt.Rows.Item(i).Item("ID").ToString
                Catalog_id = dt.Rows.Item(i).Item("CATALOG_ID").ToString
                FileURL = dt.Rows.Item(i).Item("FILEURL").ToString
                FileFlash = dt.Rows.Item(i).Item("FILEFLASH").ToString
                IsPublish = dt.Rows.Item(i).Item("ISPUBLISH").ToString
                ' Lowercased to match the map keys, which come from LOWER(UserName).
                CreateBy = dt.Rows.Item(i).Item("UPLOADBY").ToString.ToLower
                CreateDate = dt.Rows.Item(i).Item("UPLOADDATE").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    ' CDate parses the text using the current culture, and the format keeps only
                    ' year-month-day, dropping any time of day. Text that cannot be parsed throws
                    ' and is handled by the Catch as a row error.
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dt.Rows.Item(i).Item("UPLOADTERMINAL").ToString

                ' Only in append mode: looks the ID up in the target, and a non-empty result means
                ' the row already exists.
                If cbAppend.Checked Then
                    AssignQuery.Clear()
                    AssignQuery.Add("ID", ID)
                    Dim idD As String = CCommand.ExecScalarWithParameter(AssignQuery, "SELECT ID FROM catalogfiles WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                    If Not String.IsNullOrEmpty(idD) Then
                        iSkipped += 1
                        lbStatus.Text = "Tabel : catalogfiles. " & (i + 1).ToString("N0") & " of " & iData.ToString("N0") & ". Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0")
                        ' Progress is a percentage. For example, the third of eight rows gives
                        ' (2+1)/8*100 = 37.5, which becomes 38 when assigned to the Integer Value,
                        ' since Visual Basic rounds halves to even.
                        pbStatus.Value = (i + 1) / iData * 100
                        lbStatus.Refresh()
                        Application.DoEvents()
                        Continue For
                    End If
                End If

                ' Cleared per row so that optional columns added for the previous row do not carry
                ' over.
                Parameters.Clear()
                Parameters.Add("ID", ID)
                Parameters.Add("Catalog_id", Catalog_id)
                Parameters.Add("FileURL", FileURL)
                Parameters.Add("FileFlash", FileFlash)
                Parameters.Add("IsPublish", IsPublish)
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not htUserVersion(CreateBy) Is Nothing Then Parameters.Add("CreateBy", htUserVersion(CreateBy))
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then Parameters.Add("CreateDate", CreateDate)
                If Not String.IsNullOrEmpty(CreateTerminal) Then parameters.add("CreateTerminal", createTerminal)
                ' The Update columns repeat the upload user, date and terminal, since the source
                ' row carries only upload details.
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not htUserVersion(CreateBy) Is Nothing Then Parameters.Add("UpdateBy", htUserVersion(CreateBy))
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then Parameters.Add("UpdateDate", CreateDate)
                If Not String.IsNullOrEmpty(CreateTerminal) Then parameters.add("UpdateTerminal", createTerminal)

                ' A False result is counted as an error without a log entry. Only exceptions reach
                ' the log through the Catch.
                If CCommand.ExecInsertOrUpdate("catalogfiles", Parameters, CCommand.InsertOrUpdate.Insert, "") Then
                    iInserted += 1
                Else
                    iError += 1
                End If

            Catch ex As Exception
                ' With cbIsSkipError unchecked, the first exception shows a message box and ends
                ' the loop. The remaining rows are not migrated, but the totals are still logged.
                ' With it checked, the row is counted as an error and the loop continues.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    iError += 1
                End If

            End Try
            ' Refreshes the status line and yields to the message loop after each row, so a
            ' handler that sets IsCancel can run before the next row is checked.
            lbStatus.Text = "Tabel : catalogfiles. " & (i + 1).ToString("N0") & " of " & iData.ToString("N0") & ". Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0")
            pbStatus.Value = (i + 1) / iData * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        AddLog("End migration catalogfiles")
        ' Final totals. Skipped stays zero in replace mode.
        AddLog("catalogfiles result. Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0"))

    End Sub

    Private Sub btMigrateFile_Click(sender As Object, e As EventArgs)
        ' Clears any earlier cancel first; otherwise MigrateCatalogFiles would return immediately.
        IsCancel = False

        MigrateCatalogFiles()
        MsgBox("Migrasi File selesai", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Migrates historydata, always skipping IDs already in the target, since there is no replace
    ''' mode here. For each history row it inserts, it also splits the Note text into per-change
    ''' rows in modelhistory.
    ''' </summary>
    Private Sub MigrateHistoryDatas()

        If IsCancel Then Return

        AddLog("Start migration historydata")

        ' The source table is loaded first and the user map second. Each read is preceded by its
        ' own connection switch, so the order of these two reads does not matter.
        CConnection.SetConnectionMySQL1(False)
        Dim dt As DataTable = CCommand.ExecDataAdapter("SELECT * FROM historydata", False, False, Nothing)
        CConnection.SetConnectionMySQL2(False)
        Dim htUserVersion As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim Parameters As New CTwoArraylist
        Dim AssignQuery As New CTwoArraylist

        Dim iData As Integer = dt.Rows.Count
        Dim iInserted As Integer = 0
        Dim iSkipped As Integer = 0
        Dim iError As Integer = 0

        For i As Integer = 0 To iData - 1
            If IsCancel Then Exit For
            Try
                Dim ID As String
                Dim Action As String
                Dim tableName As String
                Dim IDRef As String
                Dim Note As String
                Dim ActionBy As String
                Dim ActionDate As String
                Dim ActionTerminal As String

                ID = dt.Rows.Item(i).Item("ID").ToString
                Action = dt.Rows.Item(i).Item("Action").ToString
                tableName = dt.Rows.Item(i).Item("TableName").ToString
                IDRef = dt.Rows.Item(i).Item("IDRef").ToString
                Note = dt.Rows.Item(i).Item("Note").ToString
                ' Lowercased so it can be looked up in the map built from LOWER(UserName).
                ActionBy = dt.Rows.Item(i).Item("ActionBy").ToString.ToLower
                ActionDate = dt.Rows.Item(i).Item("ActionDate").ToString
                If Not String.IsNullOrEmpty(ActionDate) Then
                    ActionDate = String.Format("{0:yyyy-MM-dd}", CDate(ActionDate))
                End If
                ActionTerminal = dt.Rows.Item(i).Item("ActionTerminal").ToString

                ' Runs the existence check in the target for every row, whatever the cbAppend
                ' setting.
                AssignQuery.Clear()
                AssignQuery.Add("ID", ID)
                Dim result As String = CCommand.ExecScalarWithParameter(AssignQuery, "SELECT ID FROM historydata WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                If Not String.IsNullOrEmpty(result) Then
                    iSkipped += 1
                    lbStatus.Text = "Tabel : historydata. " & (i + 1).ToString("N0") & " of " & iData.ToString("N0") & ". Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0")
                    pbStatus.Value = (i + 1) / iData * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                Parameters.Clear()
                Parameters.Add("ID", ID)
                Parameters.Add("Action", Action)
                Parameters.Add("TableName", tableName)
                Parameters.Add("IDRef", IDRef)
                Parameters.Add("Note", Note)
                ' The Action user, date and terminal are stored in the target's Create columns.
                If Not String.IsNullOrEmpty(ActionBy) Then
                    If Not htUserVersion(ActionBy) Is Nothing Then Parameters.Add("CreateBy", htUserVersion(ActionBy))
                End If
                If Not String.IsNullOrEmpty(ActionDate) Then Parameters.Add("CreateDate", ActionDate)
                If Not String.IsNullOrEmpty(ActionTerminal) Then Parameters.Add("CreateTerminal", ActionTerminal)
                If CCommand.ExecInsertOrUpdate("historydata", Parameters, CCommand.InsertOrUpdate.Insert, "") Then
                    ' Splits the Note into lines on both "<br />" and "<br/>", dropping empty
                    ' pieces. An empty Note therefore yields no modelhistory rows, yet the history
                    ' row still counts as inserted.
                    Dim arNote() As String = Note.Split(New String() {"<br />", "<br/>"}, StringSplitOptions.RemoveEmptyEntries)
                    For ii As Integer = 0 To arNote.Length - 1
                        Parameters.Clear()
                        Parameters.Add("ID", ID)
                        If Not String.IsNullOrEmpty(ActionDate) Then Parameters.Add("date", ActionDate)
                        Parameters.Add("table", tableName.ToLower)
                        ' Add and Delete produce one modelhistory row per note line, with
                        ' field_name ID and no old or new value. Every other Action is parsed as a
                        ' field edit.
                        If Action = "Add" Then
                            Parameters.Add("field_name", "ID")
                            Parameters.Add("type", ItemEditor.ActionType.Add)

                        ElseIf Action = "Delete" Then
                            Parameters.Add("field_name", "ID")
                            Parameters.Add("type", ItemEditor.ActionType.Delete)
                        Else
                            ' An edit line is read as "Field : old --> new". For example, "Title :
                            ' Old --> New" splits into "Title : Old" and "New". A line without "
                            ' --> " is skipped; Continue For here continues the inner note loop,
                            ' not the row loop.
                            Dim arNote1() As String = arNote(ii).Split(New String() {" --> "}, StringSplitOptions.RemoveEmptyEntries)
                            If arNote1.Length < 2 Then Continue For
                            ' Splitting "Title : Old" gives field Title and old value Old. Only
                            ' the first two pieces are used, so "A : b : c --> d" stores old value
                            ' b. If the old value is empty, the text before " --> " ends right
                            ' after " : ", the split leaves one piece, and the line is skipped.
                            Dim arNote2() As String = arNote1(0).Split(New String() {" : "}, StringSplitOptions.RemoveEmptyEntries)
                            If arNote2.Length < 2 Then Continue For
                            Dim FieldName As String = arNote2(0).Trim
                            Dim OldValue As String = arNote2(1).Trim
                            Dim NewValue As String = arNote1(1).Trim
                            Parameters.Add("field_name", FieldName)
                            Parameters.Add("old_value", OldValue)
                            Parameters.Add("new_value", NewValue)
                            Parameters.Add("type", ItemEditor.ActionType.Edit)

                        End If
                        ' field_id carries IDRef, the record the history entry refers to. The
                        ' table name was lowercased above.
                        Parameters.Add("field_id", IDRef)

                        If Not String.IsNullOrEmpty(ActionBy) Then
                            If Not htUserVersion(ActionBy) Is Nothing Then Parameters.Add("user_id", htUserVersion(ActionBy))
                        End If

                        ' The modelhistory insert result is ignored. Failures here are neither
                        ' counted nor logged, and iInserted counts history rows only.
                        If CCommand.ExecInsertOrUpdate("modelhistory", Parameters, CCommand.InsertOrUpdate.Insert, "") Then
                            'DO NOTHING
                        End If
                    Next
                    iInserted += 1
                Else
                    iError += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    iError += 1
                End If

            End Try
            lbStatus.Text = "Tabel : historydata. " & (i + 1).ToString("N0") & " of " & iData.ToString("N0") & ". Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0")
            pbStatus.Value = (i + 1) / iData * 100
            lbStatus.Refresh()
            Application.DoEvents()

        Next

        AddLog("End migration historydata")
        AddLog("historydata result. Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0"))
    End Sub
    Private Sub btHistory_Click(sender As Object, e As EventArgs) Handles btHistory.Click
        ' Clears any earlier cancel so MigrateHistoryDatas does not return immediately.
        IsCancel = False

        MigrateHistoryDatas()

        MsgBox("Migrasi Data History selesai", MsgBoxStyle.Information)
    End Sub


    ''' <summary>
    ''' Migrates worksheets, skipping IDs already in the target. Each new worksheet is inserted with
    ''' a generated Code, and then its worksheetfields links are rebuilt. Each source field is
    ''' matched to a target field by Tag; a field missing from the target is copied together with
    ''' its data and indicator lists.
    ''' </summary>
    Private Sub MigrateWorksheets()

        If IsCancel Then Return

        AddLog("Start migration worksheets")

        CConnection.SetConnectionMySQL1(False)
        Dim dt As DataTable = CCommand.ExecDataAdapter("SELECT * FROM worksheets", False, False, Nothing)
        CConnection.SetConnectionMySQL2(False)
        Dim htUserVersion As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim Parameters As New CTwoArraylist
        Dim AssignQuery As New CTwoArraylist

        Dim iData As Integer = dt.Rows.Count
        Dim iInserted As Integer = 0
        Dim iSkipped As Integer = 0
        Dim iError As Integer = 0

        For i As Integer = 0 To iData - 1
            If IsCancel Then Exit For
            Try
                Dim ID As String
                Dim Code As String
                Dim Name As String
                Dim Format_id As String
                Dim CreateBy As String
                Dim CreateDate As String
                Dim CreateTerminal As String
                Dim UpdateBy As String
                Dim UpdateDate As String
                Dim UpdateTerminal As String

                ID = dt.Rows.Item(i).Item("ID").ToString
                Name = dt.Rows.Item(i).Item("Name").ToString
                Format_id = dt.Rows.Item(i).Item("Format_id").ToString
                ' Code is the Name uppercased and cut to ten characters. For example, "Monograf
                ' Buku" (13 characters) gives "MONOGRAF B", while a name of ten characters or
                ' fewer is used whole.
                Code = ""
                If Name.Length <= 10 Then
                    Code = Name.ToUpper
                Else
                    Code = Name.Substring(0, 10).ToUpper
                End If

                ' Lowercased to match the user map keys. Update values are kept separately from
                ' Create values here because the source row has both.
                CreateBy = dt.Rows.Item(i).Item("CreateBy").ToString.ToLower
                CreateDate = dt.Rows.Item(i).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dt.Rows.Item(i).Item("CreateTerminal").ToString
                UpdateBy = dt.Rows.Item(i).Item("UpdateBy").ToString.ToLower
                UpdateDate = dt.Rows.Item(i).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dt.Rows.Item(i).Item("UpdateTerminal").ToString

                CConnection.SetConnectionMySQL2(False)
                AssignQuery.Clear()
                AssignQuery.Add("ID", ID)
                ' A non-empty ID means the worksheet is already in the target, so the row is
                ' skipped.
                Dim result As String = CCommand.ExecScalarWithParameter(AssignQuery, "SELECT ID FROM worksheets WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                If Not String.IsNullOrEmpty(result) Then
                    iSkipped += 1
                    lbStatus.Text = "Tabel : worksheets. " & (i + 1).ToString("N0") & " of " & iData.ToString("N0") & ". Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0")
                    pbStatus.Value = (i + 1) / iData * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                Parameters.Clear()
                Parameters.Add("ID", ID)
                Parameters.Add("Code", Code)
                Parameters.Add("Name", Name)
                Parameters.Add("Format_id", Format_id)
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not htUserVersion(CreateBy) Is Nothing Then Parameters.Add("CreateBy", htUserVersion(CreateBy))
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then Parameters.Add("CreateDate", CreateDate)
                If Not String.IsNullOrEmpty(CreateTerminal) Then Parameters.Add("CreateTerminal", CreateTerminal)
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not htUserVersion(UpdateBy) Is Nothing Then Parameters.Add("UpdateBy", htUserVersion(UpdateBy))
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then Parameters.Add("UpdateDate", UpdateDate)
                If Not String.IsNullOrEmpty(UpdateTerminal) Then Parameters.Add("UpdateTerminal", UpdateTerminal)
                CConnection.SetConnectionMySQL2(False)
                ' Links are rebuilt only for worksheets inserted in this run; skipped worksheets
                ' keep whatever links the target already has.
                If CCommand.ExecInsertOrUpdate("worksheets", Parameters, CCommand.InsertOrUpdate.Insert, "") Then
                    iInserted += 1

                    '    worksheetfields

                    CConnection.SetConnectionMySQL1(False)
                    ' Reads the links from the source by the worksheet's ID. The target row was
                    ' inserted with the same ID, so the same value serves both databases.
                    Dim dtWorksheetfields As DataTable = CCommand.ExecDataAdapter("SELECT * FROM worksheetfields WHERE Worksheet_id = " & ID, False, False, Nothing)
                    For j As Integer = 0 To dtWorksheetfields.Rows.Count - 1
                        Dim Field_id As String
                        Dim Tag As String
                        Dim Worksheet_id As String
                        Dim id_field As String

                        Field_id = dtWorksheetfields.Rows.Item(j).Item("Field_id").ToString
                        Worksheet_id = dtWorksheetfields.Rows.Item(j).Item("Worksheet_id").ToString

                        CConnection.SetConnectionMySQL1(False)
                        AssignQuery.Clear()
                        AssignQuery.Add("ID", Field_id)
                        ' Reads the source field's Tag. Tags are the key across the two databases,
                        ' because fields copied below receive a new ID in the target.
                        Tag = CCommand.ExecScalarWithParameter(AssignQuery, "SELECT Tag FROM fields WHERE ID = " & CConnection.ParameterSymbol & "ID", "")

                        'ambil field_id sesuai denga tag
                        CConnection.SetConnectionMySQL2(False)

                        AssignQuery.Clear()
                        AssignQuery.Add("Tag", Tag)
                        ' Finds the target field with the same Tag. An empty result means the
                        ' target has no such field yet.
                        id_field = CCommand.ExecScalarWithParameter(AssignQuery, "SELECT ID FROM fields WHERE Tag = " & CConnection.ParameterSymbol & "Tag", "")
                        If String.IsNullOrEmpty(id_field) Then

                            'migrate field info
                            CConnection.SetConnectionMySQL1(False)
                            ' Loads the source field and its three child lists before switching to
                            ' the target for the inserts.
                            Dim dtFields As DataTable = CCommand.ExecDataAdapter("SELECT * FROM fields WHERE ID = " & Field_id, False, False, Nothing)
                            Dim dtFieldDatas As DataTable = CCommand.ExecDataAdapter("SELECT * FROM fielddatas WHERE Field_id = " & Field_id, False, False, Nothing)
                            Dim dtFieldInd1s As DataTable = CCommand.ExecDataAdapter("SELECT * FROM fieldindicator1s WHERE Field_id = " & Field_id, False, False, Nothing)
                            Dim dtFieldInd2s As DataTable = CCommand.ExecDataAdapter("SELECT * FROM fieldindicator2s WHERE Field_id = " & Field_id, False, False, Nothing)

                            If dtFields.Rows.Count > 0 Then
                                Parameters.Clear()
                                Parameters.Add("Tag", dtFields.Rows.Item(0).Item("Tag"))
                                Parameters.Add("Name", dtFields.Rows.Item(0).Item("Name"))
                                Parameters.Add("Fixed", dtFields.Rows.Item(0).Item("Fixed"))
                                Parameters.Add("Enabled", dtFields.Rows.Item(0).Item("Enabled"))
                                Parameters.Add("Length", dtFields.Rows.Item(0).Item("Length"))
                                Parameters.Add("Repeatable", dtFields.Rows.Item(0).Item("Repeatable"))
                                Parameters.Add("Mandatory", dtFields.Rows.Item(0).Item("Mandatory"))
                                Parameters.Add("IsCustomable", dtFields.Rows.Item(0).Item("IsCustomable"))
                                Parameters.Add("Format_id", dtFields.Rows.Item(0).Item("Format_id"))
                                Parameters.Add("Group_id", dtFields.Rows.Item(0).Item("Group_id"))

                                ' A copied field takes the worksheet's creation user, date and
                                ' terminal, not values of its own.
                                If Not String.IsNullOrEmpty(CreateBy) Then
                                    If Not htUserVersion(CreateBy) Is Nothing Then Parameters.Add("CreateBy", htUserVersion(CreateBy))
                                End If
                                If Not String.IsNullOrEmpty(CreateDate) Then Parameters.Add("CreateDate", CreateDate)
                                If Not String.IsNullOrEmpty(CreateTerminal) Then Parameters.Add("CreateTerminal", CreateTerminal)

                                CConnection.SetConnectionMySQL2(False)
                                If CCommand.ExecInsertOrUpdate("fields", Parameters, CCommand.InsertOrUpdate.Insert, "") Then
                                    Dim LastFiledID As String

                                    ' Reads the new field's ID back as the highest ID in fields
                                    ' right after the insert, relying on the new row being the
                                    ' highest. The child rows below and the worksheet link use
                                    ' this ID.
                                    LastFiledID = CCommand.ExecScalar("SELECT MAX(ID) FROM fields", "")

                                    id_field = LastFiledID

                                    ' Copies the field's data, indicator-1 and indicator-2 rows,
                                    ' pointing each at the new field ID. Their insert results are
                                    ' stored but not checked.
                                    For k As Integer = 0 To dtFieldDatas.Rows.Count - 1
                                        Parameters.Clear()
                                        Parameters.Add("Field_id", LastFiledID)
                                        Parameters.Add("Code", dtFieldDatas.Rows.Item(k).Item("Code"))
                                        Parameters.Add("Name", dtFieldDatas.Rows.Item(k).Item("Name"))

                                        Dim resultField As Boolean = CCommand.ExecInsertOrUpdate("fielddatas", Parameters, CCommand.InsertOrUpdate.Insert, "")

                                    Next

                                    For k As Integer = 0 To dtFieldInd1s.Rows.Count - 1
                                        Parameters.Clear()
                                        Parameters.Add("Field_id", LastFiledID)
                                        Parameters.Add("Code", dtFieldInd1s.Rows.Item(k).Item("Code"))
                                        Parameters.Add("Name", dtFieldInd1s.Rows.Item(k).Item("Name"))

                                        Dim resultField As Boolean = CCommand.ExecInsertOrUpdate("fieldindicator1s", Parameters, CCommand.InsertOrUpdate.Insert, "")
                                    Next

                                    For k As Integer = 0 To dtFieldInd2s.Rows.Count - 1
                                        Parameters.Clear()
                                        Parameters.Add("Field_id", LastFiledID)
                                        Parameters.Add("Code", dtFieldInd2s.Rows.Item(k).Item("Code"))
                                        Parameters.Add("Name", dtFieldInd2s.Rows.Item(k).Item("Name"))

                                        Dim resultField As Boolean = CCommand.ExecInsertOrUpdate("fieldindicator2s", Parameters, CCommand.InsertOrUpdate.Insert, "")
                                    Next
                                End If
                            End If
                        End If

                        ' The link is made only when a target field was found or copied. If the
                        ' source field row is missing, id_field stays empty and no link is
                        ' inserted. The link's insert result is not checked.
                        If Not String.IsNullOrEmpty(id_field) Then
                            CConnection.SetConnectionMySQL2(False)
                            Parameters.Clear()
                            Parameters.Add("Field_id", id_field)
                            Parameters.Add("Worksheet_id", ID)
                            CCommand.ExecInsertOrUpdate("worksheetfields", Parameters, CCommand.InsertOrUpdate.Insert, "")

                        End If
                    Next


                    '   worksheetfields

                Else
                    ' The worksheet insert returned False, so no links are attempted for it.
                    iError += 1
                End If

            Catch ex As Exception
                ' An exception thrown while copying links comes after iInserted was already
                ' raised, so that worksheet is counted in both Inserted and Error. Stopping versus
                ' continuing follows cbIsSkipError, as in the other methods.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    iError += 1
                End If

            End Try
            ' Same per-row progress update and message-loop yield as the other migrations.
            lbStatus.Text = "Tabel : worksheets. " & (i + 1).ToString("N0") & " of " & iData.ToString("N0") & ". Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0")
            pbStatus.Value = (i + 1) / iData * 100
            lbStatus.Refresh()
            Application.DoEvents()

        Next

        AddLog("End migration worksheets")
        ' Final totals. Link and field copies are not included in these counts.
        AddLog("worksheets result. Inserted : " & iInserted.ToString("N0") & ". Skipped : " & iSkipped.ToString("N0") & ". Error : " & iError.ToString("N0"))

    End Sub


End Class
