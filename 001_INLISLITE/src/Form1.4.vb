' Copies library member records, and each member's loan permissions by collection category and by
' location, from the database behind the first MySQL connection into the one behind the second,
' then offers a button that runs every migration in sequence. Every migrate method follows the
' same order. It switches to the target connection to load name-to-ID lookup tables, switches to
' the source connection to read all rows into a DataTable, then switches back to insert row by
' row. CCommand always works on whichever connection was set last, so the order of the
' SetConnection calls is what decides where each query runs. IsCancel, cbAppend and cbIsSkipError
' are shared by all the methods and control stopping, append mode and error handling.
Imports MySql.Data.MySqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Member"
#End Region

    ''' <summary>
    ''' Migrates members. Text values from the source are turned into target IDs by matching
    ''' lowercased names, and a value with no match leaves that column out of the insert, except for
    ''' identity type.
    ''' </summary>
    Private Sub MigrateMembers()
        ' A cancel set by an earlier step makes this step do nothing, so a run that has been
        ' stopped stays stopped.
        If IsCancel = True Then
            Return
        End If

        AddLog("Start migration members")

        ' The delete and all the lookups below must run against the target, so the target
        ' connection is selected first.
        CConnection.SetConnectionMySQL2(False)

        ' When append mode is off, the target members table is emptied and every source row is
        ' then inserted fresh. When it is on, existing rows are kept and matched by MemberNo
        ' further down.
        If cbAppend.Checked = False Then
            AddLog("Start Deleting members")
            CCommand.ExecNonQuery("DELETE FROM members", Nothing)
            AddLog("End Deleting members")
        End If

        ' Each Hashtable maps a lowercased name to its target ID. Hashtable string keys are
        ' case-sensitive, so the source values are lowercased before every lookup, and a missing
        ' key returns Nothing.
        Dim MasterJenisIdentitasInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM master_jenis_identitas")
        Dim MasterPendidikanInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM master_pendidikan")
        Dim AgamaInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM agama")
        Dim MasterPekerjaanInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Pekerjaan),ID FROM master_pekerjaan")
        Dim JenisPermohonanInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM jenis_permohonan")
        ' GROUP BY collapses repeated JenisAnggota names, so each name is one key in the table.
        Dim JenisAnggotaInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(JenisAnggota),ID FROM jenis_anggota GROUP BY JenisAnggota")
        Dim StatusAnggotaInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Nama),ID FROM status_anggota")
        Dim UsersInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim BranchsInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM branchs")

        ' The lookups are built before switching, because after this line queries go to the source
        ' database.
        CConnection.SetConnectionMySQL1(False)

        ' The LEFT JOIN keeps members that have no matching branch. Their BranchName is empty, so
        ' the branch lookup misses and Branch_id is left out.
        Dim dt As DataTable = CCommand.ExecDataAdapter("SELECT members.*,branchs.Name as BranchName FROM members LEFT JOIN branchs ON members.Branch_id = branchs.ID", False, False, Nothing)

        ' This switches back to the target for the column check and for every write in the loop.
        CConnection.SetConnectionMySQL2(False)
        ' The scalar falls back to "0" when SHOW COLUMNS returns no row, and the converted result
        ' decides whether the PhotoURL column has to be added.
        Dim IsPhotoURLExists As Boolean = CUtil.ConvertToBoolean(CCommand.ExecScalar("SHOW COLUMNS FROM `members` LIKE 'PhotoURL'", "0"))
        If IsPhotoURLExists = False Then
            AddLog("Publikasi Column on PhotoURL doesn't exists")
            AddLog("Start creating PhotoURL Column")

            ' The column is added before the loop because every insert below sends a PhotoURL
            ' value.
            If CCommand.ExecNonQuery("ALTER TABLE `members` ADD COLUMN `PhotoURL` VARCHAR(255) NULL AFTER `TanggalBebasPustaka`", Nothing) = True Then
                AddLog("End creating Publikasi Column")
            Else
                AddLog("Failed creating PhotoURL Column")
            End If
        End If

        ' param1 holds the column values for one insert. param2 holds the parameters for the
        ' MemberNo lookup and the ID update in append mode. Both are reused and cleared on each
        ' pass.
        Dim param1 As CTwoArraylist = New CTwoArraylist
        Dim param2 As CTwoArraylist = New CTwoArraylist

        Dim cDT As Integer = dt.Rows.Count
        Dim InsertedRowCount As Integer = 0
        Dim SkippedRowCount As Integer = 0
        Dim ErrorRowCount As Integer = 0

        ' The loop runs only when cDT is at least 1, so the progress divisions by cDT below never
        ' divide by zero.
        For i As Integer = 0 To cDT - 1
            ' IsCancel is checked once per row, so a cancel takes effect between rows and never
            ' partway through one.
            If IsCancel = True Then
                Exit For
            End If

            Dim MemberId As String

            Try

                MemberId = dt.Rows(i)("ID").ToString()
                Dim MemberNo As String = dt.Rows(i)("MemberNo").ToString()
                Dim fullname As String = dt.Rows(i)("Fullname").ToString()
                Dim placeofbirth As String = dt.Rows(i)("PlaceOfBirth").ToString()
                Dim dateofbirth As String = dt.Rows(i)("DateOfBirth").ToString()
                If String.IsNullOrEmpty(dateofbirth) = False Then
                    ' CDate parses the text with the current culture and the format gives a MySQL
                    ' date. For example, a value read as 17/05/1990 becomes 1990-05-17. Text that
                    ' cannot be parsed throws, and the Catch below handles it.
                    dateofbirth = String.Format("{0:yyyy-MM-dd}", CDate(dateofbirth))
                End If
                Dim Address As String = dt.Rows(i)("Address").ToString()
                Dim AddressNow As String = dt.Rows(i)("AddressNow").ToString()
                Dim phone As String = dt.Rows(i)("Phone").ToString()
                Dim InstitutionName As String = dt.Rows(i)("InstitutionName").ToString()
                Dim InstitutionAddress As String = dt.Rows(i)("InstitutionAddress").ToString()
                Dim InstitutionPhone As String = dt.Rows(i)("InstitutionPhone").ToString()
                ' The code lowercases here to match the lowercased keys of the lookup tables.
                Dim IdentityType As String = dt.Rows(i)("IdentityType").ToString().ToLower()
                Dim IdentityNo As String = dt.Rows(i)("IdentityNo").ToString()
                Dim EducationLevel As String = dt.Rows(i)("EducationLevel").ToString().ToLower()
                Dim Religion As String = dt.Rows(i)("Religion").ToString().ToLower()
                Dim sex As String = dt.Rows(i)("Sex").ToString().ToLower()
                Dim MaritalStatus As String = dt.Rows(i)("MaritalStatus").ToString().ToLower()
                Dim JobName As String = dt.Rows(i)("JobName").ToString().ToLower()
                Dim RegisterDate As String = dt.Rows(i)("RegisterDate").ToString()
                If String.IsNullOrEmpty(RegisterDate) = False Then
                    RegisterDate = String.Format("{0:yyyy-MM-dd}", CDate(RegisterDate))
                End If
                Dim EndDate As String = dt.Rows(i)("EndDate").ToString()
                If String.IsNullOrEmpty(EndDate) = False Then
                    EndDate = String.Format("{0:yyyy-MM-dd}", CDate(EndDate))
                End If
                Dim MotherMaidenName As String = dt.Rows(i)("MotherMaidenName").ToString()
                Dim email As String = dt.Rows(i)("Email").ToString()
                Dim JenisPermohonan As String = dt.Rows(i)("JenisPermohonan").ToString().ToLower()
                Dim JenisAnggota As String = dt.Rows(i)("JenisAnggota").ToString().ToLower()
                Dim StatusAnggota As String = dt.Rows(i)("StatusAnggota").ToString().ToLower()
                ' English status words are translated into the names used in the target's
                ' status_anggota table so the lookup can find them. For example, "notactive"
                ' becomes "nonaktif". Any other value passes through unchanged.
                If StatusAnggota = "new" Then
                    StatusAnggota = "baru"
                ElseIf StatusAnggota = "pending" Then
                    StatusAnggota = "menunggu"
                ElseIf StatusAnggota = "active" Then
                    StatusAnggota = "aktif"
                ElseIf StatusAnggota = "notactive" Then
                    StatusAnggota = "nonaktif"
                ElseIf StatusAnggota = "suspend" Then
                    StatusAnggota = "suspend"
                End If

                Dim Handphone As String = dt.Rows(i)("Handphone").ToString()
                Dim CreateBy As String = dt.Rows(i)("CreateBy").ToString().ToLower()
                Dim CreateDate As String = dt.Rows(i)("CreateDate").ToString()
                If String.IsNullOrEmpty(CreateDate) = False Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                Dim CreateTerminal As String = dt.Rows(i)("CreateTerminal").ToString()
                Dim UpdateBy As String = dt.Rows(i)("UpdateBy").ToString().ToLower()
                Dim UpdateDate As String = dt.Rows(i)("UpdateDate").ToString()
                If String.IsNullOrEmpty(UpdateDate) = False Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                Dim UpdateTerminal As String = dt.Rows(i)("UpdateTerminal").ToString()
                Dim NoHp As String = dt.Rows(i)("NoHp").ToString()
                Dim NamaDarurat As String = dt.Rows(i)("NamaDarurat").ToString()
                Dim TelpDarurat As String = dt.Rows(i)("TelpDarurat").ToString()
                Dim AlamatDarurat As String = dt.Rows(i)("AlamatDarurat").ToString()
                Dim StatusHubunganDarurat As String = dt.Rows(i)("StatusHubunganDarurat").ToString()
                Dim City As String = dt.Rows(i)("City").ToString()
                Dim Province As String = dt.Rows(i)("Province").ToString()
                Dim CityNow As String = dt.Rows(i)("CityNow").ToString()
                Dim ProvinceNow As String = dt.Rows(i)("ProvinceNow").ToString()
                Dim BranchName As String = dt.Rows(i)("BranchName").ToString().ToLower()

                ' In append mode a member whose MemberNo already exists in the target is counted
                ' as skipped and is not inserted again.
                If cbAppend.Checked = True Then
                    param2.Clear()
                    param2.Add("MemberNo", MemberNo)

                    ' The empty-string default means "no such MemberNo", and that case falls
                    ' through to a normal insert.
                    Dim ExistingMemberId As String = CCommand.ExecScalarWithParameter(param2, "SELECT ID FROM members WHERE MemberNo = " & CConnection.ParameterSymbol & "MemberNo", "")

                    If String.IsNullOrEmpty(ExistingMemberId) = False Then
                        ' The IDs are compared as numbers, so "0042" and "42" count as equal. Text
                        ' that is not numeric throws into the Catch. When they differ, the target
                        ' row takes the source ID, so later rows that carry the source Member_id
                        ' point to it.
                        If Double.Parse(ExistingMemberId) <> Double.Parse(MemberId) Then
                            param2.Add("ID", MemberId)
                            CCommand.ExecNonQuery("Update Members SET ID = " & CConnection.ParameterSymbol & "ID WHERE MemberNo = " & CConnection.ParameterSymbol & "MemberNo", param2)
                        End If

                        SkippedRowCount += 1

                        ' The progress update is repeated here because Continue For jumps past the
                        ' shared update at the end of the loop body.
                        lbStatus.Text = "Tabel : members. " & (i + 1).ToString("N0") & " of " & cDT.ToString("N0") & ". Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0")
                        ' In VB, / is floating-point division, and the result is converted to the
                        ' Integer progress value. For example, with i = 0 and cDT = 3, 33.33 gives
                        ' 33.
                        pbStatus.Value = ((i + 1) / cDT) * 100
                        lbStatus.Refresh()

                        ' Pending UI messages are processed here, which keeps the form responsive
                        ' and lets a UI event change IsCancel before the next row.
                        Application.DoEvents()

                        Continue For
                    End If
                End If

                param1.Clear()

                param1.Add("ID", MemberId)
                param1.Add("MemberNo", MemberNo)
                param1.Add("Fullname", fullname)
                param1.Add("PlaceOfBirth", placeofbirth)
                ' An empty date is left out of the insert entirely, so no empty string reaches the
                ' date column. The same holds for the other optional fields below.
                If String.IsNullOrEmpty(dateofbirth) = False Then
                    param1.Add("DateOfBirth", dateofbirth)
                End If
                param1.Add("Address", Address)
                param1.Add("AddressNow", AddressNow)
                param1.Add("Phone", phone)
                param1.Add("InstitutionName", InstitutionName)
                param1.Add("InstitutionAddress", InstitutionAddress)
                param1.Add("InstitutionPhone", InstitutionPhone)

                ' An unknown identity type falls back to ID 1. Every other unmatched lookup in
                ' this method drops its column instead.
                If Not MasterJenisIdentitasInlisLite(IdentityType) Is Nothing Then
                    param1.Add("IdentityType_id", MasterJenisIdentitasInlisLite(IdentityType))
                Else
                    param1.Add("IdentityType_id", 1)
                End If

                param1.Add("IdentityNo", IdentityNo)

                If Not MasterPendidikanInlisLite(EducationLevel) Is Nothing Then
                    param1.Add("EducationLevel_id", MasterPendidikanInlisLite(EducationLevel))
                End If

                If Not AgamaInlisLite(Religion) Is Nothing Then
                    param1.Add("Agama_id", AgamaInlisLite(Religion))
                End If

                ' Sex matches either the full word or its first letter: "laki-laki" or "l" gives 1
                ' and "perempuan" or "p" gives 2. Anything else leaves Sex_id out.
                If sex = "laki-laki" OrElse sex = "l" Then
                    param1.Add("Sex_id", 1)
                ElseIf sex = "perempuan" OrElse sex = "p" Then
                    param1.Add("Sex_id", 2)
                End If

                ' Only these two exact lowercased phrases are mapped. Any other marital status
                ' leaves the column out.
                If MaritalStatus = "belum menikah" Then
                    param1.Add("MaritalStatus_id", 1)
                ElseIf MaritalStatus = "menikah" Then
                    param1.Add("MaritalStatus_id", 2)
                End If

                If Not MasterPekerjaanInlisLite(JobName) Is Nothing Then
                    param1.Add("Job_id", MasterPekerjaanInlisLite(JobName))
                End If

                If String.IsNullOrEmpty(RegisterDate) = False Then
                    param1.Add("RegisterDate", RegisterDate)
                End If

                If String.IsNullOrEmpty(EndDate) = False Then
                    param1.Add("EndDate", EndDate)
                End If

                param1.Add("MotherMaidenName", MotherMaidenName)
                param1.Add("Email", email)

                If Not JenisPermohonanInlisLite(JenisPermohonan) Is Nothing Then
                    param1.Add("JenisPermohonan_id", JenisPermohonanInlisLite(JenisPermohonan))
                End If

                If Not JenisAnggotaInlisLite(JenisAnggota) Is Nothing Then
                    param1.Add("JenisAnggota_id", JenisAnggotaInlisLite(JenisAnggota))
                End If

                If Not StatusAnggotaInlisLite(StatusAnggota) Is Nothing Then
                    param1.Add("StatusAnggota_id", StatusAnggotaInlisLite(StatusAnggota))
                End If

                If Not BranchsInlisLite(BranchName) Is Nothing Then
                    param1.Add("Branch_id", BranchsInlisLite(BranchName))
                End If

                param1.Add("City", City)
                param1.Add("Province", Province)
                param1.Add("CityNow", CityNow)
                param1.Add("ProvinceNow", ProvinceNow)
                param1.Add("NoHp", NoHp)
                param1.Add("NamaDarurat", NamaDarurat)
                param1.Add("TelpDarurat", TelpDarurat)
                param1.Add("AlamatDarurat", AlamatDarurat)
                param1.Add("StatusHubunganDarurat", StatusHubunganDarurat)
                ' Every migrated member is stored with this flag set to 1, whatever the source
                ' held.
                param1.Add("IsLunasBiayaPendaftaran", 1)
                ' The photo name is built from the source ID. For example, ID 42 gives "42.jpg".
                param1.Add("PhotoURL", MemberId & ".jpg")
                ' CreateBy and UpdateBy hold user names in the source. They are stored as target
                ' user IDs, and a name with no matching user is dropped.
                If String.IsNullOrEmpty(CreateBy) = False Then
                    If Not UsersInlisLite(CreateBy) Is Nothing Then
                        param1.Add("CreateBy", UsersInlisLite(CreateBy))
                    End If
                End If
                If String.IsNullOrEmpty(CreateDate) = False Then
                    param1.Add("CreateDate", CreateDate)
                End If
                If String.IsNullOrEmpty(CreateTerminal) = False Then
                    param1.Add("CreateTerminal", CreateTerminal)
                End If
                If String.IsNullOrEmpty(UpdateBy) = False Then
                    If Not UsersInlisLite(UpdateBy) Is Nothing Then
                        param1.Add("UpdateBy", UsersInlisLite(UpdateBy))
                    End If
                End If
                If String.IsNullOrEmpty(UpdateDate) = False Then
                    param1.Add("UpdateDate", UpdateDate)
                End If
                If String.IsNullOrEmpty(UpdateTerminal) = False Then
                    param1.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' A False result counts as an error and the loop goes on. Only an exception can
                ' stop the loop, in the Catch below.
                If CCommand.ExecInsertOrUpdate("members", param1, CCommand.InsertOrUpdate.Insert, "") = True Then
                    InsertedRowCount += 1
                Else
                    ErrorRowCount += 1
                End If

            Catch ex As Exception
                ' The message is always logged. When skip-error is off, a dialog is shown and the
                ' loop ends, leaving the remaining rows unmigrated. The summary logs below still
                ' run.
                AddLog(ex.Message)

                If cbIsSkipError.Checked = False Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    ' Exit For also skips the progress update, so the bar stays at the last
                    ' completed row.
                    Exit For
                Else
                    ErrorRowCount += 1
                End If
            End Try

            lbStatus.Text = "Tabel : members. " & (i + 1).ToString("N0") & " of " & cDT.ToString("N0") & ". Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0")
            pbStatus.Value = ((i + 1) / cDT) * 100
            lbStatus.Refresh()

            Application.DoEvents()
        Next

        AddLog("End migration members")
        ' The three counts need not add up to the row count when the loop was cancelled or stopped
        ' on an error.
        AddLog("Members result. Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Migrates the loan permissions by collection category. The source category ID is translated
    ''' into the target ID by matching the category name through the join.
    ''' </summary>
    Private Sub MigrateMemberLoanAuthorizeCategory()
        If IsCancel = True Then
            Return
        End If

        AddLog("Start migration memberloanauthorizecategory")

        ' The source rows are read first here, and the lookups are loaded from the target
        ' afterwards, which is the reverse of the members step. Only the connection in effect at
        ' each call matters.
        CConnection.SetConnectionMySQL1(False)

        ' The LEFT JOIN keeps rows whose category is missing in the source. ColCatName is then
        ' empty, the lookup misses and the row is skipped.
        Dim dt As DataTable = CCommand.ExecDataAdapter("SELECT memberloanauthorizecategory.*, collectioncategorys.Name as ColCatName  FROM memberloanauthorizecategory LEFT JOIN collectioncategorys ON memberloanauthorizecategory.CategoryLoan_id = collectioncategorys.ID", False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)

        Dim collectioncategoryInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectioncategorys")
        Dim UsersInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim param1 As CTwoArraylist = New CTwoArraylist
        Dim param2 As CTwoArraylist = New CTwoArraylist
        ' This list records which members have already had their target rows deleted during this
        ' call. It starts empty on each call.
        Dim ClearedMembers As New List(Of String)

        Dim cDT As Integer = dt.Rows.Count
        Dim InsertedRowCount As Integer = 0
        Dim SkippedRowCount As Integer = 0
        Dim ErrorRowCount As Integer = 0

        For i As Integer = 0 To cDT - 1
            If IsCancel = True Then
                Exit For
            End If

            Try

                Dim memberId As String = dt.Rows(i)("Member_id").ToString()
                Dim registerBy As String = dt.Rows(i)("RegisterBy").ToString().ToLower
                Dim registerDate As String = dt.Rows(i)("RegisterDate").ToString()
                If String.IsNullOrEmpty(registerDate) = False Then
                    registerDate = String.Format("{0:yyyy-MM-dd}", CDate(registerDate))
                End If
                Dim registerTerminal As String = dt.Rows(i)("RegisterTerminal").ToString()
                Dim categoryloanId As String = dt.Rows(i)("CategoryLoan_id").ToString()
                Dim collection As String = dt.Rows(i)("ColCatName").ToString().ToLower

                ' A member's rows are cleared once, before the first of the member's rows here, so
                ' the member's later rows in this run are kept.
                If cbAppend.Checked = True AndAlso Not ClearedMembers.Contains(memberId) Then
                    ClearedMembers.Add(memberId)
                    param2.Clear()
                    param2.Add("Member_id", memberId)
                    ' The delete runs before the category check below, so a member whose rows are
                    ' all skipped still loses the rows that were already in the target.
                    CCommand.ExecNonQuery("DELETE FROM memberloanauthorizecategory WHERE Member_id = " & CConnection.ParameterSymbol & "Member_id", param2)
                End If

                param1.Clear()
                param1.Add("Member_id", memberId)

                ' An empty or unknown RegisterBy leaves CreateBy out. Register fields from the
                ' source are stored in the target's Create columns.
                If String.IsNullOrEmpty(registerBy) = False Then
                    If Not UsersInlisLite(registerBy) Is Nothing Then
                        param1.Add("CreateBy", UsersInlisLite(registerBy))
                    End If
                End If
                If String.IsNullOrEmpty(registerDate) = False Then
                    param1.Add("CreateDate", registerDate)
                End If
                If String.IsNullOrEmpty(registerTerminal) = False Then
                    param1.Add("CreateTerminal", registerTerminal)
                End If

                ' The category is matched by lowercased name, so the source CategoryLoan_id value
                ' is not carried over. A name missing from the target counts as skipped and
                ' nothing is inserted.
                If Not collectioncategoryInlisLite(collection) Is Nothing Then
                    param1.Add("CategoryLoan_id", collectioncategoryInlisLite(collection))
                Else
                    SkippedRowCount += 1

                    ' The progress is repeated because Continue For bypasses the update at the end
                    ' of the loop.
                    lbStatus.Text = "Tabel : memberloanauthorizecategory. " & (i + 1).ToString("N0") & " of " & cDT.ToString("N0") & ". Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0")
                    pbStatus.Value = ((i + 1) / cDT) * 100
                    lbStatus.Refresh()

                    Application.DoEvents()

                    Continue For
                End If

                ' A False result counts as an error without stopping the loop.
                If CCommand.ExecInsertOrUpdate("memberloanauthorizecategory", param1, CCommand.InsertOrUpdate.Insert, "") = True Then
                    InsertedRowCount += 1
                Else
                    ErrorRowCount += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)

                ' When skip-error is off, a dialog is shown and the remaining rows are abandoned.
                If cbIsSkipError.Checked = False Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    ErrorRowCount += 1
                End If
            End Try

            lbStatus.Text = "Tabel : memberloanauthorizecategory. " & (i + 1).ToString("N0") & " of " & cDT.ToString("N0") & ". Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0")
            pbStatus.Value = ((i + 1) / cDT) * 100
            lbStatus.Refresh()

            Application.DoEvents()
        Next

        AddLog("End migration memberloanauthorizecategory")
        AddLog("memberloanauthorizecategory result. Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Migrates the loan permissions by location in the same way as the category step. The name
    ''' from the source LocationLoan table is mapped to an ID in the target's location_library
    ''' table.
    ''' </summary>
    Private Sub MigrateMemberLoanAuthorizeLocation()
        If IsCancel = True Then
            Return
        End If

        AddLog("Start migration memberloanauthorizelocation")

        CConnection.SetConnectionMySQL1(False)

        ' A row with no matching LocationLoan gets an empty LocLoanName, so it is skipped below.
        Dim dt As DataTable = CCommand.ExecDataAdapter("SELECT memberloanauthorizelocation.*, LocationLoan.Name as LocLoanName  FROM memberloanauthorizelocation LEFT JOIN LocationLoan ON memberloanauthorizelocation.LocationLoan_id = LocationLoan.ID", False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)

        ' The target keys are lowercased names from location_library, and they are compared with
        ' the lowercased source LocationLoan names.
        Dim locationlibraryInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")
        Dim UsersInlisLite As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")

        Dim param1 As CTwoArraylist = New CTwoArraylist
        Dim param2 As CTwoArraylist = New CTwoArraylist
        ' This list is separate from the one in the category step, so each table gets its own
        ' one-time delete per member.
        Dim ClearedMembers As New List(Of String)

        Dim cDT As Integer = dt.Rows.Count
        Dim InsertedRowCount As Integer = 0
        Dim SkippedRowCount As Integer = 0
        Dim ErrorRowCount As Integer = 0

        For i As Integer = 0 To cDT - 1
            If IsCancel = True Then
                Exit For
            End If

            Try

                Dim memberId As String = dt.Rows(i)("Member_id").ToString()
                Dim registerBy As String = dt.Rows(i)("RegisterBy").ToString().ToLower
                Dim registerDate As String = dt.Rows(i)("RegisterDate").ToString()
                If String.IsNullOrEmpty(registerDate) = False Then
                    registerDate = String.Format("{0:yyyy-MM-dd}", CDate(registerDate))
                End If
                Dim registerTerminal As String = dt.Rows(i)("RegisterTerminal").ToString()
                Dim LocLoanId As String = dt.Rows(i)("LocationLoan_id").ToString()
                Dim LocLoanName As String = dt.Rows(i)("LocLoanName").ToString().ToLower

                ' A member's rows are cleared once, before the first of the member's rows here, so
                ' the member's later rows in this run are kept.
                If cbAppend.Checked = True AndAlso Not ClearedMembers.Contains(memberId) Then
                    ClearedMembers.Add(memberId)
                    param2.Clear()
                    param2.Add("Member_id", memberId)
                    ' As in the category step, the delete happens even if every row for the member
                    ' is then skipped for an unknown location.
                    CCommand.ExecNonQuery("DELETE FROM memberloanauthorizelocation WHERE Member_id = " & CConnection.ParameterSymbol & "Member_id", param2)
                End If

                param1.Clear()
                param1.Add("Member_id", memberId)

                If String.IsNullOrEmpty(registerBy) = False Then
                    If Not UsersInlisLite(registerBy) Is Nothing Then
                        param1.Add("CreateBy", UsersInlisLite(registerBy))
                    End If
                End If
                If String.IsNullOrEmpty(registerDate) = False Then
                    param1.Add("CreateDate", registerDate)
                End If
                If String.IsNullOrEmpty(registerTerminal) = False Then
                    param1.Add("CreateTerminal", registerTerminal)
                End If

                ' The location is matched by lowercased name, and the source LocationLoan_id is
                ' not used. An unmatched name counts as skipped.
                If Not locationlibraryInlisLite(LocLoanName) Is Nothing Then
                    param1.Add("LocationLoan_id", locationlibraryInlisLite(LocLoanName))
                Else
                    SkippedRowCount += 1

                    lbStatus.Text = "Tabel : memberloanauthorizelocation. " & (i + 1).ToString("N0") & " of " & cDT.ToString("N0") & ". Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0")
                    pbStatus.Value = ((i + 1) / cDT) * 100
                    lbStatus.Refresh()

                    Application.DoEvents()

                    Continue For
                End If

                ' The insert result only updates the counters. A failure does not end the loop.
                If CCommand.ExecInsertOrUpdate("memberloanauthorizelocation", param1, CCommand.InsertOrUpdate.Insert, "") = True Then
                    InsertedRowCount += 1
                Else
                    ErrorRowCount += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)

                ' Only an exception can stop the loop, and only when skip-error is off.
                If cbIsSkipError.Checked = False Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    ErrorRowCount += 1
                End If
            End Try

            lbStatus.Text = "Tabel : memberloanauthorizelocation. " & (i + 1).ToString("N0") & " of " & cDT.ToString("N0") & ". Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0")
            pbStatus.Value = ((i + 1) / cDT) * 100
            lbStatus.Refresh()

            Application.DoEvents()
        Next

        AddLog("End migration memberloanauthorizelocation")
        AddLog("memberloanauthorizelocation result. Inserted : " & InsertedRowCount.ToString("N0") & ". Skipped : " & SkippedRowCount.ToString("N0") & ". Error : " & ErrorRowCount.ToString("N0"))
    End Sub

