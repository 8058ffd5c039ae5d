' Copies library loan records from a source MySQL database to a target one, starts the collection
' migration, shows record counts from the source, and appends a 990 field to a catalog's stored
' MARC record. All database access goes through the shared CConnection selection, so the order of
' calls matters. Source rows are read after SetConnectionMySQL1. Then SetConnectionMySQL2 is
' called, and every later lookup, existence check and insert runs against the target. The loan
' migrations share IsCancel, the cbIsSkipError and cbAppend check boxes, and the lbStatus/pbStatus
' progress display. UpdateCatalogFor990 relies on CreateDataField to split a field value into the
' subfield objects that are stored as separate rows.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region ' Declarations

#Region "Migrate Collection"

    ''' <summary>
    ''' Splits a MARC field value on "$" into subfield objects. Each piece is trimmed and has its
    ''' spaces collapsed. Pieces of one character or less are dropped, so "$a" alone yields nothing.
    ''' Tag must be numeric or Integer.Parse throws.
    ''' </summary>
    Private Function CreateDataField(ByVal Tag As String, ByVal FieldValue As String) As IList(Of MARC.DataField)
        ' RemoveEmptyEntries drops the empty piece in front of a leading "$", so "$a 123" splits
        ' into just "a 123".
        Dim FieldValues As String() = FieldValue.Split(New String() {"$"}, StringSplitOptions.RemoveEmptyEntries)
        Dim Items As IList(Of MARC.DataField) = New List(Of MARC.DataField)

        For Each FV As String In FieldValues
            Dim dataField As MARC.DataField = New MARC.DataField
            Dim dfValue As String = MARC.Util.CollapseSpaces(FV.Trim)

            If dfValue.Length > 1 Then
                ' Tags below 10, and tag 35, keep the whole piece with an empty subfield code. Any
                ' other tag treats the first character as the code. Example: tag "990" with piece
                ' "a 123" gives code "a" and value "123". Tag "008" with piece "xyz" gives code ""
                ' and value "xyz".
                If Not (Integer.Parse(Tag) >= 10 AndAlso Integer.Parse(Tag) <> 35) Then
                    dataField.Tag = ""
                    dataField.Value = MARC.Util.CollapseSpaces(dfValue.Trim)
                Else
                    dataField.Tag = dfValue.Substring(0, 1)
                    dataField.Value = MARC.Util.CollapseSpaces(dfValue.Substring(1).Trim)
                End If

                ' Length always matches the stored value after trimming and collapsing, not the
                ' raw piece.
                dataField.Length = dataField.Value.Length

                Items.Add(dataField)
            End If
        Next

        Return Items

    End Function

    ''' <summary>
    ''' Loads the catalog's MARC_LOC text and, when NoInduk is non-empty, appends a new 990 field to
    ''' it. The rebuilt MARC is written back to Catalogs. After that one catalog_ruas row is added
    ''' for the new field, plus one catalog_subruas row for each of its subfields. Nothing changes
    ''' when the catalog has no MARC_LOC or NoInduk is empty.
    ''' </summary>
    Private Sub UpdateCatalogFor990(ByVal CatalogID As String, ByVal CollectionID As String, ByVal NoInduk As String, ByVal WORKSHEET_ID As Integer)

        Dim mc As New MARC.MarcConverter
        Dim marcLOC As String
        Dim VALs As New CTwoArraylist
        Dim RuasVALs As New CTwoArraylist
        Dim SubRuasVALs As New CTwoArraylist

        ' The empty default makes a missing catalog row or NULL MARC_LOC skip the whole update.
        marcLOC = CCommand.ExecScalar("SELECT MARC_LOC FROM Catalogs WHERE ID=" & CatalogID, "")
        If Not String.IsNullOrEmpty(marcLOC) Then

            ' U+001E and U+001F are the MARC field terminator and subfield delimiter, used here to
            ' parse the stored text into control and variable fields.
            Dim rec As MARC.Record = mc.ConvertAsRecord(marcLOC, Char.ConvertFromUtf32(&H1E), Char.ConvertFromUtf32(&H1F), MARC.MarcConverter.MARCFORMAT.LOC)
            Dim ctrlFields As IList(Of MARC.ControlField) = rec.ControlField
            Dim varFields As IList(Of MARC.VariableField) = rec.VariableField
            Dim varField As New MARC.VariableField()
            Dim isHasChange As Boolean = False

            ' 990
            If Not String.IsNullOrEmpty(NoInduk) Then

                varField = New MARC.VariableField()
                varField.Tag = "990"
                varField.Name = "Tambahan NoInduk"
                varField.Repeatable = False
                varField.Fixed = True
                varField.Indicator1 = "#"
                varField.Indicator2 = "#"
                ' The value is written in the same "$code value" form that CreateDataField splits.
                ' For example, NoInduk "B001" becomes "$a B001", which yields one subfield "a" =
                ' "B001".
                varField.Value = "$a " & NoInduk
                varField.Length = varField.Value.Length

                varField.DataFields = CreateDataField(varField.Tag, varField.Value)

                ' The new field is added to the record's own variable field list, so the
                ' conversion below writes it out together with the existing fields.
                varFields.Add(varField)
                isHasChange = True
            End If

            If isHasChange Then
                ' update catalog
                Dim ldr As New MARC.RecordFactory.ListLeader()
                ' A fresh leader is built from WORKSHEET_ID rather than reusing the parsed one, so
                ' the leader matches the rebuilt record.
                MARC.MarcConverter.SetLeaderValue(ldr, False, WORKSHEET_ID)

                marcLOC = mc.ConvertAsMARC(ldr, ctrlFields, varFields, MARC.MarcConverter.MARCFORMAT.LOC, WORKSHEET_ID)
                VALs.Clear()
                VALs.Add("MARC_LOC", marcLOC)
                ' Row inserts are attempted only if the Catalogs update succeeds, so the ruas
                ' tables are not extended for a record that was not saved.
                If CCommand.ExecInsertOrUpdate("Catalogs", VALs, CCommand.InsertOrUpdate.Update, " WHERE ID=" & CatalogID) Then
                    ' insert catalog_ruas for the added 990 only; the 990 fields already in the
                    ' record have their rows.
                    Dim items = (From i As MARC.VariableField In varFields
                                Where i.Tag = "990" AndAlso i Is varField Select i).ToList()
                    If Not items Is Nothing AndAlso items.Count > 0 Then
                        Dim j As Integer = 0
                        ' New rows continue after the catalog's highest existing Sequence. With no
                        ' rows the default "0" makes the first new Sequence 1. For example, if the
                        ' current maximum is 7, the added 990 gets 8.
                        Dim currMaxSequence As Integer = Integer.Parse(CCommand.ExecScalar("SELECT MAX(Sequence) FROM Catalog_Ruas WHERE CatalogID=" & CatalogID, "0"))
                        Dim currSequence As Integer = currMaxSequence
                        While j < items.Count
                            currSequence += 1
                            Dim item As MARC.VariableField = items.Item(j)
                            j += 1

                            RuasVALs.Clear()
                            RuasVALs.Add("CatalogID", CatalogID)
                            RuasVALs.Add("Tag", item.Tag)
                            RuasVALs.Add("Indicator1", item.Indicator1)
                            RuasVALs.Add("Indicator2", item.Indicator2)
                            RuasVALs.Add("Value", item.Value)
                            RuasVALs.Add("Sequence", currSequence)
                            If CCommand.ExecInsertOrUpdate("catalog_ruas", RuasVALs, CCommand.InsertOrUpdate.Insert, "") Then
                                ' The highest ID in the whole catalog_ruas table is read back and
                                ' used as the parent ID for the subfield rows. A result of 0 ends
                                ' the method without writing any subfields.
                                Dim ruasID As Integer = Integer.Parse(CCommand.ExecScalar("SELECT MAX(ID) FROM catalog_ruas", "0"))
                                If ruasID = 0 Then Exit Sub

                                ' ReInsert the Ruas_DT
                                If Not item.DataFields Is Nothing Then
                                    SubRuasVALs.Clear()

                                    Dim k As Integer = 0
                                    ' k is incremented before it is stored, so subfield Sequence
                                    ' values start at 1 and follow the order CreateDataField
                                    ' produced.
                                    While k < item.DataFields.Count
                                        Dim dataField As MARC.DataField = item.DataFields(k)
                                        k += 1

                                        SubRuasVALs.Clear()
                                        SubRuasVALs.Add("RuasID", ruasID)
                                        SubRuasVALs.Add("SubRuas", dataField.Tag)
                                        SubRuasVALs.Add("Value", dataField.Value)
                                        SubRuasVALs.Add("Sequence", k)
                                        CCommand.ExecInsertOrUpdate("catalog_subruas", SubRuasVALs, CCommand.InsertOrUpdate.Insert, "")
                                    End While
                                End If

                            End If
                        End While
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing IsCancel first keeps a cancellation left over from an earlier run from stopping
    ''' this one. The migrations run in the listed order, with MigrateCollections last, after the
    ''' lookup tables.
    ''' </summary>
    Private Sub btMigrateKoleksi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btMigrateKoleksi.Click
        IsCancel = False

        Call MigrateCurrency()
        Call MigratePartner()
        Call MigrateLocation()
        Call MigrateCollectionRules()
        Call MigrateCollectionCategorys()
        Call MigrateCollectionMedias()
        Call MigrateCollectionSources()
        Call MigrateCollectionStatus()
        Call MigrateCollections()

        MsgBox("Migrasi Koleksi selesai", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Shows the member count from the source database. The connection is switched to MySQL1 for
    ''' the query and switched back only if it was MySQL2 before. Otherwise it is left on MySQL1.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        ' The "0" default lets CInt succeed when the query returns nothing.
        Dim count As Integer = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM members", "0"))
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)

        MsgBox("Jumlah Anggota : " & count.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Same pattern as the member count, applied to the source catalogs table.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        Dim count As Integer = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM catalogs", "0"))
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)

        MsgBox("Jumlah Katalog : " & count.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Same pattern as the member count, applied to the source collections table.
    ''' </summary>
    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        Dim count As Integer = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM collections", "0"))
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)

        MsgBox("Jumlah Koleksi : " & count.ToString("N0"), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Same pattern as the member count, applied to the source loan item table.
    ''' </summary>
    Private Sub LinkLabel4_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel4.LinkClicked
        Dim Previous As CConnection.EServerType = CConnection.ServerType
        CConnection.SetConnectionMySQL1(False)
        Dim count As Integer = CInt(CCommand.ExecScalar("SELECT COUNT(*) FROM collectionloanitems", "0"))
        If Previous = CConnection.EServerType.MySQL2 Then CConnection.SetConnectionMySQL2(False)

        MsgBox("Jumlah Peminjaman : " & count.ToString("N0"), MsgBoxStyle.Information)
    End Sub

#End Region ' Migrate Collection

#Region "Migrate Peminjaman"

    ''' <summary>
    ''' Copies collectionloans rows from MySQL1 to MySQL2 and keeps their IDs. Branch and user
    ''' references are remapped by name to the target's IDs. Rows whose ID already exists in the
    ''' target are skipped, so running the method again inserts only missing loans.
    ''' </summary>
    Private Sub MigrateCollectionLoan()

        If IsCancel Then Exit Sub

        AddLog("Start migration collectionloans")

        CConnection.SetConnectionMySQL1(False)
        ' The LEFT JOIN keeps loans with no matching branch. Their BranchName is empty, so no
        ' Branch_id is written for them.
        Dim sqlSource As String = "SELECT collectionloans.*, branchs.Name as BranchName " & _
                                  "FROM collectionloans LEFT JOIN branchs ON collectionloans.Branch_id = branchs.ID"
        Dim dt As DataTable = CCommand.ExecDataAdapter(sqlSource, False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)
        ' These lookups run on the target after the switch. They map lowercase user names and
        ' branch names to target IDs. The source values are lowercased below so the match ignores
        ' case.
        Dim htUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim htBranch As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM branchs")
        Dim VALs As New CTwoArraylist

        Dim maxRows As Integer = dt.Rows.Count
        Dim totalSkipped As Integer = 0
        Dim totalInserted As Integer = 0
        Dim totalError As Integer = 0

        For i As Integer = 0 To maxRows - 1

            If IsCancel Then Exit For

            Try
                Dim ID As String = dt.Rows(i)("ID").ToString
                Dim CollectionCount As String = dt.Rows(i)("CollectionCount").ToString
                Dim LateCount As String = dt.Rows(i)("LateCount").ToString
                Dim ExtendCount As String = dt.Rows(i)("ExtendCount").ToString
                Dim LoanCount As String = dt.Rows(i)("LoanCount").ToString
                Dim ReturnCount As String = dt.Rows(i)("ReturnCount").ToString
                Dim MemberID As String = dt.Rows(i)("Member_id").ToString
                Dim BranchID As String = dt.Rows(i)("Branch_id").ToString
                Dim BranchName As String = dt.Rows(i)("BranchName").ToString.ToLower
                Dim CreateBy As String = dt.Rows(i)("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(i)("CreateDate").ToString
                ' Dates are parsed with CDate and rewritten as yyyy-MM-dd, so any time part is
                ' dropped. For example, a CreateDate that CDate reads as 5 March 2020 14:30 is
                ' stored as "2020-03-05".
                If Not String.IsNullOrEmpty(CreateDate) Then CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                Dim CreateTerminal As String = dt.Rows(i)("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(i)("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                Dim UpdateTerminal As String = dt.Rows(i)("UpdateTerminal").ToString

                ' This check runs against the target, because the connection is already MySQL2.
                Dim currID As String = CCommand.ExecScalar("SELECT ID FROM collectionloans WHERE ID = " & ID, "")
                If Not String.IsNullOrEmpty(currID) Then
                    totalSkipped += 1
                    lbStatus.Text = "Tabel : collectionloans. " & (i + 1).ToString("N0") & " of " & _
                                    maxRows.ToString("N0") & ". Inserted : " & totalInserted.ToString("N0") & _
                                    ". Skipped : " & totalSkipped.ToString("N0") & ". Error : " & totalError.ToString("N0")

                    ' The bar shows the rounded percentage of rows processed. For example, row 3
                    ' of 8 gives 37.5, which CInt rounds to 38. The skip path updates progress
                    ' itself because Continue For bypasses the update at the end of the loop.
                    pbStatus.Value = CInt(((i + 1) / maxRows) * 100)
                    lbStatus.Refresh()
                    ' DoEvents lets the form repaint and other handlers run between rows, which is
                    ' how IsCancel can become true during the loop.
                    Application.DoEvents()

                    Continue For
                End If

                VALs.Clear()
                ' The source ID is inserted explicitly, so target IDs match the source IDs and the
                ' existence check above stays valid on later runs.
                VALs.Add("ID", ID)
                ' Empty values are left out of the insert instead of being sent as empty strings.
                ' The same rule applies to every optional column below.
                If Not String.IsNullOrEmpty(CollectionCount) Then VALs.Add("CollectionCount", CollectionCount)
                If Not String.IsNullOrEmpty(LateCount) Then VALs.Add("LateCount", LateCount)
                If Not String.IsNullOrEmpty(ExtendCount) Then VALs.Add("ExtendCount", ExtendCount)
                If Not String.IsNullOrEmpty(LoanCount) Then VALs.Add("LoanCount", LoanCount)
                If Not String.IsNullOrEmpty(ReturnCount) Then VALs.Add("ReturnCount", ReturnCount)
                VALs.Add("Member_id", MemberID)
                ' Branch_id is taken from the target by branch name, not copied from the source.
                ' An unmatched name leaves the column out.
                If Not htBranch(BranchName) Is Nothing Then VALs.Add("Branch_id", htBranch(BranchName))
                If Not String.IsNullOrEmpty(CreateBy) Then
                    ' A creator with no matching user name in the target is left out rather than
                    ' failing the row. UpdateBy below follows the same rule.
                    If Not htUsers(CreateBy) Is Nothing Then VALs.Add("CreateBy", htUsers(CreateBy))
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then VALs.Add("CreateDate", CreateDate)
                If Not String.IsNullOrEmpty(CreateTerminal) Then VALs.Add("CreateTerminal", CreateTerminal)
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not htUsers(UpdateBy) Is Nothing Then VALs.Add("UpdateBy", htUsers(UpdateBy))
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then VALs.Add("UpdateDate", UpdateDate)
                If Not String.IsNullOrEmpty(UpdateTerminal) Then VALs.Add("UpdateTerminal", UpdateTerminal)

                ' A false return from the insert counts as an error without stopping the loop.
                ' Only exceptions reach the stop-or-continue choice below.
                If CCommand.ExecInsertOrUpdate("collectionloans", VALs, CCommand.InsertOrUpdate.Insert, "") Then
                    totalInserted += 1
                Else
                    totalError += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                ' With skip-errors unchecked, the first exception shows a message and ends the
                ' loop. The status line then keeps the previous row's figures, although the end
                ' result is still logged.
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    totalError += 1
                End If
            End Try

            lbStatus.Text = "Tabel : collectionloans. " & (i + 1).ToString("N0") & " of " & _
                                    maxRows.ToString("N0") & ". Inserted : " & totalInserted.ToString("N0") & _
                                    ". Skipped : " & totalSkipped.ToString("N0") & ". Error : " & totalError.ToString("N0")

            pbStatus.Value = CInt(((i + 1) / maxRows) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next
        AddLog("End migration collectionloans")
        AddLog("collectionloans result. Inserted : " & totalInserted.ToString("N0") & _
                ". Skipped : " & totalSkipped.ToString("N0") & ". Error : " & totalError.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Copies collectionloanitems rows from MySQL1 to MySQL2. Each item takes its audit columns
    ''' from its parent loan. Users are remapped by name, and the item's own key columns are copied
    ''' unchanged.
    ''' </summary>
    Private Sub MigrateCollectionLoanItem()

        If IsCancel Then Exit Sub

        AddLog("Start migration collectionloanitems")

        CConnection.SetConnectionMySQL1(False)
        ' The INNER JOIN drops items whose parent loan is missing from the source. The
        ' Create/Update columns come from collectionloans, not from the item.
        Dim sqlSource As String = _
            "SELECT collectionloanitems.*, collectionloans.CreateBy,collectionloans.CreateDate,collectionloans.CreateTerminal," & _
                    " collectionloans.UpdateBy,collectionloans.UpdateDate,collectionloans.UpdateTerminal" & _
            " FROM collectionloanitems " & _
            " INNER JOIN collectionloans ON collectionloanitems.CollectionLoan_id = collectionloans.ID"

        Dim dt As DataTable = CCommand.ExecDataAdapter(sqlSource, False, False, Nothing)

        CConnection.SetConnectionMySQL2(False)
        Dim htUsers As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim VALs As New CTwoArraylist

        Dim maxRows As Integer = dt.Rows.Count
        Dim totalSkipped As Integer = 0
        Dim totalInserted As Integer = 0
        Dim totalError As Integer = 0

        For i As Integer = 0 To maxRows - 1

            If IsCancel Then Exit For

            Try
                Dim ID As String
                Dim CollectionLoan_id As String = dt.Rows(i)("CollectionLoan_id").ToString
                Dim LoanDate As String = dt.Rows(i)("LoanDate").ToString
                If Not String.IsNullOrEmpty(LoanDate) Then LoanDate = String.Format("{0:yyyy-MM-dd}", CDate(LoanDate))
                Dim DueDate As String = dt.Rows(i)("DueDate").ToString
                If Not String.IsNullOrEmpty(DueDate) Then DueDate = String.Format("{0:yyyy-MM-dd}", CDate(DueDate))
                Dim ActualReturn As String = dt.Rows(i)("ActualReturn").ToString
                If Not String.IsNullOrEmpty(ActualReturn) Then ActualReturn = String.Format("{0:yyyy-MM-dd}", CDate(ActualReturn))
                Dim LateDays As String = dt.Rows(i)("LateDays").ToString
                Dim LoanStatus As String = dt.Rows(i)("LoanStatus").ToString
                Dim Collection_id As String = dt.Rows(i)("Collection_id").ToString
                Dim member_id As String = dt.Rows(i)("member_id").ToString
                Dim CreateBy As String = dt.Rows(i)("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                Dim CreateTerminal As String = dt.Rows(i)("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(i)("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                Dim UpdateTerminal As String = dt.Rows(i)("UpdateTerminal").ToString

                ' Duplicate detection happens only in append mode. The key is the loan ID, the
                ' loan date and the collection ID. Without append, every source row is inserted.
                If cbAppend.Checked Then
                    ' LoanDate is already in yyyy-MM-dd form here, so it compares against the
                    ' target's stored date. An empty LoanDate is compared with ''.
                    ID = CCommand.ExecScalar("SELECT CollectionLoan_id FROM collectionloanitems WHERE CollectionLoan_id = " & CollectionLoan_id & " AND LoanDate = '" & LoanDate & "' AND COLLECTION_ID = " & Collection_id, "")
                    If Not String.IsNullOrEmpty(ID) Then
                        totalSkipped += 1
                        lbStatus.Text = "Tabel : collectionloanitems. " & (i + 1).ToString("N0") & " of " & _
                                        maxRows.ToString("N0") & ". Inserted : " & totalInserted.ToString("N0") & _
                                        ". Skipped : " & totalSkipped.ToString("N0") & ". Error : " & totalError.ToString("N0")

                        pbStatus.Value = CInt(((i + 1) / maxRows) * 100)
                        lbStatus.Refresh()
                        Application.DoEvents()

                        Continue For
                    End If
                End If

                VALs.Clear()
                VALs.Add("CollectionLoan_id", CollectionLoan_id)
                If Not String.IsNullOrEmpty(LoanDate) Then VALs.Add("LoanDate", LoanDate)
                If Not String.IsNullOrEmpty(DueDate) Then VALs.Add("DueDate", DueDate)
                If Not String.IsNullOrEmpty(ActualReturn) Then VALs.Add("ActualReturn", ActualReturn)
                If Not String.IsNullOrEmpty(LateDays) Then VALs.Add("LateDays", LateDays)
                If Not String.IsNullOrEmpty(LoanStatus) Then VALs.Add("LoanStatus", LoanStatus)
                ' Collection_id and member_id are always sent, even when empty, unlike the
                ' optional columns around them.
                VALs.Add("Collection_id", Collection_id)
                VALs.Add("member_id", member_id)
                If Not String.IsNullOrEmpty(CreateBy) Then
                    ' Creator and updater names that are unknown in the target are left out, the
                    ' same as in the loan migration.
                    If Not htUsers(CreateBy) Is Nothing Then VALs.Add("CreateBy", htUsers(CreateBy))
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then VALs.Add("CreateDate", CreateDate)
                If Not String.IsNullOrEmpty(CreateTerminal) Then VALs.Add("CreateTerminal", CreateTerminal)
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not htUsers(UpdateBy) Is Nothing Then VALs.Add("UpdateBy", htUsers(UpdateBy))
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then VALs.Add("UpdateDate", UpdateDate)
                If Not String.IsNullOrEmpty(UpdateTerminal) Then VALs.Add("UpdateTerminal", UpdateTerminal)

                ' An insert that returns false is counted as an error and the loop continues.
                If CCommand.ExecInsertOrUpdate("collectionloanitems", VALs, CCommand.InsertOrUpdate.Insert, "") Then
                    totalInserted += 1
                Else
                    totalError += 1
                End If

            Catch ex As Exception
                AddLog(ex.Message)
                ' When skip-errors is off, the first exception stops the loop after showing a
                ' message. When it is on, the row is counted as an error and the next row is
                ' processed.
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    totalError += 1
                End If
            End Try

            lbStatus.Text = "Tabel : collectionloanitems. " & (i + 1).ToString("N0") & " of " & _
                                    maxRows.ToString("N0") & ". Inserted : " & totalInserted.ToString("N0") & _
                                    ". Skipped : " & totalSkipped.ToString("N0") & ". Error : " & totalError.ToString("N0")

            ' The progress bar uses the same rounded-percentage calculation as the loan migration.
            pbStatus.Value = CInt(((i + 1) / maxRows) * 100)
            lbStatus.Refresh()
            Application.DoEvents()
        Next

        AddLog("End migration collectionloanitems")
        AddLog("collectionloanitems result. Inserted : " & totalInserted.ToString("N0") & _
                ". Skipped : " & totalSkipped.ToString("N0") & ". Error : " & totalError.ToString("N0"))
    End Sub

    ''' <summary>
    ''' Loan headers are migrated before their items. MigrateCollectionLoanItem checks IsCancel on
    ''' entry, so a cancellation during the first step also skips the second.
    ''' </summary>
    Private Sub btMigratePeminjaman_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btMigratePeminjaman.Click

        IsCancel = False

        Call MigrateCollectionLoan()

        Call MigrateCollectionLoanItem()

        MsgBox("Migrasi Peminjaman selesai", MsgBoxStyle.Information)

    End Sub

#End Region ' Migrate Peminjaman

#Region "Form Events"

    ''' <summary>
    ''' Error messages from CApplication are turned off while skip-errors is checked and back on
    ''' when it is cleared.
    ''' </summary>
    Private Sub cbIsSkipError_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbIsSkipError.CheckedChanged
        If cbIsSkipError.Checked Then
            CApplication.IsShowErrorMessage = False
        Else
            CApplication.IsShowErrorMessage = True
        End If
    End Sub
#End Region ' Form Events

End Class
