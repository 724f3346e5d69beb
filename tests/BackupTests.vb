Imports System.IO
Imports System.Windows.Forms
Imports TalsaTia
Imports Xunit

''' <summary>A SQL Server stand-in of the tests' own, on a free port, serving the databases Shop and accounts.</summary>
Public Class SqlServerStandIn
    Implements IDisposable
    Public Const User As String = "sa"
    Public Const Password As String = "Test#Pass1"
    ''' <summary>
    ''' A new folder for each fixture, so runs never share database files; Dispose deletes it.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Server As String
    Private ReadOnly StandIn As Process

    Public Sub New()
        Directory.CreateDirectory(DataFolder)
        For Each Name As String In {"Shop", "accounts"}
            File.WriteAllText(Path.Combine(DataFolder, Name & ".mdf"), Name & " data pages")
            File.WriteAllText(Path.Combine(DataFolder, Name & "_log.ldf"), Name & " log records")
        Next
        ' Port 0 lets the listener take any free port; the working folder is where SqlServer.exe
        ' is looked for.
        Dim Start As New ProcessStartInfo("mono", String.Join(" ", "SqlServer.exe", DataFolder, User, Password, "0"))
        Start.UseShellExecute = False
        Start.RedirectStandardOutput = True
        Start.WorkingDirectory = BackupTests.ProgramFolder
        StandIn = Process.Start(Start)
        Server = "localhost," & StandIn.StandardOutput.ReadLine().Split(":"c).Last()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server's accept loop never ends on its own, so it is killed before its folder is
        ' deleted.
        StandIn.Kill()
        Directory.Delete(DataFolder, True)
    End Sub
End Class

''' <summary>
''' One SqlServerStandIn is shared by every test in the class, so a test that detaches Shop or
''' changes its files must leave them as they were.
''' </summary>
Public Class BackupTests
    Implements IClassFixture(Of SqlServerStandIn)
    ''' <summary>
    ''' RunAutomatic, the fixture and the other test classes all look in this folder for the
    ''' programs, Settings.xml and the log files.
    ''' </summary>
    Public Shared ReadOnly ProgramFolder As String = New ApplicationServices.ApplicationBase().Info.DirectoryPath
    Private Const Mailbox As String = "/tmp/backend-mail/new"
    Private ReadOnly Sql As SqlServerStandIn
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test has its own recipient and Mail finds
    ''' only that test's message.
    ''' </summary>
    Private ReadOnly Recipient As String = "ops-" & Guid.NewGuid().ToString("N") & "@example.com"

    Public Sub New(ByVal Sql As SqlServerStandIn)
        Me.Sql = Sql
    End Sub

    ''' <summary>Saves the settings beside TalsaTia.exe, runs "TalsaTia.exe -auto" and gives back Backup.log.</summary>
    Private Function RunAutomatic(ByVal Password As String, ByVal Destination As String, ByVal DeletePrevious As Boolean) As String()
        ' Always backs up Shop; the -auto run reads these settings back from the file that
        ' SaveSettings writes.
        Assert.True(Settings.SaveSettings(New Settings With {.Server = Sql.Server, .User = SqlServerStandIn.User, .Password = Password,
            .Database = "Shop", .NotificationName = "Ops", .NotificationEmail = Recipient, .DestinationFolder = Destination, .DeletePrevious = DeletePrevious}))
        Dim Log As String = Path.Combine(ProgramFolder, "Backup.log")
        ' Removes the previous run's log so that only this run's lines come back; a missing file
        ' raises no error.
        File.Delete(Log)
        Dim Start As New ProcessStartInfo("mono", "TalsaTia.exe -auto")
        Start.UseShellExecute = False
        Start.WorkingDirectory = ProgramFolder
        Using Program As Process = Process.Start(Start)
            ' Waits at most 120000 ms, two minutes, before failing the test.
            Assert.True(Program.WaitForExit(120000), "TalsaTia.exe -auto did not end")
        End Using
        Return File.ReadAllLines(Log)
    End Function

    Private Function Mail() As String
        ' Single fails when there is no message for this recipient or more than one.
        Return (From Message In Directory.GetFiles(Mailbox) Select Text = File.ReadAllText(Message) Where Text.Contains(Recipient)).Single()
    End Function

    ''' <summary>A new destination folder that holds an older backup, TalsaTia-200001010000.zip.</summary>
    Private Shared Function DestinationWithOlderBackup() As String
        Dim Destination As String = Path.Combine(Path.GetTempPath(), "backups-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Destination)
        ' The name fits the TalsaTia-\d{12}.zip form of new backups, so a run with DeletePrevious
        ' is expected to remove it.
        File.WriteAllText(Path.Combine(Destination, "TalsaTia-200001010000.zip"), "older backup")
        Return Destination
    End Function

    Private Function AttachedDatabases() As String()
        Using Form As New frmMain
            ' The stub answers the sysdatabases query that GetDatabaseList sends, giving a DBName
            ' column.
            Return (From Row As DataRow In Form.GetDatabaseList(Sql.Server, SqlServerStandIn.User, SqlServerStandIn.Password).Rows Select CStr(Row("DBName"))).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub GetDatabaseListGivesAttachedDatabasesInNameOrder()
        ' The stub sorts ignoring case; an ordinal sort would put "Shop" first, since 'S' (83)
        ' comes before 'a' (97).
        Assert.Equal({"accounts", "master", "Shop"}, AttachedDatabases())
    End Sub

    <Fact>
    Public Sub AutomaticBackupZipsBothFilesAttachesAgainAndMailsSuccess()
        Dim Destination As String = DestinationWithOlderBackup()

        Dim Log As String() = RunAutomatic(SqlServerStandIn.Password, Destination, True)

        Assert.EndsWith(vbTab & "Backup Complete", Log.Last())
        ' Only the new zip is left, so the older backup was deleted.
        Dim Zip As String = Directory.GetFiles(Destination).Single()
        Assert.Matches("TalsaTia-\d{12}\.zip$", Zip)
        ' The zip must hold exactly Shop.mdf and Shop_log.ldf, with the text the fixture wrote
        ' into them.
        ZipperTests.AssertHoldsJust(Zip, Sql.DataFolder, "Shop.mdf", "Shop_log.ldf")
        Assert.Contains("Shop", AttachedDatabases())
        ' Other programs can use the database again, side by side.
        Using Form As New frmMain, First = Form.OpenConnection(Sql.Server, SqlServerStandIn.User, SqlServerStandIn.Password, "Shop"),
                Second = Form.OpenConnection(Sql.Server, SqlServerStandIn.User, SqlServerStandIn.Password, "Shop")
        End Using
        Dim Message As String = Mail()
        Assert.Contains("Backup of database: Shop at ", Message)
        Assert.Contains(" succeeded.", Message)
    End Sub

    <Fact>
    Public Sub WrongPasswordLogsFailureMailsItAndKeepsPreviousBackups()
        Dim Destination As String = DestinationWithOlderBackup()

        Dim Log As String() = RunAutomatic("wrong", Destination, True)

        ' The program logs the text of the stub's login error 18456 as it comes.
        Assert.Contains(Log, Function(Line) Line.EndsWith(vbTab & "Login failed for user 'sa'."))
        Assert.EndsWith(vbTab & "Could Not Create Backup", Log.Last())
        Assert.Contains(" failed.", Mail())
        ' A failed backup must leave earlier backups in place even with DeletePrevious set.
        Assert.True(File.Exists(Path.Combine(Destination, "TalsaTia-200001010000.zip")))
    End Sub

    <Fact>
    Public Sub FailedAttachIsReportedAsFailure()
        Dim DataFile As String = Path.Combine(Sql.DataFolder, "Shop.mdf")
        ' With the data file read-only, the stub's sp_attach_db fails with operating system error
        ' 5 after the detach has already run.
        File.SetAttributes(DataFile, FileAttributes.ReadOnly)
        Try
            Dim Log As String() = RunAutomatic(SqlServerStandIn.Password, Path.GetTempPath(), False)

            Assert.Contains(Log, Function(Line) Line.EndsWith("Operating system error 5: ""5(Access is denied.)""."))
            Assert.EndsWith(vbTab & "Could Not Create Backup", Log.Last())
            Assert.Contains(" failed.", Mail())
        Finally
            ' The attribute is cleared before attaching, or the stub would refuse again; Shop is
            ' attached again so the shared fixture is whole for the other tests.
            File.SetAttributes(DataFile, FileAttributes.Normal)
            Using Form As New frmMain
                Form.AttachDatabase(Sql.Server, SqlServerStandIn.User, SqlServerStandIn.Password, "Shop", DataFile, Path.Combine(Sql.DataFolder, "Shop_log.ldf"))
            End Using
        End Try
    End Sub

    ''' <summary>Clicks the window's button and gives back the caption of the message box that it shows, which it closes.</summary>
    Private Shared Function ClickAndCloseMessage(ByVal Window As frmMain, ByVal ButtonName As String) As String
        Dim Caption As String = Nothing
        ' The message box is modal, so PerformClick returns only after it closes; this Windows
        ' Forms timer ticks inside the box's message loop and closes it.
        Using Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick, Sub()
                                        Dim Message As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(Open) Open IsNot Window)
                                        ' Before the box opens, nothing is found, and the next
                                        ' tick tries again.
                                        If Message Is Nothing Then Return
                                        Caption = Message.Text
                                        Message.Close()
                                    End Sub
            Closer.Start()
            CType(Window.Controls.Find(ButtonName, True).Single(), Button).PerformClick()
        End Using
        Return Caption
    End Function

    <Fact>
    Public Sub TestAndRefreshShowTheirErrors()
        Using Form As New frmMain
            Form.Show()
            Form.Controls.Find("txtServer", True).Single().Text = ""
            ' An empty server name is rejected with an "Invalid Entry" box.
            Assert.Equal("Invalid Entry", ClickAndCloseMessage(Form, "cmdTestConnection"))

            Form.Controls.Find("txtServer", True).Single().Text = Sql.Server
            Form.Controls.Find("txtUser", True).Single().Text = SqlServerStandIn.User
            Form.Controls.Find("txtPassword", True).Single().Text = "wrong"
            ' The wrong password makes the stub refuse the login, and refreshing reports it.
            Assert.Equal("Error While Refreshing Databases", ClickAndCloseMessage(Form, "cmdRefreshDatabases"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingDestinationLeavesNoZipAndAttachesAgain()
        Dim Destination As String = Path.Combine(Path.GetTempPath(), "missing-" & Guid.NewGuid().ToString("N"))

        Dim Log As String() = RunAutomatic(SqlServerStandIn.Password, Destination, False)

        ' The database is attached again even though zipping into the missing folder fails.
        Assert.Contains("Attaching Database", Log.Select(Function(Line) Line.Split(ControlChars.Tab).Last()))
        Assert.EndsWith(vbTab & "Could Not Create Backup", Log.Last())
        ' The run does not create the missing destination folder.
        Assert.False(Directory.Exists(Destination))
        Assert.Contains("Shop", AttachedDatabases())
    End Sub
End Class
