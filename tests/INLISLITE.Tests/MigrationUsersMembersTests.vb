Imports Xunit

''' <summary>
''' Each test empties both databases, seeds old-schema rows and a few new-schema rows for the
''' migration to match or skip, runs Form1's migration subs by name, and then checks the new
''' database.
''' </summary>
Public Class MigrationUsersMembersTests

    <Fact>
    Public Sub MigrasiUsersCopiesBranchsRolesAndUsers()
        TestDb.Reset()
        ' Of the three old branches, only the first is expected to be inserted. The one sharing
        ' code and name with the row already in the new database and the one flagged IsDelete are
        ' the two counted as skipped.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO branchs (ID, Code, Name, CreateBy, CreateDate) VALUES (5, 'P', 'Pusat', 'admin', '2015-03-07 14:22:10'), (6, 'C', 'Cabang', 'nobody', NULL)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO branchs (ID, Code, Name, IsDelete) VALUES (7, 'L', 'Lama', 1)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO roles (ID, Code, Name, IsActive) VALUES (3, 'ADM', 'Administrator', 1), (4, 'OPR', 'Operator', 0)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO locationloan (ID, Name) VALUES (1, 'Ruang Baca')")
        ' The second user's CreateBy names a user that exists only in the new database, as ID 9.
        ' The assertions expect that name to become 9, so creator names are resolved to
        ' new-database user IDs.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO users (ID, Username, Password, Fullname, IsActive, Branch_id, Role_id, CreateBy) VALUES (1, 'admin', 'x', 'Admin', 1, 5, 3, 'admin'), (2, 'budi', 'y', 'Budi', 0, 6, 4, 'admin2')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO branchs (ID, Code, Name) VALUES (1, 'C', 'Cabang')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO location_library (ID, Name) VALUES (1, 'Ruang Baca')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO users (ID, UserName, Role_id) VALUES (9, 'admin2', 1)")

        Dim Form = TestDb.NewForm()
        ' Users are migrated after branches and roles. The assertions read a user's branch and
        ' role back by name through joins on the new IDs.
        TestDb.Run(Form, "MigrateBranchs", "MigrateRoles", "MigrateUsers")

        Assert.Contains("branchs result. Inserted : 1. Skipped : 2. Error : 0", TestDb.LogText(Form))
        Assert.Equal("0", TestDb.Scalar(TestDb.NewDb, "SELECT COUNT(*) FROM branchs WHERE Name = 'Lama'"))
        Dim Pusat = TestDb.Rows(TestDb.NewDb, "SELECT CreateDate, CreateBy FROM branchs WHERE Name = 'Pusat'").Rows(0)
        ' Assert.Equal compares the whole DateTime, so the old timestamp 14:22:10 must arrive as
        ' midnight. CreateBy 'admin' is expected as NULL because no new user has that name while
        ' branches migrate.
        Assert.Equal(#3/7/2015#, Pusat("CreateDate"))
        Assert.True(IsDBNull(Pusat("CreateBy")))
        Dim Admin = TestDb.Rows(TestDb.NewDb, "SELECT u.*, b.Name AS BranchName, r.Name AS RoleName FROM users u JOIN branchs b ON u.Branch_id = b.ID JOIN roles r ON u.Role_id = r.ID WHERE UserName = 'admin'").Rows(0)
        Assert.Equal("Pusat", Admin("BranchName"))
        Assert.Equal("Administrator", Admin("RoleName"))
        ' Only the active administrator gets both reset rights. The inactive second user keeps
        ' them NULL.
        Assert.True(CBool(Admin("IsCanResetUserPassword")))
        Assert.True(CBool(Admin("IsCanResetMemberPassword")))
        Dim Budi = TestDb.Rows(TestDb.NewDb, "SELECT * FROM users WHERE UserName = 'budi'").Rows(0)
        Assert.False(CBool(Budi("IsActive")))
        Assert.True(IsDBNull(Budi("IsCanResetUserPassword")))
        Assert.Equal(9, CInt(Budi("CreateBy")))
        ' The user-location link must pair new user 9 with new location 1, which are both seeded
        ' in the new database.
        Assert.Contains("9 1", TestDb.Column(TestDb.NewDb, "SELECT CONCAT(User_id, ' ', LocLib_id) FROM userloclibforcol"))
    End Sub

    <Fact>
    Public Sub MigrasiLokasiPerpustakaanCopiesLocationsAndAddsTheDefault()
        TestDb.Reset()
        ' The old locationloan table is still empty here, so the run is expected to leave just the
        ' default library location.
        Dim Form = TestDb.NewForm(Append:=False)
        TestDb.Run(Form, "MigrateLocationLibrary")
        Assert.Equal("PD Perpustakaan Daerah", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT(Code, ' ', Name) FROM location_library"))

        TestDb.Exec(TestDb.OldDb, "INSERT INTO locationloan (Code, Name, CreateDate) VALUES ('RB', 'Ruang Baca', '2016-01-02 08:00:00')")
        ' This rerun uses the same form with Append off. The expected single row means the default
        ' is replaced by the copied location rather than kept beside it.
        TestDb.Run(Form, "MigrateLocationLibrary")
        ' DATE() drops the 08:00:00 time, so only the calendar day is compared.
        Assert.Equal("RB Ruang Baca 2016-01-02", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT(Code, ' ', Name, ' ', DATE(CreateDate)) FROM location_library"))
    End Sub

    <Fact>
    Public Sub MigrasiAnggotaCopiesMembersWithLookupsAndAuthorizations()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectioncategorys (ID, Code, Name) VALUES (1, 'U', 'Umum'), (2, 'R', 'Referensi')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO locationloan (ID, Name) VALUES (1, 'Ruang Baca'), (2, 'Ruang Anak')")
        ' The second member carries values with no lookup match ('Paspor', '', 'L', 'new') and a
        ' NULL birth date.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO members (ID, MemberNo, Fullname, DateOfBirth, IdentityType, Religion, Sex, MaritalStatus, JobName, StatusAnggota, JenisAnggota) VALUES " &
                    "(11, 'M-11', 'Siti', '1990-05-06', 'KTP', 'Islam', 'Perempuan', 'Menikah', 'Guru', 'Active', 'Umum'), (12, 'M-12', 'Andi', NULL, 'Paspor', '', 'L', 'Belum Menikah', '', 'new', '')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO memberloanauthorizecategory (Member_id, CategoryLoan_id, RegisterDate) VALUES (11, 1, '2016-02-03'), (11, 2, '2016-02-03')")
        ' Location 99 has no counterpart. The expected result keeps only the first member's two
        ' rows, mapped by name from old IDs 1 and 2 to new IDs 6 and 7.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO memberloanauthorizelocation (Member_id, LocationLoan_id) VALUES (11, 1), (12, 99), (11, 2)")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO master_jenis_identitas (ID, Nama) VALUES (4, 'KTP')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO agama (ID, Name) VALUES (2, 'Islam')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO master_pekerjaan (ID, Pekerjaan) VALUES (3, 'Guru')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO status_anggota (ID, Nama) VALUES (1, 'Baru'), (2, 'Aktif')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO jenis_anggota (ID, JenisAnggota) VALUES (8, 'Umum')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO location_library (ID, Name) VALUES (6, 'Ruang Baca'), (7, 'Ruang Anak')")
        ' The second member already exists in the new database, and the assertions expect its
        ' Fullname to stay NULL rather than be overwritten.
        TestDb.Exec(TestDb.NewDb, "INSERT INTO members (ID, MemberNo) VALUES (12, 'M-12')")
        ' The expected authorization list has exactly two rows, so this pre-existing category-77
        ' row must not survive the migration.
        TestDb.Exec(TestDb.NewDb, "INSERT INTO memberloanauthorizecategory (Member_id, CategoryLoan_id) VALUES (11, 77)")

        Dim Form = TestDb.NewForm()
        TestDb.Run(Form, "MigrateCollectionCategorys", "MigrateMembers", "MigrateMemberLoanAuthorizeCategory", "MigrateMemberLoanAuthorizeLocation")

        Dim Siti = TestDb.Rows(TestDb.NewDb, "SELECT * FROM members WHERE ID = 11").Rows(0)
        Assert.Equal(#5/6/1990#, Siti("DateOfBirth"))
        Assert.Equal(4, CInt(Siti("IdentityType_id")))
        Assert.Equal(2, CInt(Siti("Agama_id")))
        ' Sex 'Perempuan' and status 'Menikah' are expected as ID 2 with no lookup rows seeded.
        ' 'Active' is expected as 2, which is the 'Aktif' row.
        Assert.Equal(2, CInt(Siti("Sex_id")))
        Assert.Equal(2, CInt(Siti("MaritalStatus_id")))
        Assert.Equal(3, CInt(Siti("Job_id")))
        Assert.Equal(2, CInt(Siti("StatusAnggota_id")))
        Assert.Equal(8, CInt(Siti("JenisAnggota_id")))
        ' The photo name is the member ID followed by ".jpg".
        Assert.Equal("11.jpg", Siti("PhotoURL"))
        Assert.True(IsDBNull(TestDb.Rows(TestDb.NewDb, "SELECT Fullname FROM members WHERE ID = 12").Rows(0)(0)))
        ' Categories are looked up again because migration may give them new IDs. Ordering by Name
        ' = 'Referensi' sorts false first, so Umum comes before Referensi.
        Dim CategoryIDs = TestDb.Column(TestDb.NewDb, "SELECT ID FROM collectioncategorys WHERE Name IN ('Umum', 'Referensi') ORDER BY Name = 'Referensi'")
        Assert.Equal({"11 " & CategoryIDs(0) & " 2016-02-03", "11 " & CategoryIDs(1) & " 2016-02-03"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT(Member_id, ' ', CategoryLoan_id, ' ', DATE(CreateDate)) FROM memberloanauthorizecategory ORDER BY ID"))
        Assert.Equal({"11 6", "11 7"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT(Member_id, ' ', LocationLoan_id) FROM memberloanauthorizelocation ORDER BY LocationLoan_id"))
    End Sub

End Class
