''' <summary>
''' FormSettingKoneksi1 for the new database (connection 2).
''' </summary>
Public Class FormSettingKoneksi2
    Inherits FormSettingKoneksi1

    ''' <summary>
    ''' Reuses the inherited load and save handlers with the connection 2 settings file and reload
    ''' call; only the window title is set here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Text = "Setting Koneksi Inlislite V3 (MySQL)"
    End Sub

    Protected Overrides ReadOnly Property ConfigPath As String
        Get
            Return CApplication.ApplicationConnectionPathMySQL2
        End Get
    End Property

    Protected Overrides Sub ReloadConnection()
        CConnection.SetConnectionMySQL2(True)
    End Sub

End Class
