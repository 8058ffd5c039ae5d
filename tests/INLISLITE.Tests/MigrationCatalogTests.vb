Imports MARC
Imports Xunit

Public Class MigrationCatalogTests

    ''' <summary>
    ''' Builds a small record with a 001 control field and five data fields, and returns it
    ''' converted to the VELNEDOR format.
    ''' </summary>
    Private Shared Function VelnedorMarc() As String
        Dim Factory As New FieldFactory
        Dim Fields As New List(Of VariableField)
        For Each Pair In {"245|$aLaskar pelangi :$bsebuah novel", "100|$aAndrea Hirata", "020|$a979-3062-79-7", "084|$a813 HIR l", "650|$aNovel$xIndonesia"}
            Dim Field = Factory.BuildVariableField(Pair.Split("|"c)(0), "#", "#", "", False, Nothing)
            Field.Value = Pair.Split("|"c)(1)
            Fields.Add(Field)
        Next
        Dim Controls As New List(Of ControlField) From {Factory.BuildControlField("001", "", False, False, 5, "INL-1")}
        Return New MarcConverter().ConvertAsMARC(New RecordFactory.ListLeader, Controls, Fields, MarcConverter.MARCFORMAT.VELNEDOR, 1)
    End Function

    <Fact>
    Public Sub MigrasiKatalogCopiesWorksheetsCatalogsAndFiles()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO worksheets (ID, Name, Format_id) VALUES (1, 'Monograf', 1), (2, 'Bahan Kartografis', 1)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO fields (ID, Tag, Name, Fixed) VALUES (54, '300', 'Deskripsi Fisik', 0), (55, '245', 'Judul', 0)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO worksheetfields (Worksheet_id, Field_id) VALUES (2, 54), (2, 55)")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO fielddatas (Field_id, Code, Name) VALUES (54, 'a', 'Jumlah'), (54, 'b', 'Ilustrasi')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO fieldindicator1s (Field_id, Code, Name) VALUES (54, '#', 'Kosong')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO fields (ID, Tag, Name) VALUES (7, '245', 'Judul')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO catalogs (ID, Title, Publisher, PublishLocation, PublishYear, Worksheet_id, MARC) VALUES (21, 'Laskar pelangi', 'Bentang', 'Yogyakarta', '2005', 1, '" & VelnedorMarc.Replace("'", "''") & "')")
        TestDb.Exec(TestDb.OldDb, "INSERT INTO catalogfiles (ID, CATALOG_ID, FILEURL, ISPUBLISH, UPLOADDATE) VALUES (3, 21, 'a.pdf', 1, '2017-04-05')")

        Dim Form = TestDb.NewForm()
        TestDb.Run(Form, "MigrateWorksheets", "MigrateCatalogs", "MigrateCatalogFiles")

        ' Codes are expected as the upper-cased worksheet name cut to ten characters, so Bahan
        ' Kartografis gives BAHAN KART.
        Assert.Equal({"1 MONOGRAF", "2 BAHAN KART"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT(ID, ' ', Code) FROM worksheets ORDER BY ID"))
        ' Worksheet 2's fields are expected to be linked in the target to fields by tag, including
        ' 245, which the target already held as ID 7.
        Assert.Equal({"2 300", "2 245"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT(w.Worksheet_id, ' ', f.Tag) FROM worksheetfields w JOIN fields f ON w.Field_id = f.ID ORDER BY w.ID"))
        Assert.Equal({"a", "b"}, TestDb.Column(TestDb.NewDb, "SELECT d.Code FROM fielddatas d JOIN fields f ON d.Field_id = f.ID WHERE f.Tag = '300' ORDER BY d.ID"))
        Assert.Equal("1", TestDb.Scalar(TestDb.NewDb, "SELECT COUNT(*) FROM fieldindicator1s"))

        Dim Catalog = TestDb.Rows(TestDb.NewDb, "SELECT * FROM catalogs WHERE ID = 21").Rows(0)
        Assert.Equal("Laskar pelangi", Catalog("Title"))
        Assert.Equal("Andrea Hirata", Catalog("Author"))
        Assert.Equal("979-3062-79-7", Catalog("ISBN"))
        Assert.Equal("813 HIR l", Catalog("CallNumber"))
        ' Subfields a and x of 650 are expected to be joined with no separator.
        Assert.Equal("NovelIndonesia", Catalog("Subject"))
        ' Publikasi is expected as location, publisher and year, separated by spaces.
        Assert.Equal("Yogyakarta Bentang 2005", Catalog("Publikasi"))
        Dim MarcLoc As String = Catalog("MARC_LOC")
        ' MARC_LOC must end with the ISO 2709 field terminator 0x1E followed by the record
        ' terminator 0x1D.
        Assert.EndsWith(ChrW(30) & ChrW(29), MarcLoc)
        ' The same MARC_LOC text is expected to be written back to the old catalog row.
        Assert.Equal(MarcLoc, TestDb.Scalar(TestDb.OldDb, "SELECT MARC_LOC FROM catalogs WHERE ID = 21"))
        ' The control field 001 comes first, then the data fields in tag order, whatever order
        ' they were built in.
        Assert.Equal({"001", "020", "084", "100", "245", "650"}, TestDb.Column(TestDb.NewDb, "SELECT Tag FROM catalog_ruas WHERE CatalogID = 21 ORDER BY Sequence"))
        Assert.Equal({"a", "b"}, TestDb.Column(TestDb.NewDb, "SELECT s.SubRuas FROM catalog_subruas s JOIN catalog_ruas r ON s.RuasID = r.ID WHERE r.Tag = '245' ORDER BY s.Sequence"))
        ' Seven subfields in all: a and b of 245, a and x of 650, and one a each for 100, 020 and
        ' 084.
        Assert.Equal("7", TestDb.Scalar(TestDb.NewDb, "SELECT COUNT(*) FROM catalog_subruas"))
        ' The old file columns map to FileURL, IsPublish and CreateDate, keeping catalog ID 21.
        Assert.Equal("21 a.pdf 1 2017-04-05", TestDb.Scalar(TestDb.NewDb, "SELECT CONCAT(Catalog_id, ' ', FileURL, ' ', IsPublish, ' ', DATE(CreateDate)) FROM catalogfiles WHERE ID = 3"))
    End Sub

    <Fact>
    Public Sub HistoryCopiesHistoryDataWithOneModelHistoryRowPerNoteLine()
        TestDb.Reset()
        TestDb.Exec(TestDb.NewDb, "INSERT INTO users (ID, UserName) VALUES (4, 'admin')")
        ' Row 2's note holds two changes separated by <br />, each written as field : old --> new.
        ' Its ActionBy differs from the user name only in case.
        TestDb.Exec(TestDb.OldDb, "INSERT INTO historydata (ID, Action, TableName, IDRef, Note, ActionBy, ActionDate) VALUES " &
                    "(1, 'Add', 'Members', '11', 'Tambah', 'admin', '2018-01-02'), " &
                    "(2, 'Edit', 'Members', '11', 'Fullname : Siti --> Siti Aminah<br />Phone : 1 --> 2', 'ADMIN', '2018-01-03'), " &
                    "(3, 'Delete', 'Collections', '5', 'Hapus', 'admin', '2018-01-04')")

        Dim Form = TestDb.NewForm()
        TestDb.Run(Form, "MigrateHistoryDatas")

        Assert.Equal("3", TestDb.Scalar(TestDb.NewDb, "SELECT COUNT(*) FROM historydata"))
        ' One modelhistory row is expected per note line. Add, Edit and Delete become types 0, 1
        ' and 2, and the table name is lower-cased. Add and Delete rows carry field name ID with
        ' empty values, and every row maps to user 4.
        Assert.Equal({"1 members ID   0 4", "2 members Fullname Siti Siti Aminah 1 4", "2 members Phone 1 2 1 4", "3 collections ID   2 4"},
                     TestDb.Column(TestDb.NewDb, "SELECT CONCAT_WS(' ', ID, `table`, field_name, IFNULL(old_value, ''), IFNULL(new_value, ''), type, user_id) FROM modelhistory ORDER BY ID, field_name"))
    End Sub

End Class
