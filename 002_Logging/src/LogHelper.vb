Public Class LogHelper
    Private Shared _MaxLogSize As Integer = 100000

    Public Shared Property MaxLogSize() As Integer
        ' Set the size to something reasonable. This is how big the files get before you rotate, in bytes.
        Get
            Return _MaxLogSize
        End Get
        Set(ByVal Value As Integer)
            _MaxLogSize = Value
        End Set
    End Property


    Public Shared Sub WriteLog(ByVal LogName As String, ByVal Message As String)
        Dim LogFileName As String = My.Application.Info.DirectoryPath
        LogFileName = My.Computer.FileSystem.CombinePath(LogFileName, LogName & ".log")
        If My.Computer.FileSystem.FileExists(LogFileName) Then
            ' The size check runs before the write and uses a strict greater-than, so a file can
            ' end up above MaxLogSize by one message before the next call rotates it.
            If My.Computer.FileSystem.GetFileInfo(LogFileName).Length > _MaxLogSize Then
                ' rotate log
                RotateLog(LogFileName)
            End If
        End If
        ' Code to log goes here
        Dim sw As IO.StreamWriter = Nothing
        ' RotateLog runs outside this Try, so a rename failure reaches the caller, but a failed
        ' open or write does not.
        Try
            sw = New IO.StreamWriter(LogFileName, True)
            sw.WriteLine(Message)
        Catch ex As Exception
            ' Ut oh we have an error!
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

    End Sub

    Public Shared Function RotateLog(ByVal FileName As String) As Boolean
        Dim RetVal As Boolean = False
        Dim NewFileName As String = ""
        Dim LogNum As Integer = 0

        If My.Computer.FileSystem.FileExists(FileName) Then
            ' start at 1 loop until file does not exist. rename file to log file formatted name.
            Dim DirName As String = My.Computer.FileSystem.GetFileInfo(FileName).Directory.ToString()
            Dim Ext As String = My.Computer.FileSystem.GetFileInfo(FileName).Extension
            Dim ShortName As String = My.Computer.FileSystem.GetFileInfo(FileName).Name
            ShortName = ShortName.Substring(0, ShortName.Length - Ext.Length)
            If My.Computer.FileSystem.DirectoryExists(DirName) Then
                ' If it doesnt exist, No need to do anything just let the main routine write to it.

                Do
                    LogNum = LogNum + 1
                    ' For "app.log" this tries "app_1.log", then "app_2.log", and so on, stopping
                    ' at the first name that does not exist.
                    NewFileName = My.Computer.FileSystem.CombinePath(DirName, ShortName & "_" & LogNum.ToString & Ext)
                Loop While My.Computer.FileSystem.FileExists(NewFileName)
                ' OK found a new name, just rename the exiting file
                My.Computer.FileSystem.RenameFile(FileName, My.Computer.FileSystem.GetFileInfo(NewFileName).Name)
                RetVal = True
            End If
        End If

        Return RetVal
    End Function

End Class
