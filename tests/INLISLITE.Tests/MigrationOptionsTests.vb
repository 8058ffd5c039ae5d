Imports INLISLITE
Imports Xunit

Public Class MigrationOptionsTests

    <Fact>
    Public Sub SkipErrorCountsAFailingRowAndLogsIt()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO holidays (ID, Dates, Names) VALUES (1, '2021-01-01', 'Tahun Baru'), (2, '2021-08-17', 'Kemerdekaan')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO holidays (ID, Dates, Names) VALUES (1, '2020-12-25', 'Natal')")
        ' With SkipError, the duplicate ID 1 fails, is counted and logged, and the run goes on to
        ' insert ID 2; hence Inserted 1 and Error 1.
        Dim Form = TestDb.NewForm(SkipError:=True)
        TestDb.Run(Form, "MigrateHolidays")

        Assert.Contains("holidays result. Inserted : 1. Skipped : 0. Error : 1", TestDb.LogText(Form))
        Assert.Contains("Duplicate entry '1'", TestDb.TodaysLog())
    End Sub

    <Fact>
    Public Sub AppendDataKeepsTargetRowsAndSkipsThemWhileUntickedEmptiesTheTable()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO holidays (ID, Dates, Names) VALUES (1, '2021-01-01', 'Tahun Baru')")
        TestDb.Exec(TestDb.NewDb, "INSERT INTO holidays (ID, Dates, Names) VALUES (50, '2021-01-01', 'Tahun Baru'), (51, '2020-12-25', 'Natal')")
        Dim Append = TestDb.NewForm(Append:=True)
        ' Append keeps rows 50 and 51. The old holiday has the same date and name as row 50 and is
        ' expected to be skipped, so the count stays 2.
        TestDb.Run(Append, "MigrateHolidays")
        Assert.Contains("holidays result. Inserted : 0. Skipped : 1. Error : 0", TestDb.LogText(Append))
        Assert.Equal("2", TestDb.Scalar(TestDb.NewDb, "SELECT COUNT(*) FROM holidays"))

        ' Unticked Append empties the table first, leaving only the copied old row 1.
        TestDb.Run(TestDb.NewForm(Append:=False), "MigrateHolidays")
        Assert.Equal({"1 Tahun Baru"}, TestDb.Column(TestDb.NewDb, "SELECT CONCAT_WS(' ', ID, Names) FROM holidays"))
    End Sub

    <Fact>
    Public Sub CountLinkShowsTheOldCountAndLeavesTheTargetSelectedForARunningMigration()
        TestDb.Reset()
        TestDb.Exec(TestDb.OldDb, "INSERT INTO holidays (ID, Dates, Names) VALUES (1, '2021-01-01', 'Tahun Baru'), (2, '2021-08-17', 'Kemerdekaan')")
        Dim Form = TestDb.NewForm()
        ' Connection 2 is chosen before the click. A count of 0 afterwards shows the click left it
        ' current rather than the old database, which holds 2 rows.
        CConnection.SetConnectionMySQL2(False)
        Assert.Equal("Jumlah Data Hari Libur : 2", TestDb.ClickAndReadMessage(Form, "LinkLabel12_LinkClicked"))
        Assert.Equal("0", CCommand.ExecScalar("SELECT COUNT(*) FROM holidays", ""))
    End Sub

End Class
