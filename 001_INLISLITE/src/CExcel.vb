Imports System.Data
Imports System.Data.OleDb


Public Class CExcel
    Public Shared Function ExcelToDataTable(ByVal FileName As String, Optional SQLWHERE As String = "") As DataTable
        Dim SheetName As String = "Sheet1"
        ' The Jet Excel provider addresses a whole worksheet by its name followed by "$", so
        ' "Sheet1" becomes "Sheet1$".
        If Not SheetName.EndsWith("$") Then SheetName &= "$"

        ' Create the connection string.
        ' Assumes field names are in the first row.
        Dim connection_string As String = _
            "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Data Source=" & FileName & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1"""

        ' Select the data from Sheet1 of the workbook.
        Dim select_command As String = _
            "SELECT * FROM [" & SheetName & "]" & SQLWHERE

        ' Make the connection.
        Dim excel_connection As OleDbConnection = Nothing

        Dim dt As New DataTable

        ' Errors are shown in a message box rather than thrown, so a failed read returns an empty
        ' or partly filled table.
        Try
            ' Open the connection to read Excel sheet data.
            excel_connection = New OleDbConnection(connection_string)

            ' Make the Select command.
            Dim excel_command As New OleDbCommand(select_command, excel_connection)

            ' Open the connections.
            excel_connection.Open()

            ' Execute the command.
            Dim excel_reader As OleDbDataReader = excel_command.ExecuteReader

            ' Load the result into the data table.
            Dim new_row As DataRow
            ' Columns added by name alone are typed String, so every cell value is stored as text.
            For i As Integer = 0 To excel_reader.FieldCount - 1
                dt.Columns.Add(excel_reader.GetName(i))
            Next
            While (excel_reader.Read)
                new_row = dt.NewRow
                For i As Integer = 0 To excel_reader.FieldCount - 1
                    new_row(i) = excel_reader(i)
                Next
                dt.Rows.Add(new_row)
            End While

            excel_reader.Close()
            excel_connection.Close()

        Catch ex As Exception
            If (Not excel_connection Is Nothing) Then excel_connection.Close()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try

        ' SQLWHERE is appended right after the closing bracket, so it must begin with a space, as
        ' in " WHERE x = 1".
        Return dt
    End Function
End Class
