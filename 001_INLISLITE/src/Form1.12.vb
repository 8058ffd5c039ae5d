' Copies guest-book data into the database selected by SetConnectionMySQL2. Individual visits go
' into memberguesses, either from the visit tables on the SetConnectionSql connection or from a
' source MySQL database. Group visits go into groupguesses. Each migration reads its whole source
' table first, switches to the target connection, empties the target table unless cbAppend is
' checked, and loads lookup tables from lowercase names to target IDs. It then inserts one row per
' source row through CCommand.ExecInsertOrUpdate. All migrations share the IsCancel flag, the
' cbAppend and cbIsSkipError boxes, and the lbStatus/pbStatus progress controls.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds memberguesses rows from visit records rather than from an existing guest table. Name
    ''' and address come from the target members table by matching MEMBER_ID to MemberNo. No source
    ''' ID is carried over and nothing is checked before inserting, so running again with cbAppend
    ''' checked adds every visit a second time.
    ''' </summary>
    Private Sub MigrateMemberGuessesSLA()
        ' Returns before switching any connection, so a cancel requested earlier leaves the
        ' current connection untouched.
        If IsCancel Then Return

        AddLog("Start migration memberguesses SLA")

        ' The source rows are read completely into a DataTable before the switch. The current
        ' connection is one shared setting, and every later query in this method runs against the
        ' target.
        CConnection.SetConnectionSql(False)
        Dim dt As DataTable
        ' UNION (not UNION ALL) removes rows that are identical in both tables, so a visit copied
        ' into the history table is migrated once. With select *, both tables must have matching
        ' column counts and compatible types.
        dt = CCommand.ExecDataAdapter("select * from t_mbr_visite UNION select * from t_mbr_visitehist", False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)

        ' Runs on the target connection set just above. With appending off, the inserts start from
        ' an empty memberguesses.
        If Not cbAppend.Checked Then
            'invalidate all of memberguess database
            AddLog("Start Deleting memberguesses")
            CCommand.ExecNonQuery("DELETE FROM memberguesses", Nothing)
            AddLog("End Deleting memberguesses")
        End If

        ' Judging by the two-column selects, each table maps a lowercased name to a target ID.
        ' Keys must be lowercased before lookup. A missing key makes the Hashtable return Nothing,
        ' which the code treats as leaving that column out of the insert.
        Dim hUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim hPendidikan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM master_pendidikan")
        Dim hPekerjaan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Pekerjaan),ID FROM master_pekerjaan")

        Dim hTujuanKunjungan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(TujuanKunjungan),ID FROM tujuan_kunjungan")
        Dim hLocationLibrary As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")

        ' The second argument is the fallback when the query yields nothing. The ID found here is
        ' written as Location_id on every visit row.
        Dim LibraryIDDefault As String = CCommand.ExecScalar("SELECT ID FROM locations WHERE Name='Perpustakaan Pusat'", "")

        ' One list is reused for all rows and cleared at the start of each. This keeps columns
        ' added for one visit out of the next insert.
        Dim valueArray As New CTwoArraylist


        ' cMember feeds the progress text and bar. With zero rows the loop body never runs, so the
        ' division by cMember is never reached.
        Dim cMember As Integer = dt.Rows.Count
        Dim cSucceed As Integer = 0
        Dim cSkipped As Integer = 0
        Dim cError As Integer = 0
        For i As Integer = 0 To dt.Rows.Count - 1

            ' Checked once per row. DoEvents at the end of each iteration lets the UI handle
            ' input, so a cancel stops the loop before the next row. Rows already inserted stay in
            ' place.
            If IsCancel Then Exit For

            Dim NoAnggota As String = dt.Rows(i)("MEMBER_ID").ToString

            Try

                ' Runs on the target connection, so the member must already exist in the target
                ' members table. Backslashes and single quotes are doubled to form a MySQL string
                ' literal, e.g. O'Neil is sent as 'O''Neil'.
                Dim udt As DataTable = CCommand.ExecDataAdapter("SELECT Fullname,Address FROM members WHERE MemberNo='" & NoAnggota.Replace("\", "\\").Replace("'", "''") & "'", False, False, Nothing)
                If udt.Rows.Count > 0 Then

                    Dim Nama As String = udt.Rows(0)("Fullname").ToString
                    Dim Profesi As String = ""
                    Dim PendidikanTerakhir As String = ""
                    Dim JenisKelamin As String = ""
                    Dim Alamat As String = udt.Rows(0)("Address").ToString
                    Dim TujuanKunjungan As String = ""

                    Dim CreateBy As String = ""
                    Dim CreateDate As String = dt.Rows(i)("VISITE_DATE").ToString
                    ' CDate parses the text form of the value using the current culture, and the
                    ' result is reformatted with its time of day. A value CDate cannot parse
                    ' throws and is handled by the Catch below.
                    If Not String.IsNullOrEmpty(CreateDate) Then CreateDate = String.Format("{0:yyyy-MM-dd HH:mm:ss}", CDate(CreateDate))
                    Dim CreateTerminal As String = "MIGRATION"
                    Dim UpdateBy As String = ""
                    Dim UpdateDate As String = ""
                    Dim UpdateTerminal As String = ""

                    ' Clearing here, rather than after the insert, also covers an earlier
                    ' iteration that ended in an exception after some Add calls.
                    valueArray.Clear()

                    If Not String.IsNullOrEmpty(NoAnggota) Then valueArray.Add("NoAnggota", NoAnggota)

                    valueArray.Add("Nama", Nama)
                    If Not String.IsNullOrEmpty(Profesi) Then
                        If hPekerjaan(Profesi) IsNot Nothing Then valueArray.Add("Profesi_id", hPekerjaan(Profesi))
                    End If
                    If Not String.IsNullOrEmpty(PendidikanTerakhir) Then
                        If hPendidikan(PendidikanTerakhir) IsNot Nothing Then valueArray.Add("PendidikanTerakhir_id", hPendidikan(PendidikanTerakhir))
                    End If

                    If Not String.IsNullOrEmpty(JenisKelamin) Then
                        If JenisKelamin = "laki-laki" Then
                            valueArray.Add("JenisKelamin_id", 1)
                        Else
                            valueArray.Add("JenisKelamin_id", 2)
                        End If
                    End If

                    valueArray.Add("Alamat", Alamat)
                    valueArray.Add("Location_id", LibraryIDDefault)
                    If Not String.IsNullOrEmpty(TujuanKunjungan.ToLower) Then
                        If hTujuanKunjungan(TujuanKunjungan.ToLower) IsNot Nothing Then valueArray.Add("TujuanKunjungan_id", hTujuanKunjungan(TujuanKunjungan.ToLower))
                    End If

                    If Not String.IsNullOrEmpty(CreateBy) Then
                        If hUsers(CreateBy) IsNot Nothing Then valueArray.Add("CreateBy", hUsers(CreateBy))
                    End If
                    If Not String.IsNullOrEmpty(CreateDate) Then valueArray.Add("CreateDate", CreateDate)
                    If Not String.IsNullOrEmpty(CreateTerminal) Then valueArray.Add("CreateTerminal", CreateTerminal)
                    If Not String.IsNullOrEmpty(UpdateBy) Then
                        If hUsers(UpdateBy) IsNot Nothing Then valueArray.Add("UpdateBy", hUsers(UpdateBy))
                    End If
                    If Not String.IsNullOrEmpty(UpdateDate) Then valueArray.Add("UpdateDate", UpdateDate)
                    If Not String.IsNullOrEmpty(UpdateTerminal) Then valueArray.Add("UpdateTerminal", UpdateTerminal)

                    ' A False result counts as an error without any log entry. Only thrown
                    ' exceptions reach the Catch with its message box and stop rule.
                    If CCommand.ExecInsertOrUpdate("memberguesses", valueArray, CCommand.InsertOrUpdate.Insert, "") Then
                        cSucceed += 1
                    Else
                        cError += 1
                    End If
                Else
                    ' A missing member is counted and logged but never stops the loop, whether or
                    ' not cbIsSkipError is checked.
                    cError += 1
                    AddLog("Tidak menemukan no anggota (" & NoAnggota & "), gagal disimpan! ")
                End If

            Catch ex As Exception
                ' The member number is appended so the log shows which visit failed. With
                ' cbIsSkipError unchecked, a message box is shown and the loop ends, and the
                ' progress update for this row is skipped. With it checked, the row counts as an
                ' error and the loop goes on.
                AddLog(ex.Message & "-" & NoAnggota)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    cError += 1
                End If
            End Try

            lbStatus.Text = "Tabel : memberguesses. " & (i + 1).ToString("N0") & " of " & cMember.ToString("N0") & ". Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0")
            ' The Double ratio is implicitly converted to the Integer Value, rounding to nearest.
            ' For example, row 1 of 3 gives 33.33, shown as 33, and row 3 of 3 gives 100.
            pbStatus.Value = (i + 1) / cMember * 100
            ' The loop runs on the UI thread. Refresh repaints the label at once, and DoEvents
            ' processes pending messages, including the one that can set IsCancel; without them
            ' the form would freeze until the loop ends.
            lbStatus.Refresh()
            Application.DoEvents()

        Next
        AddLog("End migration memberguesses SLA")
        ' Logged even after a cancel or a stop on error, so the counts show how far the run got.
        AddLog("memberguesses result. Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Copies memberguesses from the MySQL1 source to the MySQL2 target, keeping each source ID so
    ''' that append mode can skip rows already present. Profession, education, visit purpose,
    ''' location loan and user names are matched to target IDs by lowercase name. A name with no
    ''' match leaves its column out of the insert.
    ''' </summary>
    Private Sub MigrateMemberGuesses()
        If IsCancel Then Return

        AddLog("Start migration memberguesses")

        CConnection.SetConnectionMySQL1(False)
        Dim dt As DataTable
        ' The LEFT JOIN keeps guests with no matching locationloan row. Their null
        ' LocationLoanName becomes an empty string through ToString.
        dt = CCommand.ExecDataAdapter("SELECT memberguesses.*,locationloan.Name as LocationLoanName FROM memberguesses LEFT JOIN locationloan ON memberguesses.LocationLoans_id = locationloan.ID", False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)

        If Not cbAppend.Checked Then
            'invalidate all of memberguess database
            AddLog("Start Deleting memberguesses")
            CCommand.ExecNonQuery("DELETE FROM memberguesses", Nothing)
            AddLog("End Deleting memberguesses")
        End If

        Dim hUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim hPendidikan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM master_pendidikan")
        Dim hPekerjaan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Pekerjaan),ID FROM master_pekerjaan")

        Dim hTujuanKunjungan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(TujuanKunjungan),ID FROM tujuan_kunjungan")
        Dim hLocationLibrary As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")

        ' Whatever ID this returns is written as Location_id for every migrated guest, whatever
        ' the source row held.
        Dim LibraryIDDefault As String = CCommand.ExecScalar("SELECT ID FROM locations", "")

        Dim valueArray As New CTwoArraylist
        ' Passed with no entries. The ID to check is placed directly in the SQL text instead, with
        ' the same quoting as the member lookup in the SLA migration.
        Dim valueArrayCheck As New CTwoArraylist


        Dim cMember As Integer = dt.Rows.Count
        Dim cSucceed As Integer = 0
        Dim cSkipped As Integer = 0
        Dim cError As Integer = 0
        For i As Integer = 0 To dt.Rows.Count - 1

            If IsCancel Then Exit For

            Try

                Dim ID As String = dt.Rows(i)("ID").ToString
                Dim NoAnggota As String = dt.Rows(i)("NoAnggota").ToString
                Dim Nama As String = dt.Rows(i)("Nama").ToString
                ' Lowercased so it matches the keys built with LOWER(...) in the lookup queries.
                Dim Profesi As String = dt.Rows(i)("Profesi").ToString.ToLower
                Dim PendidikanTerakhir As String = dt.Rows(i)("PendidikanTerakhir").ToString.ToLower
                Dim JenisKelamin As String = dt.Rows(i)("JenisKelamin").ToString.ToLower
                Dim Alamat As String = dt.Rows(i)("Alamat").ToString
                Dim Deskripsi As String = dt.Rows(i)("Deskripsi").ToString
                ' Holds the lowercased LocationLoanName from the join, not an ID. It is resolved
                ' through hLocationLibrary below.
                Dim LocationLoans_Id As String = dt.Rows(i)("LocationLoanName").ToString.ToLower
                Dim CreateBy As String = dt.Rows(i)("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(i)("CreateDate").ToString
                ' Only year-month-day is kept here, so any time of day in the source is dropped.
                ' The SLA migration keeps hours, minutes and seconds.
                If Not String.IsNullOrEmpty(CreateDate) Then CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                Dim CreateTerminal As String = dt.Rows(i)("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(i)("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                Dim UpdateTerminal As String = dt.Rows(i)("UpdateTerminal").ToString


                ' In append mode, a row whose ID already exists in the target is counted as
                ' skipped. Continue For bypasses the progress update at the loop end, so this
                ' branch repeats that update itself.
                If cbAppend.Checked Then
                    Dim fID As String = CCommand.ExecScalarWithParameter(valueArrayCheck, "SELECT ID FROM memberguesses WHERE ID = '" & ID.Replace("\", "\\").Replace("'", "''") & "'", "")
                    If Not String.IsNullOrEmpty(fID) Then
                        cSkipped += 1
                        lbStatus.Text = "Tabel : memberguesses. " & (i + 1).ToString("N0") & " of " & cMember.ToString("N0") & ". Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0")
                        pbStatus.Value = (i + 1) / cMember * 100
                        lbStatus.Refresh()
                        Application.DoEvents()
                        Continue For
                    End If
                End If

                valueArray.Clear()

                ' The source ID is inserted as-is. With append off, the delete above removes
                ' earlier rows that could share an ID; with append on, the check above skips them.
                valueArray.Add("ID", ID)
                If Not String.IsNullOrEmpty(NoAnggota) Then valueArray.Add("NoAnggota", NoAnggota)
                valueArray.Add("Nama", Nama)
                If Not String.IsNullOrEmpty(Profesi) Then
                    If hPekerjaan(Profesi) IsNot Nothing Then valueArray.Add("Profesi_id", hPekerjaan(Profesi))
                End If
                If Not String.IsNullOrEmpty(PendidikanTerakhir) Then
                    If hPendidikan(PendidikanTerakhir) IsNot Nothing Then valueArray.Add("PendidikanTerakhir_id", hPendidikan(PendidikanTerakhir))
                End If

                ' The comparison is case-sensitive, and JenisKelamin was lowercased when read.
                ' "laki-laki" maps to 1, any other non-empty value maps to 2, and an empty value
                ' leaves the column out.
                If Not String.IsNullOrEmpty(JenisKelamin) Then
                    If JenisKelamin = "laki-laki" Then
                        valueArray.Add("JenisKelamin_id", 1)
                    Else
                        valueArray.Add("JenisKelamin_id", 2)
                    End If
                End If

                valueArray.Add("Alamat", Alamat)
                valueArray.Add("Deskripsi", Deskripsi)
                ' There is no empty check here. A guest with no location loan name adds the column
                ' only if hLocationLibrary holds a matching key.
                If hLocationLibrary(LocationLoans_Id) IsNot Nothing Then valueArray.Add("LocationLoans_Id", hLocationLibrary(LocationLoans_Id))
                valueArray.Add("Location_id", LibraryIDDefault)
                ' Deskripsi serves twice. Its raw text is stored in Deskripsi, and its lowercased
                ' text is matched against tujuan_kunjungan names to set TujuanKunjungan_id.
                If Not String.IsNullOrEmpty(Deskripsi.ToLower) Then
                    If hTujuanKunjungan(Deskripsi.ToLower) IsNot Nothing Then valueArray.Add("TujuanKunjungan_id", hTujuanKunjungan(Deskripsi.ToLower))
                End If

                If Not String.IsNullOrEmpty(CreateBy) Then
                    If hUsers(CreateBy) IsNot Nothing Then valueArray.Add("CreateBy", hUsers(CreateBy))
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then valueArray.Add("CreateDate", CreateDate)
                If Not String.IsNullOrEmpty(CreateTerminal) Then valueArray.Add("CreateTerminal", CreateTerminal)
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If hUsers(UpdateBy) IsNot Nothing Then valueArray.Add("UpdateBy", hUsers(UpdateBy))
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then valueArray.Add("UpdateDate", UpdateDate)
                If Not String.IsNullOrEmpty(UpdateTerminal) Then valueArray.Add("UpdateTerminal", UpdateTerminal)

                If CCommand.ExecInsertOrUpdate("memberguesses", valueArray, CCommand.InsertOrUpdate.Insert, "") Then
                    cSucceed += 1
                Else
                    cError += 1
                End If

            Catch ex As Exception
                ' Only the message is logged, without the row ID, so a failing row must be found
                ' from the progress position.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    cError += 1
                End If
            End Try

            lbStatus.Text = "Tabel : memberguesses. " & (i + 1).ToString("N0") & " of " & cMember.ToString("N0") & ". Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0")
            pbStatus.Value = (i + 1) / cMember * 100
            lbStatus.Refresh()
            Application.DoEvents()

        Next
        AddLog("End migration memberguesses")
        AddLog("memberguesses result. Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Copies groupguesses from the MySQL1 source to the MySQL2 target, keeping source IDs so
    ''' append mode can skip existing rows. The visit purpose and location are joined to names on
    ''' the source and mapped back to target IDs by lowercase name. Every group row gets the same
    ''' location loan, chosen once before the loop.
    ''' </summary>
    Private Sub MigrateGroupGuesses()
        If IsCancel Then Return

        AddLog("Start migration groupguesses")

        CConnection.SetConnectionMySQL1(False)
        ' Read on the source connection before switching. This one name is looked up in the target
        ' location_library for every group row.
        Dim DefaultLocationLoan As String = CCommand.ExecScalar("SELECT LOWER(Name) FROM locationloan", "")
        Dim dt As DataTable
        ' The joins turn TujuanKunjungan_ID and Location_ID into names, so they can be matched in
        ' the target by name rather than copied as IDs.
        dt = CCommand.ExecDataAdapter("SELECT groupguesses.*,TujuanKunjungan as TujuanKunjunganName, locations.Name as LocationName FROM groupguesses LEFT JOIN Tujuan_Kunjungan ON groupguesses.TujuanKunjungan_ID = Tujuan_Kunjungan.ID LEFT JOIN locations ON groupguesses.Location_ID = locations.ID", False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)

        If Not cbAppend.Checked Then
            'invalidate all of groupguess database
            AddLog("Start Deleting groupguesses")
            CCommand.ExecNonQuery("DELETE FROM groupguesses", Nothing)
            AddLog("End Deleting groupguesses")
        End If

        ' These lookups run after the switch, so they return target IDs.
        Dim hUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim hTujuanKunjungan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(TujuanKunjungan),ID FROM tujuan_kunjungan")

        Dim hLocation As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM locations")
        Dim hLocationLoan As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")

        Dim valueArray As New CTwoArraylist
        Dim valueArrayCheck As New CTwoArraylist


        Dim cMember As Integer = dt.Rows.Count
        Dim cSucceed As Integer = 0
        Dim cSkipped As Integer = 0
        Dim cError As Integer = 0
        For i As Integer = 0 To dt.Rows.Count - 1

            If IsCancel Then Exit For

            Try

                Dim ID As String = dt.Rows(i)("ID").ToString
                Dim NamaKetua As String = dt.Rows(i)("NamaKetua").ToString
                Dim NomerTelponKetua As String = dt.Rows(i)("NomerTelponKetua").ToString
                Dim AsalInstansi As String = dt.Rows(i)("AsalInstansi").ToString
                Dim AlamatInstansi As String = dt.Rows(i)("AlamatInstansi").ToString

                ' The counts are carried as text and added without a check, so a null source value
                ' reaches the insert as an empty string.
                Dim CountPersonel As String = dt.Rows(i)("CountPersonel").ToString
                Dim CountPNS As String = dt.Rows(i)("CountPNS").ToString
                Dim CountPSwasta As String = dt.Rows(i)("CountPSwasta").ToString
                Dim CountPeneliti As String = dt.Rows(i)("CountPeneliti").ToString
                Dim CountGuru As String = dt.Rows(i)("CountGuru").ToString
                Dim CountDosen As String = dt.Rows(i)("CountDosen").ToString
                Dim CountPensiunan As String = dt.Rows(i)("CountPensiunan").ToString
                Dim CountTNI As String = dt.Rows(i)("CountTNI").ToString
                Dim CountWiraswasta As String = dt.Rows(i)("CountWiraswasta").ToString
                Dim CountPelajar As String = dt.Rows(i)("CountPelajar").ToString
                Dim CountMahasiswa As String = dt.Rows(i)("CountMahasiswa").ToString
                Dim CountLainnya As String = dt.Rows(i)("CountLainnya").ToString
                Dim CountSD As String = dt.Rows(i)("CountSD").ToString
                Dim CountSMP As String = dt.Rows(i)("CountSMP").ToString
                Dim CountSMA As String = dt.Rows(i)("CountSMA").ToString
                Dim CountD1 As String = dt.Rows(i)("CountD1").ToString
                Dim CountD2 As String = dt.Rows(i)("CountD2").ToString
                Dim CountD3 As String = dt.Rows(i)("CountD3").ToString
                Dim CountS1 As String = dt.Rows(i)("CountS1").ToString
                Dim CountS2 As String = dt.Rows(i)("CountS2").ToString
                Dim CountS3 As String = dt.Rows(i)("CountS3").ToString

                Dim CountLaki As String = dt.Rows(i)("CountLaki").ToString
                Dim CountPerempuan As String = dt.Rows(i)("CountPerempuan").ToString
                ' Lowercased to match the LOWER(...) keys of hTujuanKunjungan and hLocation.
                Dim TujuanKunjungan As String = dt.Rows(i)("TujuanKunjunganName").ToString.ToLower
                Dim Location As String = dt.Rows(i)("LocationName").ToString.ToLower
                Dim CreateBy As String = dt.Rows(i)("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                Dim CreateTerminal As String = dt.Rows(i)("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(i)("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                Dim UpdateTerminal As String = dt.Rows(i)("UpdateTerminal").ToString


                ' Same skip-by-ID rule as for members. The progress update is repeated here
                ' because Continue For bypasses the one at the loop end.
                If cbAppend.Checked Then
                    Dim fID As String = CCommand.ExecScalarWithParameter(valueArrayCheck, "SELECT ID FROM groupguesses WHERE ID = '" & ID.Replace("\", "\\").Replace("'", "''") & "'", "")
                    If Not String.IsNullOrEmpty(fID) Then
                        cSkipped += 1
                        lbStatus.Text = "Tabel : groupguesses. " & (i + 1).ToString("N0") & " of " & cMember.ToString("N0") & ". Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0")
                        pbStatus.Value = (i + 1) / cMember * 100
                        lbStatus.Refresh()
                        Application.DoEvents()
                        Continue For
                    End If
                End If

                valueArray.Clear()
                valueArray.Add("ID", ID)
                valueArray.Add("NamaKetua", NamaKetua)
                valueArray.Add("NomerTelponKetua", NomerTelponKetua)
                valueArray.Add("AsalInstansi", AsalInstansi)
                valueArray.Add("AlamatInstansi", AlamatInstansi)
                valueArray.Add("CountPersonel", CountPersonel)
                valueArray.Add("CountPNS", CountPNS)
                valueArray.Add("CountPSwasta", CountPSwasta)
                valueArray.Add("CountPeneliti", CountPeneliti)
                valueArray.Add("CountGuru", CountGuru)
                valueArray.Add("CountDosen", CountDosen)
                valueArray.Add("CountPensiunan", CountPensiunan)
                valueArray.Add("CountTNI", CountTNI)
                valueArray.Add("CountWiraswasta", CountWiraswasta)
                valueArray.Add("CountPelajar", CountPelajar)
                valueArray.Add("CountMahasiswa", CountMahasiswa)
                valueArray.Add("CountLainnya", CountLainnya)
                valueArray.Add("CountSD", CountSD)
                valueArray.Add("CountSMP", CountSMP)
                valueArray.Add("CountSMA", CountSMA)
                valueArray.Add("CountD1", CountD1)
                valueArray.Add("CountD2", CountD2)
                valueArray.Add("CountD3", CountD3)
                valueArray.Add("CountS1", CountS1)
                valueArray.Add("CountS2", CountS2)
                valueArray.Add("CountS3", CountS3)

                valueArray.Add("CountLaki", CountLaki)
                valueArray.Add("CountPerempuan", CountPerempuan)

                If Not String.IsNullOrEmpty(TujuanKunjungan) Then
                    If hTujuanKunjungan(TujuanKunjungan) IsNot Nothing Then valueArray.Add("TujuanKunjungan_ID", hTujuanKunjungan(TujuanKunjungan))
                End If
                ' DefaultLocationLoan was lowercased by the query itself, so it can be used as a
                ' key directly.
                If Not String.IsNullOrEmpty(DefaultLocationLoan) Then
                    If hLocationLoan(DefaultLocationLoan) IsNot Nothing Then valueArray.Add("LocationLoans_ID", hLocationLoan(DefaultLocationLoan))
                End If
                ' A group whose Location_ID had no locations row on the source gets an empty name
                ' from the LEFT JOIN and no Location_ID in the insert.
                If Not String.IsNullOrEmpty(Location) Then
                    If hLocation(Location) IsNot Nothing Then valueArray.Add("Location_ID", hLocation(Location))
                End If
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If hUsers(CreateBy) IsNot Nothing Then valueArray.Add("CreateBy", hUsers(CreateBy))
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then valueArray.Add("CreateDate", CreateDate)
                If Not String.IsNullOrEmpty(CreateTerminal) Then valueArray.Add("CreateTerminal", CreateTerminal)
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If hUsers(UpdateBy) IsNot Nothing Then valueArray.Add("UpdateBy", hUsers(UpdateBy))
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then valueArray.Add("UpdateDate", UpdateDate)
                If Not String.IsNullOrEmpty(UpdateTerminal) Then valueArray.Add("UpdateTerminal", UpdateTerminal)

                ' A False result counts as an error without a log entry. Only exceptions reach the
                ' stop-or-skip rule below.
                If CCommand.ExecInsertOrUpdate("groupguesses", valueArray, CCommand.InsertOrUpdate.Insert, "") Then
                    cSucceed += 1
                Else
                    cError += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    cError += 1
                End If
            End Try

            lbStatus.Text = "Tabel : groupguesses. " & (i + 1).ToString("N0") & " of " & cMember.ToString("N0") & ". Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0")
            pbStatus.Value = (i + 1) / cMember * 100
            lbStatus.Refresh()
            Application.DoEvents()

        Next
        AddLog("End migration groupguesses")
        AddLog("groupguesses result. Inserted : " & cSucceed.ToString("N0") & ". Skipped : " & cSkipped.ToString("N0") & ". Error : " & cError.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Clears IsCancel and then runs the three steps in order. Each step returns at once if
    ''' IsCancel was set during an earlier one, so a cancel halts the rest of the chain. A stop on
    ''' error does not set IsCancel, so the later steps still run. MigrateTujuanKunjungan runs
    ''' before the guest migrations load their tujuan_kunjungan lookup. The closing message appears
    ''' in every case.
    ''' </summary>
    Private Sub btMigrateBukuTamu_Click(sender As System.Object, e As System.EventArgs) Handles btMigrateBukuTamu.Click
        IsCancel = False

        MigrateTujuanKunjungan()
        MigrateMemberGuesses()
        MigrateGroupGuesses()

        MsgBox("Migrasi Data Buku Tamu selesai", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Counts pelanggaran rows on the MySQL1 source. The current server type is saved first so the
    ''' connection used by other actions can be restored.
    ''' </summary>
    Private Sub LinkLabel8_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel8.LinkClicked

        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)

        ' The fallback "0" is used when the scalar yields nothing, and the result is converted
        ' implicitly to Integer.
        Dim Count As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM pelanggaran", "0")
        ' Only MySQL2 is restored. Any other earlier server type leaves the connection on MySQL1
        ' after this handler.
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)

        MsgBox("Jumlah Data Pelanggaran : " & Count.ToString("N0"), MsgBoxStyle.Information)
    End Sub
End Class
