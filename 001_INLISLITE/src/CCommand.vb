Imports System.Data.Common
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

''' <summary>
''' Runs SQL on the connection that CConnection last set. Every error goes through
''' CUtil.RaiseMessage and gives False, an empty table or the default value.
''' </summary>
Public Class CCommand

    Public Enum InsertOrUpdate
        Insert
        Update
    End Enum

    ''' <summary>
    ''' Picks the provider from CConnection.ServerType: SQL2005 gets a SqlConnection on the MsSQL
    ''' string, and every other type gets a MySqlConnection on the MySQL string. The connection is
    ''' returned closed; each caller opens and disposes it itself.
    ''' </summary>
    Private Shared Function CreateConnection() As DbConnection
        If CConnection.ServerType = CConnection.EServerType.SQL2005 Then
            Return New SqlConnection(CConnection.ConnectionStringMsSQL)
        End If
        Return New MySqlConnection(CConnection.ConnectionStringMySQL)
    End Function

    ''' <summary>
    ''' Binds parameters by position in the pair list. The first item of pair i is the name,
    ''' prefixed with CConnection.ParameterSymbol so it matches the placeholders written into the
    ''' SQL; the second item is the value. For example the pair (ID, 7) becomes the symbol followed
    ''' by ID, with value 7.
    ''' </summary>
    Private Shared Function CreateCommand(ByVal Connection As DbConnection, ByVal SQL As String, ByVal Parameters As CTwoArraylist) As DbCommand
        Dim Command As DbCommand = Connection.CreateCommand
        Command.CommandText = SQL
        If Parameters IsNot Nothing Then
            For i As Integer = 0 To Parameters.Count - 1
                Dim Parameter As DbParameter = Command.CreateParameter
                Parameter.ParameterName = CConnection.ParameterSymbol & Parameters(i)
                ' A Nothing value is sent as DBNull.Value, so it reaches the database as SQL NULL.
                Parameter.Value = If(Parameters.Item2(i), DBNull.Value)
                Command.Parameters.Add(Parameter)
            Next
        End If
        Return Command
    End Function

    Public Shared Function TestConnection() As Boolean
        Try
            Using Connection As DbConnection = CreateConnection()
                Connection.Open()
            End Using
            Return True
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Callers that give Parameters pass True for IsParameterized; the parameters are bound
    ''' whenever they are given.
    ''' </summary>
    Public Shared Function ExecDataAdapter(ByVal SQL As String, Optional ByRef IsError As Boolean = False, Optional ByVal IsParameterized As Boolean = False, Optional ByVal Parameters As CTwoArraylist = Nothing) As DataTable
        Dim Result As New DataTable
        IsError = False
        Try
            Using Connection As DbConnection = CreateConnection()
                Dim Command As DbCommand = CreateCommand(Connection, SQL, Parameters)
                Dim Adapter As DbDataAdapter
                ' The adapter must match the command's provider. Fill opens the closed connection
                ' itself and closes it again, so no Open call is needed here.
                If TypeOf Command Is SqlCommand Then
                    Adapter = New SqlDataAdapter(CType(Command, SqlCommand))
                Else
                    Adapter = New MySqlDataAdapter(CType(Command, MySqlCommand))
                End If
                Adapter.Fill(Result)
            End Using
        Catch ex As Exception
            ' The table is still returned on failure, holding any rows read before the error;
            ' callers check IsError to tell a failed query from an empty one.
            IsError = True
            CUtil.RaiseMessage(ex.Message)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' The first column's text is the key and the second column the value; a repeated key keeps
    ''' the last value.
    ''' </summary>
    Public Shared Function ExecDataReaderHT(ByVal SQL As String) As Hashtable
        Dim Result As New Hashtable
        Try
            Using Connection As DbConnection = CreateConnection()
                Connection.Open()
                Using Reader As DbDataReader = CreateCommand(Connection, SQL, Nothing).ExecuteReader
                    While Reader.Read
                        ' Reader(1) is stored as read, so a NULL cell becomes DBNull. A result
                        ' with fewer than two columns throws, and the rows already read are kept.
                        Result(Reader(0).ToString) = Reader(1)
                    End While
                End Using
            End Using
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
        End Try
        Return Result
    End Function

    Public Shared Function ExecScalar(ByVal SQL As String, Optional ByVal DefaultValue As String = Nothing) As String
        Return ExecScalarWithParameter(Nothing, SQL, DefaultValue)
    End Function

    Public Shared Function ExecScalarWithParameter(ByVal Parameters As CTwoArraylist, ByVal SQL As String, Optional ByVal DefaultValue As String = Nothing) As String
        Try
            Using Connection As DbConnection = CreateConnection()
                Connection.Open()
                Dim Result As Object = CreateCommand(Connection, SQL, Parameters).ExecuteScalar
                ' ExecuteScalar gives Nothing when there is no row and DBNull when the first cell
                ' is NULL, as for MAX over an empty table; both give DefaultValue.
                If Result Is Nothing OrElse IsDBNull(Result) Then Return DefaultValue
                Return Result.ToString
            End Using
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
            Return DefaultValue
        End Try
    End Function

    Public Shared Function ExecNonQuery(ByVal SQL As String, Optional ByVal Parameters As CTwoArraylist = Nothing) As Boolean
        Try
            Using Connection As DbConnection = CreateConnection()
                Connection.Open()
                CreateCommand(Connection, SQL, Parameters).ExecuteNonQuery()
            End Using
            ' True only means no exception; an UPDATE that matches no row still returns True.
            Return True
        Catch ex As Exception
            CUtil.RaiseMessage(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds an INSERT or UPDATE of the named columns with every value as a parameter; Update
    ''' appends the where text as given.
    ''' </summary>
    Public Shared Function ExecInsertOrUpdate(ByVal TableName As String, ByVal Values As CTwoArraylist, ByVal Mode As InsertOrUpdate, Optional ByVal Where As String = "") As Boolean
        ' Column names are quoted with backticks for MySQL or brackets for SQL Server, so reserved
        ' words such as table can be used as column names.
        Dim OpenQuote As String = "`", CloseQuote As String = "`"
        If CConnection.ServerType = CConnection.EServerType.SQL2005 Then OpenQuote = "[" : CloseQuote = "]"

        Dim Columns As New List(Of String), Names As New List(Of String)
        For i As Integer = 0 To Values.Count - 1
            Columns.Add(OpenQuote & Values(i) & CloseQuote)
            Names.Add(CConnection.ParameterSymbol & Values(i))
        Next

        Dim SQL As String
        If Mode = InsertOrUpdate.Insert Then
            SQL = "INSERT INTO " & TableName & " (" & String.Join(",", Columns) & ") VALUES (" & String.Join(",", Names) & ")"
        Else
            ' Pairs each quoted column with its placeholder by index. For the pair (table,
            ' collections) on MySQL with Where " WHERE ID=7", this gives UPDATE modelhistory SET
            ' `table`= the symbol and table, then WHERE ID=7. Where therefore needs its own
            ' leading space.
            SQL = "UPDATE " & TableName & " SET " & String.Join(",", Columns.Select(Function(c, i) c & "=" & Names(i))) & Where
        End If
        ' Values doubles as the parameter list, so each placeholder name built above finds its
        ' bound value.
        Return ExecNonQuery(SQL, Values)
    End Function

End Class
