Public Class CConnection
    Public Enum EServerType
        MySQL1
        MySQL2
        SQL2005
    End Enum

    Public Shared ConnectionStringMySQL As String = Nothing
    Public Shared ConnectionStringMySQL1 As String = Nothing
    Public Shared ConnectionStringMySQL2 As String = Nothing
    Public Shared ConnectionStringMsSQL As String = Nothing

    Public Shared ServerAddress As String = Nothing
    Public Shared Port As String = Nothing
    Public Shared DatabaseName As String = Nothing
    Public Shared UserName As String = Nothing
    Public Shared Password As String = Nothing
    Public Shared ParameterSymbol As String = Nothing

    Public Shared ParameterSymbolMySQL As String = "?"
    Public Shared ParameterSymbolMsSQL As Char = "@"

    Public Shared ServerType As EServerType

    Public Shared Function GetServerTypeName(ByVal ServerType As EServerType) As String
        Select Case ServerType
            Case EServerType.MySQL1
                Return "MySQL"
            Case EServerType.MySQL2
                Return "MySQL"
            Case EServerType.SQL2005
                Return "SQL2005"
        End Select

        Return Nothing
    End Function

    Public Shared Sub SetConnectionString(ByVal ServerType As EServerType, ByVal ServerAddress As String, ByVal DatabaseName As String, ByVal UserName As String, ByVal Password As String, ByVal Port As String)
        CConnection.ServerType = ServerType
        CConnection.ServerAddress = ServerAddress
        CConnection.Port = Port
        CConnection.DatabaseName = DatabaseName
        CConnection.UserName = UserName
        CConnection.Password = Password

        Select Case ServerType
            Case EServerType.MySQL1
                ParameterSymbol = ParameterSymbolMySQL 'set parameter symbol
                If (Not String.IsNullOrEmpty(Password)) Then
                    ConnectionStringMySQL = "Server=" + ServerAddress + ";Database=" + DatabaseName + ";User Id=" + UserName + ";Password=" + Password + ";Port=" + Port + ";Convert Zero Datetime=True;"
                Else
                    ConnectionStringMySQL = "Server=" + ServerAddress + ";Database=" + DatabaseName + ";User Id=" + UserName + ";Port=" + Port + ";Convert Zero Datetime=True;"
                End If

                ConnectionStringMySQL1 = ConnectionStringMySQL

            Case EServerType.MySQL2
                ParameterSymbol = ParameterSymbolMySQL 'set parameter symbol
                If (Not String.IsNullOrEmpty(Password)) Then
                    ConnectionStringMySQL = "Server=" + ServerAddress + ";Database=" + DatabaseName + ";User Id=" + UserName + ";Password=" + Password + ";Port=" + Port + ";Convert Zero Datetime=True;"
                Else
                    ConnectionStringMySQL = "Server=" + ServerAddress + ";Database=" + DatabaseName + ";User Id=" + UserName + ";Port=" + Port + ";Convert Zero Datetime=True;"
                End If

                ConnectionStringMySQL2 = ConnectionStringMySQL

            Case EServerType.SQL2005
                ParameterSymbol = ParameterSymbolMsSQL 'set parameter symbol
                ConnectionStringMsSQL = "data source=" + ServerAddress + ";persist security info=True;initial catalog=" + DatabaseName + ";user id=" + UserName + ";password=" + Password
        End Select

    End Sub

    Public Shared Sub SetConnectionMySQL1(Optional ByVal IsForce As Boolean = False)
        If (Not String.IsNullOrEmpty(ConnectionStringMySQL1) AndAlso IsForce = False) Then
            ServerType = EServerType.MySQL1
            ParameterSymbol = ParameterSymbolMySQL
            ConnectionStringMySQL = ConnectionStringMySQL1
        Else
            Dim ApplicationConfig As Hashtable = CConfig.GetApplicationConfigHT(CApplication.ApplicationConnectionPathMySQL1)

            SetConnectionString(EServerType.MySQL1, ApplicationConfig("ServerName"), ApplicationConfig("DatabaseName"), ApplicationConfig("UserName"), ApplicationConfig("Password"), ApplicationConfig("Port"))
        End If
    End Sub

    Public Shared Sub SetConnectionMySQL2(Optional ByVal IsForce As Boolean = False)
        If (Not String.IsNullOrEmpty(ConnectionStringMySQL2) AndAlso IsForce = False) Then
            ServerType = EServerType.MySQL2
            ParameterSymbol = ParameterSymbolMySQL
            ConnectionStringMySQL = ConnectionStringMySQL2
        Else
            Dim ApplicationConfig As Hashtable = CConfig.GetApplicationConfigHT(CApplication.ApplicationConnectionPathMySQL2)

            SetConnectionString(EServerType.MySQL2, ApplicationConfig("ServerName"), ApplicationConfig("DatabaseName"), ApplicationConfig("UserName"), ApplicationConfig("Password"), ApplicationConfig("Port"))
        End If
    End Sub

    Public Shared Sub SetConnectionSql(Optional ByRef IsForce As Boolean = False)
        If (Not String.IsNullOrEmpty(ConnectionStringMsSQL) AndAlso IsForce = False) Then
            ServerType = EServerType.SQL2005
            ParameterSymbol = ParameterSymbolMsSQL
        Else
            Dim ApplicationConfig As Hashtable = CConfig.GetApplicationConfigHT(CApplication.ApplicationConnectionPathMsSQL)

            SetConnectionString(EServerType.SQL2005, ApplicationConfig("ServerName"), ApplicationConfig("DatabaseName"), ApplicationConfig("UserName"), ApplicationConfig("Password"), ApplicationConfig("Port"))
        End If
    End Sub

End Class
