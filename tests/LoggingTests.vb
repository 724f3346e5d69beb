Imports System.IO
Imports Logging
Imports Xunit

Public Class LoggingTests
    <Fact>
    Public Sub WriteLogAppendsAndRotatesPastMaxLogSize()
        Dim Folder As String = BackupTests.ProgramFolder
        Dim LogFile As String = Path.Combine(Folder, "RotateTest.log")
        ' Leftovers from earlier runs, numbered files included, are removed so that rotation
        ' starts again at _1.
        For Each OldFile As String In Directory.GetFiles(Folder, "RotateTest*.log")
            File.Delete(OldFile)
        Next
        Dim OldSize As Integer = LogHelper.MaxLogSize
        ' "first" and "second" together already pass 10, so the third write moves them to
        ' RotateTest_1.log; "third" alone stays under 10, so "fourth, past the limit" is still
        ' appended, and "fifth" rotates them to _2.
        LogHelper.MaxLogSize = 10
        Try
            LogHelper.WriteLog("RotateTest", "first")
            LogHelper.WriteLog("RotateTest", "second")
            Assert.Equal({"first", "second"}, File.ReadAllLines(LogFile))

            LogHelper.WriteLog("RotateTest", "third")
            Assert.Equal({"first", "second"}, File.ReadAllLines(Path.Combine(Folder, "RotateTest_1.log")))
            Assert.Equal({"third"}, File.ReadAllLines(LogFile))

            LogHelper.WriteLog("RotateTest", "fourth, past the limit")
            LogHelper.WriteLog("RotateTest", "fifth")
            Assert.Equal({"third", "fourth, past the limit"}, File.ReadAllLines(Path.Combine(Folder, "RotateTest_2.log")))
            Assert.Equal({"fifth"}, File.ReadAllLines(LogFile))
        Finally
            ' Puts the shared limit back so that other tests log as usual.
            LogHelper.MaxLogSize = OldSize
        End Try
    End Sub
End Class
