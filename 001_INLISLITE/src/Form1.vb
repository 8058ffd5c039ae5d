' Designer-managed part of a Windows Forms window: button, link label and menu item fields
' declared WithEvents so handler methods can attach to them with Handles, a per-window cancel
' flag, a constructor that runs the designer setup, and a Dispose override that releases the
' components container before the base form cleans up.
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Imports System.Collections.Generic
Imports System
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btMigrateHolidays As System.Windows.Forms.Button
    Friend WithEvents LinkLabel13 As System.Windows.Forms.LinkLabel
    Friend WithEvents btMigrateLokasiPerpustakaan As System.Windows.Forms.Button
    Friend WithEvents SettingKoleksiSLAMsSQLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button

    ''' <summary>
    ''' Each new window starts with this flag False.
    ''' </summary>
    Private IsCancel As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Form disposal still runs if releasing the components
        ' throws.
        Try
            ' The components are released only on an explicit Dispose call (disposing True) and
            ' only if the container exists, since during finalization other managed objects may
            ' already be gone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
