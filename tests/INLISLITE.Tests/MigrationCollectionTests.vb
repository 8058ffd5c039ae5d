Imports Xunit

Public Class MigrationCollectionTests

    <Fact>
    Public Sub MigrasiKoleksiLinksMatchesOrBuildsCatalogs()
        TestDb.Reset()
        ' Collection 90 only supplies a currency for the currency step.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collections (ID, Currency, Price) VALUES (90, 'IDR', 1000)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO partners (ID, Name) VALUES (1, 'Gramedia')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO locations (ID, Name) VALUES (1, 'Rak A')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectionrules (ID, Name) VALUES (1, 'Dapat dipinjam')")
        ' The media's old worksheet 2 shares its name with new worksheet 5, so the check below
        ' expects Worksheet_id 5.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectionmedias (ID, Name, Worksheet_id) VALUES (1, 'Peta', 2)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO worksheets (ID, Name) VALUES (2, 'Bahan Kartografis')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectionsources (ID, Name) VALUES (1, 'Pembelian')")
        ' CreatedBy holds a user name, and it is expected as user ID 4 in CreateBy.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectionstatus (ID, Name, CreatedBy) VALUES (1, 'Tersedia', 'admin')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO users (ID, UserName) VALUES (4, 'admin')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO worksheets (ID, Name) VALUES (5, 'Bahan Kartografis')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO catalogs (ID, Title, Author, Publisher, MARC_LOC) VALUES (30, 'Ronggeng Dukuh Paruk', 'Ahmad Tohari', 'Gramedia', NULL)")
        ' Item 91 points at catalog 30, which already exists in the target with that ID.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collections (ID, NomorBarcode, NoInduk, Catalog_id, Partner_id, Location_id, Rule_id, Status) VALUES (91, 'B91', 'I91', 30, 1, 1, 1, 'Tersedia')")
        ' Item 92 has no catalog ID. Its title, author and publisher equal catalog 30's, and it is
        ' expected to be linked there.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collections (ID, NomorBarcode, NoInduk, TITLE, AUTHOR, PUBLISHER, WORKSHEET_ID) VALUES (92, 'B92', 'I92', 'Ronggeng Dukuh Paruk', 'Ahmad Tohari', 'Gramedia', 1)")
        ' Items 93 and 94 share bibliographic data that matches no catalog, so one new catalog is
        ' expected for both.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collections (ID, NomorBarcode, NoInduk, TITLE, AUTHOR, PUBLISHLOCATION, PUBLISHER, PUBLISHYEAR, WORKSHEET_ID) VALUES " &
                    "(93, 'B93', 'I93', 'Bumi manusia', 'Pramoedya', 'Jakarta', 'Hasta Mitra', '1980', 1), (94, 'B94', 'I94', 'Bumi manusia', 'Pramoedya', 'Jakarta', 'Hasta Mitra', '1980', 1)")
        Dim Form = TestDb.NewForm()
        ' Lookup tables are migrated in a first run, so the collection run finds its partner,
        ' location, rule and status targets.
        TestDb.Run(Form, "MigrateCurrency", "MigratePartner", "MigrateLocation", "MigrateCollectionRules", "MigrateCollectionCategorys",
                   "MigrateCollectionMedias", "MigrateCollectionSources", "MigrateCollectionStatus")
        TestDb.Run(Form, "MigrateCollections")

        Assert.Equal("IDR", TestDb.Scalar(TestDb.NewDb, "SELECT Currency FROM currency"))
        Assert.Equal("5", TestDb.Scalar(TestDb.NewDb, "SELECT Worksheet_id FROM collectionmedias WHERE Name = 'Peta'"))
        Assert.Equal("4", TestDb.Scalar(TestDb.NewDb, "SELECT CreateBy FROM collectionstatus"))
        Dim Item = TestDb.Rows(TestDb.NewDb, "SELECT c.Catalog_id, p.Name AS Partner, l.Name AS Location, s.Name AS Status FROM collections c JOIN partners p ON c.Partner_id = p.ID JOIN locations l ON c.Location_id = l.ID JOIN collectionstatus s ON c.Status_id = s.ID WHERE c.ID = 91").Rows(0)
        Assert.Equal({"30", "Gramedia", "Rak A", "Tersedia"}, Item.ItemArray.Select(Function(v) v.ToString))
        Assert.Equal("30", TestDb.Scalar(TestDb.NewDb, "SELECT Catalog_id FROM collections WHERE ID = 92"))

        Dim NewCatalog = TestDb.Rows(TestDb.NewDb, "SELECT k.* FROM catalogs k JOIN collections c ON c.Catalog_id = k.ID WHERE c.ID = 93").Rows(0)
        ' Catalog 30 has no ControlNumber of the INLIS form, so the generated catalog gets the
        ' first numbers: 1, padded to 15 and to 11 digits.
        Assert.Equal("INLIS000000000000001", NewCatalog("ControlNumber"))
        Assert.Equal("00000000001", NewCatalog("BIBID"))
        Dim Ruas = TestDb.Column(TestDb.NewDb, "SELECT CONCAT(Tag, ' ', Value) FROM catalog_ruas WHERE CatalogID = " & NewCatalog("ID").ToString & " ORDER BY Sequence")
        Assert.Contains("245 $a Bumi manusia", Ruas)
        Assert.Contains("260 $a Jakarta $b Hasta Mitra $c 1980", Ruas)
        ' The 035 field carries the BIBID.
        Assert.Contains("035 00000000001", Ruas)
        ' Both items' NoInduk values land on the shared catalog as 990 fields.
        Assert.Equal({"990 $a I93", "990 $a I94"}, Ruas.Where(Function(r) r.StartsWith("990")))
    End Sub

    <Fact>
    Public Sub MigrasiPeminjamanCopiesALoanWithItsItems()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO branchs (ID, Name) VALUES (1, 'Pusat')")
        ' Branch Pusat has ID 1 in the old database and 3 in the new one, so the loan is expected
        ' with Branch_id 3.
        TestDb.Exec(TestDb.NewDb, "INSERT INTO branchs (ID, Name) VALUES (3, 'Pusat')")
        ' The loan ID 201501010001 is larger than the Int32 maximum 2147483647, so both sides must
        ' store it in a 64-bit column.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectionloans (ID, CollectionCount, Member_id, Branch_id, CreateDate) VALUES (201501010001, 2, 11, 1, '2015-01-01 09:00:00')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO collectionloanitems (CollectionLoan_id, LoanDate, DueDate, LoanStatus, Collection_id, member_id) VALUES " &
                    "(201501010001, '2015-01-01 09:00:00', '2015-01-08 09:00:00', 'Loan', 91, 11), (201501010001, '2015-01-01 09:00:00', '2015-01-08 09:00:00', 'Loan', 92, 11)")

        Dim Form = TestDb.NewForm()
        TestDb.Run(Form, "MigrateCollectionLoan", "MigrateCollectionLoanItem")

        Assert.Equal("201501010001 2 11 3", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT_WS(' ', ID, CollectionCount, Member_id, Branch_id) FROM collectionloans"))
        ' Due dates are expected with the time cut to midnight, so 09:00 becomes 00:00:00.
        Assert.Equal({"91 2015-01-08 00:00:00", "92 2015-01-08 00:00:00"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT(Collection_id, ' ', DueDate) FROM collectionloanitems WHERE CollectionLoan_id = 201501010001 ORDER BY Collection_id"))
    End Sub

End Class
