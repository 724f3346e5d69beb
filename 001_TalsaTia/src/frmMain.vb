' Backs up a SQL Server database by detaching it, zipping its first two files into a folder under
' a name stamped to the minute, and attaching it again. It can then delete older zips and send a
' notification email. Settings are loaded when the form loads. In interactive runs the form fields
' are saved back to the settings before each backup. A first argument of "-auto" starts the backup
' during load, skips every message box and closes the form afterwards. StartBackup fixes the
' order: it reads the file paths from sysfiles while the database is still attached, because
' attaching needs those same paths once it is detached.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Mail
Imports Logging

Public Class frmMain

#Region " Declarations "

    ''' <summary>
    ''' Replaced by Settings.LoadSettings on load. It supplies the connection values for every
    ''' backup step, and in automatic runs it is used exactly as loaded.
    ''' </summary>
    Private BackupSettings As New Settings
    ''' <summary>
    ''' Set only by a first command-line argument equal to "-auto" in any letter case. When True,
    ''' message boxes are suppressed, settings are not saved and StartBackup closes the form when it
    ''' ends.
    ''' </summary>
    Private Automatic As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so that its FileProgress event reaches Zip_FileProgress, which moves the
    ''' progress bar while files are compressed.
    ''' </summary>
    Public WithEvents Zip As New cZipper
    ' The name of the backup that ZipFiles made last, which DeletePrevious keeps.
    Private ZipFileName As String = ""

#End Region

#Region " Subs and Functions "

    ''' <summary>
    ''' Returns an already opened connection, so the caller is responsible for closing it; a failure
    ''' to open propagates as an exception. A non-empty User selects a SQL login string with a
    ''' 30-second connect timeout.
    ''' </summary>
    Public Function OpenConnection(ByVal Server As String, ByVal User As String, ByVal Password As String, Optional ByVal Database As String = "") As SqlConnection
        Dim Connection As New SqlConnection
        With Connection
            If User.Length > 0 Then
                .ConnectionString = "Data Source=" & Server & _
                             ";Initial Catalog=" & Database & _
                             ";User Id=" & User & _
                             ";Password=" & Password & _
                             ";" & _
                             "Connection Timeout=30;"
            Else
                ' With an empty User, Windows integrated security is used and Password is ignored.
                .ConnectionString = "Server=" & Server & ";Database=" & Database & ";Trusted_Connection=True;"
            End If
            .Open()
        End With
        Return Connection
    End Function
    ''' <summary>
    ''' Builds a plain text command with a 30-second timeout on the given connection; it does not
    ''' execute it.
    ''' </summary>
    Public Function GetCommand(ByVal CommandText As String, ByVal Connection As SqlConnection) As SqlCommand
        Dim Command As New SqlCommand
        With Command
            .Connection = Connection
            .CommandText = CommandText
            .CommandTimeout = 30
        End With
        Return Command
    End Function
    ''' <summary>
    ''' Forces the database to single-user mode with ROLLBACK IMMEDIATE, which rolls back other
    ''' sessions' open work so the detach is not blocked, then detaches it. Failures arrive as
    ''' exceptions, so the only value actually returned is True.
    ''' </summary>
    Public Function DetachDatabase(ByVal Server As String, ByVal User As String, ByVal Password As String, ByVal DBName As String) As Boolean
        Dim Connection As SqlConnection = Nothing
        Dim SQLText As String = ""
        ' Doubling "]" keeps the name inside its bracketed identifier, so "a]b" becomes [a]]b].
        Dim SafeName As String = DBName.Replace("]", "]]")
        SQLText = "USE master; ALTER DATABASE [" & SafeName & "]" _
                        & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE; " _
                        & "exec sp_detach_db [" & SafeName & "]"

        ' The connection targets master so that the session itself is not holding the database
        ' being detached.
        Connection = OpenConnection(Server:=Server, User:=User, Password:=Password, Database:="Master")
        Try
            Dim Command As SqlCommand = GetCommand(CommandText:=SQLText, Connection:=Connection)
            Command.ExecuteNonQuery()
        Finally
            Connection.Close()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' DBPath and LogPath must be the file names read from sysfiles before the detach. Unlike
    ''' DetachDatabase, this method catches its own errors and reports them through its return
    ''' value.
    ''' </summary>
    Public Function AttachDatabase(ByVal Server As String, ByVal User As String, ByVal Password As String, ByVal DBName As String, ByVal DBPath As String, ByVal LogPath As String) As Boolean
        Dim Connection As SqlConnection = Nothing
        Dim RowsAffected As Integer = 0
        Try
            ' Doubling single quotes keeps each value inside its string literal, so a path
            ' containing O'Brien is sent as O''Brien.
            Dim SQLText As String = "sp_attach_db @dbname = '" & DBName.Replace("'", "''") & "', " & vbCrLf _
                              & "@filename1 = '" & DBPath.Replace("'", "''") & "', " & vbCrLf _
                              & "@filename2 = '" & LogPath.Replace("'", "''") & "'"
            Connection = OpenConnection(Server:=Server, User:=User, Password:=Password, Database:="Master")
            Dim Command As SqlCommand = GetCommand(CommandText:=SQLText, Connection:=Connection)
            RowsAffected = Command.ExecuteNonQuery()
            ' The database keeps the SINGLE_USER mode that DetachDatabase set, so it is opened to
            ' all users again.
            GetCommand(CommandText:="ALTER DATABASE [" & DBName.Replace("]", "]]") & "] SET MULTI_USER", Connection:=Connection).ExecuteNonQuery()
            ' ExecuteNonQuery returns -1 when no row count is reported, which is what a successful
            ' sp_attach_db gives. Any other count, or any exception, is reported as False; the
            ' exception's message is shown and logged.
            If RowsAffected = -1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If Not Automatic Then MessageBox.Show(ex.Message, "Error While Attaching Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & ex.Message)
            Return False
        Finally
            ' Connection stays Nothing when OpenConnection threw, hence the check before closing.
            If Connection IsNot Nothing Then Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole result into memory and returns it. If opening or executing fails, the
    ''' exception propagates, but only after the connection is closed.
    ''' </summary>
    Public Function ExecuteQuery(ByVal Server As String, ByVal User As String, ByVal Password As String, ByVal DBName As String, ByVal SQL As String) As DataTable
        Dim Table As New DataTable
        Dim Connection As SqlConnection = OpenConnection(Server:=Server, User:=User, Password:=Password, Database:=DBName)
        Try
            Dim Command As SqlCommand = GetCommand(CommandText:=SQL, Connection:=Connection)
            ' CloseConnection closes the connection together with the reader. The Finally block
            ' closes it again for the case where ExecuteReader itself throws.
            Dim Reader As SqlDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)
            Table.Load(Reader)
        Finally
            Connection.Close()
        End Try
        Return Table
    End Function
    Public Function GetDatabaseList(ByVal Server As String, ByVal User As String, ByVal Password As String) As DataTable
        ' Passes an empty database name and aliases the column as DBName, which FillDatabases
        ' reads. has_dbaccess limits the list to databases the login can use.
        Return ExecuteQuery(Server, User, Password, "", "select name as DBName from master.dbo.sysdatabases where has_dbaccess(name) = 1 Order by name")
    End Function
    ''' <summary>
    ''' Only the server is required here, because an empty user is valid and selects integrated
    ''' security.
    ''' </summary>
    Private Function Validations() As Boolean
        If txtServer.Text.Length = 0 Then
            MessageBox.Show("You must specify a Server to connect to.", "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function
    Private Sub cmdTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestConnection.Click
        If Not Validations() Then Exit Sub
        Dim Connection As SqlConnection = Nothing
        Try
            ' The chosen database is included, so the test also checks access to that database and
            ' not just the server.
            Connection = OpenConnection(txtServer.Text, txtUser.Text, txtPassword.Text, cmbDatabases.Text)
            Connection.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error While Testing Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        MessageBox.Show("Connection Established Successfully.", "Success Testing Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If My.Application.CommandLineArgs.Count > 0 Then
            If My.Application.CommandLineArgs(0).ToLower = "-auto" Then Automatic = True
        End If
        ' The fields are filled from the settings before the automatic start below. ValidateStart,
        ' ZipFiles, DeletePrevious and the notification all read the form controls, not
        ' BackupSettings.
        BackupSettings = Settings.LoadSettings
        With BackupSettings
            txtServer.Text = .Server
            txtUser.Text = .User
            txtPassword.Text = .Password
            cmbDatabases.Text = .Database
            txtNotificationName.Text = .NotificationName
            txtNotificationEmailAddress.Text = .NotificationEmail
            txtDestination.Text = .DestinationFolder
            chkDeletePrevious.Checked = .DeletePrevious
        End With
        If Automatic = True Then StartBackup()
    End Sub
    ''' <summary>
    ''' Checks the name first, then the address, and focuses the first empty field. SendEmail's
    ''' exceptions are shown here, not logged.
    ''' </summary>
    Private Sub cmdTestEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestEmail.Click
        If txtNotificationName.Text.Length = 0 Then
            MessageBox.Show("You must specify a Notification Name to send email messages.", "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtNotificationName.Focus()
        ElseIf txtNotificationEmailAddress.Text.Length = 0 Then
            MessageBox.Show("You must specify a Notification Email Address to send email messages.", "Invalid Entry", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtNotificationEmailAddress.Focus()
        Else
            Try
                If SendEmail(RecipientEmailAddress:=txtNotificationEmailAddress.Text, _
                             Subject:="Test email from DORMELIA Database Backup", _
                             Body:="Test email from DORMELIA Database Backup") Then
                    MessageBox.Show("Email send successfully.", "Email Test", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error While Testing Email", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Creates a new client on each call and sends synchronously. Send throws on failure, so True
    ''' is returned only after the message has gone, and callers must catch.
    ''' </summary>
    Private Function SendEmail(ByVal RecipientEmailAddress As String, ByVal Subject As String, ByVal Body As String) As Boolean
        Dim Client As New SmtpClient("mail.backupmailer.example")
        Dim Authentication As New NetworkCredential("support@backupmailer.example", "YOUR_SMTP_PASSWORD")
        Dim Message As New MailMessage("support@backupmailer.example", RecipientEmailAddress, Subject, Body)
        Client.UseDefaultCredentials = False
        Client.Credentials = Authentication
        Client.Send(Message)
        Return True
    End Function
    ''' <summary>
    ''' Runs the whole backup and then reports on it. BackupComplete starts False and becomes True
    ''' only on the full success path, which decides the email wording and the final message.
    ''' </summary>
    Private Sub StartBackup()
        Dim ValidSetup As Boolean = False
        Dim FilesZipped As Boolean = False
        Dim BackupComplete As Boolean = False
        Dim DatabaseDetached As Boolean = False
        Dim PrimaryFileGroupData As String = ""
        Dim PrimaryFileGroupLog As String = ""
        ' A failed validation skips every database step but still reaches the notification and the
        ' failure message below.
        If ValidateStart() Then
            ' Disabling the form blocks a second start while the run is in progress.
            ' Zip_FileProgress keeps the form painting, and the form is enabled again after the
            ' email step.
            Me.Enabled = False

            If Automatic Then
                ValidSetup = True
            Else
                ' Interactive runs persist the current fields first. If SaveSettings returns
                ' False, the backup is skipped but the failure is still reported.
                With BackupSettings
                    .Server = txtServer.Text
                    .User = txtUser.Text
                    .Password = txtPassword.Text
                    .Database = cmbDatabases.Text
                    .NotificationName = txtNotificationName.Text
                    .NotificationEmail = txtNotificationEmailAddress.Text
                    .DestinationFolder = txtDestination.Text
                    .DeletePrevious = chkDeletePrevious.Checked
                End With
                If Settings.SaveSettings(BackupSettings) Then
                    ValidSetup = True
                Else
                    ValidSetup = False
                End If
            End If
            If ValidSetup Then
                Try
                    LogHelper.WriteLog("Backup", Date.Now & vbTab & "Backup Started")

                    SetStep("Detaching Database")
                    ' Queries inside the target database itself, ordered by file id. The first row
                    ' is taken as the data file and the second as the log; any further rows are
                    ' not read. With a single row, the log path stays "".
                    Dim dt As DataTable = ExecuteQuery(BackupSettings.Server, BackupSettings.User, BackupSettings.Password, BackupSettings.Database, "SELECT * FROM sysfiles order by fileid")
                    ''get primary filegroup data file
                    If dt.Rows.Count > 0 Then
                        Dim dr As DataRow = dt.Rows(0)
                        PrimaryFileGroupData = CStr(dr("filename"))
                        ' Trimming removes surrounding whitespace so the value can be used
                        ' directly as a file path for zipping and attaching.
                        PrimaryFileGroupData = PrimaryFileGroupData.Trim
                    End If
                    ''get primary filegroup log
                    If dt.Rows.Count > 1 Then
                        Dim dr As DataRow = dt.Rows(1)
                        PrimaryFileGroupLog = CStr(dr("filename"))
                        PrimaryFileGroupLog = PrimaryFileGroupLog.Trim
                    End If
                    ' If the detach throws, DatabaseDetached is still False, so the Catch block
                    ' does not try to reattach.
                    DetachDatabase(BackupSettings.Server, BackupSettings.User, BackupSettings.Password, BackupSettings.Database)
                    ' Set only after the detach returns, so that the Catch block knows a reattach
                    ' is needed.
                    DatabaseDetached = True

                    SetStep("Zipping files")
                    ' ZipFiles catches and logs its own errors and returns False, so a zip failure
                    ' does not jump to the Catch block.
                    If ZipFiles(PrimaryFileGroupData, PrimaryFileGroupLog) Then
                        FilesZipped = True
                    Else
                        FilesZipped = False
                    End If

                    SetStep("Attaching Database")
                    ' Attach runs whether or not the zip worked. AttachDatabase returns False
                    ' instead of throwing, and a database left detached is no complete backup.
                    If AttachDatabase(BackupSettings.Server, BackupSettings.User, BackupSettings.Password, BackupSettings.Database, PrimaryFileGroupData, PrimaryFileGroupLog) And FilesZipped Then
                        ' Previous backups are deleted only once the new one exists.
                        If BackupSettings.DeletePrevious Then
                            SetStep("Deleting Previous Backups")
                            DeletePrevious()
                        End If
                        BackupComplete = True
                    End If
                Catch ex As Exception
                    If Not Automatic Then MessageBox.Show(ex.Message, "Error While Backing Up Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogHelper.WriteLog("Backup", Date.Now & vbTab & ex.Message)
                    ' The result of this reattach is ignored; any failure is logged inside
                    ' AttachDatabase.
                    If DatabaseDetached Then
                        ''Reattach database
                        SetStep("Attaching Database")
                        With BackupSettings
                            AttachDatabase(.Server, .User, .Password, .Database, PrimaryFileGroupData, PrimaryFileGroupLog)
                        End With
                    End If
                End Try
            End If
        Else
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "Invalid Setup")
        End If
        ''Send Email Notifications
        If txtNotificationEmailAddress.Text.Length > 0 Then
            SetStep("Sending Email Notification")
            Try
                Dim Message As String = ""
                Message = txtNotificationName.Text & "," & vbCrLf & vbCrLf
                Message &= "Backup of database: " & cmbDatabases.Text & " at " & Date.Now
                If BackupComplete Then
                    Message &= " succeeded."
                Else
                    Message &= " failed."
                    Message &= vbCrLf
                    Message &= vbCrLf
                    ' Tells the recipient that Backup.log is in the application folder.
                    Message &= "Check the Backup.log in the " & My.Application.Info.DirectoryPath & " folder for more information."
                End If
                SendEmail(RecipientEmailAddress:=txtNotificationEmailAddress.Text, Subject:="DORMELIA Database Backup Notification", Body:=Message)
                LogHelper.WriteLog("Backup", Date.Now & vbTab & "Email Notification Sent")
            Catch ex As Exception
                LogHelper.WriteLog("Backup", Date.Now & vbTab & ex.Message)
                If Not Automatic Then MessageBox.Show(ex.Message, "Error While Sending Notification Email", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        ''Finished All Steps
        Me.Enabled = True
        ' BackupComplete is True only when detach, zip and attach all succeeded.
        If Not BackupComplete Then
            If Not Automatic Then MessageBox.Show("Could Not Create Backup", "Error While Backing Up Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "Could Not Create Backup")
        Else
            ' The progress bar and step label are cleared only on success; after a failure they
            ' still show the last step reached.
            ProgressBar1.Value = 0
            lblStep.Text = ""
            If Not Automatic Then MessageBox.Show("Backup Complete", "Finished", MessageBoxButtons.OK, MessageBoxIcon.Information)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "Backup Complete")
        End If
        ' In automatic mode the form closes only after the log entries and the notification are
        ' done.
        If Automatic Then
            Me.Close()
            Exit Sub
        End If
    End Sub
    Private Sub DeletePrevious()
        ' The pattern matches the names ZipFiles produces; the one it made last is kept. Deletion
        ' stops at the first file that fails, and that error is only logged.
        Dim Files As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(txtDestination.Text, FileIO.SearchOption.SearchTopLevelOnly, "TalsaTia-*.zip")
        Try
            Dim File As String
            For Each File In Files
                ' GetFiles returns full paths while ZipFileName has no folder part, so only the
                ' file name is compared.
                If System.IO.Path.GetFileName(File) = ZipFileName Then Continue For
                My.Computer.FileSystem.DeleteFile(File)
                LogHelper.WriteLog("Backup", Date.Now & vbTab & "Deleted " & File)
            Next
        Catch ex As Exception
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "Error While Deleting - " & ex.Message)
        End Try
    End Sub
    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click

        StartBackup()


    End Sub
    ''' <summary>
    ''' Writes both files into one zip in the destination folder. It returns False on any error
    ''' instead of throwing, after showing and logging the message.
    ''' </summary>
    Private Function ZipFiles(ByVal FName1 As String, ByVal FName2 As String) As Boolean
        ' Set before each archive, so every backup uses the highest Deflater compression level.
        Zip.CompressionLevel = ICSharpCode.SharpZipLib.Zip.Compression.Deflater.BEST_COMPRESSION
        Try
            ' The stamp has twelve digits (year, month, day, 24-hour hour, minute), so two runs in
            ' the same minute produce the same name. ZipFileName is updated before zipping, even
            ' if zipping then fails.
            ZipFileName = "TalsaTia-" & Format(Date.Now, "yyyyMMddHHmm") & ".zip"
            Zip.ZipFile(My.Computer.FileSystem.CombinePath(txtDestination.Text, ZipFileName), FName1, FName2)
            Return True
        Catch ex As Exception
            If Not Automatic Then MessageBox.Show(ex.Message, "Error While Backing Up Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region " Handlers "

    Private Sub cmdRefreshDatabases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshDatabases.Click
        Try
            FillDatabases()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error While Refreshing Databases", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the combo list with the DBName column of GetDatabaseList. Query errors propagate to
    ''' the refresh handler, which shows them.
    ''' </summary>
    Private Sub FillDatabases()
        Dim dt As DataTable = GetDatabaseList(txtServer.Text, txtUser.Text, txtPassword.Text)
        Dim dr As DataRow

        cmbDatabases.Items.Clear()
        For Each dr In dt.Rows
            cmbDatabases.Items.Add(dr("DBName"))
        Next
    End Sub
    ''' <summary>
    ''' Values outside the bar's range are ignored, because setting Value out of range throws.
    ''' DoEvents lets the disabled form repaint while compression runs on the UI thread.
    ''' </summary>
    Private Sub Zip_FileProgress(ByVal sFileName As String, ByVal iPercent As Integer) Handles Zip.FileProgress
        If iPercent <= ProgressBar1.Maximum And iPercent >= ProgressBar1.Minimum Then ProgressBar1.Value = iPercent
        My.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Each step is both logged and shown, so the log records how far a failed run got.
    ''' </summary>
    Private Sub SetStep(ByVal Message As String)
        LogHelper.WriteLog("Backup", Date.Now & vbTab & Message)
        lblStep.Text = Message
    End Sub
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        dlgFolder.Description = "Select a destination folder ..."
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtDestination.Text = dlgFolder.SelectedPath
        End If
    End Sub
    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first empty one. Unlike Validations, it
    ''' requires a user and a password, so backups always connect with a SQL login. Every failure is
    ''' logged, and in automatic runs it is only logged.
    ''' </summary>
    Private Function ValidateStart() As Boolean
        If txtServer.Text.Length = 0 Then
            If Not Automatic Then MessageBox.Show("You must specify a Server.", "Invalid Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "You must specify a Server.")
            txtServer.Focus()
            Return False
        ElseIf txtUser.Text.Length = 0 Then
            If Not Automatic Then MessageBox.Show("You must specify a User.", "Invalid Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "You must specify a User.")
            txtUser.Focus()
            Return False
        ElseIf txtPassword.Text.Length = 0 Then
            If Not Automatic Then MessageBox.Show("You must specify a Password.", "Invalid Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "You must specify a Password.")
            txtPassword.Focus()
            Return False
        ElseIf cmbDatabases.Text.Length = 0 Then
            If Not Automatic Then MessageBox.Show("You must specify a Database.", "Invalid Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "You must specify a Database.")
            cmbDatabases.Focus()
            Return False
        ElseIf txtDestination.Text.Length = 0 Then
            If Not Automatic Then MessageBox.Show("You must specify a Destination Folder.", "Invalid Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogHelper.WriteLog("Backup", Date.Now & vbTab & "You must specify a Destination Folder.")
            txtDestination.Focus()
            Return False
        Else
            Return True
        End If
    End Function
#End Region

End Class
