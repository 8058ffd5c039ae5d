' Migrates member and catalog data between two MySQL connections chosen through the shared
' CConnection toggles SetConnectionMySQL1 and SetConnectionMySQL2, reporting progress on the
' form's status label and progress bar. MigrateCatalogs first ensures the first connection's
' catalogs table has MARC_LOC and Publikasi columns, converting VELNEDOR-style MARC into LOC form.
' It then reads every catalog and derives summary columns (author, subject, ISBN, call number,
' note) from the parsed MARC tags. Each catalog is written to the second connection as a catalogs
' row plus catalog_ruas and catalog_subruas rows. Every database call goes to whichever connection
' was set last, so the order of the toggles decides where each read or write lands.
Imports System.Data.OleDb
Imports INLISLITE.CConnection
Imports INLISLITE.CCommand
Imports INLISLITE.CUtil
Imports System.Configuration
Imports System.Text.RegularExpressions

Imports MARC
Imports System.Security.Cryptography


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub btMigrateAnggota_Click(sender As System.Object, e As System.EventArgs) Handles btMigrateAnggota.Click
        ' Reset first so a cancel left over from an earlier run does not stop this run;
        ' MigrateCatalogs returns at once when IsCancel is set.
        IsCancel = False
        MigrateCollectionCategorys()
        MigrateMembers()
        MigrateMemberLoanAuthorizeCategory()
        MigrateMemberLoanAuthorizeLocation()
        MsgBox("Migrasi Anggota selesai", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Parses a MARC string into a Record, returning Nothing for null or empty input or when the
    ''' converter throws, so callers must check for Nothing.
    ''' </summary>
    Private Function LoadTagFromMARC(MARC As String) As Record
        If String.IsNullOrEmpty(MARC) Then
            Return Nothing
        End If

        Try

            Dim MarcConverter = New MarcConverter()
            Dim MarcRecord As Record = Nothing
            ' The selector is the literal "LOC", so only the LOC branch runs: field separator
            ' character 30 and subfield delimiter character 31, the ISO 2709 control characters.
            Select Case "LOC"
                Case "VELNEDOR"
                    MarcRecord = MarcConverter.ConvertAsRecord(MARC, "^", "$", MarcConverter.MARCFORMAT.VELNEDOR)
                Case "LOC"
                    MarcRecord = MarcConverter.ConvertAsRecord(MARC, Char.ConvertFromUtf32(30), Char.ConvertFromUtf32(31), MarcConverter.MARCFORMAT.LOC)
            End Select
            Return MarcRecord
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Private Sub MigrateCatalogs()

        If IsCancel Then Return

        AddLog("Start migration catalogs")

        Dim SQL = ""
        Dim dtTable As DataTable
        Dim TotalRows As Integer = 0
        Dim TotalSkip As Integer = 0
        Dim TotalError As Integer = 0

        ' The deletion and the three lookups below all run against the second connection.
        CConnection.SetConnectionMySQL2(False)
        ' Without append mode the target table is emptied first, so every source row is then
        ' inserted again.
        If cbAppend.Checked = False Then
            AddLog("Start Deleting catalogs")
            ExecNonQuery("DELETE FROM catalogs", Nothing)
            AddLog("End Deleting catalogs")
        End If

        ' Each lookup maps a lowercased name to its ID; CreateBy, UpdateBy and WorksheetName are
        ' lowercased further down so their keys match.
        Dim MemberHt As Hashtable = ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        Dim BranchHt As Hashtable = ExecDataReaderHT("SELECT LOWER(Name),ID FROM branchs")
        Dim WorksheetHt As Hashtable = ExecDataReaderHT("SELECT LOWER(Name),ID FROM worksheets")

        CConnection.SetConnectionMySQL1(False)
        Dim IsMARC_LOCColExists As Boolean
        ' ExecScalar falls back to "0" when the query returns nothing, so a missing column reads
        ' as False and gets created below.
        IsMARC_LOCColExists = CUtil.ConvertToBoolean(ExecScalar("SHOW COLUMNS FROM `catalogs` LIKE 'MARC_LOC'", "0"))
        Dim IsPublikasiColExists As Boolean = CUtil.ConvertToBoolean(ExecScalar("SHOW COLUMNS FROM `catalogs` LIKE 'Publikasi'", "0"))
        Dim IsQUAPublikasiColExists As Boolean = CUtil.ConvertToBoolean(ExecScalar("SHOW COLUMNS FROM `quarantined_catalogs` LIKE 'Publikasi'", "0"))

        AddLog("Update Delimiter Setting For Tag 300")
        ' Sets the delimiters for subfields b and c of the field with id 54, which the log message
        ' names as tag 300.
        ExecNonQuery("UPDATE fielddatas SET Delimiter=' : ' WHERE Field_id=54 AND Code='b'", Nothing)
        ExecNonQuery("UPDATE fielddatas SET Delimiter=' ; ' WHERE Field_id=54 AND Code='c'", Nothing)

        Dim Converter As MarcConverter = New MarcConverter
        Dim CTwo As New CTwoArraylist
        If IsMARC_LOCColExists = False Then
            AddLog("MARC_LOC Column doesn't exists")

            AddLog("Start creating MARC_LOC Column")
            If ExecNonQuery("ALTER TABLE `catalogs` ADD COLUMN `MARC_LOC` TEXT NULL AFTER `MARC`", Nothing) Then
                AddLog("End creating MARC_LOC Column")

                AddLog("Start filling MARC_LOC Column")
                Try
                    ' Only rows whose MARC_LOC is still NULL are converted. Any exception ends the
                    ' whole fill loop, and rows left NULL are converted one at a time later
                    ' through FillMARCLOC.
                    Dim CIDTable As DataTable = ExecDataAdapter("SELECT ID,Worksheet_id FROM Catalogs WHERE MARC_LOC IS NULL", False, False, Nothing)
                    Dim TotalIDs As Integer = CIDTable.Rows.Count
                    Dim RowLoop As Integer
                    For RowLoop = 0 To TotalIDs - 1
                        ' The percentage is a Double that is converted to the progress bar's
                        ' integer value, e.g. row 1 of 3 gives 33.33, stored as 33.
                        pbStatus.Value = ((RowLoop + 1) / TotalIDs * 100)
                        lbStatus.Text = (RowLoop + 1) & " of " & TotalIDs
                        ' DoEvents keeps the form repainting and responsive during the long loop.
                        Application.DoEvents()

                        Dim CatalogID As String = CIDTable.Rows(RowLoop)(0).ToString
                        Dim WorksheetID As Integer = CIDTable.Rows(RowLoop)(1).ToString
                        Dim MARC As String = CCommand.ExecScalar("SELECT MARC FROM Catalogs WHERE ID=" & CatalogID, "")
                        If String.IsNullOrEmpty(MARC) Then Continue For

                        ' Source MARC uses "^" between fields and "$" before subfield codes. It is
                        ' re-serialised as LOC with a leader set for the catalog's worksheet.
                        Dim m = Converter.ConvertAsRecord(MARC, "^", "$", MarcConverter.MARCFORMAT.VELNEDOR)
                        If m Is Nothing Then Continue For

                        Dim Leader As New RecordFactory.ListLeader
                        MarcConverter.SetLeaderValue(Leader, False, WorksheetID)

                        Dim MARCLOC As String = Converter.ConvertAsMARC(Leader, m, MarcConverter.MARCFORMAT.LOC, WorksheetID)

                        CTwo.Clear()
                        CTwo.Add("MARC_LOC", MARCLOC)
                        ExecInsertOrUpdate("Catalogs", CTwo, CCommand.InsertOrUpdate.Update, " WHERE ID=" & CatalogID)
                    Next

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try
                AddLog("End filling MARC_LOC Column")
            End If
        End If

        ' Publikasi is created empty here. It is filled by the UPDATE statements inside the
        ' catalog loop below.
        If IsPublikasiColExists = False Then
            AddLog("Publikasi Column on catalogs doesn't exists")

            AddLog("Start creating Publikasi Column")
            If ExecNonQuery("ALTER TABLE `catalogs` ADD COLUMN `Publikasi` VARCHAR(700) NULL AFTER `PublishYear`", Nothing) Then
                AddLog("End creating Publikasi Column")
            Else
                AddLog("Failed creating Publikasi Column")
            End If

        End If

        If IsQUAPublikasiColExists = False Then
            AddLog("Publikasi Column on quarantined_catalogs doesn't exists")

            AddLog("Start creating Publikasi Column")
            If ExecNonQuery("ALTER TABLE `quarantined_catalogs` ADD COLUMN `Publikasi` VARCHAR(700) NULL AFTER `PublishYear`", Nothing) Then
                AddLog("End creating Publikasi Column")
            Else
                AddLog("Failed creating Publikasi Column")
            End If

        End If

        ' The LEFT JOINs keep catalogs with no matching branch or worksheet. Such rows get an
        ' empty WorksheetName and fall back to worksheet 1.
        SQL = "SELECT catalogs.*, branchs.Name as BranchName, worksheets.Name as WorksheetName " &
        "FROM catalogs " &
        "LEFT JOIN branchs ON catalogs.Branch_id = branchs.ID " &
        "LEFT JOIN worksheets ON catalogs.Worksheet_id = worksheets.ID"
        dtTable = ExecDataAdapter(SQL, False, False, Nothing)

        ' Switches to the second connection for the per-row checks and inserts.
        CConnection.SetConnectionMySQL2(False)

        Dim CTwoRu As New CTwoArraylist
        Dim CTwoSubRu As New CTwoArraylist
        Dim TotalData As Integer = dtTable.Rows.Count
        TotalRows = 0
        TotalSkip = 0
        TotalError = 0

        For DataLoop = 0 To TotalData - 1


            If IsCancel Then Exit For

            Try

                Dim ID As Double = dtTable.Rows(DataLoop)("ID").ToString

                Dim WorksheetName = dtTable.Rows(DataLoop)("WorksheetName").ToString.ToLower
                ' Rewrites these two worksheet names to the ones used as WorksheetHt keys, so the
                ' lookup can succeed.
                If WorksheetName = "berkas komputer" Then
                    WorksheetName = "sumber elektronik"
                ElseIf WorksheetName = "tebitan berkala" Then
                    WorksheetName = "terbitan berkala"
                End If
                Dim WorksheetID = "1"
                If Not String.IsNullOrEmpty(WorksheetName) Then
                    If Not WorksheetHt(WorksheetName) Is Nothing Then
                        WorksheetID = WorksheetHt(WorksheetName).ToString
                    Else
                        WorksheetID = "1"
                    End If
                Else
                    WorksheetID = "1"
                End If

                Dim MARCLOC As String = dtTable.Rows(DataLoop)("MARC_LOC").ToString
                If String.IsNullOrEmpty(MARCLOC) Then
                    ' FillMARCLOC switches to the first connection and leaves it there, which is
                    ' why the second connection is selected again before any writes.
                    MARCLOC = FillMARCLOC(ID.ToString, WorksheetID)
                End If

                Dim r = LoadTagFromMARC(MARCLOC)
                ' An empty or unparsable MARC_LOC leaves r as Nothing, so reading VariableField
                ' throws and the row goes to the Catch block below.
                Dim Fields = r.VariableField

                Dim ControlNumber = dtTable.Rows(DataLoop)("ControlNumber").ToString
                Dim BIBID = dtTable.Rows(DataLoop)("BIBID").ToString
                Dim Title = dtTable.Rows(DataLoop)("Title").ToString
                ' Text columns are capped at 700 characters here and 255 for the shorter fields
                ' below, cut from the start of the string.
                If Title.Length > 700 Then Title = Title.Substring(0, 700)
                Dim FirstAuthor = (From i In Fields Where i.Tag = "100" OrElse i.Tag = "700" Select i).ToList
                Dim Author As String = ""
                For i = 0 To FirstAuthor.Count - 1
                    ' Removes each "$" with the following word character. The lazy middle group
                    ' and optional trailing "$" match nothing, so the subfield text stays, e.g.
                    ' "$aSmith, John$d1950" becomes "Smith, John1950".
                    Dim m = Regex.Replace(FirstAuthor(i).Value, "(\$\w)(.*?)(\$?)", "")
                    Author &= m & "; "
                Next
                ' Trim runs before TrimEnd so the trailing "; " loses its space first. For
                ' example, "A; B; " becomes "A; B;" and then "A; B".
                Author = Util.CollapseSpaces(Author.Trim).TrimEnd(";")
                If Author.Length > 700 Then Author = Author.Substring(0, 700)
                Dim Edition = dtTable.Rows(DataLoop)("Edition").ToString
                If Edition.Length > 255 Then Edition = Edition.Substring(0, 255)
                Dim Publisher = dtTable.Rows(DataLoop)("Publisher").ToString
                If Publisher.Length > 255 Then Publisher = Publisher.Substring(0, 255)
                Dim PublishLocation = dtTable.Rows(DataLoop)("PublishLocation").ToString
                If PublishLocation.Length > 255 Then PublishLocation = PublishLocation.Substring(0, 255)
                Dim PublishYear = dtTable.Rows(DataLoop)("PublishYear").ToString
                If PublishYear.Length > 255 Then PublishYear = PublishYear.Substring(0, 255)
                Dim Subject = (From i In Fields Where i.Tag = "600" OrElse i.Tag = "610" OrElse i.Tag = "611" OrElse i.Tag = "650" OrElse i.Tag = "651" Select i).ToList
                Dim StringSubject As String = ""
                For i = 0 To Subject.Count - 1
                    Dim m = Regex.Replace(Subject(i).Value, "(\$\w)(.*?)(\$?)", "")
                    StringSubject &= m & " -- "
                Next
                ' Drops the final 4-character " -- " separator, e.g. "Art -- History -- " becomes
                ' "Art -- History".
                If StringSubject.EndsWith(" -- ") Then StringSubject = StringSubject.Remove(StringSubject.Length - 4)
                StringSubject = Util.CollapseSpaces(StringSubject.Trim)
                If StringSubject.Length > 700 Then StringSubject = StringSubject.Substring(0, 700)

                Dim PhysicalDescription = dtTable.Rows(DataLoop)("Description").ToString
                If PhysicalDescription.Length > 255 Then PhysicalDescription = PhysicalDescription.Substring(0, 255)
                Dim FirstISBN = (From i In Fields Where i.Tag = "020" Select i).ToList
                Dim ISBN As String = ""
                For i = 0 To FirstISBN.Count - 1
                    Dim m = Regex.Replace(FirstISBN(i).Value, "(\$\w)(.*?)(\$?)", "")
                    ISBN &= m & "; "
                Next
                ISBN = Util.CollapseSpaces(ISBN.Trim).TrimEnd(";")
                If ISBN.Length > 700 Then ISBN = ISBN.Substring(0, 700)
                Dim FirstNomorPanggil = (From i In Fields Where i.Tag = "084" Select i).ToList
                Dim CallNumber As String = ""
                For i = 0 To FirstNomorPanggil.Count - 1
                    Dim m = Regex.Replace(FirstNomorPanggil(i).Value, "(\$\w)(.*?)(\$?)", "")
                    CallNumber &= m & "; "
                Next
                CallNumber = Util.CollapseSpaces(CallNumber.Trim).TrimEnd(";")
                If CallNumber.Length > 700 Then CallNumber = CallNumber.Substring(0, 700)
                Dim Note = (From i In Fields Where i.Tag = "500" OrElse i.Tag = "538" Select i).ToList
                Dim StringNote As String = ""
                For i = 0 To Note.Count - 1
                    Dim m = Regex.Replace(Note(i).Value, "(\$\w)(.*?)(\$?)", "")
                    StringNote &= m & "; "
                Next
                StringNote = Util.CollapseSpaces(StringNote.Trim).TrimEnd(";")
                If StringNote.Length > 700 Then StringNote = StringNote.Substring(0, 700)
                Dim Languages = dtTable.Rows(DataLoop)("Languages").ToString
                If Languages.Length > 255 Then Languages = Languages.Substring(0, 255)
                Dim DeweyNo = dtTable.Rows(DataLoop)("DeweyNo").ToString
                If DeweyNo.Length > 255 Then DeweyNo = DeweyNo.Substring(0, 255)
                Dim ApproveDateOPAC = dtTable.Rows(DataLoop)("ApproveDateOPAC").ToString
                If Not String.IsNullOrEmpty(ApproveDateOPAC) Then
                    ' CDate parses the stored text using the current culture, and the result is
                    ' written as yyyy-MM-dd. Empty dates stay empty and are left out of the
                    ' insert.
                    ApproveDateOPAC = String.Format("{0:yyyy-MM-dd}", CDate(ApproveDateOPAC))
                End If

                Dim IsOPAC = CUtil.ConvertToBoolean(dtTable.Rows(DataLoop)("IsOPAC").ToString)
                Dim IsBNI = CUtil.ConvertToBoolean(dtTable.Rows(DataLoop)("IsBNI").ToString)
                Dim IsKIN = CUtil.ConvertToBoolean(dtTable.Rows(DataLoop)("IsKIN").ToString)
                Dim CoverURL = dtTable.Rows(DataLoop)("CoverURL").ToString

                Dim CreateBy As String = dtTable.Rows(DataLoop)("CreateBy").ToString.ToLower
                Dim CreateDate = dtTable.Rows(DataLoop)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If

                Dim CreateTerminal = dtTable.Rows(DataLoop)("CreateTerminal").ToString
                Dim UpdateBy As String = dtTable.Rows(DataLoop)("UpdateBy").ToString.ToLower
                Dim UpdateDate = dtTable.Rows(DataLoop)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If

                Dim UpdateTerminal = dtTable.Rows(DataLoop)("UpdateTerminal").ToString

                ' Selects the second connection again because FillMARCLOC may have switched to the
                ' first one during this row.
                CConnection.SetConnectionMySQL2(False)

                ' In append mode, a catalog ID that already exists in the target is counted as
                ' skipped. Continue For then also bypasses the Publikasi update and the inserts.
                If cbAppend.Checked Then
                    Dim CatalogID = CCommand.ExecScalar("SELECT ID FROM catalogs WHERE ID = " & ID, "")
                    If Not String.IsNullOrEmpty(CatalogID) Then
                        TotalSkip = TotalSkip + 1
                        lbStatus.Text = "Tabel : catalogs. " & (DataLoop + 1).ToString("N0") & " of " & TotalData.ToString("N0") & ". Inserted : " & TotalRows.ToString("N0") & ". Skipped : " & TotalSkip.ToString("N0") & ". Error : " & TotalError.ToString("N0")
                        pbStatus.Value = (((DataLoop + 1) / TotalData) * 100)
                        lbStatus.Refresh()
                        Application.DoEvents()
                        Continue For
                    End If
                End If

                CTwo.Clear()
                CTwo.Add("ID", ID)
                CTwo.Add("ControlNumber", ControlNumber)
                CTwo.Add("BIBID", BIBID)
                CTwo.Add("Title", Title)
                CTwo.Add("Author", Author)
                CTwo.Add("Edition", Edition)
                CTwo.Add("Publisher", Publisher)
                CTwo.Add("PublishLocation", PublishLocation)
                CTwo.Add("PublishYear", PublishYear)
                CTwo.Add("Subject", StringSubject)
                CTwo.Add("PhysicalDescription", PhysicalDescription)
                CTwo.Add("ISBN", ISBN)
                CTwo.Add("CallNumber", CallNumber)
                CTwo.Add("Note", StringNote)
                CTwo.Add("Languages", Languages)
                CTwo.Add("DeweyNo", DeweyNo)

                ' Optional columns are added only when they have a value, so the insert leaves the
                ' others to the table's defaults.
                If Not String.IsNullOrEmpty(ApproveDateOPAC) Then
                    CTwo.Add("ApproveDateOPAC", ApproveDateOPAC)
                End If
                CTwo.Add("IsOPAC", IIf(IsOPAC, 1, 0))
                CTwo.Add("IsBNI", IIf(IsBNI, 1, 0))
                CTwo.Add("IsKIN", IIf(IsKIN, 1, 0))
                CTwo.Add("CoverURL", CoverURL)
                CTwo.Add("MARC_LOC", MARCLOC)
                ' Same fallback as above, but stores the hashtable's ID value itself, or 1 when
                ' the name is empty or unknown.
                If Not String.IsNullOrEmpty(WorksheetName) Then
                    If Not WorksheetHt(WorksheetName) Is Nothing Then
                        CTwo.Add("Worksheet_id", WorksheetHt(WorksheetName))
                    Else
                        CTwo.Add("Worksheet_id", 1)
                    End If
                Else
                    CTwo.Add("Worksheet_id", 1)
                End If

                If Not String.IsNullOrEmpty(CreateBy) Then
                    ' A creator not found among the target users is left out rather than stored as
                    ' a name.
                    If Not MemberHt(CreateBy) Is Nothing Then
                        CTwo.Add("CreateBy", MemberHt(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CTwo.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    CTwo.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not MemberHt(UpdateBy) Is Nothing Then
                        CTwo.Add("UpdateBy", MemberHt(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    CTwo.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    CTwo.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' The ruas rows are written only after the catalog row is inserted; a failed
                ' insert counts as an error and writes nothing else.
                If ExecInsertOrUpdate("catalogs", CTwo, CCommand.InsertOrUpdate.Insert, "") Then
                    '''Inserting Subfields

                    Dim m = Converter.ConvertAsRecord(MARCLOC, Char.ConvertFromUtf32(30), Char.ConvertFromUtf32(31), MarcConverter.MARCFORMAT.LOC)
                    ' A MARC_LOC that will not parse skips the rest of this iteration, so the
                    ' catalog is neither counted as inserted nor followed by the Publikasi update.
                    If m Is Nothing Then
                        Application.DoEvents()
                        Continue For
                    End If

                    Dim CField = m.ControlField
                    Dim VField = m.VariableField

                    Dim C As New ControlField
                    Dim V As New VariableField
                    Dim j As Integer = 0

                    ' Control fields take sequence numbers 1, 2, 3 and so on. Tag 090 is stored as
                    ' 084.
                    While j < CField.Count

                        C = CField(j)
                        j = j + 1

                        CTwoRu.Clear()
                        CTwoRu.Add("CatalogID", ID)
                        If C.Tag = "090" Then
                            CTwoRu.Add("Tag", "084")
                        Else
                            CTwoRu.Add("Tag", C.Tag)
                        End If
                        CTwoRu.Add("Value", C.Value)
                        CTwoRu.Add("Sequence", j)
                        ExecInsertOrUpdate("catalog_ruas", CTwoRu, CCommand.InsertOrUpdate.Insert, "")
                    End While

                    Dim i As Integer = 0
                    While i < VField.Count
                        ' j carries on from the control fields, so numbering continues across both
                        ' kinds. For example, 3 control fields give variable fields the sequence
                        ' numbers 4, 5, and so on.
                        j = j + 1
                        V = VField(i)
                        i = i + 1
                        CTwoRu.Clear()
                        CTwoRu.Add("CatalogID", ID)
                        CTwoRu.Add("Tag", V.Tag)
                        CTwoRu.Add("Indicator1", V.Indicator1)
                        CTwoRu.Add("Indicator2", V.Indicator2)
                        CTwoRu.Add("Value", V.Value)
                        CTwoRu.Add("Sequence", j)
                        If ExecInsertOrUpdate("catalog_ruas", CTwoRu, CCommand.InsertOrUpdate.Insert, "") Then

                            Dim RuID As Integer
                            ' Takes the highest catalog_ruas ID as the row just inserted, which
                            ' holds only while nothing else inserts into that table at the same
                            ' time.
                            RuID = Integer.Parse(CCommand.ExecScalar("SELECT MAX(ID) FROM catalog_ruas", "0"))
                            ' Continue For moves on to the next catalog. The remaining fields of
                            ' this one are not written, and it is not counted as inserted.
                            If RuID = 0 Then Continue For

                            If Not V.DataFields Is Nothing Then

                                CTwoSubRu.Clear()
                                Dim h As Integer = 0
                                While h < V.DataFields.Count
                                    Dim DataField = V.DataFields.Item(h)
                                    h = h + 1
                                    CTwoSubRu.Clear()
                                    CTwoSubRu.Add("RuasID", RuID)
                                    CTwoSubRu.Add("SubRuas", DataField.Tag)
                                    CTwoSubRu.Add("Value", DataField.Value)
                                    ' Subfield sequence restarts at 1 for each field, since h is
                                    ' reset per variable field.
                                    CTwoSubRu.Add("Sequence", h)
                                    ExecInsertOrUpdate("catalog_subruas", CTwoSubRu, CCommand.InsertOrUpdate.Insert, "")
                                End While

                            End If

                        End If

                    End While

                    TotalRows = TotalRows + 1
                Else
                    TotalError = TotalError + 1
                End If

            Catch ex As Exception
                ' With skip-errors off, the first failure is shown and ends the loop. With it on,
                ' the failure is counted and the next row is processed.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    TotalError = TotalError + 1
                End If
            End Try

            ' Runs after every processed row and rewrites Publikasi for all rows of both tables as
            ' location, publisher and year joined by spaces and trimmed.
            ExecNonQuery("UPDATE Catalogs SET Publikasi = TRIM(CONCAT(PublishLocation, ' ', Publisher, ' ', PublishYear))", Nothing)
            ExecNonQuery("UPDATE Quarantined_Catalogs SET Publikasi = TRIM(CONCAT(PublishLocation, ' ', Publisher, ' ', PublishYear))", Nothing)

            ' Status text and percentage are refreshed after every row, whether it succeeded or
            ' failed.
            lbStatus.Text = "Tabel : catalogs. " & (DataLoop + 1).ToString("N0") & " of " & TotalData.ToString("N0") & ". Inserted : " & TotalRows.ToString("N0") & ". Skipped : " & TotalSkip.ToString("N0") & ". Error : " & TotalError.ToString("N0")
            pbStatus.Value = (((DataLoop + 1) / TotalData) * 100)
            lbStatus.Refresh()
            Application.DoEvents()

        Next

        AddLog("End migration catalogs")
        AddLog("Catalogs result. Inserted : " & TotalRows.ToString("N0") & ". Skipped : " & TotalSkip.ToString("N0") & ". Error : " & TotalError.ToString("N0"))

    End Sub
    ''' <summary>
    ''' Returns the LOC form of one catalog's MARC and writes it back to that row's MARC_LOC, so
    ''' later runs read it directly. Returns "" when the MARC is empty, will not parse, or the
    ''' update fails. Leaves the first connection selected.
    ''' </summary>
    Private Function FillMARCLOC(CatalogID As String, WorksheetID As String) As String

        CConnection.SetConnectionMySQL1(False)

        Dim MARC As String = CCommand.ExecScalar("SELECT MARC FROM Catalogs WHERE ID=" & CatalogID, "")
        If String.IsNullOrEmpty(MARC) Then Return ""

        Dim Converter As MarcConverter = New MarcConverter
        Dim m = Converter.ConvertAsRecord(MARC, "^", "$", MarcConverter.MARCFORMAT.VELNEDOR)
        If m Is Nothing Then Return ""

        Dim UpdateCols As New CTwoArraylist
        Dim Leader As New RecordFactory.ListLeader
        ' The leader depends on the worksheet, so the same MARC can serialise differently for
        ' different worksheets.
        MarcConverter.SetLeaderValue(Leader, False, WorksheetID)

        Dim MARCLOC As String = Converter.ConvertAsMARC(Leader, m, MarcConverter.MARCFORMAT.LOC, WorksheetID)

        UpdateCols.Clear()
        UpdateCols.Add("MARC_LOC", MARCLOC)
        If ExecInsertOrUpdate("Catalogs", UpdateCols, CCommand.InsertOrUpdate.Update, " WHERE ID=" & CatalogID) Then
            Return MARCLOC
        End If

        Return ""
    End Function
    Private Sub btMigrateKatalog_Click(sender As System.Object, e As System.EventArgs) Handles btMigrateKatalog.Click
        IsCancel = False
        ' Runs before MigrateCatalogs, which looks up worksheet IDs by lowercased name from the
        ' worksheets table when it starts.
        MigrateWorksheets()
        MigrateCatalogs()
        MigrateCatalogFiles()


        MsgBox("Migrasi Katalog selesai", MsgBoxStyle.Information)
    End Sub
End Class
