Imports INLISLITE
Imports Xunit

Public Class DataLayerTests

    <Fact>
    Public Sub SettingsFormSaveIsReadBackByCConnection()
        TestDb.Reset()
        Dim Form As New FormSettingKoneksi2
        ' Showing the form runs its Load handler before the boxes are filled in.
        Form.Show()
        Form.Controls.Find("txtServerName", True)(0).Text = "127.0.0.1"
        Form.Controls.Find("txtPort", True)(0).Text = "3306"
        Form.Controls.Find("txtDatabaseName", True)(0).Text = "some_db"
        Form.Controls.Find("txtUserName", True)(0).Text = "someone"
        Form.Controls.Find("txtPassword", True)(0).Text = "secret"
        ' The click saves the file, calls SetConnectionMySQL2(True) and closes the form, so the
        ' assertions below read the reloaded connection.
        CType(Form.Controls.Find("btSave", True)(0), Windows.Forms.Button).PerformClick()

        Assert.Equal(CConnection.EServerType.MySQL2, CConnection.ServerType)
        Assert.Equal("some_db", CConnection.DatabaseName)
        Assert.Equal("Server=127.0.0.1;Database=some_db;User Id=someone;Password=secret;Port=3306;Convert Zero Datetime=True;", CConnection.ConnectionStringMySQL2)
        ' The saved file must not hold the database name as plain text.
        Assert.DoesNotContain("some_db", IO.File.ReadAllText(CApplication.ApplicationConnectionPathMySQL2))
    End Sub

    <Fact>
    Public Sub TestConnectionSucceedsAndFailsWithTheReasonAndALogLine()
        TestDb.Reset()
        Assert.True(CCommand.TestConnection())

        ' A wrong password for connection 1, once reloaded, must make the test fail with the
        ' server's reason.
        TestDb.SaveSettings(CApplication.ApplicationConnectionPathMySQL1, TestDb.OldDb, "wrong")
        CConnection.SetConnectionMySQL1(True)
        ' Cleared so the assertion sees only this failure's message.
        CApplication.CurrentErrorMessage = Nothing
        Assert.False(CCommand.TestConnection())
        Assert.Contains("Access denied", CApplication.CurrentErrorMessage)
        Assert.Contains("Access denied", TestDb.TodaysLog())
    End Sub

    <Fact>
    Public Sub MissingSettingsFileFailsTheTestInsteadOfThrowing()
        TestDb.Reset()
        ' A missing settings file must surface as a False result and a log line naming the file,
        ' not as an exception.
        IO.File.Delete(CApplication.ApplicationConnectionPathMySQL1)
        CConnection.SetConnectionMySQL1(True)
        Assert.False(CCommand.TestConnection())
        Assert.Contains("ConnectionMySQL1.cfg", TestDb.TodaysLog())
    End Sub

    <Fact>
    Public Sub InsertAndUpdateQuoteReservedColumnNames()
        TestDb.Reset()
        CConnection.SetConnectionMySQL2(False)
        Dim Values As New CTwoArraylist
        Values.Add("ID", 7)
        Values.Add("table", "members")
        ' The enum value is bound as a parameter; the check below expects its number, 2 for
        ' Delete.
        Values.Add("type", ItemEditor.ActionType.Delete)
        Assert.True(CCommand.ExecInsertOrUpdate("modelhistory", Values, CCommand.InsertOrUpdate.Insert))
        Values.Clear()
        Values.Add("table", "collections")
        ' Updating only table leaves type and ID as inserted. Where carries a leading space
        ' because it is appended as is.
        Assert.True(CCommand.ExecInsertOrUpdate("modelhistory", Values, CCommand.InsertOrUpdate.Update, " WHERE ID=7"))

        Dim Row = TestDb.Rows(TestDb.NewDb, "SELECT `table`, type FROM modelhistory").Rows(0)
        Assert.Equal("collections", Row(0))
        Assert.Equal(2, CInt(Row(1)))
    End Sub

    <Fact>
    Public Sub ScalarGivesTheDefaultForNoRowNullAndError()
        TestDb.Reset()
        CConnection.SetConnectionMySQL2(False)
        ' Covers the three default paths in turn: no row, a NULL from MAX over an empty table, and
        ' a query error.
        Assert.Equal("none", CCommand.ExecScalar("SELECT ID FROM branchs", "none"))
        Assert.Equal("none", CCommand.ExecScalar("SELECT MAX(ID) FROM branchs", "none"))
        Assert.Equal("none", CCommand.ExecScalar("SELECT nothing FROM nowhere", "none"))
        ' A failing adapter query returns an empty table rather than throwing.
        Assert.Equal(0, CCommand.ExecDataAdapter("SELECT nothing FROM nowhere").Rows.Count)
    End Sub

    <Fact>
    Public Sub NewCatalogIdentifiersFollowTheLargestOfTheirForm()
        TestDb.Reset()
        CConnection.SetConnectionMySQL2(False)
        Assert.Equal("INLIS000000000000001", Catalog.GetNewControlNumber())
        ' INLIS-X and 0010-0415000099 lack the prefix-plus-digits form, so the next numbers follow
        ' 9 and 41.
        TestDb.Exec(TestDb.NewDb, "INSERT INTO catalogs (ControlNumber, BIBID) VALUES ('INLIS000000000000009', '00000000041'), ('INLIS-X', '0010-0415000099'), ('inlis000000000000002', '00000000007')")
        Assert.Equal("INLIS000000000000010", Catalog.GetNewControlNumber())
        Assert.Equal("00000000042", Catalog.GetNewBIBID())
    End Sub

End Class
