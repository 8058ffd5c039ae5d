''' <summary>
''' New identifiers for catalogs made by the collection migration, read from the catalogs table
''' of the current connection.
''' </summary>
Public Class Catalog

    Private Const ControlNumberPrefix As String = "INLIS"
    Private Const ControlNumberDigits As Integer = 15
    Private Const BIBIDDigits As Integer = 11

    ''' <summary>
    ''' The prefix and the zero-padded number after the largest control number of that form.
    ''' </summary>
    Public Shared Function GetNewControlNumber() As String
        Dim Parameters As New CTwoArraylist
        Parameters.Add("Pattern", "^" & ControlNumberPrefix & "[0-9]{" & ControlNumberDigits & "}$")
        Dim Last As String = CCommand.ExecScalarWithParameter(Parameters, "SELECT MAX(ControlNumber) FROM catalogs WHERE ControlNumber REGEXP " & CConnection.ParameterSymbol & "Pattern", "")
        If Last.Length > 0 Then Last = Last.Substring(ControlNumberPrefix.Length)
        Return ControlNumberPrefix & (Val(Last) + 1).ToString(New String("0"c, ControlNumberDigits))
    End Function

    ''' <summary>
    ''' The zero-padded number after the largest BIBID of that form.
    ''' </summary>
    Public Shared Function GetNewBIBID() As String
        Dim Parameters As New CTwoArraylist
        Parameters.Add("Pattern", "^[0-9]{" & BIBIDDigits & "}$")
        Dim Last As String = CCommand.ExecScalarWithParameter(Parameters, "SELECT MAX(BIBID) FROM catalogs WHERE BIBID REGEXP " & CConnection.ParameterSymbol & "Pattern", "")
        Return (Val(Last) + 1).ToString(New String("0"c, BIBIDDigits))
    End Function

End Class
