Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports TalsaTia
Imports Xunit

Public Class ZipperTests
    ''' <summary>
    ''' A new folder for each test instance, since xUnit builds one per test; it is not deleted
    ''' afterwards.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "zippertest-" & Guid.NewGuid().ToString("N"))

    <Fact>
    Public Sub ZipFileHoldsBothFilesWithTheirContent()
        Directory.CreateDirectory(Work)
        File.WriteAllText(Path.Combine(Work, "Sales.mdf"), "data pages")
        File.WriteAllText(Path.Combine(Work, "Sales_log.ldf"), "log records")
        Dim Archive As String = Path.Combine(Work, "backup.zip")

        ' ZipFile gives 0 on success.
        Assert.Equal(0, New cZipper().ZipFile(Archive, Path.Combine(Work, "Sales.mdf"), Path.Combine(Work, "Sales_log.ldf")))

        ' The entries are named by file name alone, with no folder.
        AssertHoldsJust(Archive, Work, "Sales.mdf", "Sales_log.ldf")
    End Sub

    ''' <summary>Checks that the zip holds just the named files of the folder, each with its content.</summary>
    Public Shared Sub AssertHoldsJust(ByVal Archive As String, ByVal Folder As String, ByVal ParamArray Names As String())
        Using Zip As New ZipFile(Archive)
            ' Zip.Count is a Long, so it is turned into an Integer to compare with Names.Length.
            Assert.Equal(Names.Length, CInt(Zip.Count))
            For Each Name As String In Names
                ' GetEntry gives Nothing for a name the zip lacks, so the read fails for a missing
                ' entry.
                Using Reader As New StreamReader(Zip.GetInputStream(Zip.GetEntry(Name)))
                    ' Compares against the file still in the folder, so the folder's files must
                    ' not change after zipping.
                    Assert.Equal(File.ReadAllText(Path.Combine(Folder, Name)), Reader.ReadToEnd())
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ZipDirectoryThenUnZipGivesBackTheTree()
        Dim Source As String = Path.Combine(Work, "source")
        Dim Target As String = Path.Combine(Work, "target")
        Directory.CreateDirectory(Path.Combine(Source, "sub", "deeper"))
        Directory.CreateDirectory(Target)
        ' Two of the files sit in nested folders, so the round trip checks that relative paths are
        ' kept.
        Dim Files As String() = {"top.txt", Path.Combine("sub", "middle.txt"), Path.Combine("sub", "deeper", "bottom.txt")}
        For Each Name As String In Files
            File.WriteAllText(Path.Combine(Source, Name), "content of " & Name)
        Next
        Dim Archive As String = Path.Combine(Work, "tree.zip")
        Dim Zipper As New cZipper

        Assert.Equal(0, Zipper.ZipDirectory(Source, Archive))
        Zipper.UnZip(Archive, Target)

        ' Counting every file under the target shows that UnZip adds no extra files.
        Assert.Equal(Files.Length, Directory.GetFiles(Target, "*", SearchOption.AllDirectories).Length)
        For Each Name As String In Files
            Assert.Equal("content of " & Name, File.ReadAllText(Path.Combine(Target, Name)))
        Next
    End Sub

    <Fact>
    Public Sub UnZipMakesFolderEntriesFolders()
        Directory.CreateDirectory(Path.Combine(Work, "source", "empty"))
        File.WriteAllText(Path.Combine(Work, "source", "top.txt"), "top")
        Dim Archive As String = Path.Combine(Work, "folders.zip")
        ' CreateEmptyDirectories makes FastZip write a folder entry for "empty", which has no
        ' files to carry it.
        Dim Zip As New FastZip With {.CreateEmptyDirectories = True}
        Zip.CreateZip(Archive, Path.Combine(Work, "source"), True, "")

        ' Call is needed to run a method of a new object as a statement in Visual Basic.
        Call New cZipper().UnZip(Archive, Path.Combine(Work, "target"))

        ' The empty folder comes back only if UnZip turns folder entries into folders.
        Assert.True(Directory.Exists(Path.Combine(Work, "target", "empty")))
        Assert.Equal("top", File.ReadAllText(Path.Combine(Work, "target", "top.txt")))
    End Sub
End Class
