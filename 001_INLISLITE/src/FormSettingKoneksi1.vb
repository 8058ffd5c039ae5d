''' <summary>
''' Edits the settings file of the old database (connection 1); FormSettingKoneksi2 edits the new
''' one's.
''' </summary>
Public Class FormSettingKoneksi1

    ''' <summary>
    ''' Fills five text boxes from a settings file on Load; Save writes them back, reloads the
    ''' connection and closes the form. ConfigPath and ReloadConnection are the only file-specific
    ''' parts, and the subclass overrides them.
    ''' </summary>
    Protected Overridable ReadOnly Property ConfigPath As String
        Get
            Return CApplication.ApplicationConnectionPathMySQL1
        End Get
    End Property

    Protected Overridable Sub ReloadConnection()
        CConnection.SetConnectionMySQL1(True)
    End Sub

    Private Sub FormSettingKoneksi_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without a settings file the boxes stay blank. A key missing from the file gives Nothing,
        ' which also leaves its box empty.
        If Not System.IO.File.Exists(ConfigPath) Then Exit Sub

        Dim Config As Hashtable = CConfig.GetApplicationConfigHT(ConfigPath)
        txtServerName.Text = CStr(Config("ServerName"))
        txtPort.Text = CStr(Config("Port"))
        txtDatabaseName.Text = CStr(Config("DatabaseName"))
        txtUserName.Text = CStr(Config("UserName"))
        txtPassword.Text = CStr(Config("Password"))
    End Sub

    Private Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        Dim Config As New DataTable
        Config.Columns.Add("ConfigName")
        Config.Columns.Add("ConfigValue")
        Config.Rows.Add("ServerName", txtServerName.Text.Trim)
        Config.Rows.Add("Port", txtPort.Text.Trim)
        Config.Rows.Add("DatabaseName", txtDatabaseName.Text.Trim)
        Config.Rows.Add("UserName", txtUserName.Text.Trim)
        Config.Rows.Add("Password", txtPassword.Text)

        ' A Nothing result counts as a failed save: the form stays open and the connection is not
        ' reloaded.
        If CConfig.SaveApplicationConfig(ConfigPath, Config) IsNot Nothing Then
            ReloadConnection()
            Me.Close()
        End If
    End Sub

End Class
