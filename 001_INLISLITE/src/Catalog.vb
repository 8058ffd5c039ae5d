''' <summary>
''' New identifiers for catalogs made by the collection migration, read from the catalogs table
''' of the current connection.
''' </summary>
Public Class Catalog

    ''' <summary>
    ''' The prefix "INLIS" and the zero-padded number after the largest control number of that form.
    ''' </summary>
    Public Shared Function GetNewControlNumber() As String
        Return GetNextNumber("ControlNumber", "INLIS", 15)
    End Function

    ''' <summary>
    ''' The zero-padded number after the largest BIBID of that form.
    ''' </summary>
    Public Shared Function GetNewBIBID() As String
        Return GetNextNumber("BIBID", "", 11)
    End Function

    ''' <summary>
    ''' Prefix and Digits zero-padded digits: one more than the largest value of the column that has
    ''' exactly that form, or 1 when there is none.
    ''' </summary>
    Private Shared Function GetNextNumber(ByVal ColumnName As String, ByVal Prefix As String, ByVal Digits As Integer) As String
        Dim Parameters As New CTwoArraylist
        Parameters.Add("Pattern", "^" & Prefix & "[0-9]{" & Digits & "}$")
        Dim Last As String = CCommand.ExecScalarWithParameter(Parameters, "SELECT MAX(" & ColumnName & ") FROM catalogs WHERE " & ColumnName & " REGEXP " & CConnection.ParameterSymbol & "Pattern", "")
        If Last.Length > 0 Then Last = Last.Substring(Prefix.Length)
        Return Prefix & (Val(Last) + 1).ToString(New String("0"c, Digits))
    End Function

End Class
