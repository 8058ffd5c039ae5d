' Copies four small lookup tables from the database opened by SetConnectionMySQL1 into the one
' opened by SetConnectionMySQL2: currencies, partners, locations and collection rules. Each
' routine reads its whole source set into a DataTable, switches connection, and then walks the
' rows. For each row it looks up the key in the target, skips the row if it is already there, and
' otherwise inserts it through CCommand.ExecInsertOrUpdate. The routines share the IsCancel flag,
' the cbIsSkipError choice between stopping and counting errors, the lbStatus/pbStatus progress
' display and AddLog. Every read placed before the switch call runs against the source, and every
' lookup or insert placed after it runs against the target, so the order of those calls matters.
Imports MARC
Imports VB = Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.Data.Odbc
Imports MySql.Data.MySqlClient
Imports System.Net.Mail

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The source has no currency table, so currencies come from the distinct values found in
    ''' collections.Currency, and each one becomes a target Currency row whose Description repeats
    ''' the code.
    ''' </summary>
    Private Sub MigrateCurrency()
        ' Cancel is checked before any connection switch, so a run that is already cancelled
        ' issues no queries from this routine.
        If IsCancel = True Then Exit Sub
        Call AddLog("Start migration Currency")
        Call CConnection.SetConnectionMySQL1(False) 'set koneksi MySQL 1
        ' Nulls and empty or blank values are filtered out and duplicates are collapsed by GROUP
        ' BY, so source values "USD", "USD" and "" produce one row, "USD".
        Dim strSQL As String = "SELECT Currency FROM collections WHERE Currency IS NOT NULL AND LENGTH(TRIM(Currency)) > 0 GROUP BY Currency"
        Dim _DataTable As DataTable = CCommand.ExecDataAdapter(strSQL, False, False, Nothing) 'proses ambil data
        Call CConnection.SetConnectionMySQL2(False) 'set koneksi MySQL 2
        Dim _Users As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim objList As New CTwoArraylist
        Dim objListWhere As New CTwoArraylist
        ' Every row the loop finishes raises exactly one of Inserted, Skipped or Errors, so their
        ' sum equals the rows processed. The only exception is the row that stops the loop in the
        ' Catch.
        Dim Total, Inserted, Skipped, Errors As Integer
        Total = _DataTable.Rows.Count
        'counter
        Inserted = 0
        Skipped = 0
        Errors = 0
        ' When the source is empty the body never runs, so the progress division by Total is never
        ' reached with Total = 0.
        For i As Integer = 0 To _DataTable.Rows.Count - 1
            ' A cancel stops the loop between rows, and the counts gathered so far are still
            ' written to the log below.
            If IsCancel = True Then Exit For
            Try
                Dim ColCurrency As String = _DataTable.Rows(i)("Currency").ToString

                ' objListWhere is reused for every row, so it is cleared first to keep the lookup
                ' to this row's single parameter.
                objListWhere.Clear()

                objListWhere.Add("Currency", ColCurrency)

                Dim ResultId As String = ""
                ' The placeholder name is built from CConnection.ParameterSymbol plus "Currency"
                ' and must match the key added to objListWhere. A non-empty result means the code
                ' already exists in the target.
                ResultId = CCommand.ExecScalarWithParameter(objListWhere, "SELECT Currency FROM Currency WHERE Currency = " & CConnection.ParameterSymbol & "Currency", "")

                ' The skip path updates the status itself because Continue For jumps past the
                ' shared status update at the bottom of the loop.
                If Not String.IsNullOrEmpty(ResultId) Then
                    Skipped = Skipped + 1
                    lbStatus.Text = "Tabel : Currency. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
                    ' The percentage is a Double assigned to an Integer property. For example, row
                    ' index 4 of 8 gives 5 / 8 * 100 = 62.5, which converts to 62 under VB's
                    ' round-half-to-even, and the last row gives exactly 100.
                    pbStatus.Value = (i + 1) / Total * 100
                    lbStatus.Refresh()
                    ' DoEvents runs pending UI messages between rows, so the form repaints and
                    ' stays responsive during a long loop.
                    Application.DoEvents()
                    Continue For
                End If

                objList.Clear()
                objList.Add("Currency", ColCurrency)
                objList.Add("Description", ColCurrency)

                'save to db
                If CCommand.ExecInsertOrUpdate("Currency", objList, CCommand.InsertOrUpdate.Insert, "") Then
                    Inserted = Inserted + 1
                Else
                    Errors = Errors + 1
                End If

            Catch ex As Exception
                Call AddLog(ex.Message)

                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    Errors = Errors + 1
                End If
            End Try

            ' This shared status update runs after the insert and error paths, and also after a
            ' Catch that did not exit.
            lbStatus.Text = "Tabel : Currency. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
            pbStatus.Value = (i + 1) / Total * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration Currency")
        ' The summary is logged even after a cancel or an early exit, so it reflects only the rows
        ' actually processed.
        AddLog("Currency result. Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0"))

    End Sub

    ''' <summary>
    ''' Copies every partners row, translating creator and updater user names into target user IDs.
    ''' </summary>
    Private Sub MigratePartner()
        If IsCancel = True Then Exit Sub
        Call AddLog("Start migration partners")
        Call CConnection.SetConnectionMySQL1(False) 'set koneksi MySQL 1
        Dim strSQL As String = "SELECT * FROM partners"
        Dim _DataTable As DataTable = CCommand.ExecDataAdapter(strSQL, False, False, Nothing) 'proses ambil data
        Call CConnection.SetConnectionMySQL2(False) 'set koneksi MySQL 2
        ' When append is off, the target table is emptied first. The existence check below then
        ' finds only rows inserted earlier in this same loop, so the only rows skipped are source
        ' rows that repeat a Name.
        If cbAppend.Checked = False Then
            Call AddLog("Start Deleting partners")
            CCommand.ExecNonQuery("DELETE FROM partners", Nothing)
            Call AddLog("End Deleting partners")
        End If

        ' This maps lowercase user names to target user IDs. Keys are lowercased in SQL, so the
        ' lookups below must lowercase as well.
        Dim _Users As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim objList As New CTwoArraylist
        Dim objListWhere As New CTwoArraylist
        Dim Total, Inserted, Skipped, Errors As Integer
        Total = _DataTable.Rows.Count
        'counter
        Inserted = 0
        Skipped = 0
        Errors = 0
        For i As Integer = 0 To _DataTable.Rows.Count - 1
            If IsCancel = True Then Exit For
            Try
                Dim ColName As String = _DataTable.Rows(i)("Name").ToString
                Dim ColAddress As String = _DataTable.Rows(i)("Address").ToString
                Dim ColPhone As String = _DataTable.Rows(i)("Phone").ToString
                Dim ColFax As String = _DataTable.Rows(i)("Fax").ToString
                ' Lowercased to match the keys of _Users, so a name stored with different
                ' capitalisation still finds its ID.
                Dim ColCreateBy As String = _DataTable.Rows(i)("CreateBy").ToString.ToLower
                Dim ColCreateDate As String = _DataTable.Rows(i)("CreateDate").ToString
                ' CDate parses the DataTable value's text using the current culture, and the
                ' format keeps only the date part. Text that cannot be parsed throws and is
                ' handled by the Catch like any other failed row.
                If Not String.IsNullOrEmpty(ColCreateDate) Then
                    ColCreateDate = String.Format("{0:yyyy-MM-dd}", CDate(ColCreateDate))
                End If
                Dim ColCreateTerminal As String = _DataTable.Rows(i)("CreateTerminal").ToString
                Dim ColUpdateBy As String = _DataTable.Rows(i)("UpdateBy").ToString.ToLower
                Dim ColUpdateDate As String = _DataTable.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(ColUpdateDate) Then
                    ColUpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(ColUpdateDate))
                End If
                Dim ColUpdateTerminal As String = _DataTable.Rows(i)("UpdateTerminal").ToString

                objListWhere.Clear()

                ' Partners are matched on Name alone, so two source rows with the same Name but
                ' different addresses produce one target row, the first one met.
                objListWhere.Add("Name", ColName)

                Dim ResultId As String = ""
                ResultId = CCommand.ExecScalarWithParameter(objListWhere, "SELECT Name FROM partners WHERE Name = " & CConnection.ParameterSymbol & "Name", "")

                If Not String.IsNullOrEmpty(ResultId) Then
                    Skipped = Skipped + 1
                    lbStatus.Text = "Tabel : partners. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
                    pbStatus.Value = (i + 1) / Total * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                objList.Clear()
                objList.Add("Name", ColName)
                objList.Add("Address", ColAddress)
                objList.Add("Phone", ColPhone)
                objList.Add("Fax", ColFax)
                ' An empty user name, or one with no matching target user, leaves CreateBy out of
                ' the insert instead of failing the row.
                If Not String.IsNullOrEmpty(ColCreateBy) Then
                    If Not _Users(ColCreateBy) Is Nothing Then
                        objList.Add("CreateBy", _Users(ColCreateBy))
                    End If
                End If
                ' Empty optional values are left out of the column list rather than written as
                ' empty text.
                If Not String.IsNullOrEmpty(ColCreateDate) Then
                    objList.Add("CreateDate", ColCreateDate)
                End If
                If Not String.IsNullOrEmpty(ColCreateTerminal) Then
                    objList.Add("CreateTerminal", ColCreateTerminal)
                End If
                If Not String.IsNullOrEmpty(ColUpdateBy) Then
                    If Not _Users(ColUpdateBy) Is Nothing Then
                        objList.Add("UpdateBy", _Users(ColUpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(ColUpdateDate) Then
                    objList.Add("UpdateDate", ColUpdateDate)
                End If
                If Not String.IsNullOrEmpty(ColUpdateTerminal) Then
                    objList.Add("UpdateTerminal", ColUpdateTerminal)
                End If
                'save to db
                If CCommand.ExecInsertOrUpdate("partners", objList, CCommand.InsertOrUpdate.Insert, "") Then
                    Inserted = Inserted + 1
                Else
                    Errors = Errors + 1
                End If

            Catch ex As Exception
                Call AddLog(ex.Message)

                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    Errors = Errors + 1
                End If
            End Try

            lbStatus.Text = "Tabel : partners. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
            pbStatus.Value = (i + 1) / Total * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration partners")
        AddLog("partners result. Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0"))

    End Sub

    ''' <summary>
    ''' Copies every locations row and attaches each inserted location to one library found by name.
    ''' </summary>
    Private Sub MigrateLocation()
        If IsCancel = True Then Exit Sub
        Call AddLog("Start migration locations")
        Call CConnection.SetConnectionMySQL1(False) 'set koneksi MySQL 1
        ' A single, lowercased library name is read from the source locationloan table before the
        ' switch, and every location inserted in this run gets that same library.
        Dim ResultLibrary As String = CCommand.ExecScalar("SELECT LOWER(Name) FROM locationloan", "")
        Dim strSQL As String = "SELECT * FROM locations"
        Dim _DataTable As DataTable = CCommand.ExecDataAdapter(strSQL, False, False, Nothing) 'proses ambil data
        Call CConnection.SetConnectionMySQL2(False) 'set koneksi MySQL 2
        Dim _Users As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        ' Target libraries are keyed by lowercase Name, matching the lowercasing of ResultLibrary
        ' above.
        Dim _LocationLibraries As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")
        Dim objList As New CTwoArraylist
        Dim objListWhere As New CTwoArraylist
        Dim Total, Inserted, Skipped, Errors As Integer
        Total = _DataTable.Rows.Count
        'counter
        Inserted = 0
        Skipped = 0
        Errors = 0
        ' Unlike MigratePartner, this routine has no delete step, so rows already in the target
        ' from an earlier run are skipped by the Name check.
        For i As Integer = 0 To _DataTable.Rows.Count - 1
            If IsCancel = True Then Exit For
            Try
                Dim ColCode As String = _DataTable.Rows(i)("Code").ToString
                Dim ColName As String = _DataTable.Rows(i)("Name").ToString
                Dim ColDescription As String = _DataTable.Rows(i)("Description").ToString
                Dim ColCreateBy As String = _DataTable.Rows(i)("CreateBy").ToString.ToLower
                Dim ColCreateDate As String = _DataTable.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(ColCreateDate) Then
                    ColCreateDate = String.Format("{0:yyyy-MM-dd}", CDate(ColCreateDate))
                End If
                Dim ColCreateTerminal As String = _DataTable.Rows(i)("CreateTerminal").ToString
                Dim ColUpdateBy As String = _DataTable.Rows(i)("UpdateBy").ToString.ToLower
                Dim ColUpdateDate As String = _DataTable.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(ColUpdateDate) Then
                    ColUpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(ColUpdateDate))
                End If
                Dim ColUpdateTerminal As String = _DataTable.Rows(i)("UpdateTerminal").ToString

                objListWhere.Clear()

                ' Locations are matched on Name, not Code, so a source row whose Name already
                ' exists is skipped even if its Code differs.
                objListWhere.Add("Name", ColName)

                Dim ResultId As String = ""
                ResultId = CCommand.ExecScalarWithParameter(objListWhere, "SELECT Name FROM locations WHERE Name = " & CConnection.ParameterSymbol & "Name", "")

                If Not String.IsNullOrEmpty(ResultId) Then
                    Skipped = Skipped + 1
                    lbStatus.Text = "Tabel : locations. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
                    pbStatus.Value = (i + 1) / Total * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                objList.Clear()
                objList.Add("Code", ColCode)
                objList.Add("Name", ColName)
                objList.Add("Description", ColDescription)
                ' LocationLibrary_id is omitted when the source has no library name or the target
                ' has no library with that name.
                If Not String.IsNullOrEmpty(ResultLibrary) Then
                    If Not _LocationLibraries(ResultLibrary) Is Nothing Then
                        objList.Add("LocationLibrary_id", _LocationLibraries(ResultLibrary))
                    End If
                End If
                ' The user-name to ID translation follows the same rule as in MigratePartner: a
                ' missing or unknown user leaves the column out.
                If Not String.IsNullOrEmpty(ColCreateBy) Then
                    If Not _Users(ColCreateBy) Is Nothing Then
                        objList.Add("CreateBy", _Users(ColCreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(ColCreateDate) Then
                    objList.Add("CreateDate", ColCreateDate)
                End If
                If Not String.IsNullOrEmpty(ColCreateTerminal) Then
                    objList.Add("CreateTerminal", ColCreateTerminal)
                End If
                If Not String.IsNullOrEmpty(ColUpdateBy) Then
                    If Not _Users(ColUpdateBy) Is Nothing Then
                        objList.Add("UpdateBy", _Users(ColUpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(ColUpdateDate) Then
                    objList.Add("UpdateDate", ColUpdateDate)
                End If
                If Not String.IsNullOrEmpty(ColUpdateTerminal) Then
                    objList.Add("UpdateTerminal", ColUpdateTerminal)
                End If

                'save to db
                If CCommand.ExecInsertOrUpdate("locations", objList, CCommand.InsertOrUpdate.Insert, "") Then
                    Inserted = Inserted + 1
                Else
                    Errors = Errors + 1
                End If

            Catch ex As Exception
                Call AddLog(ex.Message)

                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    Errors = Errors + 1
                End If
            End Try

            lbStatus.Text = "Tabel : locations. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
            pbStatus.Value = (i + 1) / Total * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration locations")
        AddLog("locations result. Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0"))

    End Sub

    ''' <summary>
    ''' Copies collectionrules rows by Name together with their audit columns, and skips names the
    ''' target already holds.
    ''' </summary>
    Private Sub MigrateCollectionRules()
        If IsCancel = True Then Exit Sub
        Call AddLog("Start migration collectionrules")
        Call CConnection.SetConnectionMySQL1(False) 'set koneksi MySQL 1
        Dim strSQL As String = "SELECT * FROM collectionrules"
        Dim _DataTable As DataTable = CCommand.ExecDataAdapter(strSQL, False, False, Nothing) 'proses ambil data
        ' There is no delete step here either, so running the routine again inserts only names not
        ' yet in the target.
        Call CConnection.SetConnectionMySQL2(False) 'set koneksi MySQL 2

        Dim _Users As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim objList As New CTwoArraylist
        Dim objListWhere As New CTwoArraylist
        Dim Total, Inserted, Skipped, Errors As Integer
        Total = _DataTable.Rows.Count
        'counter
        Inserted = 0
        Skipped = 0
        Errors = 0
        For i As Integer = 0 To _DataTable.Rows.Count - 1
            If IsCancel = True Then Exit For
            Try
                Dim ColName As String = _DataTable.Rows(i)("Name").ToString
                ' Lowercased so that it matches the lowercase keys of _Users built above.
                Dim ColCreateBy As String = _DataTable.Rows(i)("CreateBy").ToString.ToLower
                Dim ColCreateDate As String = _DataTable.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(ColCreateDate) Then
                    ColCreateDate = String.Format("{0:yyyy-MM-dd}", CDate(ColCreateDate))
                End If
                Dim ColCreateTerminal As String = _DataTable.Rows(i)("CreateTerminal").ToString
                Dim ColUpdateBy As String = _DataTable.Rows(i)("UpdateBy").ToString.ToLower
                Dim ColUpdateDate As String = _DataTable.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(ColUpdateDate) Then
                    ColUpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(ColUpdateDate))
                End If
                Dim ColUpdateTerminal As String = _DataTable.Rows(i)("UpdateTerminal").ToString

                objListWhere.Clear()

                objListWhere.Add("Name", ColName)

                Dim ResultId As String = ""
                ' Matching is on Name alone, so duplicate names in the source collapse to the
                ' first one inserted.
                ResultId = CCommand.ExecScalarWithParameter(objListWhere, "SELECT Name FROM collectionrules WHERE Name = " & CConnection.ParameterSymbol & "Name", "")

                If Not String.IsNullOrEmpty(ResultId) Then
                    Skipped = Skipped + 1
                    lbStatus.Text = "Tabel : collectionrules. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
                    pbStatus.Value = (i + 1) / Total * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                objList.Clear()
                objList.Add("Name", ColName)
                ' An empty or unknown creator leaves CreateBy out, and the same rule applies to
                ' UpdateBy below.
                If Not String.IsNullOrEmpty(ColCreateBy) Then
                    If Not _Users(ColCreateBy) Is Nothing Then
                        objList.Add("CreateBy", _Users(ColCreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(ColCreateDate) Then
                    objList.Add("CreateDate", ColCreateDate)
                End If
                If Not String.IsNullOrEmpty(ColCreateTerminal) Then
                    objList.Add("CreateTerminal", ColCreateTerminal)
                End If
                If Not String.IsNullOrEmpty(ColUpdateBy) Then
                    If Not _Users(ColUpdateBy) Is Nothing Then
                        objList.Add("UpdateBy", _Users(ColUpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(ColUpdateDate) Then
                    objList.Add("UpdateDate", ColUpdateDate)
                End If
                If Not String.IsNullOrEmpty(ColUpdateTerminal) Then
                    objList.Add("UpdateTerminal", ColUpdateTerminal)
                End If

                'save to db
                If CCommand.ExecInsertOrUpdate("collectionrules", objList, CCommand.InsertOrUpdate.Insert, "") Then
                    Inserted = Inserted + 1
                Else
                    Errors = Errors + 1
                End If

            Catch ex As Exception
                Call AddLog(ex.Message)

                ' The same stop-or-count rule as the other routines applies: unchecked means the
                ' first exception ends the loop after a message box.
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    Errors = Errors + 1
                End If
            End Try

            lbStatus.Text = "Tabel : collectionrules. " & (i + 1).ToString("N0") & " of " & Total.ToString("N0") & ". Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0")
            pbStatus.Value = (i + 1) / Total * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration collectionrules")
        ' The totals logged here come from the same per-row counters, so after an early exit they
        ' cover fewer rows than Total.
        AddLog("collectionrules result. Inserted : " & Inserted.ToString("N0") & ". Skipped : " & Skipped.ToString("N0") & ". Error : " & Errors.ToString("N0"))

    End Sub

End Class
