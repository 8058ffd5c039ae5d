Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports MARC

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub MigrateMemberOnlineSLA()

        ' Returns before any connection is switched or any row deleted when a cancel is still
        ' pending.
        If IsCancel Then Return

        AddLog("Start migration membersonline SLA")

        ' CConnection keeps the active server as shared state (see ServerType in the link
        ' handlers), so the source rows must be loaded into dtSource before the switch to the
        ' MySQL target below.
        CConnection.SetConnectionSql()

        '...setting data source
        Dim strSql As String = "SELECT STUDENT_ID,Email FROM t_student "
        ' Only two columns are read: the student number becomes both the member number and the
        ' seed of the password, and Email is copied as it is.
        Dim dtSource As DataTable = CCommand.ExecDataAdapter(strSql)

        'initial DB connection to mysql
        CConnection.SetConnectionMySQL2()

        '...deleting membersonline before inserting
        If Not cbAppend.Checked Then
            AddLog("Start Deleting membersonline")
            ' Without append mode the target table is emptied first, so every student becomes a
            ' fresh insert; in append mode existing rows stay and duplicates are skipped inside
            ' the loop instead.
            CCommand.ExecNonQuery("DELETE FROM membersonline")
            AddLog("End Deleting membersonline")
        End If
        '...generate hash tables
        Dim htUser As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        ' Both lookups map a lower-cased name from the target database to its ID, so names have to
        ' be lower-cased before lookup. In this method CreateBy and UpdateBy are fixed empty
        ' strings, so htUser never supplies a value here.
        Dim htLocationLoan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")

        '...start inserting
        Dim arraL As New CTwoArraylist : Dim arraW As New CTwoArraylist
        ' Counted once before the loop; with zero rows the loop body never runs, so the progress
        ' division below never divides by zero.
        Dim rowsCount As Integer = dtSource.Rows.Count

        ' These three counts feed both the live status label and the closing log line.
        Dim intInserted As Integer = 0 : Dim intSkip As Integer = 0 : Dim intError As Integer = 0
        Dim NoAnggota As String
        Dim Email As String
        For row = 0 To rowsCount - 1

            ' Checked at the top of each row; the DoEvents call at the end of the previous row is
            ' what lets pending UI events run and set IsCancel.
            If IsCancel Then Exit For

            NoAnggota = dtSource.Rows(row).Item("STUDENT_ID").ToString

            Email = dtSource.Rows(row).Item("Email").ToString

            arraW.Clear()
            arraW.Add("MemberNo", NoAnggota)
            ' Only students whose STUDENT_ID already exists as a MemberNo in members get an online
            ' account; an empty or missing scalar counts as not found. This lookup sits outside
            ' the Try, so an exception from it is not handled by the skip-error setting and leaves
            ' the method.
            Dim stMember As String = CCommand.ExecScalarWithParameter(arraW, "SELECT MemberNo FROM members WHERE MemberNo = " & CConnection.ParameterSymbol & "MemberNo")
            Try

                If Not String.IsNullOrEmpty(stMember) Then

                    Dim M_NoAnggota As String = NoAnggota
                    Dim M_NickName As String = ""
                    ' Every migrated account starts with a password derived only from its own
                    ' member number, through CUtil.getSHA1Hash.
                    Dim M_Password As String = CUtil.getSHA1Hash(NoAnggota)
                    Dim M_Email As String = Email
                    Dim M_LocationLoanName As String = ""
                    Dim M_Status As String = "ACTIVE"
                    Dim M_Activation_Code As String = ""
                    Dim M_CreateBy As String = ""
                    ' Now is turned into text and parsed back with CDate in the same culture, then
                    ' formatted as yyyy-MM-dd, so only the date part of the run time is stored;
                    ' the empty check always passes because Now.ToString never returns an empty
                    ' string.
                    Dim M_CreateDate As String = DateTime.Now.ToString
                    If Not String.IsNullOrEmpty(M_CreateDate) Then
                        M_CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(M_CreateDate))
                    End If
                    Dim M_CreateTerminal As String = "MIGRATION"
                    Dim M_UpdateBy As String = ""
                    Dim M_UpdateDate As String = DateTime.Now.ToString
                    If Not String.IsNullOrEmpty(M_UpdateDate) Then
                        M_UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(M_UpdateDate))
                    End If

                    Dim M_UpdateTerminal As String = "MIGRATION"
                    ' The duplicate check runs only in append mode, because without it the table
                    ' was emptied before the loop.
                    If cbAppend.Checked Then
                        arraW.Clear()
                        arraW.Add("NoAnggota", M_NoAnggota)
                        ' An existing membersonline row with the same NoAnggota is left untouched
                        ' and counted as skipped.
                        Dim stExist As String = CCommand.ExecScalarWithParameter(arraW, "SELECT NoAnggota FROM membersonline WHERE NoAnggota = " & CConnection.ParameterSymbol & "NoAnggota")
                        If Not String.IsNullOrEmpty(stExist) Then
                            intSkip = intSkip + 1
                            ' Continue For jumps past the status update at the end of the loop, so
                            ' the label and progress bar are refreshed here as well.
                            lbStatus.Text = "Tabel : membersonline. " & (row + 1).ToString("N0") & " of " & rowsCount.ToString("N0") & ". Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0")
                            ' VB's / yields a Double and assigning it to the Integer Value rounds
                            ' it: row 0 of 3 gives 33.33, so 33; the last row always gives exactly
                            ' 100.
                            pbStatus.Value = ((row + 1) / rowsCount) * 100
                            lbStatus.Refresh()
                            Application.DoEvents()
                            Continue For
                        End If
                    End If

                    ' arraL is reused for every row; clearing it keeps the previous member's
                    ' columns out of this insert.
                    arraL.Clear()

                    arraL.Add("NoAnggota", M_NoAnggota)

                    arraL.Add("NickName", M_NickName)

                    arraL.Add("Password", M_Password)

                    arraL.Add("Email", M_Email)

                    ' LocationLoanId is added only when the name maps to an ID in
                    ' location_library; otherwise the column is left out of the insert.
                    If Not htLocationLoan.Item(M_LocationLoanName) Is Nothing Then
                        arraL.Add("LocationLoanId", htLocationLoan.Item(M_LocationLoanName))
                    End If

                    arraL.Add("Status", M_Status)

                    arraL.Add("Activation_Code", M_Activation_Code)

                    ' User columns are sent only for a non-empty name that matches a target user;
                    ' both names are fixed empty strings here, so CreateBy and UpdateBy are never
                    ' sent.
                    If Not String.IsNullOrEmpty(M_CreateBy) Then
                        If Not htUser.Item(M_CreateBy) Is Nothing Then
                            arraL.Add("CreateBy", htUser.Item(M_CreateBy))
                        End If
                    End If

                    If Not String.IsNullOrEmpty(M_CreateDate) Then arraL.Add("CreateDate", M_CreateDate)

                    If Not String.IsNullOrEmpty(M_CreateTerminal) Then arraL.Add("CreateTerminal", M_CreateTerminal)

                    If Not String.IsNullOrEmpty(M_UpdateBy) Then
                        If Not htUser.Item(M_UpdateBy) Is Nothing Then
                            arraL.Add("UpdateBy", htUser.Item(M_UpdateBy))
                        End If
                    End If

                    If Not String.IsNullOrEmpty(M_UpdateDate) Then arraL.Add("UpdateDate", M_UpdateDate)

                    If Not String.IsNullOrEmpty(M_UpdateTerminal) Then arraL.Add("UpdateTerminal", M_UpdateTerminal)

                    ' A False return is counted as an error but writes no log line; only
                    ' exceptions are logged, in the Catch below.
                    If CCommand.ExecInsertOrUpdate("membersonline", arraL, CCommand.InsertOrUpdate.Insert) Then
                        intInserted = intInserted + 1
                    Else
                        intError = intError + 1
                    End If

                Else
                    ' A student with no matching member is counted as an error, not as a skip, and
                    ' logged with its number.
                    intError = intError + 1
                    AddLog("Tidak menemukan MemberNo = (" & NoAnggota & ") pada tabel members")
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                ' With skip-error off, the first exception is shown and ends the loop, and the
                ' closing log lines still run; with it on, the row is counted as an error and the
                ' loop goes on.
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    intError = intError + 1
                End If
            End Try

            lbStatus.Text = "Tabel : membersonline. " & (row + 1).ToString("N0") & " of " & rowsCount.ToString("N0") & ". Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0")
            pbStatus.Value = ((row + 1) / rowsCount) * 100
            lbStatus.Refresh()
            ' DoEvents keeps the form responsive during this long synchronous loop and lets the
            ' label and progress bar repaint.
            Application.DoEvents()

        Next

        AddLog("End migration membersonline SLA")
        ' The totals cover only the rows reached, so after a cancel or a stop on error they add up
        ' to less than rowsCount.
        AddLog("membersonline result. Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0"))
    End Sub

    Private Sub MigrateUpdateCallnumberKoleksiSLA()

        If IsCancel Then Return

        AddLog("Start migration update callnumber koleksi SLA")

        ' The call number is assembled by the SQL source query itself, so no string building
        ' happens in VB.
        CConnection.SetConnectionSql()

        '...setting data source
        Dim strSql As String = "select T_bk_add_copy.register AS REGISTER,TYPE_CODE+' '+DEWEY_NO+' '+author_code+' '+title_code+' '+ 'k.'+copy_no CALLNUMBER FROM T_bk_add_copy left join T_bk_main ON T_bk_main.REGISTER=T_bk_add_copy.GROUP_NO"
        ' Each copy's register becomes the barcode key, and the joined main record's parts form
        ' the call number, ending with 'k.' and the copy number.
        Dim dtSource As DataTable = CCommand.ExecDataAdapter(strSql)

        'initial DB connection to mysql
        CConnection.SetConnectionMySQL2()

        '...start inserting
        Dim arraL As New CTwoArraylist
        Dim rowsCount As Integer = dtSource.Rows.Count

        Dim intInserted As Integer = 0 : Dim intSkip As Integer = 0 : Dim intError As Integer = 0
        Dim CallNumber As String
        Dim NomorBarcode As String
        For row = 0 To rowsCount - 1

            If IsCancel Then Exit For

            ' The register is matched against NomorBarcode of existing collections rows; this
            ' method only updates and never inserts.
            NomorBarcode = dtSource.Rows(row).Item("REGISTER").ToString

            CallNumber = dtSource.Rows(row).Item("CALLNUMBER").ToString

            Try
                Dim TransactionDate As String = DateTime.Now.ToString
                If Not String.IsNullOrEmpty(TransactionDate) Then
                    TransactionDate = String.Format("{0:yyyy-MM-dd}", CDate(TransactionDate))
                End If

                ' Only CallNumber is sent, so the update leaves every other column of the matched
                ' row as it was.
                arraL.Clear()

                arraL.Add("CallNumber", CallNumber)

                ' A copy without its main record, or with a NULL part, joins to an empty call
                ' number; it is skipped so that the call number already there is kept.
                If String.IsNullOrEmpty(CallNumber) Then
                    intSkip = intSkip + 1
                ElseIf CCommand.ExecInsertOrUpdate("collections", arraL, CCommand.InsertOrUpdate.Update, " WHERE NomorBarcode='" & NomorBarcode.Replace("\", "\\").Replace("'", "''") & "'") Then
                    intInserted = intInserted + 1
                Else
                    intError = intError + 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                ' Same error policy as the other migrations: stop at the first exception, or count
                ' it and continue when skip-error is checked.
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    intError = intError + 1
                End If
            End Try

            ' The label says Inserted, but in this method that number counts updated rows.
            lbStatus.Text = "Tabel : collections update callnumber. " & (row + 1).ToString("N0") & " of " & rowsCount.ToString("N0") & ". Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0")
            pbStatus.Value = ((row + 1) / rowsCount) * 100
            lbStatus.Refresh()
            Application.DoEvents()

        Next

        AddLog("End migration update callnumber koleksi SLA")
        AddLog("collections update callnumber result. Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0"))
    End Sub

    Private Sub MigrateMemberOnline()

        If IsCancel Then Return

        AddLog("Start migration membersonline")

        ' The source is the first MySQL server; its membersonline rows are copied into the table
        ' of the same name on the second server.
        CConnection.SetConnectionMySQL1()

        '...setting data source
        Dim strSql As String = "SELECT membersonline.*,locationloan.Name as LocationLoanName FROM membersonline LEFT JOIN locationloan ON membersonline.LocationLoanid = locationloan.ID"
        ' The left join keeps members without a location; their LocationLoanName comes back as
        ' DBNull, and ToString turns it into an empty string.
        Dim dtSource As DataTable = CCommand.ExecDataAdapter(strSql)

        'initial DB connection to mysql
        CConnection.SetConnectionMySQL2()

        '...deleting membersonline before inserting
        If Not cbAppend.Checked Then
            AddLog("Start Deleting membersonline")
            ' Without append mode the target is emptied first, so the copy replaces the target
            ' table's rows.
            CCommand.ExecNonQuery("DELETE FROM membersonline")
            AddLog("End Deleting membersonline")
        End If
        '...generate hash tables
        Dim htUser As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        ' IDs on the target need not match the source, so locations and users are linked again by
        ' lower-cased name instead of being copied by ID.
        Dim htLocationLoan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")

        '...start inserting
        Dim arraL As New CTwoArraylist : Dim arraW As New CTwoArraylist
        Dim rowsCount As Integer = dtSource.Rows.Count

        Dim intInserted As Integer = 0 : Dim intSkip As Integer = 0 : Dim intError As Integer = 0

        For row = 0 To rowsCount - 1

            If IsCancel Then Exit For

            Try


                Dim M_NoAnggota As String = dtSource.Rows(row).Item("NoAnggota").ToString
                Dim M_NickName As String = dtSource.Rows(row).Item("NickName").ToString
                ' The stored password is copied as it is, with no hashing, unlike the SLA import
                ' that derives it from the member number.
                Dim M_Password As String = dtSource.Rows(row).Item("Password").ToString
                Dim M_Email As String = dtSource.Rows(row).Item("Email").ToString
                ' Lower-cased to match the LOWER(Name) keys of htLocationLoan.
                Dim M_LocationLoanName As String = dtSource.Rows(row).Item("LocationLoanName").ToString.ToLower
                Dim M_Status As String = dtSource.Rows(row).Item("Status").ToString
                Dim M_Activation_Code As String = dtSource.Rows(row).Item("Activation_Code").ToString
                ' CreateBy and UpdateBy are treated as user names, lower-cased to match the
                ' LOWER(UserName) keys of htUser and turned into target user IDs below.
                Dim M_CreateBy As String = dtSource.Rows(row).Item("CreateBy").ToString.ToLower
                Dim M_CreateDate As String = dtSource.Rows(row).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(M_CreateDate) Then
                    ' CDate parses the row's text in the current culture and the value is written
                    ' back as yyyy-MM-dd, so any time part is dropped; a NULL date stays empty and
                    ' the column is left out.
                    M_CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(M_CreateDate))
                End If
                Dim M_CreateTerminal As String = dtSource.Rows(row).Item("CreateTerminal").ToString
                Dim M_UpdateBy As String = dtSource.Rows(row).Item("UpdateBy").ToString.ToLower
                Dim M_UpdateDate As String = dtSource.Rows(row).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(M_UpdateDate) Then
                    M_UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(M_UpdateDate))
                End If
                Dim M_UpdateTerminal As String = dtSource.Rows(row).Item("UpdateTerminal").ToString

                If cbAppend.Checked Then
                    arraW.Clear()
                    arraW.Add("NoAnggota", M_NoAnggota)
                    ' In append mode a member number that is already online on the target is
                    ' skipped, not overwritten.
                    Dim stExist As String = CCommand.ExecScalarWithParameter(arraW, "SELECT NoAnggota FROM membersonline WHERE NoAnggota = " & CConnection.ParameterSymbol & "NoAnggota")
                    If Not String.IsNullOrEmpty(stExist) Then
                        intSkip = intSkip + 1
                        lbStatus.Text = "Tabel : membersonline. " & (row + 1).ToString("N0") & " of " & rowsCount.ToString("N0") & ". Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0")
                        pbStatus.Value = ((row + 1) / rowsCount) * 100
                        lbStatus.Refresh()
                        Application.DoEvents()
                        ' Continue For bypasses the status update at the end of the loop, which is
                        ' why the label and progress bar were refreshed just above.
                        Continue For
                    End If
                End If

                arraL.Clear()

                arraL.Add("NoAnggota", M_NoAnggota)

                arraL.Add("NickName", M_NickName)

                arraL.Add("Password", M_Password)

                arraL.Add("Email", M_Email)

                ' A location name with no match on the target, including a member with no
                ' location, sends no LocationLoanId.
                If Not htLocationLoan.Item(M_LocationLoanName) Is Nothing Then
                    arraL.Add("LocationLoanId", htLocationLoan.Item(M_LocationLoanName))
                End If

                arraL.Add("Status", M_Status)

                arraL.Add("Activation_Code", M_Activation_Code)

                ' A user name unknown on the target is dropped silently; the row is still inserted
                ' without that column.
                If Not String.IsNullOrEmpty(M_CreateBy) Then
                    If Not htUser.Item(M_CreateBy) Is Nothing Then
                        arraL.Add("CreateBy", htUser.Item(M_CreateBy))
                    End If
                End If

                If Not String.IsNullOrEmpty(M_CreateDate) Then arraL.Add("CreateDate", M_CreateDate)

                If Not String.IsNullOrEmpty(M_CreateTerminal) Then arraL.Add("CreateTerminal", M_CreateTerminal)

                If Not String.IsNullOrEmpty(M_UpdateBy) Then
                    If Not htUser.Item(M_UpdateBy) Is Nothing Then
                        arraL.Add("UpdateBy", htUser.Item(M_UpdateBy))
                    End If
                End If

                If Not String.IsNullOrEmpty(M_UpdateDate) Then arraL.Add("UpdateDate", M_UpdateDate)

                If Not String.IsNullOrEmpty(M_UpdateTerminal) Then arraL.Add("UpdateTerminal", M_UpdateTerminal)

                ' A False result counts as an error with no log line.
                If CCommand.ExecInsertOrUpdate("membersonline", arraL, CCommand.InsertOrUpdate.Insert) Then
                    intInserted = intInserted + 1
                Else
                    intError = intError + 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                ' With skip-error off, the first exception ends the whole loop after the message
                ' box; the rows already inserted stay in the target.
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    intError = intError + 1
                End If
            End Try

            lbStatus.Text = "Tabel : membersonline. " & (row + 1).ToString("N0") & " of " & rowsCount.ToString("N0") & ". Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0")
            pbStatus.Value = ((row + 1) / rowsCount) * 100
            lbStatus.Refresh()
            Application.DoEvents()

        Next

        AddLog("End migration membersonline")
        AddLog("membersonline result. Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0"))
    End Sub

    Private Sub btMigrateMemberOnline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btMigrateMemberOnline.Click
        ' Cleared first because MigrateMemberOnline returns at once while an earlier cancel is
        ' still flagged.
        IsCancel = False

        MigrateMemberOnline()
        ' This message appears even when the loop stopped early because of a cancel or an error;
        ' the log holds the real counts.
        MsgBox("Migrasi Data MemberOnline selesai", MsgBoxStyle.Information)

    End Sub

    Private Sub LinkLabel5_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel5.LinkClicked
        ' The server type is shared state; it is saved so that a session on the second MySQL
        ' server is restored after counting on the first. From any other type the connection stays
        ' on the first MySQL server afterwards.
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1()
        ' ExecScalar receives "0" as its second argument, and its result is converted to Integer
        ' for the N0 format.
        Dim JumlahData As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM historydata", "0")
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        MsgBox("Jumlah Data History : " & JumlahData.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    Private Sub LinkLabel6_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel6.LinkClicked
        ' Same save-and-restore pattern as the history count, here counting online memberships on
        ' the first server.
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1()
        Dim JumlahData As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM membersonline", "0")
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        MsgBox("Jumlah Data Keanggotaan Online : " & JumlahData.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    Private Sub LinkLabel7_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel7.LinkClicked
        ' Both guest counts are read before the connection is restored, so they come from the same
        ' server.
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1()
        Dim JumlahDataA As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM memberguesses", "0")
        Dim JumlahDataB As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM groupguesses", "0")
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        MsgBox("Jumlah Data Tamu (Per-orangan) : " & JumlahDataA.ToString("N0") & vbCrLf & "Jumlah Data Tamu (Rombonngan) : " & JumlahDataB.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    Private Sub MigrateTujuanKunjungan()

        ' Returns at once when a cancel is pending, so nothing is read from the source.
        If IsCancel Then Return

        AddLog("Start migration tujuan_kunjungan")

        ' Purposes of visit are read from the first MySQL server and written to the table of the
        ' same name on the second.
        CConnection.SetConnectionMySQL1()

        '...setting data source
        Dim strSql As String = "SELECT * FROM tujuan_kunjungan"
        ' Unlike the membersonline imports, this method has no delete step, so purposes already on
        ' the target are always kept.
        Dim dtSource As DataTable = CCommand.ExecDataAdapter(strSql)

        'initial DB connection to mysql
        CConnection.SetConnectionMySQL2()

        '...generate hash table
        Dim htUser As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        '...start inserting
        Dim arraL As New CTwoArraylist : Dim arraW As New CTwoArraylist
        ' With zero source rows the loop never runs, so the progress division never sees zero.
        Dim rowsCount As Integer = dtSource.Rows.Count

        Dim intInserted As Integer = 0 : Dim intSkip As Integer = 0 : Dim intError As Integer = 0

        For row = 0 To rowsCount - 1

            If IsCancel Then Exit For

            Try


                Dim TU_Code As String = dtSource.Rows(row).Item("Code").ToString
                Dim TU_TujuanKunjungan As String = dtSource.Rows(row).Item("TujuanKunjungan").ToString
                Dim TU_Member As String = dtSource.Rows(row).Item("Member").ToString
                Dim TU_NonMember As String = dtSource.Rows(row).Item("NonMember").ToString
                Dim TU_Rombongan As String = dtSource.Rows(row).Item("Rombongan").ToString
                ' Lower-cased to match the LOWER(UserName) keys of htUser; the same holds for
                ' UpdateBy below.
                Dim M_CreateBy As String = dtSource.Rows(row).Item("CreateBy").ToString.ToLower
                Dim M_CreateDate As String = dtSource.Rows(row).Item("CreateDate").ToString
                If Not String.IsNullOrEmpty(M_CreateDate) Then
                    ' The date text is parsed with CDate in the current culture and written back
                    ' as yyyy-MM-dd; an empty date leaves the column out.
                    M_CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(M_CreateDate))
                End If
                Dim M_CreateTerminal As String = dtSource.Rows(row).Item("CreateTerminal").ToString
                Dim M_UpdateBy As String = dtSource.Rows(row).Item("UpdateBy").ToString.ToLower
                Dim M_UpdateDate As String = dtSource.Rows(row).Item("UpdateDate").ToString
                If Not String.IsNullOrEmpty(M_UpdateDate) Then
                    M_UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(M_UpdateDate))
                End If
                Dim M_UpdateTerminal As String = dtSource.Rows(row).Item("UpdateTerminal").ToString


                arraW.Clear()
                arraW.Add("TujuanKunjungan", TU_TujuanKunjungan)
                ' Duplicates are found by TujuanKunjungan text, not by Code, and whatever cbAppend
                ' says: a source purpose whose text already exists is skipped even when its Code
                ' differs.
                Dim stExist As String = CCommand.ExecScalarWithParameter(arraW, "SELECT TujuanKunjungan FROM tujuan_kunjungan WHERE TujuanKunjungan = " & CConnection.ParameterSymbol & "TujuanKunjungan")
                If Not String.IsNullOrEmpty(stExist) Then
                    intSkip = intSkip + 1
                    ' Continue For skips the status update at the end of the loop, so progress is
                    ' refreshed here before moving on.
                    lbStatus.Text = "Tabel : tujuan_kunjungan. " & (row + 1).ToString("N0") & " of " & rowsCount.ToString("N0") & ". Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0")
                    pbStatus.Value = ((row + 1) / rowsCount) * 100
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If


                arraL.Clear()
                ' Code is copied as it is; only the duplicate check above keeps a purpose from
                ' being inserted twice.
                arraL.Add("Code", TU_Code)
                arraL.Add("TujuanKunjungan", TU_TujuanKunjungan)
                ' An empty or NULL flag is written as 0, so Member, NonMember and Rombongan are
                ' always sent.
                If Not String.IsNullOrEmpty(TU_Member) Then arraL.Add("Member", TU_Member) Else arraL.Add("Member", 0)
                If Not String.IsNullOrEmpty(TU_NonMember) Then arraL.Add("NonMember", TU_NonMember) Else arraL.Add("NonMember", 0)
                If Not String.IsNullOrEmpty(TU_Rombongan) Then arraL.Add("Rombongan", TU_Rombongan) Else arraL.Add("Rombongan", 0)


                ' User IDs are sent only when the lower-cased name exists among the target users;
                ' unknown names leave the column out.
                If Not String.IsNullOrEmpty(M_CreateBy) Then
                    If Not htUser.Item(M_CreateBy) Is Nothing Then
                        arraL.Add("CreateBy", htUser.Item(M_CreateBy))
                    End If
                End If

                If Not String.IsNullOrEmpty(M_CreateDate) Then arraL.Add("CreateDate", M_CreateDate)

                If Not String.IsNullOrEmpty(M_CreateTerminal) Then arraL.Add("CreateTerminal", M_CreateTerminal)

                If Not String.IsNullOrEmpty(M_UpdateBy) Then
                    If Not htUser.Item(M_UpdateBy) Is Nothing Then
                        arraL.Add("UpdateBy", htUser.Item(M_UpdateBy))
                    End If
                End If

                If Not String.IsNullOrEmpty(M_UpdateDate) Then arraL.Add("UpdateDate", M_UpdateDate)

                If Not String.IsNullOrEmpty(M_UpdateTerminal) Then arraL.Add("UpdateTerminal", M_UpdateTerminal)

                ' A False result counts as an error without a log line.
                If CCommand.ExecInsertOrUpdate("tujuan_kunjungan", arraL, CCommand.InsertOrUpdate.Insert) Then
                    intInserted = intInserted + 1
                Else
                    intError = intError + 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                ' Error policy as in the other migrations: stop at the first exception, or count
                ' it and continue when skip-error is checked.
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    intError = intError + 1
                End If
            End Try

            lbStatus.Text = "Tabel : tujuan_kunjungan. " & (row + 1).ToString("N0") & " of " & rowsCount.ToString("N0") & ". Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0")
            pbStatus.Value = ((row + 1) / rowsCount) * 100
            lbStatus.Refresh()
            Application.DoEvents()

        Next

        AddLog("End migration tujuan_kunjungan")
        ' The summary reports only the rows reached before a cancel or a stop on error.
        AddLog("tujuan_kunjungan result. Inserted : " & intInserted.ToString("N0") & ". Skipped : " & intSkip.ToString("N0") & ". Error : " & intError.ToString("N0"))
    End Sub
End Class
