<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdRefreshDatabases = New System.Windows.Forms.Button
        Me.cmbDatabases = New System.Windows.Forms.ComboBox
        Me.cmdTestConnection = New System.Windows.Forms.Button
        Me.txtUser = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdTestEmail = New System.Windows.Forms.Button
        Me.txtNotificationEmailAddress = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtNotificationName = New System.Windows.Forms.TextBox
        Me.cmdStart = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblStep = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtDestination = New System.Windows.Forms.TextBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.chkDeletePrevious = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(480, 96)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdRefreshDatabases)
        Me.GroupBox1.Controls.Add(Me.cmbDatabases)
        Me.GroupBox1.Controls.Add(Me.cmdTestConnection)
        Me.GroupBox1.Controls.Add(Me.txtUser)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtServer)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtPassword)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 112)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(232, 152)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Database Settings"
        '
        'cmdRefreshDatabases
        '
        Me.cmdRefreshDatabases.Location = New System.Drawing.Point(8, 120)
        Me.cmdRefreshDatabases.Name = "cmdRefreshDatabases"
        Me.cmdRefreshDatabases.Size = New System.Drawing.Size(112, 23)
        Me.cmdRefreshDatabases.TabIndex = 8
        Me.cmdRefreshDatabases.Text = "Refresh Databases"
        Me.cmdRefreshDatabases.UseVisualStyleBackColor = True
        '
        'cmbDatabases
        '
        Me.cmbDatabases.FormattingEnabled = True
        Me.cmbDatabases.Location = New System.Drawing.Point(88, 88)
        Me.cmbDatabases.Name = "cmbDatabases"
        Me.cmbDatabases.Size = New System.Drawing.Size(136, 21)
        Me.cmbDatabases.Sorted = True
        Me.cmbDatabases.TabIndex = 7
        '
        'cmdTestConnection
        '
        Me.cmdTestConnection.Location = New System.Drawing.Point(152, 120)
        Me.cmdTestConnection.Name = "cmdTestConnection"
        Me.cmdTestConnection.Size = New System.Drawing.Size(75, 23)
        Me.cmdTestConnection.TabIndex = 9
        Me.cmdTestConnection.Text = "Test"
        Me.cmdTestConnection.UseVisualStyleBackColor = True
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(88, 40)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(136, 20)
        Me.txtUser.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "User:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Server:"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(88, 16)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(136, 20)
        Me.txtServer.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Database:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(88, 64)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(136, 20)
        Me.txtPassword.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Password:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdTestEmail)
        Me.GroupBox2.Controls.Add(Me.txtNotificationEmailAddress)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.txtNotificationName)
        Me.GroupBox2.Location = New System.Drawing.Point(256, 112)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(232, 104)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Notification Settings"
        '
        'cmdTestEmail
        '
        Me.cmdTestEmail.Location = New System.Drawing.Point(152, 72)
        Me.cmdTestEmail.Name = "cmdTestEmail"
        Me.cmdTestEmail.Size = New System.Drawing.Size(75, 23)
        Me.cmdTestEmail.TabIndex = 4
        Me.cmdTestEmail.Text = "Test"
        Me.cmdTestEmail.UseVisualStyleBackColor = True
        '
        'txtNotificationEmailAddress
        '
        Me.txtNotificationEmailAddress.Location = New System.Drawing.Point(88, 42)
        Me.txtNotificationEmailAddress.Name = "txtNotificationEmailAddress"
        Me.txtNotificationEmailAddress.Size = New System.Drawing.Size(136, 20)
        Me.txtNotificationEmailAddress.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Email Address:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Name:"
        '
        'txtNotificationName
        '
        Me.txtNotificationName.Location = New System.Drawing.Point(88, 18)
        Me.txtNotificationName.Name = "txtNotificationName"
        Me.txtNotificationName.Size = New System.Drawing.Size(136, 20)
        Me.txtNotificationName.TabIndex = 1
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(416, 280)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(72, 24)
        Me.cmdStart.TabIndex = 7
        Me.cmdStart.Text = "Start"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 309)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(491, 16)
        Me.ProgressBar1.TabIndex = 8
        '
        'lblStep
        '
        Me.lblStep.Location = New System.Drawing.Point(256, 248)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(232, 16)
        Me.lblStep.TabIndex = 6
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 280)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Destination:"
        '
        'txtDestination
        '
        Me.txtDestination.Location = New System.Drawing.Point(72, 280)
        Me.txtDestination.Name = "txtDestination"
        Me.txtDestination.Size = New System.Drawing.Size(256, 20)
        Me.txtDestination.TabIndex = 4
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(328, 280)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(24, 20)
        Me.cmdBrowse.TabIndex = 5
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'dlgFolder
        '
        Me.dlgFolder.RootFolder = System.Environment.SpecialFolder.MyComputer
        Me.dlgFolder.ShowNewFolderButton = False
        '
        'chkDeletePrevious
        '
        Me.chkDeletePrevious.AutoSize = True
        Me.chkDeletePrevious.Location = New System.Drawing.Point(256, 224)
        Me.chkDeletePrevious.Name = "chkDeletePrevious"
        Me.chkDeletePrevious.Size = New System.Drawing.Size(211, 17)
        Me.chkDeletePrevious.TabIndex = 9
        Me.chkDeletePrevious.TabStop = False
        Me.chkDeletePrevious.Text = "Automatically Delete Previous Backups"
        Me.chkDeletePrevious.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(491, 325)
        Me.Controls.Add(Me.chkDeletePrevious)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtDestination)
        Me.Controls.Add(Me.lblStep)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database Backup"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbDatabases As System.Windows.Forms.ComboBox
    Friend WithEvents cmdTestConnection As System.Windows.Forms.Button
    Friend WithEvents cmdTestEmail As System.Windows.Forms.Button
    Friend WithEvents txtNotificationEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtNotificationName As System.Windows.Forms.TextBox
    Friend WithEvents cmdRefreshDatabases As System.Windows.Forms.Button
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtDestination As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents chkDeletePrevious As System.Windows.Forms.CheckBox

End Class
