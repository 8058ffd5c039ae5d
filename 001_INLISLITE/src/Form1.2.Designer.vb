Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btConnectionTest1 As System.Windows.Forms.Button
    Friend WithEvents btConnectionTest2 As System.Windows.Forms.Button
    Friend WithEvents pbStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents lbStatus As System.Windows.Forms.Label
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents cbAppend As System.Windows.Forms.CheckBox
    Friend WithEvents btMigrateAll As System.Windows.Forms.Button
    Friend WithEvents cbMigrateFoto As System.Windows.Forms.CheckBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SettingKoneksiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingKoneksi1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingKoneksi2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbIsSkipError As System.Windows.Forms.CheckBox
    Friend WithEvents txtSourceFoto As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btPickFotoFolder As System.Windows.Forms.Button
    Friend WithEvents Check1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JumlahAnggotaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rtbInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents CekJumlahTujuanToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JumlahAnggotaToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btMigrateAnggota As System.Windows.Forms.Button
    Friend WithEvents btMigrateKatalog As System.Windows.Forms.Button
    Friend WithEvents btMigrateKoleksi As System.Windows.Forms.Button
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel4 As System.Windows.Forms.LinkLabel
    Friend WithEvents btMigratePeminjaman As System.Windows.Forms.Button
    Friend WithEvents btHistory As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btMigrateMemberOnline As System.Windows.Forms.Button
    Friend WithEvents LinkLabel5 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel6 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel7 As System.Windows.Forms.LinkLabel
    Friend WithEvents btMigrateBukuTamu As System.Windows.Forms.Button
    Friend WithEvents LinkLabel8 As System.Windows.Forms.LinkLabel
    Friend WithEvents btMigratePelanggaran As System.Windows.Forms.Button
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LinkLabel9 As System.Windows.Forms.LinkLabel
    Friend WithEvents btUsulanKoleksi As System.Windows.Forms.Button
    Friend WithEvents LinkLabel10 As System.Windows.Forms.LinkLabel
    Friend WithEvents btMigrateUsers As System.Windows.Forms.Button
    Friend WithEvents LinkLabel11 As System.Windows.Forms.LinkLabel
    Friend WithEvents btMigrateStockOpname As System.Windows.Forms.Button
    Friend WithEvents LinkLabel12 As System.Windows.Forms.LinkLabel

End Class
