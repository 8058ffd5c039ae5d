Imports Xunit

Public Class MigrationOtherTests

    <Fact>
    Public Sub KeanggotaanOnlineMapsTheLocation()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO locationloan (ID, Name) VALUES (1, 'Ruang Baca')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO membersonline (NoAnggota, NickName, Status, LocationLoanid, CreateDate) VALUES ('M-11', 'siti', 'aktif', 1, '2019-02-03')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO location_library (ID, Name) VALUES (6, 'Ruang Baca')")
        TestDb.Run(TestDb.NewForm(), "MigrateMemberOnline")
        ' LocationLoanid 1 is expected to map through the shared name Ruang Baca to target ID 6.
        Assert.Equal("M-11 siti 6 2019-02-03", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', NoAnggota, NickName, LocationLoanId, DATE(CreateDate)) FROM membersonline"))
    End Sub

    <Fact>
    Public Sub BukuTamuMapsVisitPurposeLocationsAndGroupCounts()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO tujuan_kunjungan (ID, TujuanKunjungan, Member, NonMember, Rombongan) VALUES (1, 'Membaca', 1, 0, 1)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO locationloan (ID, Name) VALUES (1, 'Ruang Baca')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO locations (ID, Name) VALUES (1, 'Rak A')")
        ' The guest row gives gender as text and names its purpose through the Deskripsi text
        ' Membaca.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO memberguesses (ID, Nama, JenisKelamin, Deskripsi, LocationLoans_id) VALUES (5, 'Tamu', 'Laki-laki', 'Membaca', 1)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO groupguesses (ID, NamaKetua, CountD1, CountD2, TujuanKunjungan_ID, Location_ID) VALUES (7, 'Ketua', 3, 4, 1, 1)")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO location_library (ID, Name) VALUES (6, 'Ruang Baca')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO locations (ID, Name) VALUES (8, 'Rak A')")

        TestDb.Run(TestDb.NewForm(), "MigrateTujuanKunjungan", "MigrateMemberGuesses", "MigrateGroupGuesses")

        ' The copied purpose gets a new target ID, so the test reads it back by its values rather
        ' than assuming it.
        Dim PurposeID = TestDb.Scalar(TestDb.NewDb, "SELECT ID FROM tujuan_kunjungan WHERE TujuanKunjungan = 'Membaca' AND Member = 1 AND Rombongan = 1")
        ' Expected values: Laki-laki as 1, loan location 6, location 8 and the purpose ID read
        ' above.
        Assert.Equal("Tamu 1 6 8 " & PurposeID, TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', Nama, JenisKelamin_id, LocationLoans_Id, Location_id, TujuanKunjungan_id) FROM memberguesses WHERE ID = 5"))
        ' The group keeps its counts 3 and 4, and is expected with the new purpose ID, Location_ID
        ' 8 and LocationLoans_ID 6.
        Assert.Equal("3 4 " & PurposeID & " 8 6", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', CountD1, CountD2, TujuanKunjungan_ID, Location_ID, LocationLoans_ID) FROM groupguesses WHERE ID = 7"))
    End Sub

    <Fact>
    Public Sub PelanggaranLinksFinesToLoanItemsAndSkipsTheRest()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO JenisPelanggaran (ID, JenisPelanggaran) VALUES (1, 'Terlambat')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO JenisDenda (ID, Name) VALUES (1, 'Harian')")
        ' Fine 1 names item 91 on loan 201501010001, which the target holds as loan item 40. Fine
        ' 2 names item 99, which has no loan item.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO Pelanggaran (ID, NoItem, NoPinjam, JenisPelanggaran, JenisDenda, JumlahDenda, memberid, member_id, JumlahSuspend) VALUES " &
                    "(1, '91', '201501010001', 1, 1, 5000, 11, 11, 0), (2, '99', '201501010001', 1, 1, 0, 11, 11, 0)")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO collectionloanitems (ID, CollectionLoan_id, Collection_id, member_id) VALUES (40, 201501010001, 91, 11)")

        Dim Form = TestDb.NewForm()
        TestDb.Run(Form, "MigrateJenisPelanggaran", "MigrateJenisDenda", "MigratePelanggaran")

        Dim TypeID = TestDb.Scalar(TestDb.NewDb, "SELECT ID FROM jenis_pelanggaran WHERE JenisPelanggaran = 'Terlambat'")
        Dim FineID = TestDb.Scalar(TestDb.NewDb, "SELECT ID FROM jenis_denda WHERE Name = 'Harian'")
        ' Only fine 1 is expected, linked to item 40, with the amount at two decimals and Paid 1.
        Assert.Equal({"1 40 " & TypeID & " " & FineID & " 5000.00 1"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT_WS(' ', ID, CollectionLoanItem_id, JenisPelanggaran_id, JenisDenda_id, JumlahDenda, Paid) FROM pelanggaran"))
    End Sub

    <Fact>
    Public Sub UsulanKoleksiMapsTheMemberNumber()
        TestDb.Reset()
        TestDb.Exec(TestDb.NewDb, "INSERT INTO members (ID, MemberNo) VALUES (11, 'M-11')")
        ' M-11 exists in the target members as ID 11; M-99 does not.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO requestcatalog (ID, Title, MemberID, DateRequest) VALUES (1, 'Bumi manusia', 'M-11', '2020-03-04'), (2, 'Arus balik', 'M-99', NULL)")
        TestDb.Run(TestDb.NewForm(), "MigrateUsulanKoleksi")
        ' Member number M-11 is expected to be stored as member ID 11, with the request date kept.
        Assert.Equal("Bumi manusia 11 2020-03-04", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', Title, MemberID, DATE(DateRequest)) FROM requestcatalog WHERE ID = 1"))
        ' CONCAT_WS skips NULL, so this expects an unmatched member number to be stored as NULL.
        Assert.Equal("Arus balik", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', Title, MemberID) FROM requestcatalog WHERE ID = 2"))
    End Sub

    <Fact>
    Public Sub StockOpnameMapsLocationsRulesAndStatuses()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO stockopname (ID, ProjectName, TglMulai, Tahun) VALUES (1, 'SO 2020', '2020-06-01', '2020')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO locations (ID, Name) VALUES (1, 'Rak A'), (2, 'Rak B')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectionrules (ID, Name) VALUES (1, 'Dapat dipinjam')")
        ' The detail refers to old locations 1 and 2, rule 1, and statuses by name.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO stockopnamedetail (ID, StockOpnameID, CollectionID, PrevLocationID, CurrentLocationID, PrevCollectionRuleID, CurrentCollectionRuleID, PrevCollectionStatus, CurrentCollectionStatus) VALUES (3, 1, 91, 1, 2, 1, 1, 'Tersedia', 'Hilang')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO locations (ID, Name) VALUES (8, 'Rak A'), (9, 'Rak B')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO collectionrules (ID, Name) VALUES (4, 'Dapat dipinjam')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO collectionstatus (ID, Name) VALUES (5, 'Tersedia'), (6, 'Hilang')")

        TestDb.Run(TestDb.NewForm(), "MigrateStockOpnameHeader", "MigrateStockOpnameDetail")

        Assert.Equal("SO 2020 2020-06-01", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', ProjectName, DATE(TglMulai)) FROM stockopname"))
        ' Locations 1 and 2 become 8 and 9, rule 1 becomes 4, and Tersedia and Hilang become 5 and
        ' 6.
        Assert.Equal("1 91 8 9 4 4 5 6", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', StockOpnameID, CollectionID, PrevLocationID, CurrentLocationID, PrevCollectionRuleID, CurrentCollectionRuleID, PrevStatusID, CurrentStatusID) FROM stockopnamedetail"))
    End Sub

    <Fact>
    Public Sub HariLiburSkipsAHolidayAlreadyPresent()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO holidays (ID, Dates, Names) VALUES (1, '2021-01-01', 'Tahun Baru'), (2, '2021-08-17', 'Kemerdekaan')")
        ' The target already holds the first old holiday, with the same date and name, under ID
        ' 50.
        TestDb.Exec(TestDb.NewDb, "INSERT INTO holidays (ID, Dates, Names) VALUES (50, '2021-01-01', 'Tahun Baru')")
        TestDb.Run(TestDb.NewForm(), "MigrateHolidays")
        ' Each date must appear once; a second copy of the shared holiday would add a third row.
        Assert.Equal({"2021-01-01 Tahun Baru", "2021-08-17 Kemerdekaan"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT_WS(' ', DATE(Dates), Names) FROM holidays ORDER BY Dates"))
    End Sub

End Class
