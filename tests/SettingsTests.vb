Imports System.IO
Imports TalsaTia
Imports Xunit

Public Class SettingsTests
    Private ReadOnly SettingsFile As String = Path.Combine(BackupTests.ProgramFolder, "Settings.xml")

    <Fact>
    Public Sub SaveThenLoadGivesBackEveryField()
        ' The password holds the XML special characters <, &, > and ', so the round trip checks
        ' that they are escaped and read back.
        Dim Saved As New Settings With {.Server = "db1", .User = "sa", .Password = "p<&>'", .Database = "Sales",
            .NotificationName = "Ops", .NotificationEmail = "ops@example.com", .DestinationFolder = "/tmp/backups", .DeletePrevious = True}
        Assert.True(Settings.SaveSettings(Saved))

        Dim Loaded As Settings = Settings.LoadSettings()
        Assert.Equal({"db1", "sa", "p<&>'", "Sales", "Ops", "ops@example.com", "/tmp/backups"},
                     {Loaded.Server, Loaded.User, Loaded.Password, Loaded.Database, Loaded.NotificationName, Loaded.NotificationEmail, Loaded.DestinationFolder})
        Assert.True(Loaded.DeletePrevious)
    End Sub

    <Fact>
    Public Sub LoadWithoutFileGivesEmptyDefaults()
        ' Settings.xml is the file that SaveSettings writes and that BackupTests rewrites before
        ' each run; a missing file raises no error.
        File.Delete(SettingsFile)

        Dim Loaded As Settings = Settings.LoadSettings()
        ' Without a file, every text field is an empty string, not Nothing.
        Assert.Equal({"", "", "", "", "", "", ""},
                     {Loaded.Server, Loaded.User, Loaded.Password, Loaded.Database, Loaded.NotificationName, Loaded.NotificationEmail, Loaded.DestinationFolder})
        Assert.False(Loaded.DeletePrevious)
    End Sub
End Class
