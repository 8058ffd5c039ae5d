<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSettingKoneksi1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbServerName = New System.Windows.Forms.Label()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.lbPort = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.lbDatabaseName = New System.Windows.Forms.Label()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.lbUserName = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lbPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btSave = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbServerName
        '
        Me.lbServerName.AutoSize = True
        Me.lbServerName.Location = New System.Drawing.Point(12, 18)
        Me.lbServerName.Name = "lbServerName"
        Me.lbServerName.TabIndex = 0
        Me.lbServerName.Text = "Server"
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(100, 15)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(200, 20)
        Me.txtServerName.TabIndex = 1
        '
        'lbPort
        '
        Me.lbPort.AutoSize = True
        Me.lbPort.Location = New System.Drawing.Point(12, 46)
        Me.lbPort.Name = "lbPort"
        Me.lbPort.TabIndex = 2
        Me.lbPort.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(100, 43)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(200, 20)
        Me.txtPort.TabIndex = 3
        '
        'lbDatabaseName
        '
        Me.lbDatabaseName.AutoSize = True
        Me.lbDatabaseName.Location = New System.Drawing.Point(12, 74)
        Me.lbDatabaseName.Name = "lbDatabaseName"
        Me.lbDatabaseName.TabIndex = 4
        Me.lbDatabaseName.Text = "Database"
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Location = New System.Drawing.Point(100, 71)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.Size = New System.Drawing.Size(200, 20)
        Me.txtDatabaseName.TabIndex = 5
        '
        'lbUserName
        '
        Me.lbUserName.AutoSize = True
        Me.lbUserName.Location = New System.Drawing.Point(12, 102)
        Me.lbUserName.Name = "lbUserName"
        Me.lbUserName.TabIndex = 6
        Me.lbUserName.Text = "User Name"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(100, 99)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(200, 20)
        Me.txtUserName.TabIndex = 7
        '
        'lbPassword
        '
        Me.lbPassword.AutoSize = True
        Me.lbPassword.Location = New System.Drawing.Point(12, 130)
        Me.lbPassword.Name = "lbPassword"
        Me.lbPassword.TabIndex = 8
        Me.lbPassword.Text = "Password"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(100, 127)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(200, 20)
        Me.txtPassword.TabIndex = 9
        '
        'btSave
        '
        Me.btSave.Location = New System.Drawing.Point(225, 155)
        Me.btSave.Name = "btSave"
        Me.btSave.Size = New System.Drawing.Size(75, 23)
        Me.btSave.TabIndex = 10
        Me.btSave.Text = "&Simpan"
        Me.btSave.UseVisualStyleBackColor = True
        '
        'FormSettingKoneksi1
        '
        Me.AcceptButton = Me.btSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 190)
        Me.Controls.Add(Me.lbServerName)
        Me.Controls.Add(Me.txtServerName)
        Me.Controls.Add(Me.lbPort)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lbDatabaseName)
        Me.Controls.Add(Me.txtDatabaseName)
        Me.Controls.Add(Me.lbUserName)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.lbPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.btSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "FormSettingKoneksi1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setting Koneksi Inlislite 212 (MySQL)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbServerName As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents lbPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lbDatabaseName As System.Windows.Forms.Label
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents lbUserName As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lbPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btSave As System.Windows.Forms.Button
End Class
