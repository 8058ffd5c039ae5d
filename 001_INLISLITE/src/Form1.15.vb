' Copies library loan history from a SQL Server source (t_loanhist, t_loan, t_operator) into the
' MySQL tables collectionloans, collectionloanitems and pelanggaran. It runs in two passes:
' returned loans first, then loans still out. Each pass reads source rows grouped by member and
' calendar day, and turns each group into one collectionloans header with one item row per source
' row whose barcode is found in collections. The CCommand calls take no connection argument, so
' each batch of them is preceded by SetConnectionSql or SetConnectionMySQL2 for the database it
' targets. The grouping reader runs on its own SqlConnection so that it can stay open during those
' calls.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub MigratePeminjamanSLA()
        ' Cleared at the start so a cancel left over from an earlier run does not stop this one.
        ' Both loops test it once per group, so a cancel set while DoEvents runs takes effect
        ' after the current group.
        IsCancel = False

        ' Without append mode the target tables are emptied first. Items and fines point at
        ' collectionloans through CollectionLoan_id, so they are deleted before the headers.
        If cbAppend.Checked = False Then
            lbStatus.Text = "Deleting existing data... Please Wait..."
            lbStatus.Refresh()

            CConnection.SetConnectionMySQL2(False)
            CCommand.ExecNonQuery("DELETE FROM collectionloanitems", Nothing)
            CCommand.ExecNonQuery("DELETE FROM pelanggaran", Nothing)
            CCommand.ExecNonQuery("DELETE FROM collectionloans", Nothing)
            ' Restarts the auto-increment counters so numbering starts again from 1 after the
            ' wipe.
            CCommand.ExecNonQuery("ALTER TABLE collectionloanitems AUTO_INCREMENT = 1", Nothing)
            CCommand.ExecNonQuery("ALTER TABLE pelanggaran AUTO_INCREMENT = 1", Nothing)
            CCommand.ExecNonQuery("ALTER TABLE collectionloans AUTO_INCREMENT = 1", Nothing)
        End If

        AddLog("Start migration data pengembalian SLA")

        ' Shared parameter list for both passes. Each use clears it first because the queries need
        ' different keys.
        Dim Params As New CTwoArraylist

        Dim total As Integer
        Dim SQLConnOpacOPTIMA As SqlConnection
        Dim sqlCommandOpacOPTIMA As SqlCommand
        Dim sqlReaderOpacOPTIMA As SqlDataReader

        CConnection.SetConnectionSql(False)
        ' Counts member/day groups with the same filter and grouping as the reader query below, so
        ' counter ends at total. It is the denominator for the progress bar. Example: one member
        ' borrowing three items on one day and one item the next day gives two groups.
        total = Integer.Parse(CCommand.ExecScalar("SELECT COUNT(1) FROM (SELECT COUNT(1) AS TRANSAKSIITEM,MEMBER_ID, CAST(OUT_DATE AS DATE) OUT_DATE " +
                                            "FROM t_loanhist WHERE OUT_DATE IS NOT NULL AND IN_DATE IS NOT NULL GROUP BY MEMBER_ID, CAST(OUT_DATE AS DATE)) x", "0"))

        ' A dedicated connection for the reader, kept open for the whole loop while the lookups
        ' and inserts go through CCommand.
        SQLConnOpacOPTIMA = New SqlClient.SqlConnection(CConnection.ConnectionStringMsSQL)
        sqlCommandOpacOPTIMA = New SqlClient.SqlCommand()

        Try
            SQLConnOpacOPTIMA.Open()
            sqlCommandOpacOPTIMA.Connection = SQLConnOpacOPTIMA
            ' Only loans with both an out date and an in date, meaning returned items.
            ' JumlahKoleksi is selected, but the loop counts the detail rows itself.
            sqlCommandOpacOPTIMA.CommandText = "SELECT MEMBER_ID, CAST(OUT_DATE AS DATE) as OUT_DATE_DATEONLY, COUNT(1) as JumlahKoleksi " +
                "FROM t_loanhist WHERE OUT_DATE IS NOT NULL AND IN_DATE IS NOT NULL GROUP BY MEMBER_ID, CAST(OUT_DATE AS DATE)"

            sqlReaderOpacOPTIMA = sqlCommandOpacOPTIMA.ExecuteReader()

            ' counter counts every group handled, whether inserted or skipped, and SkippedCounter
            ' counts skipped groups. InsertedCounter counts item rows, so the status line mixes
            ' groups and items.
            Dim counter As Integer
            Dim InsertedCounter As Integer
            Dim SkippedCounter As Integer
            Dim ArrKoleksi As New CTwoArraylist

            counter = 0
            InsertedCounter = 0
            SkippedCounter = 0
            Dim UserID As String
            Dim LoanDate As DateTime

            While sqlReaderOpacOPTIMA.Read() And Me.IsCancel = False
                Dim Member_id As String
                Dim ResultValue As String
                ' The source member number is matched against members.MemberNo to get the target
                ' member ID.
                UserID = sqlReaderOpacOPTIMA.GetValue(sqlReaderOpacOPTIMA.GetOrdinal("MEMBER_ID")).ToString()
                LoanDate = CDate(sqlReaderOpacOPTIMA.GetValue(sqlReaderOpacOPTIMA.GetOrdinal("OUT_DATE_DATEONLY")))

                ' The members lookup runs on MySQL, so the connection is switched before each
                ' lookup. The detail query inside the loop switches it back to SQL Server.
                CConnection.SetConnectionMySQL2(False)
                Params.Clear()
                Params.Add("MemberNo", UserID)
                ResultValue = CCommand.ExecScalarWithParameter(Params, "SELECT ID FROM members WHERE MemberNo=" + CConnection.ParameterSymbol + "MemberNo", "")
                ' If no target member matches, the whole group is skipped. Progress still advances
                ' so counter stays in step with total.
                If String.IsNullOrEmpty(ResultValue) Then
                    counter += 1
                    SkippedCounter += 1
                    lbStatus.Text = counter & " of " & total & ". Inserted : " & InsertedCounter & ", Skipped : " & SkippedCounter
                    lbStatus.Refresh()
                    ' The percentage is rounded by CInt. Example: 1 of 3 gives 33.33, shown as 33.
                    pbStatus.Value = CInt((counter / total) * 100)
                    ' Lets the form repaint and handle input such as a cancel while this long loop
                    ' runs on the UI thread.
                    Application.DoEvents()
                    Continue While
                Else
                    Member_id = ResultValue
                End If

                ' In append mode, a group counts as already migrated if the target has any
                ' 'Return' item for this member under a header created on the same day. The whole
                ' group is then skipped, even if only some of its items exist.
                If cbAppend.Checked Then
                    ArrKoleksi.Clear()
                    ArrKoleksi.Add("Member_id", Member_id)
                    ArrKoleksi.Add("CreateDate", LoanDate)
                    If Integer.Parse(CCommand.ExecScalarWithParameter(ArrKoleksi, "SELECT COUNT(*) FROM collectionloans INNER JOIN " +
                                                             "collectionloanitems ON collectionloans.ID= collectionloanitems.CollectionLoan_id WHERE " +
                                                             "collectionloanitems.LoanStatus='Return' AND collectionloans.Member_id = " +
                                                             CConnection.ParameterSymbol + "Member_id AND DATE(collectionloans.CreateDate) = " +
                                                             CConnection.ParameterSymbol + "CreateDate", "0")) > 0 Then
                        counter += 1
                        SkippedCounter += 1
                        lbStatus.Text = counter & " of " & total & ". Inserted : " & InsertedCounter & ", Skipped : " & SkippedCounter
                        lbStatus.Refresh()
                        pbStatus.Value = CInt((counter / total) * 100)
                        Application.DoEvents()
                        Continue While
                    End If
                End If

                ' Passed to ExecDataAdapter; its value is not read afterwards.
                Dim Cancel As Boolean = False
                Params.Clear()
                Params.Add("MEMBER_ID", UserID)
                Params.Add("OUT_DATE", LoanDate)

                ' Switches to SQL Server because the detail rows come from the source database.
                CConnection.SetConnectionSql(False)
                ' LATEDAYS is the number of days from due date to actual return. For example, due
                ' on the 3rd and returned on the 7th gives 4; an early return gives a negative
                ' number. IN_DATE IS NOT NULL is repeated so the detail rows match the grouped count.
                Dim sqlTableOpacDetail As DataTable = CCommand.ExecDataAdapter("SELECT t_loanhist.*, DATEDIFF(day,DUE_DATE,IN_DATE) as LATEDAYS, " +
                                                                               "FULL_NAME as OPERATOR_NAME FROM t_loanhist " +
                                                                               "LEFT JOIN t_operator ON t_loanhist.OPERATOR_CODE = t_operator.OPERATOR_CODE " +
                                                                               "WHERE Member_id = " + CConnection.ParameterSymbol + "Member_id AND CAST(OUT_DATE AS DATE) = " +
                                                                               CConnection.ParameterSymbol + "OUT_DATE AND IN_DATE IS NOT NULL", Cancel, True, Params)

                ' The view shares the table's rows. The filter only affects
                ' dvTableOpacDetail.Count, not Rows.Count.
                Dim dvTableOpacDetail As DataView = sqlTableOpacDetail.AsDataView

                ' Keeps only rows returned after the due date. Example: LATEDAYS values 4, 0 and
                ' -1 give 3 items and a LateCount of 1.
                dvTableOpacDetail.RowFilter = "LATEDAYS > 0"

                ' A group with no detail rows writes no header and is counted as processed but
                ' neither inserted nor skipped.
                If sqlTableOpacDetail.Rows.Count > 0 Then

                    Dim TotalKoleksi As Integer = sqlTableOpacDetail.Rows.Count
                    Dim TotalKoleksiLate As Integer = dvTableOpacDetail.Count
                    Dim TotalKoleksiExtend As Integer = 0
                    ' Every returned item is counted as both loaned and returned. Extensions are
                    ' not in the source, so ExtendCount is 0.
                    Dim TotalKoleksiLoan As Integer = TotalKoleksi
                    Dim TotalKoleksiReturn As Integer = TotalKoleksi

                    ' The header's audit values come from the first detail row, including the full
                    ' OUT_DATE with its time.
                    Dim CreateBy As String = sqlTableOpacDetail.Rows(0)("OPERATOR_NAME").ToString()
                    Dim CreateDate As DateTime = CDate(sqlTableOpacDetail.Rows(0)("OUT_DATE"))
                    ' Marks rows created by this migration.
                    Dim CreateTerminal As String = "(SLA Loan)"
                    Dim UpdateBy As String = CreateBy
                    Dim UpdateDate As DateTime = CreateDate
                    Dim UpdateTerminal As String = "(SLA Loan)"

                    CConnection.SetConnectionMySQL2(False)
                    ' The loan ID is the CreateDate as yyyyMMdd followed by a 5-digit sequence.
                    ' This query finds the highest ID already using that day's prefix.
                    Dim LastLoanID As String = CCommand.ExecScalar("SELECT MAX(ID) FROM collectionloans WHERE ID LIKE '" + String.Format("{0:yyyyMMdd}", CreateDate) + "%'", "")
                    ' Takes the part after the 8 date characters as the last sequence number. With
                    ' no ID for that day the sequence starts at 0, and the increment below makes
                    ' it 1.
                    Dim LastLoanSNO As Double = If(LastLoanID <> "", CDbl(LastLoanID.Substring(8)), 0)
                    LastLoanSNO += 1
                    ' Example: if the day's highest ID ends in 00007, the new ID ends in 00008.
                    ' The 00000 format pads to at least five digits and widens past 99999.
                    Dim LoanID As String = String.Format("{0:yyyyMMdd}", CreateDate) + String.Format("{0:00000}", LastLoanSNO)

                    Params.Clear()
                    Params.Add("ID", LoanID)
                    Params.Add("CollectionCount", TotalKoleksi)
                    Params.Add("LateCount", TotalKoleksiLate)
                    Params.Add("ExtendCount", TotalKoleksiExtend)
                    Params.Add("LoanCount", TotalKoleksiLoan)
                    Params.Add("ReturnCount", TotalKoleksiReturn)
                    Params.Add("Member_id", Member_id)
                    Params.Add("CreateDate", CreateDate)
                    Params.Add("CreateTerminal", CreateTerminal)
                    Params.Add("UpdateDate", UpdateDate)
                    Params.Add("UpdateTerminal", UpdateTerminal)

                    ' Items and fines are written only when the header insert reports success, so
                    ' they always have a header to point at.
                    If CCommand.ExecInsertOrUpdate("collectionloans", Params, CCommand.InsertOrUpdate.Insert, "") Then

                        Dim ParamCollectionItem As New CTwoArraylist
                        Dim ParamPelanggaran As New CTwoArraylist

                        For d As Integer = 0 To sqlTableOpacDetail.Rows.Count - 1
                            Dim KoleksiId As String
                            Dim OutDate As Date

                            Dim Register As String = sqlTableOpacDetail.Rows(d)("REGISTER").ToString()

                            ParamCollectionItem.Clear()
                            ParamCollectionItem.Add("NomorBarcode", Register)
                            ' Maps the source REGISTER to a target collection by barcode.
                            ' Unmatched rows are dropped silently below and are not counted as
                            ' skipped, although they are still included in the header's
                            ' CollectionCount.
                            KoleksiId = CCommand.ExecScalarWithParameter(ParamCollectionItem, "SELECT ID FROM collections WHERE NomorBarcode = " + CConnection.ParameterSymbol + "NomorBarcode", "")

                            If String.IsNullOrEmpty(KoleksiId) Then
                                Continue For
                            Else
                                OutDate = CDate(sqlTableOpacDetail.Rows(d)("OUT_DATE"))
                                ' DUE_DATE becomes the item's DueDate and IN_DATE becomes
                                ' ActualReturn. These implicit conversions throw on DBNull, which
                                ' ends the whole pass in the Catch below.
                                Dim InDate As Date = sqlTableOpacDetail.Rows(d)("DUE_DATE")
                                Dim ActualReturn As Date = sqlTableOpacDetail.Rows(d)("IN_DATE")
                                ' Kept as computed, so early returns are stored with a negative
                                ' value.
                                Dim LateDays As Integer = sqlTableOpacDetail.Rows(d)("LATEDAYS")
                                Dim FINE_ASSESSED As Decimal = sqlTableOpacDetail.Rows(d)("FINE_ASSESSED")
                                Dim FINE_PAID As Decimal = sqlTableOpacDetail.Rows(d)("FINE_PAID")
                                Dim FINE_WAIVED As Decimal = sqlTableOpacDetail.Rows(d)("FINE_WAIVED")

                                ParamCollectionItem.Clear()
                                ParamCollectionItem.Add("CollectionLoan_id", LoanID)
                                ParamCollectionItem.Add("LoanDate", OutDate)
                                ParamCollectionItem.Add("DueDate", InDate)
                                ParamCollectionItem.Add("ActualReturn", ActualReturn)
                                ParamCollectionItem.Add("LateDays", LateDays)
                                ParamCollectionItem.Add("LoanStatus", "Return")
                                ParamCollectionItem.Add("Collection_id", KoleksiId)
                                ParamCollectionItem.Add("Member_id", Member_id)
                                ParamCollectionItem.Add("CreateDate", CreateDate)
                                ParamCollectionItem.Add("CreateTerminal", CreateTerminal)
                                ParamCollectionItem.Add("UpdateDate", UpdateDate)
                                ParamCollectionItem.Add("UpdateTerminal", UpdateTerminal)
                                CCommand.ExecInsertOrUpdate("collectionloanitems", ParamCollectionItem, CCommand.InsertOrUpdate.Insert, "")

                                'pelanggaran
                                Dim iPaid As Integer = 0
                                ' A fine row is written only when an amount was assessed. It
                                ' counts as paid if any amount was paid or waived. Example:
                                ' assessed 5000, paid 0, waived 5000 gives JumlahDenda 5000 and
                                ' Paid 1.
                                Dim DENDA As Decimal = 0
                                If FINE_ASSESSED > 0 Then
                                    DENDA = FINE_ASSESSED
                                    If FINE_PAID > 0 Then
                                        iPaid = 1
                                    ElseIf FINE_WAIVED > 0 Then
                                        iPaid = 1
                                    End If

                                    ' Takes the highest item ID as the item just inserted. This
                                    ' depends on that insert having just run on the same MySQL
                                    ' connection with no other item inserted in between.
                                    Dim CollectionLoanItemId As String = CCommand.ExecScalar("SELECT MAX(ID) FROM collectionloanitems", "")


                                    ParamPelanggaran.Clear()
                                    ParamPelanggaran.Add("CollectionLoan_id", LoanID)
                                    ParamPelanggaran.Add("CollectionLoanItem_id", CollectionLoanItemId)
                                    ' Every migrated fine gets these same fixed type and suspend
                                    ' values.
                                    ParamPelanggaran.Add("JenisPelanggaran_id", 1)
                                    ParamPelanggaran.Add("JenisDenda_id", 6)
                                    ParamPelanggaran.Add("JumlahDenda", DENDA)
                                    ParamPelanggaran.Add("JumlahSuspend", 1)
                                    ParamPelanggaran.Add("Paid", iPaid)
                                    ParamPelanggaran.Add("Collection_id", KoleksiId)
                                    ParamPelanggaran.Add("Member_id", Member_id)
                                    ParamPelanggaran.Add("CreateDate", CreateDate)
                                    ParamPelanggaran.Add("CreateTerminal", CreateTerminal)
                                    ParamPelanggaran.Add("UpdateDate", UpdateDate)
                                    ParamPelanggaran.Add("UpdateTerminal", UpdateTerminal)
                                    CCommand.ExecInsertOrUpdate("pelanggaran", ParamPelanggaran, CCommand.InsertOrUpdate.Insert, "")
                                End If
                                ' Counted per inserted item, including items that also got a fine
                                ' row.
                                InsertedCounter += 1
                            End If

                        Next
                    End If

                End If
                ' Normal path, reached after an insert or when the group had no detail rows.
                counter += 1
                lbStatus.Text = "Migrasi Data Pengembalian SLA. " & counter & " of " & total & ". Inserted : " & InsertedCounter & ", Skipped : " & SkippedCounter
                lbStatus.Refresh()
                pbStatus.Value = CInt((counter / total) * 100)
                Application.DoEvents()
            End While
            ' Only the reader is closed here; the connection is closed in Finally.
            sqlReaderOpacOPTIMA.Close()

        Catch sqlEx As SqlException
            ' Any error ends this pass but not the method. The text shown is the grouping query,
            ' even when the failing statement was a CCommand call.
            CUtil.RaiseMessage(sqlEx.Message & vbCrLf & sqlCommandOpacOPTIMA.CommandText & vbCrLf)
        Catch myEx As MySqlException
            CUtil.RaiseMessage(myEx.Message & vbCrLf & sqlCommandOpacOPTIMA.CommandText & vbCrLf)
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message & vbCrLf & sqlCommandOpacOPTIMA.CommandText & vbCrLf)
        Finally
            ' Runs even after an error, so the reader's connection is released before the second
            ' pass opens a new one.
            If (Not sqlCommandOpacOPTIMA Is Nothing) Then
                sqlCommandOpacOPTIMA.Dispose()
            End If
            If (Not SQLConnOpacOPTIMA Is Nothing) Then
                SQLConnOpacOPTIMA.Close()
            End If

            If (Not SQLConnOpacOPTIMA Is Nothing) Then
                SQLConnOpacOPTIMA.Dispose()
            End If
        End Try
        ' Logs the last status line as this pass's summary.
        AddLog(lbStatus.Text)

        CConnection.SetConnectionSql(False)
        ' Second pass: loans still out (LOAN_STATUS = 0), grouped by member and day in the same
        ' way as the reader query below.
        total = Integer.Parse(CCommand.ExecScalar("SELECT COUNT(1) FROM (SELECT COUNT(1) AS TRANSAKSIITEM,MEMBER_ID,CAST(OUT_DATE AS DATE) OUT_DATE  " +
                                         "FROM t_loan WHERE OUT_DATE IS NOT NULL AND LOAN_STATUS = 0 GROUP BY MEMBER_ID, CAST(OUT_DATE AS DATE)) x", "0"))

        AddLog("Start migration data peminjaman SLA")

        ' A fresh connection is needed because the first pass disposed its own.
        SQLConnOpacOPTIMA = New SqlClient.SqlConnection(CConnection.ConnectionStringMsSQL)
        sqlCommandOpacOPTIMA = New SqlClient.SqlCommand()

        Try
            SQLConnOpacOPTIMA.Open()
            sqlCommandOpacOPTIMA.Connection = SQLConnOpacOPTIMA
            sqlCommandOpacOPTIMA.CommandText = "SELECT MEMBER_ID, CAST(OUT_DATE AS DATE) as OUT_DATE_DATEONLY, COUNT(1) as JumlahKoleksi " +
                "FROM t_loan WHERE OUT_DATE IS NOT NULL AND LOAN_STATUS = 0 GROUP BY MEMBER_ID, CAST(OUT_DATE AS DATE)"

            sqlReaderOpacOPTIMA = sqlCommandOpacOPTIMA.ExecuteReader()

            Dim counter As Integer
            Dim InsertedCounter As Integer
            Dim SkippedCounter As Integer
            Dim ArrKoleksi As New CTwoArraylist

            counter = 0
            InsertedCounter = 0
            SkippedCounter = 0
            Dim UserID As String
            Dim LoanDate As DateTime

            ' Same per-group flow as the returned-loans pass, with the differences noted below.
            While sqlReaderOpacOPTIMA.Read() And Me.IsCancel = False
                Dim Member_id As String
                Dim ResultValue As String
                UserID = sqlReaderOpacOPTIMA.GetValue(sqlReaderOpacOPTIMA.GetOrdinal("MEMBER_ID")).ToString()
                LoanDate = CDate(sqlReaderOpacOPTIMA.GetValue(sqlReaderOpacOPTIMA.GetOrdinal("OUT_DATE_DATEONLY")))

                CConnection.SetConnectionMySQL2(False)
                Params.Clear()
                Params.Add("MemberNo", UserID)
                ResultValue = CCommand.ExecScalarWithParameter(Params, "SELECT ID FROM members WHERE MemberNo=" + CConnection.ParameterSymbol + "MemberNo", "")
                If String.IsNullOrEmpty(ResultValue) Then
                    counter += 1
                    SkippedCounter += 1
                    lbStatus.Text = counter & " of " & total & ". Inserted : " & InsertedCounter & ", Skipped : " & SkippedCounter
                    lbStatus.Refresh()
                    pbStatus.Value = CInt((counter / total) * 100)
                    Application.DoEvents()
                    Continue While
                Else
                    Member_id = ResultValue
                End If

                ' In append mode the duplicate check looks for existing 'Loan' items, so returned
                ' items migrated earlier for the same member and day do not cause a skip.
                If cbAppend.Checked Then
                    ArrKoleksi.Clear()
                    ArrKoleksi.Add("Member_id", Member_id)
                    ArrKoleksi.Add("CreateDate", LoanDate)
                    If Integer.Parse(CCommand.ExecScalarWithParameter(ArrKoleksi, "SELECT COUNT(*) FROM collectionloans INNER JOIN " +
                                                             "collectionloanitems ON collectionloans.ID= collectionloanitems.CollectionLoan_id WHERE " +
                                                             "collectionloanitems.LoanStatus='Loan' AND collectionloans.Member_id = " +
                                                             CConnection.ParameterSymbol + "Member_id AND DATE(collectionloans.CreateDate) = " +
                                                             CConnection.ParameterSymbol + "CreateDate", "0")) > 0 Then
                        counter += 1
                        SkippedCounter += 1
                        lbStatus.Text = counter & " of " & total & ". Inserted : " & InsertedCounter & ", Skipped : " & SkippedCounter
                        lbStatus.Refresh()
                        pbStatus.Value = CInt((counter / total) * 100)
                        Application.DoEvents()
                        Continue While
                    End If
                End If

                Dim Cancel As Boolean = False
                Params.Clear()
                Params.Add("MEMBER_ID", UserID)
                Params.Add("OUT_DATE", LoanDate)

                CConnection.SetConnectionSql(False)
                ' Open loans have no return date, so LATEDAYS is the constant 0. The filter is
                ' LOAN_STATUS = 0 instead of IN_DATE IS NOT NULL.
                Dim sqlTableOpacDetail As DataTable = CCommand.ExecDataAdapter("SELECT t_loan.*, 0 as LATEDAYS, " +
                                                                               "FULL_NAME as OPERATOR_NAME FROM t_loan " +
                                                                               "LEFT JOIN t_operator ON t_loan.OPERATOR_CODE = t_operator.OPERATOR_CODE " +
                                                                               "WHERE Member_id = " + CConnection.ParameterSymbol + "Member_id AND CAST(OUT_DATE AS DATE) = " +
                                                                               CConnection.ParameterSymbol + "OUT_DATE AND LOAN_STATUS = 0", Cancel, True, Params)

                If sqlTableOpacDetail.Rows.Count > 0 Then

                    ' All items are open loans, so the late and returned counts are 0 and
                    ' LoanCount equals the item count.
                    Dim TotalKoleksi As Integer = sqlTableOpacDetail.Rows.Count
                    Dim TotalKoleksiLate As Integer = 0
                    Dim TotalKoleksiExtend As Integer = 0
                    Dim TotalKoleksiLoan As Integer = TotalKoleksi
                    Dim TotalKoleksiReturn As Integer = 0

                    Dim CreateBy As String = sqlTableOpacDetail.Rows(0)("OPERATOR_NAME").ToString()
                    Dim CreateDate As DateTime = CDate(sqlTableOpacDetail.Rows(0)("OUT_DATE"))
                    Dim CreateTerminal As String = "(SLA Loan)"
                    Dim UpdateBy As String = CreateBy
                    Dim UpdateDate As DateTime = CreateDate
                    Dim UpdateTerminal As String = "(SLA Loan)"

                    CConnection.SetConnectionMySQL2(False)
                    ' Unlike the first pass, the ID prefix is the current date, not the loan date.
                    ' So every header created in one run on one day shares a prefix and keeps
                    ' extending the same sequence.
                    Dim LastLoanID As String = CCommand.ExecScalar("SELECT MAX(ID) FROM collectionloans WHERE ID LIKE '" + String.Format("{0:yyyyMMdd}", DateTime.Now) + "%'", "")
                    Dim LastLoanSNO As Double = If(LastLoanID <> "", CDbl(LastLoanID.Substring(8)), 0)
                    LastLoanSNO += 1
                    Dim LoanID As String = String.Format("{0:yyyyMMdd}", DateTime.Now) + String.Format("{0:00000}", LastLoanSNO)

                    Params.Clear()
                    Params.Add("ID", LoanID)
                    Params.Add("CollectionCount", TotalKoleksi)
                    Params.Add("LateCount", TotalKoleksiLate)
                    Params.Add("ExtendCount", TotalKoleksiExtend)
                    Params.Add("LoanCount", TotalKoleksiLoan)
                    Params.Add("ReturnCount", TotalKoleksiReturn)
                    Params.Add("Member_id", Member_id)
                    Params.Add("CreateDate", CreateDate)
                    Params.Add("CreateTerminal", CreateTerminal)
                    Params.Add("UpdateDate", UpdateDate)
                    Params.Add("UpdateTerminal", UpdateTerminal)

                    ' Items are inserted only under a header that was written successfully.
                    If CCommand.ExecInsertOrUpdate("collectionloans", Params, CCommand.InsertOrUpdate.Insert, "") Then

                        Dim ParamCollectionItem As New CTwoArraylist

                        For d As Integer = 0 To sqlTableOpacDetail.Rows.Count - 1
                            Dim KoleksiId As String
                            Dim OutDate As Date

                            Dim Register As String = sqlTableOpacDetail.Rows(d)("REGISTER").ToString()

                            ParamCollectionItem.Clear()
                            ParamCollectionItem.Add("NomorBarcode", Register)
                            ' Same barcode lookup as the first pass. Unmatched items are dropped
                            ' without being counted.
                            KoleksiId = CCommand.ExecScalarWithParameter(ParamCollectionItem, "SELECT ID FROM collections WHERE NomorBarcode = " + CConnection.ParameterSymbol + "NomorBarcode", "")

                            If String.IsNullOrEmpty(KoleksiId) Then
                                Continue For
                            Else
                                OutDate = CDate(sqlTableOpacDetail.Rows(d)("OUT_DATE"))
                                Dim InDate As Date = sqlTableOpacDetail.Rows(d)("DUE_DATE")

                                ParamCollectionItem.Clear()
                                ParamCollectionItem.Add("CollectionLoan_id", LoanID)
                                ParamCollectionItem.Add("LoanDate", OutDate)
                                ParamCollectionItem.Add("DueDate", InDate)
                                ' Not yet returned, so ActualReturn and LateDays are 0 and no fine
                                ' row is created.
                                ParamCollectionItem.Add("ActualReturn", 0)
                                ParamCollectionItem.Add("LateDays", 0)
                                ParamCollectionItem.Add("LoanStatus", "Loan")
                                ParamCollectionItem.Add("Collection_id", KoleksiId)
                                ParamCollectionItem.Add("Member_id", Member_id)
                                ParamCollectionItem.Add("CreateDate", CreateDate)
                                ParamCollectionItem.Add("CreateTerminal", CreateTerminal)
                                ParamCollectionItem.Add("UpdateDate", UpdateDate)
                                ParamCollectionItem.Add("UpdateTerminal", UpdateTerminal)
                                CCommand.ExecInsertOrUpdate("collectionloanitems", ParamCollectionItem, CCommand.InsertOrUpdate.Insert, "")

                                ' Counted per inserted item, as in the first pass.
                                InsertedCounter += 1
                            End If

                        Next
                    End If

                End If
                ' Advances progress for groups that reached the insert stage or had no detail
                ' rows.
                counter += 1
                lbStatus.Text = "Migrasi data peminjaman SLA . " & counter & " of " & total & ". Inserted : " & InsertedCounter & ", Skipped : " & SkippedCounter
                lbStatus.Refresh()
                pbStatus.Value = CInt((counter / total) * 100)
                Application.DoEvents()
            End While
            sqlReaderOpacOPTIMA.Close()

        Catch sqlEx As SqlException
            ' As in the first pass, an error ends only this loop. The grouping query text is shown
            ' whichever statement failed.
            CUtil.RaiseMessage(sqlEx.Message & vbCrLf & sqlCommandOpacOPTIMA.CommandText & vbCrLf)
        Catch myEx As MySqlException
            CUtil.RaiseMessage(myEx.Message & vbCrLf & sqlCommandOpacOPTIMA.CommandText & vbCrLf)
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message & vbCrLf & sqlCommandOpacOPTIMA.CommandText & vbCrLf)
        Finally
            ' Releases the reader's command and connection whether or not the loop finished.
            If (Not sqlCommandOpacOPTIMA Is Nothing) Then
                sqlCommandOpacOPTIMA.Dispose()
            End If
            If (Not SQLConnOpacOPTIMA Is Nothing) Then
                SQLConnOpacOPTIMA.Close()
            End If

            If (Not SQLConnOpacOPTIMA Is Nothing) Then
                SQLConnOpacOPTIMA.Dispose()
            End If
        End Try
        ' Logs the second pass's final status line.
        AddLog(lbStatus.Text)
    End Sub
End Class
