' Copies the JenisPelanggaran, JenisDenda and Pelanggaran tables from the database set by
' SetConnectionMySQL1 into jenis_pelanggaran, jenis_denda and Pelanggaran in the database set by
' SetConnectionMySQL2. One button handler runs the three migrations in that order. Each migration
' reads the whole source table while the shared CConnection points at the source, then switches to
' the target. It empties the target table unless Append is checked, then inserts row by row and
' skips rows already present. Links to users and to the two type tables are re-resolved through
' lowercase names in the target rather than copied as IDs, so the type tables must be filled
' before Pelanggaran.
Imports MySql.Data
Imports MySql.Data.MySqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "MigratePelanggaran"
    ''' <summary>
    ''' Fills jenis_pelanggaran from the source JenisPelanggaran, matching on the type name; the
    ''' source ID is not carried over, so anything that later needs a type's target ID must find it
    ''' by name.
    ''' </summary>
    Private Sub MigrateJenisPelanggaran()
        ' Returning before touching either connection means a cancel raised during one migration
        ' also skips every later migration in the button's chain.
        If IsCancel Then Return

        AddLog("Start migration jenis_pelanggaran")

        'inlis 212
        CConnection.SetConnectionMySQL1(False)
        Dim SQL As String = "SELECT * FROM JenisPelanggaran"
        ' The source rows are read into memory here while the source connection is the one set;
        ' every later CCommand call in this method runs after the switch to the target below.
        Dim dt As DataTable = CCommand.ExecDataAdapter(SQL, False, False, Nothing)
        Dim Ctr As Integer

        'new inlis
        CConnection.SetConnectionMySQL2(False)

        ' With Append off the target is emptied first, so every source row gets inserted unless a
        ' name repeats in the source; the second copy then meets the existence check against the
        ' row just inserted and is counted as skipped.
        If Not cbAppend.Checked Then
            AddLog("Start Deleting jenis_pelanggaran")
            CCommand.ExecNonQuery("DELETE FROM jenis_pelanggaran", Nothing)
            AddLog("End Deleting jenis_pelanggaran")
        End If

        ' Maps lowercase target user names to IDs; CreateBy and UpdateBy are lowered before
        ' lookup, so a source "Admin" matches a target "admin". A name with no match gives Nothing
        ' from the Hashtable, and that column is left out of the insert.
        Dim dictUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        ' alItems carries the parameter for the existence query and alInsertJP the column and
        ' value pairs for the insert; both are reused and cleared on every row.
        Dim alItems As New CTwoArraylist
        Dim alInsertJP As New CTwoArraylist
        Dim JP_Name, JP_Note, CreateBy, CreateDate, CreateTerminal, UpdateBy, UpdateDate, UpdateTerminal As String
        Dim Result As String

        'Insert into jenis_pelanggaran
        Dim RowCount As Integer = dt.Rows.Count
        ' Each row ends as exactly one of inserted, skipped or error, except when an exception
        ' with Skip Error off stops the loop before that row is counted.
        Dim InsertCount As Integer = 0
        Dim SkipCount As Integer = 0
        Dim ErrorCount As Integer = 0
        For Ctr = 0 To RowCount - 1
            If IsCancel Then Exit For

            Try
                ' additional field
                JP_Name = dt.Rows(Ctr).Item("JenisPelanggaran").ToString
                JP_Note = dt.Rows(Ctr).Item("Keterangan").ToString
                CreateBy = dt.Rows(Ctr).Item("CreateBy").ToString.ToLower
                CreateDate = dt.Rows(Ctr).Item("CreateDate").ToString
                ' Empty dates stay empty and are omitted from the insert; otherwise CDate parses
                ' the text in the current culture and it is rewritten as, for example, 2015-03-07,
                ' dropping any time of day. Text CDate cannot parse throws into the Catch below.
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dt.Rows(Ctr).Item("CreateTerminal").ToString
                UpdateBy = dt.Rows(Ctr).Item("UpdateBy").ToString.ToLower
                UpdateDate = dt.Rows(Ctr).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dt.Rows(Ctr).Item("UpdateTerminal").ToString

                ' check existing of jenis_pelanggaran
                alItems.Clear()
                alItems.Add("JenisPelanggaran", JP_Name)
                ' The name goes in as a parameter named with CConnection.ParameterSymbol; a
                ' non-empty result means a type with that name already exists in the target.
                Result = CCommand.ExecScalarWithParameter(alItems, "SELECT JenisPelanggaran FROM jenis_pelanggaran WHERE JenisPelanggaran = " & CConnection.ParameterSymbol & "JenisPelanggaran", "")
                If Not String.IsNullOrEmpty(Result) Then
                    SkipCount += 1
                    ' The skip path updates the progress display itself because Continue For jumps
                    ' past the update at the end of the loop body.
                    lbStatus.Text = "Tabel : jenis_pelanggaran. " & (Ctr + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0")
                    pbStatus.Value = ((Ctr + 1) / RowCount) * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                ' prepare insert table jenis_pelanggaran
                alInsertJP.Clear()
                alInsertJP.Add("JenisPelanggaran", JP_Name)
                alInsertJP.Add("Keterangan", JP_Note)
                ' Audit columns are added only when they hold a value, so missing ones are not
                ' written by this insert at all.
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not dictUsers(CreateBy) Is Nothing Then
                        alInsertJP.Add("CreateBy", dictUsers(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    alInsertJP.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    alInsertJP.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not dictUsers(UpdateBy) Is Nothing Then
                        alInsertJP.Add("UpdateBy", dictUsers(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    alInsertJP.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    alInsertJP.Add("UpdateTerminal", UpdateTerminal)
                End If


                ' A False result counts as an error without raising, so the loop carries on even
                ' when Skip Error is off.
                If CCommand.ExecInsertOrUpdate("jenis_pelanggaran", alInsertJP, CCommand.InsertOrUpdate.Insert, "") Then
                    InsertCount += 1
                Else
                    ErrorCount += 1
                End If

            Catch ex As Exception
                ' Every exception is logged. With Skip Error off the user sees it and the loop
                ' stops, leaving rows already inserted in place; with it on the row is counted as
                ' an error and the loop goes on.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    ErrorCount += 1
                End If
            End Try

            lbStatus.Text = "Tabel : jenis_pelanggaran. " & (Ctr + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0")
            ' The bar shows the percentage of rows handled: with 8 rows, after the fifth (Ctr 4)
            ' it is 5 / 8 * 100 = 62.5, which VB rounds to even when storing into the Integer
            ' Value, giving 62. An empty source table never enters the loop, so this division
            ' never sees a zero count.
            pbStatus.Value = ((Ctr + 1) / RowCount) * 100
            lbStatus.Refresh()
            ' DoEvents lets the form repaint and process pending input between rows; IsCancel is
            ' read again at the top of the next iteration.
            Application.DoEvents()
        Next

        AddLog("End migration jenis_pelanggaran")
        ' The summary is logged after a cancel or a stop on error too, so its counts can cover
        ' fewer rows than the source holds.
        AddLog("jenis_pelanggaran result. Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0"))

    End Sub

    ''' <summary>
    ''' Same flow as the jenis_pelanggaran migration, for JenisDenda into jenis_denda. Code is
    ''' copied, but existence is judged by Name alone, so two source rows sharing a Name with
    ''' different Codes give one target row.
    ''' </summary>
    Private Sub MigrateJenisDenda()
        If IsCancel Then Return

        AddLog("Start migration jenis_denda")

        'inlis 212
        CConnection.SetConnectionMySQL1(False)
        Dim SQL As String = "SELECT * FROM JenisDenda"
        ' As before, the source is read in full before the connection switches to the target.
        Dim dt As DataTable = CCommand.ExecDataAdapter(SQL, False, False, Nothing)
        Dim Ctr As Integer

        'new inlis
        CConnection.SetConnectionMySQL2(False)

        If Not cbAppend.Checked Then
            AddLog("Start Deleting jenis_denda")
            CCommand.ExecNonQuery("DELETE FROM jenis_denda", Nothing)
            AddLog("End Deleting jenis_denda")
        End If

        Dim dictUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim alItems As New CTwoArraylist
        Dim alInsertJD As New CTwoArraylist
        Dim JD_Code, JD_Name, CreateBy, CreateDate, CreateTerminal, UpdateBy, UpdateDate, UpdateTerminal As String
        Dim Result As String

        'Insert into jenis_denda
        Dim RowCount As Integer = dt.Rows.Count
        Dim InsertCount As Integer = 0
        Dim SkipCount As Integer = 0
        Dim ErrorCount As Integer = 0
        For Ctr = 0 To RowCount - 1
            If IsCancel Then Exit For

            Try
                ' retrieve data
                JD_Code = dt.Rows(Ctr).Item("Code").ToString

                ' additional field
                JD_Name = dt.Rows(Ctr).Item("Name").ToString
                CreateBy = dt.Rows(Ctr).Item("CreateBy").ToString.ToLower
                CreateDate = dt.Rows(Ctr).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dt.Rows(Ctr).Item("CreateTerminal").ToString
                UpdateBy = dt.Rows(Ctr).Item("UpdateBy").ToString.ToLower
                UpdateDate = dt.Rows(Ctr).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dt.Rows(Ctr).Item("UpdateTerminal").ToString

                ' check existing of jenis_denda
                alItems.Clear()
                alItems.Add("Name", JD_Name)
                ' Keying on Name matters to MigratePelanggaran, which resolves JenisDenda_id
                ' through the lowercase Name of jenis_denda.
                Result = CCommand.ExecScalarWithParameter(alItems, "SELECT Name FROM jenis_denda WHERE Name = " & CConnection.ParameterSymbol & "Name", "")
                If Not String.IsNullOrEmpty(Result) Then
                    SkipCount += 1
                    lbStatus.Text = "Tabel : jenis_denda. " & (Ctr + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0")
                    pbStatus.Value = ((Ctr + 1) / RowCount) * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                ' prepare insert table jenis_denda
                alInsertJD.Clear()
                alInsertJD.Add("Code", JD_Code)
                alInsertJD.Add("Name", JD_Name)
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not dictUsers(CreateBy) Is Nothing Then
                        alInsertJD.Add("CreateBy", dictUsers(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    alInsertJD.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    alInsertJD.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not dictUsers(UpdateBy) Is Nothing Then
                        alInsertJD.Add("UpdateBy", dictUsers(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    alInsertJD.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    alInsertJD.Add("UpdateTerminal", UpdateTerminal)
                End If


                If CCommand.ExecInsertOrUpdate("jenis_denda", alInsertJD, CCommand.InsertOrUpdate.Insert, "") Then
                    InsertCount += 1
                Else
                    ErrorCount += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    ErrorCount += 1
                End If
            End Try

            lbStatus.Text = "Tabel : jenis_denda. " & (Ctr + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0")
            pbStatus.Value = ((Ctr + 1) / RowCount) * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        AddLog("End migration jenis_denda")
        AddLog("jenis_denda result. Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0"))

    End Sub

    ''' <summary>
    ''' Copies Pelanggaran rows, keeping each source ID as the target primary key. Each row is
    ''' linked to a loan item found in the target by its loan number and collection ID.
    ''' </summary>
    Private Sub MigratePelanggaran()
        If IsCancel Then Return

        AddLog("Start migration Pelanggaran")

        'inlis 212
        CConnection.SetConnectionMySQL1(False)
        ' The LEFT JOINs put the type and fine-type names beside each row; a row whose type ID has
        ' no match still arrives, with an empty name, and that foreign key is then left out of the
        ' insert.
        Dim SQL As String = "SELECT Pelanggaran.*, JenisPelanggaran.JenisPelanggaran as JenisPelanggaranName, JenisDenda.Name as JenisDendaName " & _
                            "FROM Pelanggaran LEFT JOIN JenisPelanggaran ON Pelanggaran.JenisPelanggaran = JenisPelanggaran.ID " & _
                            "LEFT JOIN JenisDenda ON Pelanggaran.JenisDenda = JenisDenda.ID"
        Dim dt As DataTable = CCommand.ExecDataAdapter(SQL, False, False, Nothing)
        Dim Ctr As Integer

        'new inlis
        CConnection.SetConnectionMySQL2(False)

        If Not cbAppend.Checked Then
            AddLog("Start Deleting Pelanggaran")
            CCommand.ExecNonQuery("DELETE FROM Pelanggaran", Nothing)
            AddLog("End Deleting Pelanggaran")
        End If

        Dim dictUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        ' Name-to-ID maps over the target type tables, which the two earlier migrations fill when
        ' run from the button. A source type ID is translated by its name, e.g. a source type
        ' named "A" becomes whatever ID the target holds under "a".
        Dim dictJenisPelanggaran As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(JenisPelanggaran),ID FROM jenis_pelanggaran")
        Dim dictJenisDenda As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM jenis_denda")
        Dim alItems As New CTwoArraylist
        Dim alInsert As New CTwoArraylist
        Dim Create_By, Create_Date, Create_Terminal, Update_By, Update_Date, Update_Terminal As String
        Dim Result, PelanggaranID, NoItem, NoPinjam, JenisPelanggaran_id, JenisDenda_id, JumlahDenda, JumlahSuspend, memberid, NomorBarcode As String
        Dim JenisPelanggaranName, JenisDendaName As String

        Dim dvItem As DataTable

        'Insert into Pelanggaran
        Dim RowCount As Integer = dt.Rows.Count
        Dim InsertCount As Integer = 0
        Dim SkipCount As Integer = 0
        Dim ErrorCount As Integer = 0
        For Ctr = 0 To RowCount - 1
            If IsCancel Then Exit For

            Try
                ' retrieve data
                PelanggaranID = dt.Rows(Ctr).Item("ID").ToString
                NoItem = dt.Rows(Ctr).Item("NoItem").ToString
                NoPinjam = dt.Rows(Ctr).Item("NoPinjam").ToString
                JenisPelanggaran_id = dt.Rows(Ctr).Item("JenisPelanggaran").ToString
                JenisDenda_id = dt.Rows(Ctr).Item("JenisDenda").ToString
                JumlahDenda = dt.Rows(Ctr).Item("JumlahDenda").ToString
                memberid = dt.Rows(Ctr).Item("memberid").ToString
                JumlahSuspend = dt.Rows(Ctr).Item("jumlahsuspend").ToString
                NomorBarcode = dt.Rows(Ctr).Item("NomorBarcode").ToString

                ' Lowered to match the LOWER() keys of the dictionaries built above.
                JenisPelanggaranName = dt.Rows(Ctr).Item("JenisPelanggaranName").ToString.ToLower
                JenisDendaName = dt.Rows(Ctr).Item("JenisDendaName").ToString.ToLower
                ' get collection_loan_item_id from database inlisv3
                SQL = "SELECT ID,member_id FROM collectionloanitems WHERE CollectionLoan_id = '" & MySqlHelper.EscapeString(NoPinjam) & "' AND Collection_id = '" & MySqlHelper.EscapeString(NoItem) & "'"
                dvItem = CCommand.ExecDataAdapter(SQL, False, False, Nothing)
                ' Rows without a matching loan item are skipped before the audit fields are read,
                ' so an unparsable date in such a row never raises.
                If dvItem.Rows.Count = 0 Then
                    ' not relationship beteween Pelanggaran and collectionloanitems
                    SkipCount += 1
                    lbStatus.Text = "Tabel : Pelanggaran. " & (Ctr + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0")
                    pbStatus.Value = ((Ctr + 1) / RowCount) * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                ' additional field
                Create_By = dt.Rows(Ctr).Item("Create_By").ToString.ToLower
                Create_Date = dt.Rows(Ctr).Item("Create_Date").ToString
                If Not String.IsNullOrEmpty(Create_Date) Then
                    Create_Date = String.Format("{0:yyyy-MM-dd}", CDate(Create_Date))
                End If
                Create_Terminal = dt.Rows(Ctr).Item("Create_Terminal").ToString
                Update_By = dt.Rows(Ctr).Item("Update_By").ToString.ToLower
                Update_Date = dt.Rows(Ctr).Item("Update_Date").ToString
                If Not String.IsNullOrEmpty(Update_Date) Then
                    Update_Date = String.Format("{0:yyyy-MM-dd}", CDate(Update_Date))
                End If
                Update_Terminal = dt.Rows(Ctr).Item("Update_Terminal").ToString

                ' check existing of Pelanggaran
                alItems.Clear()
                alItems.Add("ID", PelanggaranID)
                ' Because the source ID is kept, an Append run can be repeated: rows migrated
                ' earlier are skipped rather than duplicated.
                Result = CCommand.ExecScalarWithParameter(alItems, "SELECT ID FROM Pelanggaran WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                If Not String.IsNullOrEmpty(Result) Then
                    SkipCount += 1
                    lbStatus.Text = "Tabel : Pelanggaran. " & (Ctr + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0")
                    pbStatus.Value = ((Ctr + 1) / RowCount) * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If

                ' prepare insert table Pelanggaran
                alInsert.Clear()
                alInsert.Add("ID", PelanggaranID) 'primary key
                alInsert.Add("CollectionLoan_id", NoPinjam)
                ' If several loan items match, the first row returned supplies both this ID and
                ' the member ID below.
                alInsert.Add("CollectionLoanItem_id", dvItem.Rows(0)("ID"))

                If Not String.IsNullOrEmpty(JenisPelanggaranName) Then
                    If Not dictJenisPelanggaran(JenisPelanggaranName) Is Nothing Then
                        alInsert.Add("JenisPelanggaran_id", dictJenisPelanggaran(JenisPelanggaranName))
                    End If
                End If

                If Not String.IsNullOrEmpty(JenisDendaName) Then
                    If Not dictJenisDenda(JenisDendaName) Is Nothing Then
                        alInsert.Add("JenisDenda_id", dictJenisDenda(JenisDendaName))
                    End If
                End If

                alInsert.Add("JumlahDenda", JumlahDenda)
                alInsert.Add("JumlahSuspend", JumlahSuspend)
                ' Paid follows the fine amount: "15000" gives 1; "0", a negative amount or an
                ' empty value gives 0. Text CDec cannot parse throws into the Catch.
                If Not String.IsNullOrEmpty(JumlahDenda) Then
                    If CDec(JumlahDenda) > 0 Then
                        alInsert.Add("Paid", 1)
                    Else
                        alInsert.Add("Paid", 0)
                    End If
                Else
                    alInsert.Add("Paid", 0)
                End If


                ' Member_id is taken from the target loan item, not from the source row's memberid
                ' column.
                alInsert.Add("Member_id", dvItem.Rows(0)("member_id"))
                alInsert.Add("Collection_id", NoItem)

                If Not String.IsNullOrEmpty(Create_By) Then
                    If Not dictUsers(Create_By) Is Nothing Then
                        alInsert.Add("CreateBy", dictUsers(Create_By))
                    End If
                End If

                If Not String.IsNullOrEmpty(Create_Date) Then
                    alInsert.Add("CreateDate", Create_Date)
                End If

                If Not String.IsNullOrEmpty(Create_Terminal) Then
                    alInsert.Add("CreateTerminal", Create_Terminal)
                End If

                If Not String.IsNullOrEmpty(Update_By) Then
                    If Not dictUsers(Update_By) Is Nothing Then
                        alInsert.Add("UpdateBy", dictUsers(Update_By))
                    End If
                End If

                If Not String.IsNullOrEmpty(Update_Date) Then
                    alInsert.Add("UpdateDate", Update_Date)
                End If
                If Not String.IsNullOrEmpty(Update_Terminal) Then
                    alInsert.Add("UpdateTerminal", Update_Terminal)
                End If

                If CCommand.ExecInsertOrUpdate("Pelanggaran", alInsert, CCommand.InsertOrUpdate.Insert, "") Then
                    InsertCount += 1
                Else
                    ErrorCount += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    ErrorCount += 1
                End If
            End Try

            lbStatus.Text = "Tabel : Pelanggaran. " & (Ctr + 1).ToString("N0") & " of " & RowCount.ToString("N0") & ". Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0")
            pbStatus.Value = ((Ctr + 1) / RowCount) * 100
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        AddLog("End migration Pelanggaran")
        AddLog("Pelanggaran result. Inserted : " & InsertCount.ToString("N0") & ". Skipped : " & SkipCount.ToString("N0") & ". Error : " & ErrorCount.ToString("N0"))

    End Sub

    ''' <summary>
    ''' Runs the migrations in the order MigratePelanggaran needs, since its type lookups read the
    ''' target tables the first two fill. IsCancel is cleared first so a cancel left over from an
    ''' earlier run does not stop this one at its first check.
    ''' </summary>
    Private Sub btMigratePelanggaran_Click(sender As System.Object, e As System.EventArgs) Handles btMigratePelanggaran.Click
        IsCancel = False

        MigrateJenisPelanggaran()
        MigrateJenisDenda()
        MigratePelanggaran()

        ' The completion message appears however the chain ended, including after a cancel or a
        ' stop on error.
        MsgBox("Migrasi Pelanggaran selesai", MsgBoxStyle.Information)
    End Sub
#End Region

    Private Sub LinkLabel9_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel9.LinkClicked
        ' Switches to the source connection for the count, then back to the target when that was
        ' selected, so a migration that let this click in goes on writing to the target.
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        Dim TotalUsulan As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM requestcatalog", "0")
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        ' N0 groups digits by the current culture, e.g. 12345 shows as 12,345 under en-US.
        MsgBox("Jumlah Data Usulan Koleksi : " & TotalUsulan.ToString("N0"), MsgBoxStyle.Information)
    End Sub
End Class
