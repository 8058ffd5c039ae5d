' Copies collection rows from a source database into a target database. Each row's lookup names
' are turned into target IDs, and a MARC catalog record is built when the row has no catalog link.
' MigrateCollections switches between two connections: it first builds lowercase-name-to-ID
' hashtables from the target, then reads the default loan location, column metadata and the joined
' collection rows from the source, then switches back and inserts row by row. Five CTwoArraylist
' buffers carry the column/value pairs for every lookup and insert and are refilled for each use.
' Progress and counts go to lbStatus, pbStatus and AddLog.
Imports MySql.Data.MySqlClient
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Deklarasi private field

#Region "Collections Migration"
    ''' <summary>
    ''' The connection switches must stay in this order, because the code relies on CCommand using
    ''' whichever connection was set last. That way the delete, lookups and inserts hit the target,
    ''' and the joined SELECT, locationloan and column check hit the source.
    ''' </summary>
    Private Sub MigrateCollections()
        ' A cancel raised before the call stops the method before anything, including the delete
        ' below, touches the target.
        If IsCancel Then Exit Sub

        AddLog("Start migration collections")

        'buat koneksi ke db3
        CConnection.SetConnectionMySQL2(False)

        'kosongkan data lama
        If Not cbAppend.Checked Then
            ' Without append mode the target collections table is emptied first, so every source
            ' row is inserted fresh. With append mode existing rows are kept and rows whose ID
            ' already exists are skipped inside the loop.
            AddLog("Start Deleting collections")
            CCommand.ExecNonQuery("DELETE FROM collections", Nothing)
            AddLog("End Deleting collections")
        End If

        'persiapan hashtable untuk meminimalisir query select di while loop
        Dim userHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(UserName),ID FROM users")
        ' Each hashtable maps a lowercased name to its target ID, so per-row lookups need no query
        ' and match names regardless of case. A name missing from the target makes the Hashtable
        ' indexer return Nothing, and the matching column is then left out of the insert.
        Dim branchHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM branchs")
        Dim worksheetHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM worksheets")
        ' Key and value are both the currency code, so this table only serves to test whether a
        ' code exists in the target.
        Dim currencyHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Currency),Currency as ID FROM currency")
        Dim partnerHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM partners")
        Dim locationHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM locations")
        Dim ruleHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectionrules")
        Dim categoryHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectioncategorys")
        Dim mediaHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectionmedias")
        Dim sourceHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectionsources")
        Dim statusHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM collectionstatus")
        ' location_library is looked up only with the single default loan location name read from
        ' the source below, never with per-row data.
        Dim locationLibraryHT As Hashtable = CCommand.ExecDataReaderHT("SELECT LOWER(Name),ID FROM location_library")

        'buat koneksi to db2, diatas buat koneksi
        CConnection.SetConnectionMySQL1(False)

        'baca default location loan
        Dim defaultLocationLoan As String = CCommand.ExecScalar("SELECT LOWER(Name) FROM locationloan", "")

        ''baca metadata catalog apakah ada callnumber-nya ?
        Dim useCallNumber As Boolean = CUtil.ConvertToBoolean(CCommand.ExecScalar("SHOW COLUMNS FROM `collections` LIKE 'CallNumber'", "0"))

        'baca data pada db2 dengan query seperti dibawah
        Dim sSQL As String
        ' The LEFT JOINs keep collection rows whose foreign keys point nowhere. Their name columns
        ' come back as DBNull, which ToString turns into an empty string that matches no key
        ' unless a target row has an empty name. Because collections.* is selected, every column
        ' the loop reads by name, such as TITLE through WORKSHEET_ID, must exist in the source
        ' table, or the row access throws into the row's Catch.
        sSQL = "SELECT collections.*, branchs.Name as BranchName," & _
                        "partners.Name as PartnerName,locations.Name as LocationName, " & _
                        "collectionrules.Name as CollectionRuleName,collectioncategorys.Name as CollectionCategoryName, " & _
                        "collectionmedias.Name as CollectionMediaName,CollectionSources.Name as CollectionSourceName " & _
                        "FROM collections " & _
                        "LEFT JOIN branchs ON collections.Branch_id = branchs.ID " & _
                        "LEFT JOIN partners ON collections.Partner_id = partners.ID " & _
                        "LEFT JOIN locations ON collections.Location_id = locations.ID " & _
                        "LEFT JOIN collectionrules ON collections.Rule_id = collectionrules.ID " & _
                        "LEFT JOIN collectioncategorys ON collections.Category_id = collectioncategorys.ID " & _
                        "LEFT JOIN collectionmedias ON collections.Media_id = collectionmedias.ID " & _
                        "LEFT JOIN collectionsources ON collections.Source_id = collectionsources.ID"

        ' The whole source result is loaded into memory before the target connection is restored,
        ' so the loop never needs the source connection again.
        Dim dt As DataTable = CCommand.ExecDataAdapter(sSQL, False, False, Nothing)

        'deklarasi var
        Dim rowCount As Integer
        ' These counters feed both the status label and the final log. Each row adds to at most
        ' one of them: a skip, an insert, a failed insert or a caught exception.
        Dim insertCount, skipCount, errorCount As Integer

        'buat koneksi ke db3
        CConnection.SetConnectionMySQL2(False)

        'deklarasi marcconverter
        Dim mConv As New MARC.MarcConverter
        ' AHT holds the new collections row, AHTCat the new catalog, AHTData query parameters,
        ' AHTMARC one catalog_ruas row and ahtDetMARC one catalog_subruas row. The same instances
        ' serve every row, so each is cleared before it is refilled.
        Dim AHT As New CTwoArraylist
        Dim AHTCat As New CTwoArraylist
        Dim AHTData As New CTwoArraylist
        Dim AHTMARC As New CTwoArraylist
        Dim ahtDetMARC As New CTwoArraylist

        ' rowCount also scales the progress bar. With zero rows the loop body never runs, so the
        ' percentage division is never reached.
        rowCount = dt.Rows.Count
        insertCount = 0
        skipCount = 0
        errorCount = 0
        ' Each row runs inside its own Try. A bad row, for example a date CDate cannot read,
        ' counts as an error when cbIsSkipError is checked; otherwise it ends the loop.
        For i As Int32 = 0 To rowCount - 1
            'loop untuk masing-masing row
            If IsCancel Then Exit For

            'insert collections
            Try
                'baca value dari row datatable
                Dim ID As String = dt.Rows(i)("ID").ToString
                Dim NomorBarcode As String = dt.Rows(i)("NomorBarcode").ToString
                Dim NoInduk As String = dt.Rows(i)("NoInduk").ToString
                Dim Currency As String = dt.Rows(i)("Currency").ToString.ToLower
                ' RFID is filled from the barcode column, so both target fields get the same
                ' value.
                Dim RFID As String = dt.Rows(i)("NomorBarcode").ToString
                Dim Price As String = dt.Rows(i)("Price").ToString
                Dim TanggalKirim As String = dt.Rows(i)("TanggalKirim").ToString
                If Not String.IsNullOrEmpty(TanggalKirim) Then
                    ' Dates are rewritten as yyyy-MM-dd, keeping only the date part. A value CDate
                    ' cannot read raises an exception caught at the end of the row.
                    TanggalKirim = String.Format("{0:yyyy-MM-dd}", CDate(TanggalKirim))
                End If
                Dim CallNumber As String = ""
                ' The column is read only when the source table has it, since indexing a missing
                ' DataTable column throws.
                If useCallNumber Then
                    CallNumber = dt.Rows(i)("CallNumber").ToString
                End If
                ' Lookup names are lowercased to match the LOWER(...) keys of the hashtables built
                ' above.
                Dim BranchName As String = dt.Rows(i)("BranchName").ToString.ToLower
                Dim Catalog_id As String = dt.Rows(i)("Catalog_id").ToString
                Dim PartnerName As String = dt.Rows(i)("PartnerName").ToString.ToLower
                Dim LocationName As String = dt.Rows(i)("LocationName").ToString.ToLower
                Dim CollectionRuleName As String = dt.Rows(i)("CollectionRuleName").ToString.ToLower
                Dim CollectionCategoryName As String = dt.Rows(i)("CollectionCategoryName").ToString.ToLower
                Dim CollectionMediaName As String = dt.Rows(i)("CollectionMediaName").ToString.ToLower
                Dim CollectionSourceName As String = dt.Rows(i)("CollectionSourceName").ToString.ToLower
                Dim Status As String = dt.Rows(i)("Status").ToString.ToLower
                Dim Keterangan_Sumber As String = dt.Rows(i)("Keterangan_Sumber").ToString
                Dim IsVerified As Boolean = CUtil.ConvertToBoolean(dt.Rows(i)("IsVerified").ToString)
                Dim CreateBy As String = dt.Rows(i)("CreateBy").ToString.ToLower
                Dim CreateDate As String = dt.Rows(i)("CreateDate").ToString
                If Not String.IsNullOrEmpty(CreateDate) Then
                    CreateDate = String.Format("{0:yyyy-MM-dd}", CDate(CreateDate))
                End If
                Dim CreateTerminal As String = dt.Rows(i)("CreateTerminal").ToString
                Dim UpdateBy As String = dt.Rows(i)("UpdateBy").ToString.ToLower
                Dim UpdateDate As String = dt.Rows(i)("UpdateDate").ToString
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    UpdateDate = String.Format("{0:yyyy-MM-dd}", CDate(UpdateDate))
                End If
                Dim UpdateTerminal As String = dt.Rows(i)("UpdateTerminal").ToString

                Dim strLOC As String = ""

                ' In append mode the target is queried by the source ID, and a row already present
                ' is not inserted again.
                If cbAppend.Checked Then
                    AHTData.Clear()
                    AHTData.Add("ID", ID)
                    Dim aID As String = CCommand.ExecScalarWithParameter(AHTData, "SELECT ID FROM collections WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                    If Not String.IsNullOrEmpty(aID) Then
                        ' The skip branch updates the status and progress bar itself, because
                        ' Continue For jumps past the update at the bottom of the loop.
                        skipCount += 1 : lbStatus.Text = "Tabel : collections. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0") & _
                            ". Inserted : " & insertCount.ToString("N0") & _
                            ". Skipped : " & skipCount.ToString("N0") & _
                            ". Error : " & errorCount.ToString("N0")
                        ' Example: index 49 of 200 rows gives ((49 + 1) / 200) * 100 = 25.
                        pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
                        lbStatus.Refresh()
                        Application.DoEvents()
                        Continue For
                    End If
                End If

                'refresh call number
                If String.IsNullOrEmpty(CallNumber) Then
                    ' An empty call number is taken from the target catalogs row that Catalog_id
                    ' points to, since the target connection is active here.
                    AHTData.Clear()
                    AHTData.Add("ID", Catalog_id)
                    CallNumber = CCommand.ExecScalarWithParameter(AHTData, "SELECT CallNumber FROM catalogs WHERE ID = " & CConnection.ParameterSymbol & "ID", "")
                End If

                AHT.Clear()
                AHT.Add("ID", ID)
                AHT.Add("NomorBarcode", NomorBarcode)
                AHT.Add("NoInduk", NoInduk)
                ' Currency is added only when the lowercased code exists in the target currency
                ' table, and the lowercased code itself is what gets written.
                If Not currencyHT(Currency) Is Nothing Then
                    AHT.Add("Currency", Currency)
                End If
                AHT.Add("RFID", RFID)
                If Not String.IsNullOrEmpty(Price) Then
                    AHT.Add("Price", Price)
                End If
                ' Every migrated copy gets the fixed price type text "Per eksemplar".
                AHT.Add("PriceType", "Per eksemplar")
                If Not String.IsNullOrEmpty(TanggalKirim) Then
                    AHT.Add("TanggalPengadaan", TanggalKirim)
                End If
                AHT.Add("CallNumber", CallNumber)
                If Not branchHT(BranchName) Is Nothing Then
                    AHT.Add("Branch_id", branchHT(BranchName))
                End If
                ' A row with a Catalog_id keeps it unchanged. Otherwise a catalog is matched or
                ' created from the bibliographic columns of the same source row.
                If Not String.IsNullOrEmpty(Catalog_id) Then
                    AHT.Add("Catalog_id", Catalog_id)
                Else
                    '--- ambil data catalog ---
                    Dim NoPanggil As String = NoInduk.Trim
                    Dim Judul As String = dt.Rows(i)("TITLE").ToString.Trim
                    Dim strPpjwb As String = dt.Rows(i)("AUTHOR").ToString.Trim
                    Dim strKota As String = dt.Rows(i)("PUBLISHLOCATION").ToString.Trim
                    Dim strPnrbt As String = dt.Rows(i)("PUBLISHER").ToString.Trim
                    Dim strThnTerbit As String = dt.Rows(i)("PUBLISHYEAR").ToString.Trim
                    Dim strEdisi As String = dt.Rows(i)("EDITION").ToString.Trim
                    Dim strDDC As String = dt.Rows(i)("CLASS").ToString.Trim
                    Dim strKatLengkap As String = dt.Rows(i)("PHYSICALDESCRIPTION").ToString.Trim
                    Dim strISBN As String = dt.Rows(i)("ISBN").ToString.Trim
                    Dim strCatatan As String = dt.Rows(i)("NOTE").ToString.Trim
                    Dim WorksheetID As String = dt.Rows(i)("WORKSHEET_ID").ToString.Trim
                    ' An empty worksheet falls back to 1. The value later goes through CInt and
                    ' Integer.Parse, so a non-numeric worksheet throws into the Catch.
                    If String.IsNullOrEmpty(WorksheetID) Then WorksheetID = "1" 'default ke UMUM gmd code 0

                    'cek dulu apakah katalog sudah ada 
                    'use filter title, author, publisher, publish location, publish year
                    Dim whereAddOn As String = ""
                    AHTData.Clear()
                    ' The title filter uses only the text before the first colon plus a trailing %
                    ' wildcard; "Dasar Pemrograman : panduan" becomes "Dasar Pemrograman%". The
                    ' other filters are added only when non-empty and carry no wildcard of their
                    ' own.
                    AHTData.Add("Title", Judul.Split(":")(0).Trim + "%")
                    whereAddOn += " AND Title LIKE " & CConnection.ParameterSymbol & "Title"

                    If Not String.IsNullOrEmpty(strPpjwb) Then
                        AHTData.Add("Author", strPpjwb)
                        whereAddOn += " AND Author LIKE " & CConnection.ParameterSymbol & "Author"
                    End If
                    If Not String.IsNullOrEmpty(strPnrbt) Then
                        AHTData.Add("Publisher", strPnrbt)
                        whereAddOn += " AND Publisher LIKE " & CConnection.ParameterSymbol & "Publisher"
                    End If
                    If Not String.IsNullOrEmpty(strKota) Then
                        AHTData.Add("PublishLocation", strKota)
                        whereAddOn += " AND PublishLocation LIKE " & CConnection.ParameterSymbol & "PublishLocation"
                    End If
                    If Not String.IsNullOrEmpty(strThnTerbit) Then
                        AHTData.Add("PublishYear", strThnTerbit)
                        whereAddOn += " AND PublishYear LIKE " & CConnection.ParameterSymbol & "PublishYear"
                    End If

                    ' WHERE 1=1 lets every optional condition start with AND. The scalar is parsed
                    ' as Double, and 0 means no matching catalog, which leads to building a new
                    ' one.
                    Dim CatalogID As Double = Double.Parse(CCommand.ExecScalarWithParameter(AHTData, "SELECT ID FROM catalogs WHERE 1=1" & whereAddOn, "0"))
                    ' A matching catalog is reused, and UpdateCatalogFor990 is called with it, the
                    ' collection ID, NoInduk and the worksheet, instead of creating a second
                    ' catalog for the same title.
                    If CatalogID > 0 Then
                        'use existing title
                        AHT.Add("Catalog_id", CatalogID)

                        'update catalog_ruas.990
                        UpdateCatalogFor990(CatalogID.ToString, ID, NoInduk, CInt(WorksheetID))
                    Else
                        'Implement MARC auto generation
                        '------------------------------------------------------------------------------------------------------------------------
                        Dim marcRuas As New List(Of MARC.ControlField)  ' penampung marc control fields
                        ' marcRuas holds control fields (no indicators, no subfields) and marcData
                        ' holds variable fields. Both are written to catalog_ruas later, in that
                        ' order, with one shared sequence counter.
                        Dim marcData As New List(Of MARC.VariableField) ' penampung marc variable fields

                        ' ------------------------------------------------------------------------------------------------------------------------
                        ' Handle CONTROL FIELD
                        '------------------------------------------------------------------------------------------------------------------------
                        Dim marcCF As New MARC.ControlField
                        Dim marcDF As New MARC.VariableField
                        Dim ctlNo As String

                        ' A fresh control number is taken for each new catalog. It becomes field
                        ' 001 and, uppercased, the ControlNumber column.
                        ctlNo = Catalog.GetNewControlNumber
                        marcCF = New MARC.ControlField
                        marcCF.Tag = "001"                  ' Field 001, SPECIAL FIELD for CTRLNO
                        marcCF.Name = ""
                        marcCF.Repeatable = False
                        marcCF.Fixed = True
                        marcCF.Value = ctlNo
                        marcCF.Length = marcCF.Value.Length
                        marcRuas.Add(marcCF)

                        ' Field 005 holds the creation time as yyyyMMddHHmmss followed by a
                        ' literal ".0".
                        Dim localTime As String = Date.Now.ToString("yyyyMMddHHmmss.0")
                        marcCF = New MARC.ControlField
                        marcCF.Tag = "005"                  ' Field 005,
                        marcCF.Name = ""
                        marcCF.Repeatable = False
                        marcCF.Fixed = True
                        marcCF.Value = localTime            ' ex: "20130515083529.0"
                        marcCF.Length = marcCF.Value.Length
                        marcRuas.Add(marcCF)

                        ' ------------------------------------------------------------------------------------------------------------------------
                        ' Handle DATA FIELD
                        '------------------------------------------------------------------------------------------------------------------------
                        ' Field 020
                        If Not String.IsNullOrEmpty(strISBN) Then
                            marcDF = New MARC.VariableField
                            marcDF.Tag = "020"
                            marcDF.Name = ""
                            marcDF.Repeatable = True
                            marcDF.Fixed = False
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            marcDF.Value = "$a " & strISBN
                            marcDF.Length = marcDF.Value.Length
                            ' Each data field keeps its subfield text in Value, starting with "$a
                            ' ", and the subfields built by CreateDataField in DataFields. These
                            ' later become catalog_subruas rows.
                            marcDF.DataFields = CreateDataField("020", marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' Field 035, Control Nomor = BIBID
                        Dim BIBID As String = Catalog.GetNewBIBID
                        ' Field 035 is always written with a new BIBID, even when every other
                        ' bibliographic column is empty. Unlike the other data fields, its Value
                        ' has no "$a " prefix.
                        marcDF = New MARC.VariableField
                        marcDF.Tag = "035"
                        marcDF.Name = ""
                        marcDF.Repeatable = False
                        marcDF.Fixed = True
                        marcDF.Indicator1 = "#"
                        marcDF.Indicator2 = "#"
                        marcDF.Value = BIBID
                        marcDF.Length = marcDF.Value.Length
                        marcDF.DataFields = CreateDataField("035", marcDF.Value)
                        marcData.Add(marcDF)

                        ' Field 082 DDC
                        If Not String.IsNullOrEmpty(strDDC) Then
                            marcDF = New MARC.VariableField
                            marcDF.Tag = "082"
                            marcDF.Name = ""
                            marcDF.Repeatable = False
                            marcDF.Fixed = False
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            marcDF.Value = "$a " & strDDC
                            marcDF.Length = marcDF.Value.Length
                            marcDF.DataFields = CreateDataField("082", marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' Field 100 takes the whole author string as a single $a.
                        If Not String.IsNullOrEmpty(strPpjwb) Then
                            marcDF = New MARC.VariableField
                            marcDF.Tag = "100"
                            marcDF.Name = ""
                            marcDF.Repeatable = False
                            marcDF.Fixed = False
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            marcDF.Value = "$a " & strPpjwb
                            marcDF.Length = marcDF.Value.Length
                            marcDF.DataFields = CreateDataField("100", marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' Field 245, yang diolah dari Judul dan Pencipta
                        If Not String.IsNullOrEmpty(Judul) Then
                            Dim Judul245 As String = ""
                            Dim Judul245a As String = ""
                            Dim Judul245b As String = ""
                            Dim Judul245c As String = ""
                            If Not String.IsNullOrWhiteSpace(Judul) Then
                                Judul245 = Judul
                                ' Example "Judul utama : anak judul / pengarang": the lazy match
                                ' up to the first of ":;/" gives "Judul utama :", so $a keeps the
                                ' delimiter. A title with none of these characters becomes $a
                                ' whole.
                                If Judul245.Contains(":") OrElse Judul245.Contains(";") OrElse Judul245.Contains("/") Then
                                    Judul245a = Regex.Match(Judul245, "(.*?)[:;/]").Value
                                    If Not String.IsNullOrEmpty(Judul245a) Then
                                        Judul245a = "$a " & Judul245a
                                    End If
                                Else
                                    Judul245a = "$a " & Judul245
                                End If

                                If Judul245.Contains(":") OrElse Judul245.Contains(";") Then
                                    ' The first alternative runs from ":" or ";" to the first "/",
                                    ' here ": anak judul /". The second runs to the end when no
                                    ' "/" follows. Colons and semicolons are then stripped,
                                    ' leaving " anak judul /" for $b.
                                    Judul245b = Regex.Match(Judul245, "[:;](.*?)/|[:;](.*)?").Value.Replace(":", "").Replace(";", "")
                                    If Not String.IsNullOrEmpty(Judul245b) Then
                                        Judul245b = "$b " & Judul245b
                                    End If
                                End If

                                If Judul245.Contains("/") Then
                                    ' Everything from the first "/" to the end, with all slashes
                                    ' removed, becomes $c, here " pengarang".
                                    Judul245c = Regex.Match(Judul245, "/(.*)?").Value.Replace("/", "")
                                    If Not String.IsNullOrEmpty(Judul245c) Then
                                        Judul245c = "$c " & Judul245c
                                    End If
                                End If


                            End If

                            marcDF = New MARC.VariableField
                            marcDF.Tag = "245"
                            marcDF.Name = ""
                            marcDF.Repeatable = False
                            marcDF.Fixed = False
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            ' The three parts are joined with spaces, trimmed and passed through
                            ' CollapseSpaces. An empty part adds only spaces, so a plain title
                            ' yields just "$a" and the title.
                            marcDF.Value = MARC.Util.CollapseSpaces((Judul245a & " " & Judul245b & " " & Judul245c).Trim)
                            marcDF.Length = marcDF.Value.Length
                            marcDF.DataFields = CreateDataField("245", marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' Field 250 edisi
                        If Not String.IsNullOrEmpty(strEdisi) Then
                            marcDF = New MARC.VariableField
                            marcDF.Tag = "250"
                            marcDF.Name = ""
                            marcDF.Repeatable = False
                            marcDF.Fixed = False
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            marcDF.Value = "$a " & strEdisi
                            marcDF.Length = marcDF.Value.Length
                            marcDF.DataFields = CreateDataField("250", marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' Field 260
                        Dim marcPP_260a_tempat As String = strKota
                        ' Field 260 is always added. Each part gets its subfield prefix only when
                        ' not blank, so an empty place, publisher and year give an empty Value.
                        Dim marcPP_260b_penerbit As String = strPnrbt
                        Dim marcPP_260c_tahun_terbit As String = strThnTerbit
                        If Not String.IsNullOrWhiteSpace(marcPP_260a_tempat) Then
                            marcPP_260a_tempat = "$a " & marcPP_260a_tempat
                        End If
                        If Not String.IsNullOrWhiteSpace(marcPP_260b_penerbit) Then
                            marcPP_260b_penerbit = " $b " & marcPP_260b_penerbit
                        End If
                        If Not String.IsNullOrWhiteSpace(marcPP_260c_tahun_terbit) Then
                            marcPP_260c_tahun_terbit = " $c " & marcPP_260c_tahun_terbit
                        End If

                        marcDF = New MARC.VariableField
                        marcDF.Tag = "260"
                        marcDF.Name = ""
                        marcDF.Repeatable = False
                        marcDF.Fixed = False
                        marcDF.Indicator1 = "#"
                        marcDF.Indicator2 = "#"
                        marcDF.Value = MARC.Util.CollapseSpaces((marcPP_260a_tempat & marcPP_260b_penerbit & marcPP_260c_tahun_terbit).Trim)
                        marcDF.Length = marcDF.Value.Length
                        marcDF.DataFields = CreateDataField("260", marcDF.Value)
                        marcData.Add(marcDF)

                        ' Field 300, catatan fisik
                        Dim Fisik300a As String = ""
                        Dim Fisik300b As String = ""
                        Dim Fisik300c As String = ""
                        If Not String.IsNullOrEmpty(strKatLengkap) Then
                            ' The physical description is split on its first ":" and first ";". In
                            ' "xii, 200 hlm. : ilus. ; 21 cm" the colon is at index 14.
                            Dim idxpos1 As Integer = strKatLengkap.IndexOf(":")
                            Dim idxpos2 As Integer = strKatLengkap.IndexOf(";")

                            If idxpos1 = -1 Then
                                Fisik300a = strKatLengkap
                            Else
                                If idxpos1 <> 0 Then
                                    ' Substring(0, idxpos1 - 1) also drops the character just
                                    ' before the colon, normally a space, so the example yields
                                    ' "xii, 200 hlm.". A colon at index 0 leaves $a empty.
                                    Fisik300a = strKatLengkap.Substring(0, idxpos1 - 1)
                                End If
                            End If

                            If idxpos1 <> -1 Then
                                ' The lazy match runs from the first ":" to the next ";",
                                ' delimiters included, so the example gives ": ilus. ;". With no
                                ' ";" after the colon the match is empty and $b is left out.
                                Fisik300b = Regex.Match(strKatLengkap, "\:(.*?)\;").Value.Trim
                            End If

                            If idxpos2 <> -1 Then
                                ' Every shortest run ending in ":" or ";" is removed, leaving only
                                ' the text after the last delimiter, "21 cm" in the example.
                                Fisik300c = Regex.Replace(strKatLengkap, "(.*?)[:;]", "").Trim
                            End If

                            If Not String.IsNullOrWhiteSpace(Fisik300a) Then
                                Fisik300a = "$a " & Fisik300a
                            End If
                            If Not String.IsNullOrWhiteSpace(Fisik300b) Then
                                Fisik300b = " $b " & Fisik300b
                            End If
                            If Not String.IsNullOrWhiteSpace(Fisik300c) Then
                                Fisik300c = " $c " & Fisik300c
                            End If

                            marcDF = New MARC.VariableField
                            marcDF.Tag = "300"
                            marcDF.Name = ""
                            marcDF.Repeatable = False
                            marcDF.Fixed = False
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            marcDF.Value = MARC.Util.CollapseSpaces((Fisik300a & Fisik300b & Fisik300c).Trim)
                            marcDF.Length = marcDF.Value.Length
                            marcDF.DataFields = CreateDataField("300", marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' Field 500
                        If Not String.IsNullOrEmpty(strCatatan) Then
                            ' Field 500 is marked repeatable, but one row supplies at most one
                            ' note, so at most one 500 is added.
                            marcDF = New MARC.VariableField
                            marcDF.Tag = "500"
                            marcDF.Name = ""
                            marcDF.Repeatable = True
                            marcDF.Fixed = False
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            marcDF.Value = "$a " & strCatatan
                            marcDF.Length = marcDF.Value.Length
                            marcDF.DataFields = CreateDataField("500", marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' Field 990 custom field for NoInduk
                        If Not String.IsNullOrEmpty(NoInduk) Then
                            marcDF = New MARC.VariableField
                            marcDF.Tag = "990"
                            ' Field 990 carries NoInduk as $a. Existing catalogs get the same tag
                            ' through UpdateCatalogFor990 instead.
                            marcDF.Name = "Tambahan NoInduk"
                            marcDF.Repeatable = False ' irrepeated field
                            marcDF.Fixed = True
                            marcDF.Indicator1 = "#"
                            marcDF.Indicator2 = "#"
                            marcDF.Value = "$a " & NoInduk
                            marcDF.Length = marcDF.Value.Length
                            marcDF.DataFields = CreateDataField(marcDF.Tag, marcDF.Value)
                            marcData.Add(marcDF)
                        End If

                        ' ------------------------------------------------------------------------------------------------------------------------
                        'buat leader katalog, serialinfo, rda sesuai template jenis pustaka
                        Dim ldr As New MARC.RecordFactory.ListLeader
                        ' The leader is set from the worksheet, and ConvertAsMARC combines it with
                        ' both field lists into the MARC text stored below as MARC_LOC.
                        MARC.MarcConverter.SetLeaderValue(ldr, False, CInt(WorksheetID))

                        'konversi dari array list ke Marc
                        strLOC = mConv.ConvertAsMARC(ldr, marcRuas, marcData, MARC.MarcConverter.MARCFORMAT.LOC, CInt(WorksheetID))

                        'tulis katalog baru
                        AHTCat.Clear()
                        AHTCat.Add("ControlNumber", ctlNo.ToUpper)
                        AHTCat.Add("BIBID", BIBID.ToUpper)
                        AHTCat.Add("Title", Judul)
                        AHTCat.Add("Author", strPpjwb)
                        AHTCat.Add("Edition", strEdisi)
                        AHTCat.Add("Publisher", strPnrbt)
                        AHTCat.Add("PublishLocation", strKota)
                        AHTCat.Add("PublishYear", strThnTerbit)
                        AHTCat.Add("PhysicalDescription", strKatLengkap)
                        AHTCat.Add("ISBN", strISBN)
                        AHTCat.Add("Note", strCatatan)
                        AHTCat.Add("DeweyNo", strDDC)
                        ' New catalogs are stamped as approved for OPAC at migration time, with
                        ' IsOPAC and IsKIN set to 1 and IsBNI set to 0.
                        AHTCat.Add("ApproveDateOPAC", DateTime.Now)
                        AHTCat.Add("IsOPAC", 1)
                        AHTCat.Add("IsKIN", 1)
                        AHTCat.Add("IsBNI", 0)
                        AHTCat.Add("MARC_LOC", strLOC)
                        If Not branchHT(BranchName) Is Nothing Then
                            AHTCat.Add("Branch_id", branchHT(BranchName))
                        End If
                        ' Integer.Parse here and CInt above both need a numeric worksheet value.
                        AHTCat.Add("Worksheet_id", Integer.Parse(WorksheetID))
                        If Not String.IsNullOrEmpty(CreateBy) Then
                            ' The creator and updater are written only when their lowercased user
                            ' name exists in the target users table; otherwise the column is left
                            ' out.
                            If Not userHT(CreateBy) Is Nothing Then
                                AHTCat.Add("CreateBy", userHT(CreateBy))
                            End If
                        End If
                        If Not String.IsNullOrEmpty(CreateDate) Then
                            AHTCat.Add("CreateDate", CreateDate)
                        End If
                        If Not String.IsNullOrEmpty(CreateTerminal) Then
                            AHTCat.Add("CreateTerminal", CreateTerminal)
                        End If
                        If Not String.IsNullOrEmpty(UpdateBy) Then
                            If Not userHT(UpdateBy) Is Nothing Then
                                AHTCat.Add("UpdateBy", userHT(UpdateBy))
                            End If
                        End If
                        If Not String.IsNullOrEmpty(UpdateDate) Then
                            AHTCat.Add("UpdateDate", UpdateDate)
                        End If
                        If Not String.IsNullOrEmpty(UpdateTerminal) Then
                            AHTCat.Add("UpdateTerminal", UpdateTerminal)
                        End If

                        ' If this insert returns False, AHT gets no Catalog_id, and the collection
                        ' row below is still inserted without a catalog link.
                        If CCommand.ExecInsertOrUpdate("CATALOGS", AHTCat, CCommand.InsertOrUpdate.Insert, "") Then
                            'tidak dibikin log migrasi, asumsi sudah OK, dan informasi dari catatan dianggap valid

                            CatalogID = Double.Parse(CCommand.ExecScalar("SELECT MAX(ID) FROM Catalogs", "0"))
                            ' The new catalog ID is read back as MAX(ID), which assumes no other
                            ' writer adds catalogs in between. A zero result leaves the whole
                            ' method at once, without the closing log lines and without counting
                            ' the row.
                            If CatalogID = 0 Then Exit Sub
                            AHT.Add("Catalog_id", CatalogID)

                            'tulis batch marc field record baru
                            Dim ctr As Integer = 0
                            ' For Each reuses marcCF as its loop variable. ctr numbers control
                            ' fields from 1 so they come before the data fields in Sequence, and
                            ' these inserts' results are not checked.
                            For Each marcCF In marcRuas
                                ctr += 1 'increment sequence ya
                                AHTMARC.Clear()
                                AHTMARC.Add("CatalogID", CatalogID)
                                AHTMARC.Add("Tag", marcCF.Tag)
                                AHTMARC.Add("Value", marcCF.Value)
                                AHTMARC.Add("Sequence", ctr)

                                CCommand.ExecInsertOrUpdate("catalog_ruas", AHTMARC, CCommand.InsertOrUpdate.Insert, "")
                            Next

                            For Each marcDF In marcData
                                ctr += 1 'increment ctr sequence ya

                                AHTMARC.Clear()
                                AHTMARC.Add("CatalogID", CatalogID)
                                AHTMARC.Add("Tag", marcDF.Tag)
                                AHTMARC.Add("Indicator1", marcDF.Indicator1)
                                AHTMARC.Add("Indicator2", marcDF.Indicator2)
                                AHTMARC.Add("Value", marcDF.Value)
                                AHTMARC.Add("Sequence", ctr)

                                If CCommand.ExecInsertOrUpdate("catalog_ruas", AHTMARC, CCommand.InsertOrUpdate.Insert, "") Then
                                    ' Each catalog_ruas ID is read back the same MAX(ID) way and
                                    ' becomes RuasID for that field's subfields. A zero result
                                    ' again exits the whole method.
                                    Dim marcID As Integer = Integer.Parse(CCommand.ExecScalar("SELECT MAX(ID) FROM catalog_ruas", "0"))
                                    If marcID = 0 Then Exit Sub

                                    'tulis sub-field jika ada
                                    If Not marcDF.DataFields Is Nothing Then
                                        Dim marcSF As MARC.DataField
                                        Dim ictr As Integer

                                        'tulis batch marc sub-field record baru
                                        ahtDetMARC.Clear()
                                        For ictr = 0 To marcDF.DataFields.Count - 1
                                            marcSF = marcDF.DataFields(ictr)

                                            ' Subfield Sequence restarts at 1 for every field. A
                                            ' failed subfield insert is not checked and does not
                                            ' change the counts.
                                            ahtDetMARC.Clear()
                                            ahtDetMARC.Add("RuasID", marcID)
                                            ahtDetMARC.Add("SubRuas", marcSF.Tag)
                                            ahtDetMARC.Add("Value", marcSF.Value)
                                            ahtDetMARC.Add("Sequence", ictr + 1)

                                            CCommand.ExecInsertOrUpdate("catalog_subruas", ahtDetMARC, CCommand.InsertOrUpdate.Insert, "")
                                        Next
                                    End If
                                End If
                            Next

                        End If
                    End If
                End If

                ' The remaining foreign keys are added only when the lowercased joined name is
                ' found in the target. An unmatched name leaves that column out of the insert.
                If Not partnerHT(PartnerName) Is Nothing Then
                    AHT.Add("Partner_id", partnerHT(PartnerName))
                End If
                If Not locationHT(LocationName) Is Nothing Then
                    AHT.Add("Location_id", locationHT(LocationName))
                End If
                If Not ruleHT(CollectionRuleName) Is Nothing Then
                    AHT.Add("Rule_id", ruleHT(CollectionRuleName))
                End If
                If Not categoryHT(CollectionCategoryName) Is Nothing Then
                    AHT.Add("Category_id", categoryHT(CollectionCategoryName))
                End If
                If Not mediaHT(CollectionMediaName) Is Nothing Then
                    AHT.Add("Media_id", mediaHT(CollectionMediaName))
                End If
                If Not sourceHT(CollectionSourceName) Is Nothing Then
                    AHT.Add("Source_id", sourceHT(CollectionSourceName))
                End If
                If Not statusHT(Status) Is Nothing Then
                    AHT.Add("Status_id", statusHT(Status))
                End If

                ' The same default loan location from the source is applied to every migrated
                ' copy, but only if that name exists in the target location_library.
                If Not String.IsNullOrEmpty(defaultLocationLoan) Then
                    If Not locationLibraryHT(defaultLocationLoan) Is Nothing Then
                        AHT.Add("Location_Library_id", locationLibraryHT(defaultLocationLoan))
                    End If
                End If

                AHT.Add("Keterangan_Sumber", Keterangan_Sumber)
                AHT.Add("IsVerified", 1) 'karena data migrasi dan didefault adalah data lama
                If Not String.IsNullOrEmpty(CreateBy) Then
                    If Not userHT(CreateBy) Is Nothing Then
                        AHT.Add("CreateBy", userHT(CreateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(CreateDate) Then
                    AHT.Add("CreateDate", CreateDate)
                End If
                If Not String.IsNullOrEmpty(CreateTerminal) Then
                    AHT.Add("CreateTerminal", CreateTerminal)
                End If
                If Not String.IsNullOrEmpty(UpdateBy) Then
                    If Not userHT(UpdateBy) Is Nothing Then
                        AHT.Add("UpdateBy", userHT(UpdateBy))
                    End If
                End If
                If Not String.IsNullOrEmpty(UpdateDate) Then
                    AHT.Add("UpdateDate", UpdateDate)
                End If
                If Not String.IsNullOrEmpty(UpdateTerminal) Then
                    AHT.Add("UpdateTerminal", UpdateTerminal)
                End If

                ' A False return counts as an error without raising an exception, so the loop goes
                ' on whether or not cbIsSkipError is checked.
                If CCommand.ExecInsertOrUpdate("collections", AHT, CCommand.InsertOrUpdate.Insert, "") Then
                    insertCount += 1

                Else
                    errorCount += 1
                End If

            Catch ex As Exception
                ' The message is logged in both cases. When skipping is off, the loop stops after
                ' this row, but the closing log lines below still run.
                AddLog(ex.Message)
                If Not cbIsSkipError.Checked Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                    Exit For
                Else
                    errorCount += 1
                End If
            End Try

            'update progress
            lbStatus.Text = "Tabel : collections. " & (i + 1).ToString("N0") & " of " & rowCount.ToString("N0") & _
                ". Inserted : " & insertCount.ToString("N0") & _
                ". Skipped : " & skipCount.ToString("N0") & _
                ". Error : " & errorCount.ToString("N0")

            ' This update runs after both inserted and failed rows; skipped rows update progress
            ' in their own branch.
            pbStatus.Value = CInt(((i + 1) / rowCount) * 100)
            lbStatus.Refresh()
            ' DoEvents lets pending UI messages run between rows, which keeps the form responsive
            ' and gives any cancel action a chance to run before the next IsCancel check.
            Application.DoEvents()
        Next

        AddLog("End migration collections")
        ' The totals cover the rows handled before a normal finish, a cancel or a stop on error.
        ' The early Exit Sub paths never reach these lines.
        AddLog("Collections result. Inserted : " & insertCount.ToString("N0") & _
            ". Skipped : " & skipCount.ToString("N0") & _
            ". Error : " & errorCount.ToString("N0")
            )
    End Sub
#End Region

End Class
