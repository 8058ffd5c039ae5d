' Moves library member records and holidays from older databases into the MySQL target, and wires
' the form's buttons to start each migration. CCommand queries go to whichever server CConnection
' last selected, so every block picks its server (SetConnectionSql, SetConnectionMySQL1 or
' SetConnectionMySQL2) before querying, and the order of those calls decides where each query
' runs. The member source is read through its own SqlConnection, so the loop can switch CCommand
' to MySQL2 while the reader stays open. IsCancel, cbAppend and cbIsSkipError are shared across
' the migrations; lbStatus and pbStatus show progress and AddLog keeps a run log.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Streams each t_member row from MS SQL, newest REGISTERED_DATE first, maps it to a members
    ''' row, inserts it, then grants the new member every category in dt and every location in dtLk.
    ''' Any exception ends the whole run, because the Try wraps the loop; the message shows the MS
    ''' SQL query text.
    ''' </summary>
    Private Sub MigrateAnggotaSLA()
        IsCancel = False

        CConnection.SetConnectionMySQL2(False)
        ' Only categories 7 and 23 that already exist in the target are granted below; if neither
        ' exists, dt is empty and no category rows are written.
        Dim SQL As String = "SELECT ID FROM collectioncategorys WHERE ID IN(7,23)"
        Dim dt As DataTable = CCommand.ExecDataAdapter(SQL, False, False, Nothing)
        ' If location 1 is absent, dtLk is empty and members get no location rows.
        SQL = "SELECT ID FROM location_library WHERE ID=1"
        Dim dtLk As DataTable = CCommand.ExecDataAdapter(SQL, False, False, Nothing)


        ' In replace mode the two authorization tables, which hold Member_id values, are emptied
        ' before members, and all three AUTO_INCREMENT counters restart at 1, so new member IDs
        ' start from 1 again.
        If Not cbAppend.Checked Then
            lbStatus.Text = "Deleting existing data... Please Wait..."
            lbStatus.Refresh()

            CConnection.SetConnectionMySQL2(False)
            CCommand.ExecNonQuery("DELETE FROM memberloanauthorizecategory", Nothing)
            CCommand.ExecNonQuery("DELETE FROM memberloanauthorizelocation", Nothing)
            CCommand.ExecNonQuery("DELETE FROM members", Nothing)

            CCommand.ExecNonQuery("ALTER TABLE memberloanauthorizecategory AUTO_INCREMENT = 1", Nothing)
            CCommand.ExecNonQuery("ALTER TABLE memberloanauthorizelocation AUTO_INCREMENT = 1", Nothing)
            CCommand.ExecNonQuery("ALTER TABLE members AUTO_INCREMENT = 1", Nothing)
        End If

        AddLog("Start migration data anggota SLA")

        ' Every lookup is keyed by the lowercased name, so later lookups must pass lowercase text
        ' such as "mahasiswa"; Hashtable matching is case-sensitive and returns Nothing on a miss.
        Dim htIdentitasId As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM master_jenis_identitas")
        Dim htPendidikanId As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM master_pendidikan")
        Dim htPekerjaanId As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Pekerjaan),ID FROM master_pekerjaan")
        Dim htJenisPermohonanId As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM jenis_permohonan")
        ' GROUP BY collapses duplicate JenisAnggota names to one key each.
        Dim htanggotaId As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(JenisAnggota),ID FROM jenis_anggota GROUP BY JenisAnggota")
        Dim htStatusAnggotaId As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM status_anggota")
        ' alQuery is cleared and refilled for each member; alWhere carries only the MemberNo for
        ' the append check.
        Dim alQuery As New CTwoArraylist
        Dim alWhere As New CTwoArraylist
        ' Select MS SQL so the count below comes from the source; it is the denominator for the
        ' progress bar.
        CConnection.SetConnectionSql(False)

        Dim count As Integer = Integer.Parse(CCommand.ExecScalar("SELECT COUNT(*) FROM t_member", "0"))

        ' A dedicated connection keeps the reader independent of CCommand, which is switched to
        ' MySQL2 inside the loop.
        Dim conn As New SqlConnection(CConnection.ConnectionStringMsSQL)
        Dim cmd As New SqlCommand
        Try
            conn.Open()
            cmd.Connection = conn
            ' Columns are later read by name with GetOrdinal, which returns the first column with
            ' that name; with SELECT * the t_member columns come first, so MEMBER_ID and
            ' STUDENT_ID are read from t_member, not from t_mbr_photos or t_student.
            cmd.CommandText = "SELECT * FROM t_member " & _
                                "LEFT JOIN t_student ON t_member.STUDENT_ID=t_student.STUDENT_ID " & _
                                "LEFT JOIN t_program ON t_student.PROGRAM_CODE=t_program.PROGRAM_CODE " & _
                                "LEFT JOIN t_mbr_type ON t_member.MEMBER_TYPE=t_mbr_type.MEMBER_TYPE " & _
                                "LEFT JOIN t_operator ON t_member.OPERATOR_CODE=t_operator.OPERATOR_CODE " & _
                                "LEFT JOIN t_mbr_photos ON t_member.MEMBER_ID=t_mbr_photos.MEMBER_ID " & _
                                "ORDER BY REGISTERED_DATE DESC"

            Dim dr As SqlDataReader = cmd.ExecuteReader

            Dim iRow As Integer
            Dim iInsert, iSkip As Long
            iRow = 0
            IsCancel = False
            iInsert = 0 : iSkip = 0
            ' The loop stops when the reader runs out or IsCancel turns True; the flag can only
            ' change while Application.DoEvents lets the form handle events.
            While dr.Read And Not IsCancel
                Dim MemberNo As String = dr.GetValue(dr.GetOrdinal("MEMBER_ID")).ToString.Trim
                ' In append mode a member whose MemberNo already exists in members is counted as
                ' skipped and nothing is written for it, though progress still advances.
                If cbAppend.Checked Then
                    CConnection.SetConnectionMySQL2(False)
                    alWhere.Clear()
                    alWhere.Add("MemberNo", MemberNo)
                    Dim idCount As Integer = Integer.Parse(CCommand.ExecScalarWithParameter(alWhere, "SELECT COUNT(*) FROM members WHERE MemberNo = " & CConnection.ParameterSymbol & "MemberNo", "0"))
                    If idCount > 0 Then
                        iRow = iRow + 1
                        iSkip = iSkip + 1
                        lbStatus.Text = iRow & " of " & count & ". Inserted : " & iInsert & ", Skipped : " & iSkip
                        lbStatus.Refresh()
                        ' The percentage is the rows read over the t_member count, e.g. row 250 of
                        ' 1000 gives 25.
                        pbStatus.Value = (CInt((iRow / count) * 100))
                        Application.DoEvents()
                        Continue While
                    End If
                End If

                Dim FullName As String = dr.GetValue(dr.GetOrdinal("NAME")).ToString.Trim

                Dim PlaceOfBirth As String = dr.GetValue(dr.GetOrdinal("PERIOD")).ToString.Trim
                Dim DateOfBirth As DateTime
                ' A null birth date leaves DateOfBirth at its default, but the column is only
                ' added when the source value is not null, so that default is never written.
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("BIRTH_DATE"))) Then
                    DateOfBirth = dr.GetValue(dr.GetOrdinal("BIRTH_DATE"))
                End If


                Dim Address As String = dr.GetValue(dr.GetOrdinal("ADDRESS")).ToString.Trim
                Dim Phone As String = dr.GetValue(dr.GetOrdinal("PHONE")).ToString.Trim
                Dim PhoneNow As String = ""
                ' A number starting with "08" goes into NoHp and Phone becomes empty; e.g.
                ' "0812345" gives NoHp "0812345" and Phone "". Any other number stays in Phone and
                ' NoHp gets "".
                If Phone.StartsWith("08") Then
                    PhoneNow = Phone
                    Phone = ""
                End If
                ' ORG_POSTAL_CODE is written to InstitutionName and ORG_ADDRESS to
                ' InstitutionAddress further down.
                Dim InstitutionCode As String = dr.GetValue(dr.GetOrdinal("ORG_POSTAL_CODE")).ToString.Trim
                Dim InstitutionName As String = dr.GetValue(dr.GetOrdinal("ORG_ADDRESS")).ToString.Trim
                Dim InstitutionPhone As String = dr.GetValue(dr.GetOrdinal("ORG_PHONE")).ToString.Trim

                ' Only "MAHASISWA BIASA" is turned into the lowercase key "ktp / nik"; any other
                ' TYPE_NAME keeps its upper case, finds no lowercase key, and IdentityType_id
                ' falls back to 1.
                Dim strIdentitas As String = dr.GetValue(dr.GetOrdinal("TYPE_NAME")).ToString.Trim
                If strIdentitas = "MAHASISWA BIASA" Then
                    strIdentitas = "ktp / nik"
                End If
                Dim IdentityNo As String = dr.GetValue(dr.GetOrdinal("STUDENT_ID")).ToString.Trim

                ' TYPE_NAME is compared exactly after trimming and mapped to a master_pekerjaan
                ' key; e.g. "ABRI" and "POLISI" both become "tni/polri". Anything not listed
                ' becomes "lainnya". If the key is missing from htPekerjaanId, Job_id is left out
                ' of the insert.
                Dim JobNames As String = dr.GetValue(dr.GetOrdinal("TYPE_NAME")).ToString.Trim
                Dim JobId As String = ""
                Dim JobLainnya As String = ""
                If JobNames = "MAHASISWA BIASA" Then
                    JobId = "mahasiswa"
                ElseIf JobNames = "MAHASISWA SKRIPSI" Then
                    JobId = "mahasiswa"
                ElseIf JobNames = "PEGAWAI NEGERI" Then
                    JobId = "pegawai negeri"
                ElseIf JobNames = "ABRI" Then
                    JobId = "tni/polri"
                ElseIf JobNames = "WIRASWASTA" Then
                    JobId = "wiraswasta"
                ElseIf JobNames = "STAF PENGAJAR" Then
                    JobId = "dosen"
                ElseIf JobNames = "SWASTA" Then
                    JobId = "pegawai swasta"
                ElseIf JobNames = "POLISI" Then
                    JobId = "tni/polri"
                ElseIf JobNames = "PELAJAR" Then
                    JobId = "pelajar"
                ElseIf JobNames = "(PELAJAR)" Then
                    JobId = "pelajar"
                ElseIf JobNames = "PNS" Then
                    JobId = "pegawai negeri"
                ElseIf JobNames = "PENGUSAHA" Then
                    JobId = "wiraswasta"
                Else
                    JobId = "lainnya"
                    JobLainnya = JobId
                End If

                Dim RegisterDate As DateTime
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("REGISTERED_DATE"))) Then
                    RegisterDate = dr.GetValue(dr.GetOrdinal("REGISTERED_DATE"))
                End If

                Dim EndDate As DateTime
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("VALID_UNTIL"))) Then
                    EndDate = dr.GetValue(dr.GetOrdinal("VALID_UNTIL"))
                End If

                Dim CardNo As String = dr.GetValue(dr.GetOrdinal("MEMBER_ID")).ToString.Trim
                Dim PermohonanName As String = "baru"

                ' Member type comes from the same TYPE_NAME; this chain also accepts plain
                ' "MAHASISWA", and anything unlisted, "ABRI" for example, becomes "umum".
                Dim JenisAnggota As String = "umum"
                Dim JenisAnggotaNow As String = "umum"
                If JobNames = "MAHASISWA BIASA" Then
                    JenisAnggota = "mahasiswa"
                    JenisAnggotaNow = "mahasiswa"
                ElseIf JobNames = "MAHASISWA SKRIPSI" Then
                    JenisAnggota = "mahasiswa"
                    JenisAnggotaNow = "mahasiswa"
                ElseIf JobNames = "STAF PENGAJAR" Then
                    JenisAnggota = "dosen"
                    JenisAnggotaNow = "dosen"
                ElseIf JobNames = "SWASTA" Then
                    JenisAnggota = "karyawan"
                    JenisAnggotaNow = "karyawan"
                ElseIf JobNames = "MAHASISWA" Then
                    JenisAnggota = "mahasiswa"
                    JenisAnggotaNow = "mahasiswa"
                ElseIf JobNames = "PELAJAR" Then
                    JenisAnggota = "pelajar"
                    JenisAnggotaNow = "pelajar"
                ElseIf JobNames = "(PELAJAR)" Then
                    JenisAnggota = "pelajar"
                    JenisAnggotaNow = "pelajar"
                ElseIf JobNames = "PNS" Then
                    JenisAnggota = "pns"
                    JenisAnggotaNow = "pns"
                Else
                    JenisAnggota = "umum"
                    JenisAnggotaNow = "umum"
                End If
                'STATUS A = aktif , nonaktif selain itu
                Dim StatusAnggota As String = If(dr.GetValue(dr.GetOrdinal("STATUS")).ToString.Trim = "A", "aktif", "nonaktif")
                Dim StatusAnggotaNow As String = If(dr.GetValue(dr.GetOrdinal("STATUS")).ToString.Trim = "A", "aktif", "nonaktif")
                Dim PostalCode As String = dr.GetValue(dr.GetOrdinal("POSTAL_CODE")).ToString.Trim
                ' HandPhone is a fixed "0".
                Dim HandPhone As String = "0"

                Dim OperatorMember As String = dr.GetValue(dr.GetOrdinal("OPERATOR_NAME")).ToString.Trim
                Dim CreateDate As DateTime
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))) Then
                    CreateDate = dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))
                End If

                ' "(SLA member)" marks the terminal on the member row and on both kinds of
                ' authorization rows.
                Dim CreateTerminal As String = "(SLA member)"
                Dim UpdateBy As String = dr.GetValue(dr.GetOrdinal("OPERATOR_NAME")).ToString.Trim
                Dim UpdateDate As DateTime
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))) Then
                    UpdateDate = dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))
                End If

                Dim UpdateTerminal As String = "(SLA member)"

                ' Optional columns are only added when the source value is not null or the lookup
                ' finds an ID, so a miss leaves that column out of the insert rather than writing
                ' a null.
                alQuery.Clear()
                alQuery.Add("MemberNo", MemberNo)
                alQuery.Add("FullName", FullName)

                alQuery.Add("PlaceOfBirth", PlaceOfBirth)
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("BIRTH_DATE"))) Then
                    alQuery.Add("DateOfBirth", DateOfBirth)
                End If

                alQuery.Add("Address", Address)
                ' The one source address fills both Address and AddressNow.
                alQuery.Add("AddressNow", Address)

                alQuery.Add("Phone", Phone)
                alQuery.Add("InstitutionName", InstitutionCode)

                alQuery.Add("InstitutionAddress", InstitutionName)

                alQuery.Add("InstitutionPhone", InstitutionPhone)

                ' An identity type missing from master_jenis_identitas falls back to ID 1.
                If Not htIdentitasId(strIdentitas) Is Nothing Then
                    alQuery.Add("IdentityType_id", htIdentitasId(strIdentitas))
                Else
                    alQuery.Add("IdentityType_id", 1)
                End If
                alQuery.Add("IdentityNo", IdentityNo)
                If Not htPekerjaanId(JobId) Is Nothing Then
                    alQuery.Add("Job_id", htPekerjaanId(JobId))
                End If

                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("REGISTERED_DATE"))) Then
                    alQuery.Add("RegisterDate", RegisterDate)
                End If
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("VALID_UNTIL"))) Then
                    alQuery.Add("EndDate", EndDate)
                End If

                ' Every migrated member is filed under the "baru" request type, if that key
                ' exists.
                If Not htJenisPermohonanId(PermohonanName) Is Nothing Then
                    alQuery.Add("JenisPermohonan_id", htJenisPermohonanId(PermohonanName))
                End If
                If Not htanggotaId(JenisAnggota) Is Nothing Then
                    alQuery.Add("JenisAnggota_id", htanggotaId(JenisAnggota))
                End If
                If Not htStatusAnggotaId(StatusAnggota) Is Nothing Then
                    alQuery.Add("StatusAnggota_id", htStatusAnggotaId(StatusAnggota))
                End If
                alQuery.Add("NoHp", PhoneNow)
                ' Registration fee is always marked as paid.
                alQuery.Add("IsLunasBiayaPendaftaran", 1)

                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))) Then
                    alQuery.Add("CreateDate", CreateDate)
                End If
                alQuery.Add("CreateTerminal", CreateTerminal)

                ' UpdateDate also comes from ENTRY_DATE, so a migrated member has the same create
                ' and update date.
                If Not IsDBNull(dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))) Then
                    alQuery.Add("UpdateDate", UpdateDate)
                End If
                alQuery.Add("UpdateTerminal", UpdateTerminal)
                ' Needed in replace mode, where the last selection was MS SQL at the count; in
                ' append mode it repeats the selection made for the existence check.
                CConnection.SetConnectionMySQL2(False)
                ' When the insert reports failure, the member counts as neither inserted nor
                ' skipped, but iRow still advances.
                If CCommand.ExecInsertOrUpdate("members", alQuery, CCommand.InsertOrUpdate.Insert, "") Then

                    ' The new member's ID is read as MAX(ID) right after the insert, so the
                    ' inserted row must hold the highest ID in members at that moment.
                    Dim MemberId As String = CCommand.ExecScalar("SELECT MAX(ID) FROM members", "")
                    'proses insert member loan category
                    Dim alQueryCategory As New CTwoArraylist
                    ' One authorization row per category found earlier; with both 7 and 23
                    ' present, each member gets two rows.
                    For rowCategory As Integer = 0 To dt.Rows.Count - 1
                        alQueryCategory.Clear()
                        alQueryCategory.Add("Member_id", MemberId)
                        alQueryCategory.Add("CategoryLoan_id", dt.Rows(rowCategory)(0))
                        If Not IsDBNull(dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))) Then alQueryCategory.Add("CreateDate", CreateDate)
                        alQueryCategory.Add("CreateTerminal", CreateTerminal)
                        CCommand.ExecInsertOrUpdate("memberloanauthorizecategory", alQueryCategory, CCommand.InsertOrUpdate.Insert, "")
                    Next
                    'proses insert member loan location
                    Dim alQueryLoanLoc As New CTwoArraylist
                    ' Same pattern for loan locations, linking each member to each location in
                    ' dtLk.
                    For rowLoanLoc As Integer = 0 To dtLk.Rows.Count - 1
                        alQueryLoanLoc.Clear()
                        alQueryLoanLoc.Add("LocationLoan_id", dtLk.Rows(rowLoanLoc)(0))
                        alQueryLoanLoc.Add("Member_id", MemberId)
                        If Not IsDBNull(dr.GetValue(dr.GetOrdinal("ENTRY_DATE"))) Then alQueryLoanLoc.Add("CreateDate", CreateDate)
                        alQueryLoanLoc.Add("CreateTerminal", CreateTerminal)
                        CCommand.ExecInsertOrUpdate("memberloanauthorizelocation", alQueryLoanLoc, CCommand.InsertOrUpdate.Insert, "")
                    Next

                    iInsert = iInsert + 1
                    Application.DoEvents()


                End If
                ' Reached for inserted and failed rows alike; skipped rows update progress in
                ' their own branch.
                iRow = iRow + 1

                lbStatus.Text = iRow & " of " & count & ". Inserted : " & iInsert & ", Skipped : " & iSkip

                lbStatus.Refresh()
                pbStatus.Value = (CInt((iRow / count) * 100))

            End While
            ' The reader is closed before logging; on an exception, closing the connection in
            ' Finally releases it.
            dr.Close()

            ' The last status line, with the inserted and skipped totals, becomes the log summary.
            AddLog(lbStatus.Text)

        Catch ex As SqlException
            CUtil.RaiseMessage(ex.Message & vbNewLine & cmd.CommandText & vbNewLine)
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message & vbNewLine & cmd.CommandText & vbNewLine)
        Finally
            ' Runs after success or a reported error, so the MS SQL connection is always released.
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies holidays from the MySQL1 database into MySQL2. It returns at once if IsCancel is
    ''' already set on entry. Source rows are loaded fully into a DataTable before MySQL2 is
    ''' selected for all writes. A row whose date already exists in the target is skipped in both
    ''' modes, so in replace mode a second source row with the same date is skipped too.
    ''' </summary>
    Private Sub MigrateHolidays()
        If IsCancel Then
            Return
        End If
        AddLog("Start migration holidays")
        CConnection.SetConnectionMySQL1(False)
        Dim SQL As String = "SELECT * FROM holidays"
        Dim dt As DataTable = CCommand.ExecDataAdapter(SQL, False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)
        ' In replace mode every target holiday is deleted first; unlike the member migration, no
        ' AUTO_INCREMENT reset is needed, because source IDs are copied as they stand.
        If Not cbAppend.Checked Then
            AddLog("Start Deleting holidays")
            CCommand.ExecNonQuery("DELETE FROM holidays", Nothing)
            AddLog("End Deleting holidays")
        End If

        ' User names are keyed in lowercase, which is why CreateBy and UpdateBy are lowercased
        ' before lookup.
        Dim htUserId As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim alQuery As New CTwoArraylist
        Dim alWhere As New CTwoArraylist

        Dim Count2 As Integer = dt.Rows.Count
        Dim iInsert As Integer = 0
        Dim iSkip As Integer = 0
        Dim iError As Integer = 0
        ' IsCancel is checked at the top of each row and can only change during the DoEvents calls
        ' below.
        For row As Integer = 0 To dt.Rows.Count - 1
            If IsCancel Then
                Exit For
            End If
            Try
                Dim CreateBy As String
                Dim CreateDate As String
                Dim CreateTerminal As String
                Dim UpdateBy As String
                Dim UpdateDate As String
                Dim UpdateTerminal As String

                'Id 
                Dim id As String = dt.Rows(row)("ID").ToString

                'Date of Holidays
                Dim Dates As String = dt.Rows(row)("Dates").ToString

                ' CDate parses the DataTable's text form under the current culture, and the
                ' yyyy-MM-dd format drops any time part, so comparison and insert use the date
                ' alone.
                If Not String.IsNullOrEmpty(Dates) Then
                    Dates = String.Format("{0:yyyy-MM-dd}", CDate(Dates))
                End If

                'Name of Holidays
                Dim Names As String = dt.Rows(row)("Names").ToString

                'Create By
                CreateBy = dt.Rows(row)("CreateBy").ToString.ToLower
                CreateDate = dt.Rows(row)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                CreateTerminal = dt.Rows(row)("CreateTerminal").ToString

                'Update By
                UpdateBy = dt.Rows(row)("UpdateBy").ToString.ToLower
                UpdateDate = dt.Rows(row)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                UpdateTerminal = dt.Rows(row)("UpdateTerminal").ToString

                alWhere.Clear()
                alWhere.Add("Dates", Dates)
                ' Duplicate detection is by date, not by ID: an empty result means no holiday has
                ' that date yet.
                Dim exist As String = CCommand.ExecScalarWithParameter(alWhere, "SELECT ID FROM holidays WHERE Dates = " & CConnection.ParameterSymbol & "Dates", "")


                ' A skipped row updates progress itself because Continue For bypasses the update
                ' at the end of the loop.
                If Not String.IsNullOrEmpty(exist) Then
                    iSkip = iSkip + 1
                    lbStatus.Text = "Tabel : holidays. " & (row + 1).ToString("N0") & " of " & Count2.ToString("N0") & ". Inserted : " & iInsert.ToString("N0") & ". Skipped : " & iSkip.ToString("N0") & ". Error : " & iError.ToString("N0")
                    pbStatus.Value = (CInt(((row + 1) / Count2) * 100))
                    lbStatus.Refresh()
                    Application.DoEvents()
                    Continue For
                End If
                alQuery.Clear()

                ' The source ID is written as is, so target IDs match the source.
                alQuery.Add("ID", id)

                If Not String.IsNullOrEmpty(Dates) Then
                    alQuery.Add("Dates", Dates)
                End If
                alQuery.Add("Names", Names)

                ' CreateBy and UpdateBy are only written when the user name exists in the target
                ' users table; otherwise the column is left out.
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If htUserId(CreateBy) IsNot Nothing Then
                        alQuery.Add("CreateBy", htUserId(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    alQuery.Add("CreateDate", CreateDate)
                End If

                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    alQuery.Add("CreateTerminal", CreateTerminal)
                End If

                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If htUserId(UpdateBy) IsNot Nothing Then
                        alQuery.Add("UpdateBy", htUserId(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    alQuery.Add("UpdateDate", UpdateDate)
                End If

                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    alQuery.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' An insert that returns False counts as an error without stopping the loop.
                If CCommand.ExecInsertOrUpdate("holidays", alQuery, CCommand.InsertOrUpdate.Insert, "") Then
                    iInsert = iInsert + 1
                Else
                    iError = iError + 1
                End If
            Catch ex As Exception
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    iError = iError + 1
                End If
            End Try

            lbStatus.Text = "Tabel : holidays. " & (row + 1).ToString("N0") & " of " & Count2.ToString("N0") & ". Inserted : " & iInsert.ToString("N0") & ". Skipped : " & iSkip.ToString("N0") & ". Error : " & iError.ToString("N0")
            ' Progress uses row + 1 over the source count, e.g. row 9 of 40 gives 25; with no
            ' source rows the loop never runs, so there is no division by zero.
            pbStatus.Value = (CInt(((row + 1) / Count2) * 100))
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration holidays")

        ' The summary adds inserted, skipped and error totals to the log after the loop ends,
        ' whether it finished or stopped early.
        AddLog("holidays result. Inserted : " & iInsert.ToString("N0") & ". Skipped : " & iSkip.ToString("N0") & ". Error : " & iError.ToString("N0"))
    End Sub

    ''' <summary>
    ''' IsCancel is reset so a cancel from an earlier run does not stop this one; the finished
    ''' message appears even after a cancel.
    ''' </summary>
    Private Sub btMigrateLokasiPerpustakaan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btMigrateLokasiPerpustakaan.Click
        IsCancel = False
        MigrateLocationLibrary()
        MsgBox("Migrasi Lokasi Perpustakaan selesai", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Counts locationloan rows on MySQL1, then switches back to MySQL2 only if that was the
    ''' previous server; any other previous server leaves MySQL1 selected.
    ''' </summary>
    Private Sub LinkLabel13_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel13.LinkClicked
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        Dim count As Integer = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM locationloan", "0"))
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)
        MsgBox("Jumlah Data Lokasi Perpustakaan : " & count.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    Private Sub SettingKoleksiSLAMsSQLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingKoleksiSLAMsSQLToolStripMenuItem.Click

    End Sub

    ''' <summary>
    ''' Tests the MS SQL source; CCommand stays pointed at MS SQL afterwards, and on failure the
    ''' message includes CApplication.CurrentErrorMessage.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        CConnection.SetConnectionSql(False)
        If CCommand.TestConnection() Then
            MsgBox("Koneksi berhasil", MsgBoxStyle.Information)
        Else
            MsgBox("Koneksi gagal!" & ControlChars.CrLf & CApplication.CurrentErrorMessage, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Each migration button below follows the same pattern: clear IsCancel, run one migration on
    ''' the UI thread, then show a completion message.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        IsCancel = False
        MigrateMemberGuessesSLA()
        MsgBox("Migrasi Data Buku Tamu SLA selesai", MsgBoxStyle.Information)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        IsCancel = False
        MigrateMemberOnlineSLA()
        MsgBox("Migrasi Data Anggota Online SLA selesai", MsgBoxStyle.Information)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        IsCancel = False
        MigrateUpdateCallnumberKoleksiSLA()
        MsgBox("Migrasi Update CallNumber Koleksi SLA selesai", MsgBoxStyle.Information)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        IsCancel = False
        MigratePeminjamanSLA()
        MsgBox("Migrasi Pengembalian dan Peminjaman SLA selesai", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Runs the member migration defined above in this file.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        IsCancel = False
        MigrateAnggotaSLA()
        MsgBox("Migrasi Data Anggota SLA selesai", MsgBoxStyle.Information)
    End Sub


End Class