#Region "Button"

    ''' <summary>
    ''' Runs every migration in order. Branches, users and collection categories come before members
    ''' and loan permissions because those later steps look their IDs up by name in the target
    ''' tables.
    ''' </summary>
    Private Sub btMigrateAll_Click(sender As System.Object, e As System.EventArgs) Handles btMigrateAll.Click
        ' Cancel is reset at the start of each run. The migrations above all return at once while
        ' IsCancel is set, so a cancel skips every step that follows.
        IsCancel = False

        MigrateBranchs()
        MigrateRoles()
        MigrateLocationLibrary()
        MigrateUsers()
        MigrateCollectionCategorys()

        ' Members must be migrated before the two permission tables, because in append mode this
        ' step aligns the target member IDs with the source Member_id values that those tables
        ' store.
        MigrateMembers()
        MigrateMemberLoanAuthorizeCategory()

        MigrateMemberLoanAuthorizeLocation()
        MigrateWorksheets()
        MigrateCatalogs()
        MigrateCatalogFiles()
        MigrateCurrency()

        MigratePartner()
        MigrateLocation()

        MigrateCollectionRules()
        MigrateCollectionCategorys()
        MigrateCollectionMedias()
        MigrateCollectionSources()
        MigrateCollectionStatus()

        MigrateCollections()
        MigrateCollectionLoan()
        MigrateCollectionLoanItem()

        MigrateHistoryDatas()

        MigrateMemberOnline()

        MigrateTujuanKunjungan()
        MigrateMemberGuesses()
        MigrateGroupGuesses()

        MigrateJenisPelanggaran()
        MigrateJenisDenda()
        MigratePelanggaran()

        MigrateUsulanKoleksi()

        MigrateStockOpnameHeader()
        MigrateStockOpnameDetail()
        MigrateHolidays()

        ' The completion message appears even when the run was cancelled or stopped on an error.
        MsgBox("Migrasi Selesai", MsgBoxStyle.Information)
    End Sub

#End Region

#Region "Menu Item"

    ''' <summary>
    ''' Counts members through the first connection. The other menu item counts through the second,
    ''' so the two totals can be compared after a run.
    ''' </summary>
    Private Sub JumlahAnggotaToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles JumlahAnggotaToolStripMenuItem.Click
        Call CConnection.SetConnectionMySQL1(False)
        ' The scalar falls back to "0" when there is no result, and it is converted to Integer on
        ' assignment.
        Dim Jumlah As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM members", "0")
        MsgBox("Jumlah Anggota : " & Jumlah.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    Private Sub JumlahAnggotaToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles JumlahAnggotaToolStripMenuItem1.Click
        ' This selects the second connection, so the count is taken from the target of the
        ' migration.
        Call CConnection.SetConnectionMySQL2(False)
        Dim Jumlah As Integer = CCommand.ExecScalar("SELECT COUNT(*) FROM members", "0")
        MsgBox("Jumlah Anggota : " & Jumlah.ToString("N0"), MsgBoxStyle.Information)
    End Sub
#End Region

End Class
