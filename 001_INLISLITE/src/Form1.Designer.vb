Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btConnectionTest2 = New System.Windows.Forms.Button()
        Me.btConnectionTest1 = New System.Windows.Forms.Button()
        Me.pbStatus = New System.Windows.Forms.ProgressBar()
        Me.lbStatus = New System.Windows.Forms.Label()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.cbAppend = New System.Windows.Forms.CheckBox()
        Me.btMigrateAll = New System.Windows.Forms.Button()
        Me.cbMigrateFoto = New System.Windows.Forms.CheckBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingKoneksiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingKoneksi1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingKoneksi2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingKoleksiSLAMsSQLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Check1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.JumlahAnggotaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CekJumlahTujuanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.JumlahAnggotaToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbIsSkipError = New System.Windows.Forms.CheckBox()
        Me.txtSourceFoto = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btPickFotoFolder = New System.Windows.Forms.Button()
        Me.rtbInfo = New System.Windows.Forms.RichTextBox()
        Me.btMigrateAnggota = New System.Windows.Forms.Button()
        Me.btMigrateKatalog = New System.Windows.Forms.Button()
        Me.btMigrateKoleksi = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel4 = New System.Windows.Forms.LinkLabel()
        Me.btMigratePeminjaman = New System.Windows.Forms.Button()
        Me.btHistory = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.LinkLabel13 = New System.Windows.Forms.LinkLabel()
        Me.btMigrateLokasiPerpustakaan = New System.Windows.Forms.Button()
        Me.LinkLabel12 = New System.Windows.Forms.LinkLabel()
        Me.btMigrateHolidays = New System.Windows.Forms.Button()
        Me.LinkLabel11 = New System.Windows.Forms.LinkLabel()
        Me.btMigrateStockOpname = New System.Windows.Forms.Button()
        Me.LinkLabel10 = New System.Windows.Forms.LinkLabel()
        Me.btMigrateUsers = New System.Windows.Forms.Button()
        Me.LinkLabel9 = New System.Windows.Forms.LinkLabel()
        Me.btUsulanKoleksi = New System.Windows.Forms.Button()
        Me.LinkLabel8 = New System.Windows.Forms.LinkLabel()
        Me.btMigratePelanggaran = New System.Windows.Forms.Button()
        Me.LinkLabel7 = New System.Windows.Forms.LinkLabel()
        Me.btMigrateBukuTamu = New System.Windows.Forms.Button()
        Me.LinkLabel6 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel5 = New System.Windows.Forms.LinkLabel()
        Me.btMigrateMemberOnline = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.btConnectionTest2)
        Me.GroupBox1.Controls.Add(Me.btConnectionTest1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 27)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(265, 51)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tes Koneksi"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(171, 19)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(70, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "SLA (MsSQL)"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'btConnectionTest2
        '
        Me.btConnectionTest2.Location = New System.Drawing.Point(95, 19)
        Me.btConnectionTest2.Name = "btConnectionTest2"
        Me.btConnectionTest2.Size = New System.Drawing.Size(70, 23)
        Me.btConnectionTest2.TabIndex = 1
        Me.btConnectionTest2.Text = "Inlislite V&3 (MySQL)"
        Me.btConnectionTest2.UseVisualStyleBackColor = True
        '
        'btConnectionTest1
        '
        Me.btConnectionTest1.Location = New System.Drawing.Point(17, 19)
        Me.btConnectionTest1.Name = "btConnectionTest1"
        Me.btConnectionTest1.Size = New System.Drawing.Size(72, 23)
        Me.btConnectionTest1.TabIndex = 0
        Me.btConnectionTest1.Text = "Inlislite &212 (MySQL)"
        Me.btConnectionTest1.UseVisualStyleBackColor = True
        '
        'pbStatus
        '
        Me.pbStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbStatus.Location = New System.Drawing.Point(12, 450)
        Me.pbStatus.Name = "pbStatus"
        Me.pbStatus.Size = New System.Drawing.Size(530, 23)
        Me.pbStatus.TabIndex = 2
        '
        'lbStatus
        '
        Me.lbStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbStatus.AutoSize = True
        Me.lbStatus.Location = New System.Drawing.Point(12, 434)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(16, 13)
        Me.lbStatus.TabIndex = 3
        Me.lbStatus.Text = "..."
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btCancel.Location = New System.Drawing.Point(12, 408)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(75, 23)
        Me.btCancel.TabIndex = 4
        Me.btCancel.Text = "&Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'cbAppend
        '
        Me.cbAppend.AutoSize = True
        Me.cbAppend.Checked = True
        Me.cbAppend.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAppend.Location = New System.Drawing.Point(302, 33)
        Me.cbAppend.Name = "cbAppend"
        Me.cbAppend.Size = New System.Drawing.Size(240, 17)
        Me.cbAppend.TabIndex = 7
        Me.cbAppend.Text = "Append Data (Data sudah ada tidak dihapus)"
        Me.cbAppend.UseVisualStyleBackColor = True
        '
        'btMigrateAll
        '
        Me.btMigrateAll.Location = New System.Drawing.Point(231, 398)
        Me.btMigrateAll.Name = "btMigrateAll"
        Me.btMigrateAll.Size = New System.Drawing.Size(103, 33)
        Me.btMigrateAll.TabIndex = 9
        Me.btMigrateAll.Text = "&Migrasi Semua"
        Me.btMigrateAll.UseVisualStyleBackColor = True
        '
        'cbMigrateFoto
        '
        Me.cbMigrateFoto.AutoSize = True
        Me.cbMigrateFoto.Checked = True
        Me.cbMigrateFoto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMigrateFoto.Location = New System.Drawing.Point(302, 56)
        Me.cbMigrateFoto.Name = "cbMigrateFoto"
        Me.cbMigrateFoto.Size = New System.Drawing.Size(123, 17)
        Me.cbMigrateFoto.TabIndex = 10
        Me.cbMigrateFoto.Text = "Migrasi File dan Foto"
        Me.cbMigrateFoto.UseVisualStyleBackColor = True
        Me.cbMigrateFoto.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.SettingKoneksiToolStripMenuItem, Me.Check1ToolStripMenuItem, Me.CekJumlahTujuanToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(939, 24)
        Me.MenuStrip1.TabIndex = 11
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'SettingKoneksiToolStripMenuItem
        '
        Me.SettingKoneksiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingKoneksi1ToolStripMenuItem, Me.SettingKoneksi2ToolStripMenuItem, Me.SettingKoleksiSLAMsSQLToolStripMenuItem})
        Me.SettingKoneksiToolStripMenuItem.Name = "SettingKoneksiToolStripMenuItem"
        Me.SettingKoneksiToolStripMenuItem.Size = New System.Drawing.Size(100, 20)
        Me.SettingKoneksiToolStripMenuItem.Text = "&Setting Koneksi"
        '
        'SettingKoneksi1ToolStripMenuItem
        '
        Me.SettingKoneksi1ToolStripMenuItem.Name = "SettingKoneksi1ToolStripMenuItem"
        Me.SettingKoneksi1ToolStripMenuItem.Size = New System.Drawing.Size(265, 22)
        Me.SettingKoneksi1ToolStripMenuItem.Text = "Setting Koneksi Inlislite &212 (MySQL)"
        '
        'SettingKoneksi2ToolStripMenuItem
        '
        Me.SettingKoneksi2ToolStripMenuItem.Name = "SettingKoneksi2ToolStripMenuItem"
        Me.SettingKoneksi2ToolStripMenuItem.Size = New System.Drawing.Size(265, 22)
        Me.SettingKoneksi2ToolStripMenuItem.Text = "Setting Koneksi Inlislite V&3 (MySQL)"
        '
        'SettingKoleksiSLAMsSQLToolStripMenuItem
        '
        Me.SettingKoleksiSLAMsSQLToolStripMenuItem.Name = "SettingKoleksiSLAMsSQLToolStripMenuItem"
        Me.SettingKoleksiSLAMsSQLToolStripMenuItem.Size = New System.Drawing.Size(265, 22)
        Me.SettingKoleksiSLAMsSQLToolStripMenuItem.Text = "Setting Koleksi SLA (MsSQL)"
        Me.SettingKoleksiSLAMsSQLToolStripMenuItem.Visible = False
        '
        'Check1ToolStripMenuItem
        '
        Me.Check1ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JumlahAnggotaToolStripMenuItem})
        Me.Check1ToolStripMenuItem.Name = "Check1ToolStripMenuItem"
        Me.Check1ToolStripMenuItem.Size = New System.Drawing.Size(124, 20)
        Me.Check1ToolStripMenuItem.Text = "&Cek Jumlah Sumber"
        Me.Check1ToolStripMenuItem.Visible = False
        '
        'JumlahAnggotaToolStripMenuItem
        '
        Me.JumlahAnggotaToolStripMenuItem.Name = "JumlahAnggotaToolStripMenuItem"
        Me.JumlahAnggotaToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.JumlahAnggotaToolStripMenuItem.Text = "Jumlah &Anggota"
        '
        'CekJumlahTujuanToolStripMenuItem
        '
        Me.CekJumlahTujuanToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JumlahAnggotaToolStripMenuItem1})
        Me.CekJumlahTujuanToolStripMenuItem.Name = "CekJumlahTujuanToolStripMenuItem"
        Me.CekJumlahTujuanToolStripMenuItem.Size = New System.Drawing.Size(120, 20)
        Me.CekJumlahTujuanToolStripMenuItem.Text = "Cek Jumlah &Tujuan"
        Me.CekJumlahTujuanToolStripMenuItem.Visible = False
        '
        'JumlahAnggotaToolStripMenuItem1
        '
        Me.JumlahAnggotaToolStripMenuItem1.Name = "JumlahAnggotaToolStripMenuItem1"
        Me.JumlahAnggotaToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.JumlahAnggotaToolStripMenuItem1.Text = "Jumlah &Anggota"
        '
        'cbIsSkipError
        '
        Me.cbIsSkipError.AutoSize = True
        Me.cbIsSkipError.Checked = True
        Me.cbIsSkipError.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbIsSkipError.Location = New System.Drawing.Point(302, 56)
        Me.cbIsSkipError.Name = "cbIsSkipError"
        Me.cbIsSkipError.Size = New System.Drawing.Size(72, 17)
        Me.cbIsSkipError.TabIndex = 12
        Me.cbIsSkipError.Text = "Skip Error"
        Me.cbIsSkipError.UseVisualStyleBackColor = True
        '
        'txtSourceFoto
        '
        Me.txtSourceFoto.Location = New System.Drawing.Point(93, 84)
        Me.txtSourceFoto.Name = "txtSourceFoto"
        Me.txtSourceFoto.Size = New System.Drawing.Size(407, 20)
        Me.txtSourceFoto.TabIndex = 13
        Me.txtSourceFoto.Text = "C:\Inlislite\uploaded_files"
        Me.txtSourceFoto.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Uploaded Files :"
        Me.Label1.Visible = False
        '
        'btPickFotoFolder
        '
        Me.btPickFotoFolder.Location = New System.Drawing.Point(506, 82)
        Me.btPickFotoFolder.Name = "btPickFotoFolder"
        Me.btPickFotoFolder.Size = New System.Drawing.Size(32, 23)
        Me.btPickFotoFolder.TabIndex = 15
        Me.btPickFotoFolder.Text = "..."
        Me.btPickFotoFolder.UseVisualStyleBackColor = True
        Me.btPickFotoFolder.Visible = False
        '
        'rtbInfo
        '
        Me.rtbInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.rtbInfo.Location = New System.Drawing.Point(558, 27)
        Me.rtbInfo.Name = "rtbInfo"
        Me.rtbInfo.ReadOnly = True
        Me.rtbInfo.Size = New System.Drawing.Size(369, 446)
        Me.rtbInfo.TabIndex = 16
        Me.rtbInfo.Text = ""
        '
        'btMigrateAnggota
        '
        Me.btMigrateAnggota.Location = New System.Drawing.Point(264, 33)
        Me.btMigrateAnggota.Name = "btMigrateAnggota"
        Me.btMigrateAnggota.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateAnggota.TabIndex = 17
        Me.btMigrateAnggota.Text = "Migrasi &Anggota"
        Me.btMigrateAnggota.UseVisualStyleBackColor = True
        '
        'btMigrateKatalog
        '
        Me.btMigrateKatalog.Location = New System.Drawing.Point(378, 33)
        Me.btMigrateKatalog.Name = "btMigrateKatalog"
        Me.btMigrateKatalog.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateKatalog.TabIndex = 18
        Me.btMigrateKatalog.Text = "Migrasi &Katalog"
        Me.btMigrateKatalog.UseVisualStyleBackColor = True
        '
        'btMigrateKoleksi
        '
        Me.btMigrateKoleksi.Location = New System.Drawing.Point(36, 95)
        Me.btMigrateKoleksi.Name = "btMigrateKoleksi"
        Me.btMigrateKoleksi.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateKoleksi.TabIndex = 19
        Me.btMigrateKoleksi.Text = "Migrasi K&oleksi"
        Me.btMigrateKoleksi.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(261, 16)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(83, 13)
        Me.LinkLabel1.TabIndex = 20
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Jumlah Anggota"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(375, 17)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(79, 13)
        Me.LinkLabel2.TabIndex = 21
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Jumlah Katalog"
        '
        'LinkLabel3
        '
        Me.LinkLabel3.AutoSize = True
        Me.LinkLabel3.Location = New System.Drawing.Point(32, 79)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(77, 13)
        Me.LinkLabel3.TabIndex = 22
        Me.LinkLabel3.TabStop = True
        Me.LinkLabel3.Text = "Jumlah Koleksi"
        '
        'LinkLabel4
        '
        Me.LinkLabel4.AutoSize = True
        Me.LinkLabel4.Location = New System.Drawing.Point(151, 79)
        Me.LinkLabel4.Name = "LinkLabel4"
        Me.LinkLabel4.Size = New System.Drawing.Size(100, 13)
        Me.LinkLabel4.TabIndex = 24
        Me.LinkLabel4.TabStop = True
        Me.LinkLabel4.Text = "Jumlah Peminjaman"
        '
        'btMigratePeminjaman
        '
        Me.btMigratePeminjaman.Location = New System.Drawing.Point(151, 95)
        Me.btMigratePeminjaman.Name = "btMigratePeminjaman"
        Me.btMigratePeminjaman.Size = New System.Drawing.Size(114, 35)
        Me.btMigratePeminjaman.TabIndex = 23
        Me.btMigratePeminjaman.Text = "Migrasi &Peminjaman"
        Me.btMigratePeminjaman.UseVisualStyleBackColor = True
        '
        'btHistory
        '
        Me.btHistory.Location = New System.Drawing.Point(266, 95)
        Me.btHistory.Name = "btHistory"
        Me.btHistory.Size = New System.Drawing.Size(114, 35)
        Me.btHistory.TabIndex = 28
        Me.btHistory.Text = "&History"
        Me.btHistory.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button6)
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Controls.Add(Me.Button4)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.Button2)
        Me.GroupBox2.Controls.Add(Me.LinkLabel13)
        Me.GroupBox2.Controls.Add(Me.btMigrateLokasiPerpustakaan)
        Me.GroupBox2.Controls.Add(Me.LinkLabel12)
        Me.GroupBox2.Controls.Add(Me.btMigrateHolidays)
        Me.GroupBox2.Controls.Add(Me.LinkLabel11)
        Me.GroupBox2.Controls.Add(Me.btMigrateStockOpname)
        Me.GroupBox2.Controls.Add(Me.LinkLabel10)
        Me.GroupBox2.Controls.Add(Me.btMigrateUsers)
        Me.GroupBox2.Controls.Add(Me.LinkLabel9)
        Me.GroupBox2.Controls.Add(Me.btUsulanKoleksi)
        Me.GroupBox2.Controls.Add(Me.LinkLabel8)
        Me.GroupBox2.Controls.Add(Me.btMigratePelanggaran)
        Me.GroupBox2.Controls.Add(Me.LinkLabel7)
        Me.GroupBox2.Controls.Add(Me.btMigrateBukuTamu)
        Me.GroupBox2.Controls.Add(Me.LinkLabel6)
        Me.GroupBox2.Controls.Add(Me.LinkLabel5)
        Me.GroupBox2.Controls.Add(Me.btMigrateMemberOnline)
        Me.GroupBox2.Controls.Add(Me.LinkLabel1)
        Me.GroupBox2.Controls.Add(Me.btHistory)
        Me.GroupBox2.Controls.Add(Me.btMigrateAnggota)
        Me.GroupBox2.Controls.Add(Me.btMigrateKatalog)
        Me.GroupBox2.Controls.Add(Me.btMigrateKoleksi)
        Me.GroupBox2.Controls.Add(Me.LinkLabel4)
        Me.GroupBox2.Controls.Add(Me.LinkLabel2)
        Me.GroupBox2.Controls.Add(Me.btMigratePeminjaman)
        Me.GroupBox2.Controls.Add(Me.LinkLabel3)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 87)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(529, 305)
        Me.GroupBox2.TabIndex = 29
        Me.GroupBox2.TabStop = False
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Button6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button6.Location = New System.Drawing.Point(174, 253)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(132, 35)
        Me.Button6.TabIndex = 50
        Me.Button6.Text = "Anggota SLA to V3"
        Me.Button6.UseVisualStyleBackColor = False
        Me.Button6.Visible = False
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Button5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button5.Location = New System.Drawing.Point(36, 253)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(132, 35)
        Me.Button5.TabIndex = 49
        Me.Button5.Text = "Pengembalian Peminjaman SLA to V3"
        Me.Button5.UseVisualStyleBackColor = False
        Me.Button5.Visible = False
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Button4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button4.Location = New System.Drawing.Point(154, 212)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(110, 35)
        Me.Button4.TabIndex = 48
        Me.Button4.Text = "Coll CallNumber SLA"
        Me.Button4.UseVisualStyleBackColor = False
        Me.Button4.Visible = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Button3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button3.Location = New System.Drawing.Point(266, 212)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(114, 35)
        Me.Button3.TabIndex = 47
        Me.Button3.Text = "Migrasi Anggota Online SLA"
        Me.Button3.UseVisualStyleBackColor = False
        Me.Button3.Visible = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Button2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button2.Location = New System.Drawing.Point(381, 212)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(115, 35)
        Me.Button2.TabIndex = 46
        Me.Button2.Text = "Migrasi Bukutamu SLA"
        Me.Button2.UseVisualStyleBackColor = False
        Me.Button2.Visible = False
        '
        'LinkLabel13
        '
        Me.LinkLabel13.AutoSize = True
        Me.LinkLabel13.Location = New System.Drawing.Point(147, 17)
        Me.LinkLabel13.Name = "LinkLabel13"
        Me.LinkLabel13.Size = New System.Drawing.Size(100, 13)
        Me.LinkLabel13.TabIndex = 45
        Me.LinkLabel13.TabStop = True
        Me.LinkLabel13.Text = "Jumlah Lok. Perpus"
        '
        'btMigrateLokasiPerpustakaan
        '
        Me.btMigrateLokasiPerpustakaan.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btMigrateLokasiPerpustakaan.Location = New System.Drawing.Point(150, 33)
        Me.btMigrateLokasiPerpustakaan.Name = "btMigrateLokasiPerpustakaan"
        Me.btMigrateLokasiPerpustakaan.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateLokasiPerpustakaan.TabIndex = 44
        Me.btMigrateLokasiPerpustakaan.Text = "Migrasi &Lokasi Perpustakaan"
        Me.btMigrateLokasiPerpustakaan.UseVisualStyleBackColor = True
        '
        'LinkLabel12
        '
        Me.LinkLabel12.AutoSize = True
        Me.LinkLabel12.Location = New System.Drawing.Point(33, 196)
        Me.LinkLabel12.Name = "LinkLabel12"
        Me.LinkLabel12.Size = New System.Drawing.Size(70, 13)
        Me.LinkLabel12.TabIndex = 43
        Me.LinkLabel12.TabStop = True
        Me.LinkLabel12.Text = "Jml Hari Libur"
        '
        'btMigrateHolidays
        '
        Me.btMigrateHolidays.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btMigrateHolidays.Location = New System.Drawing.Point(36, 212)
        Me.btMigrateHolidays.Name = "btMigrateHolidays"
        Me.btMigrateHolidays.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateHolidays.TabIndex = 42
        Me.btMigrateHolidays.Text = "Hari &Libur"
        Me.btMigrateHolidays.UseVisualStyleBackColor = True
        '
        'LinkLabel11
        '
        Me.LinkLabel11.AutoSize = True
        Me.LinkLabel11.Location = New System.Drawing.Point(378, 139)
        Me.LinkLabel11.Name = "LinkLabel11"
        Me.LinkLabel11.Size = New System.Drawing.Size(96, 13)
        Me.LinkLabel11.TabIndex = 41
        Me.LinkLabel11.TabStop = True
        Me.LinkLabel11.Text = "Jml Stock Opname"
        '
        'btMigrateStockOpname
        '
        Me.btMigrateStockOpname.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btMigrateStockOpname.Location = New System.Drawing.Point(381, 155)
        Me.btMigrateStockOpname.Name = "btMigrateStockOpname"
        Me.btMigrateStockOpname.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateStockOpname.TabIndex = 40
        Me.btMigrateStockOpname.Text = "&Stock Opname"
        Me.btMigrateStockOpname.UseVisualStyleBackColor = True
        '
        'LinkLabel10
        '
        Me.LinkLabel10.AutoSize = True
        Me.LinkLabel10.Location = New System.Drawing.Point(33, 16)
        Me.LinkLabel10.Name = "LinkLabel10"
        Me.LinkLabel10.Size = New System.Drawing.Size(70, 13)
        Me.LinkLabel10.TabIndex = 39
        Me.LinkLabel10.TabStop = True
        Me.LinkLabel10.Text = "Jumlah Users"
        '
        'btMigrateUsers
        '
        Me.btMigrateUsers.Location = New System.Drawing.Point(36, 33)
        Me.btMigrateUsers.Name = "btMigrateUsers"
        Me.btMigrateUsers.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateUsers.TabIndex = 38
        Me.btMigrateUsers.Text = "Migrasi &Users"
        Me.btMigrateUsers.UseVisualStyleBackColor = True
        '
        'LinkLabel9
        '
        Me.LinkLabel9.AutoSize = True
        Me.LinkLabel9.Location = New System.Drawing.Point(263, 139)
        Me.LinkLabel9.Name = "LinkLabel9"
        Me.LinkLabel9.Size = New System.Drawing.Size(95, 13)
        Me.LinkLabel9.TabIndex = 37
        Me.LinkLabel9.TabStop = True
        Me.LinkLabel9.Text = "Jml Usulan Koleksi"
        '
        'btUsulanKoleksi
        '
        Me.btUsulanKoleksi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btUsulanKoleksi.Location = New System.Drawing.Point(266, 155)
        Me.btUsulanKoleksi.Name = "btUsulanKoleksi"
        Me.btUsulanKoleksi.Size = New System.Drawing.Size(114, 35)
        Me.btUsulanKoleksi.TabIndex = 36
        Me.btUsulanKoleksi.Text = "&Usulan Koleksi"
        Me.btUsulanKoleksi.UseVisualStyleBackColor = True
        '
        'LinkLabel8
        '
        Me.LinkLabel8.AutoSize = True
        Me.LinkLabel8.Location = New System.Drawing.Point(148, 139)
        Me.LinkLabel8.Name = "LinkLabel8"
        Me.LinkLabel8.Size = New System.Drawing.Size(103, 13)
        Me.LinkLabel8.TabIndex = 35
        Me.LinkLabel8.TabStop = True
        Me.LinkLabel8.Text = "Jumlah Pelanggaran"
        '
        'btMigratePelanggaran
        '
        Me.btMigratePelanggaran.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btMigratePelanggaran.Location = New System.Drawing.Point(151, 155)
        Me.btMigratePelanggaran.Name = "btMigratePelanggaran"
        Me.btMigratePelanggaran.Size = New System.Drawing.Size(114, 35)
        Me.btMigratePelanggaran.TabIndex = 34
        Me.btMigratePelanggaran.Text = "Pelangga&ran"
        Me.btMigratePelanggaran.UseVisualStyleBackColor = True
        '
        'LinkLabel7
        '
        Me.LinkLabel7.AutoSize = True
        Me.LinkLabel7.Location = New System.Drawing.Point(33, 139)
        Me.LinkLabel7.Name = "LinkLabel7"
        Me.LinkLabel7.Size = New System.Drawing.Size(98, 13)
        Me.LinkLabel7.TabIndex = 33
        Me.LinkLabel7.TabStop = True
        Me.LinkLabel7.Text = "Jumlah Buku Tamu"
        '
        'btMigrateBukuTamu
        '
        Me.btMigrateBukuTamu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btMigrateBukuTamu.Location = New System.Drawing.Point(36, 155)
        Me.btMigrateBukuTamu.Name = "btMigrateBukuTamu"
        Me.btMigrateBukuTamu.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateBukuTamu.TabIndex = 32
        Me.btMigrateBukuTamu.Text = "Buku &Tamu"
        Me.btMigrateBukuTamu.UseVisualStyleBackColor = True
        '
        'LinkLabel6
        '
        Me.LinkLabel6.AutoSize = True
        Me.LinkLabel6.Location = New System.Drawing.Point(379, 79)
        Me.LinkLabel6.Name = "LinkLabel6"
        Me.LinkLabel6.Size = New System.Drawing.Size(86, 13)
        Me.LinkLabel6.TabIndex = 31
        Me.LinkLabel6.TabStop = True
        Me.LinkLabel6.Text = "Jumlah K. Online"
        '
        'LinkLabel5
        '
        Me.LinkLabel5.AutoSize = True
        Me.LinkLabel5.Location = New System.Drawing.Point(263, 79)
        Me.LinkLabel5.Name = "LinkLabel5"
        Me.LinkLabel5.Size = New System.Drawing.Size(75, 13)
        Me.LinkLabel5.TabIndex = 30
        Me.LinkLabel5.TabStop = True
        Me.LinkLabel5.Text = "Jumlah History"
        '
        'btMigrateMemberOnline
        '
        Me.btMigrateMemberOnline.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btMigrateMemberOnline.Location = New System.Drawing.Point(381, 95)
        Me.btMigrateMemberOnline.Name = "btMigrateMemberOnline"
        Me.btMigrateMemberOnline.Size = New System.Drawing.Size(114, 35)
        Me.btMigrateMemberOnline.TabIndex = 29
        Me.btMigrateMemberOnline.Text = "K&eanggotaan Online"
        Me.btMigrateMemberOnline.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(939, 485)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.rtbInfo)
        Me.Controls.Add(Me.btPickFotoFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSourceFoto)
        Me.Controls.Add(Me.cbIsSkipError)
        Me.Controls.Add(Me.cbMigrateFoto)
        Me.Controls.Add(Me.btMigrateAll)
        Me.Controls.Add(Me.cbAppend)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.lbStatus)
        Me.Controls.Add(Me.pbStatus)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "INLISLITE 212 to INLISLITE V3 PHP"
        Me.GroupBox1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
