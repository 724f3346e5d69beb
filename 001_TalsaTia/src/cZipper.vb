' Packs single files or a whole directory tree into a zip archive with SharpZipLib, and unpacks an
' archive into a folder, raising progress events along the way. The public methods check the
' output path through CheckZipOutput, open one ZipOutputStream and pass it to the private ZipFile
' and ZipDirectory overloads, which write the entries and advance counter fields shared by the
' instance. ZipDirectory first walks the tree with CountTotals so that the percentages have
' denominators, and each public call resets the counters it uses. UnZip streams each entry into a
' file under the target folder and skips any entry whose resolved path falls outside it.
Option Explicit On

Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip



Public Class cZipper
	''' <summary>
	''' Percent here covers only the chunks of the current file, while FileProcessed and
	''' DirProcessed report the share of all files or folders handled so far.
	''' </summary>
	Public Event FileProgress(ByVal sFileName As String, ByVal iPercent As Integer)
    Public Event FileProcessed(ByVal sFileName As String, ByVal iPercent As Integer)
    Public Event DirProcessed(ByVal sDirName As String, ByVal iPercent As Integer)
    Public Event ZipComplete()
    Public Event ZipStarted()

    Private m_bOverWriteZipFile As Boolean
    Private m_iCompressionLevel As Integer

    ''' <summary>
    ''' Each Total field is a denominator and each Pct field counts items already done.
    ''' </summary>
    Private m_lNumFilesTotal As Long
    Private m_lNumFilesPct As Long

    Private m_lNumDirsTotal As Long
    Private m_lNumDirsPct As Long

    Public Property CompressionLevel() As Integer
        Get
            CompressionLevel = m_iCompressionLevel
        End Get
        Set(ByVal Value As Integer)
            m_iCompressionLevel = Value
        End Set
    End Property

    Public Property OverWriteZipFile() As Boolean
        Get
            OverWriteZipFile = m_bOverWriteZipFile
        End Get
        Set(ByVal Value As Boolean)
            m_bOverWriteZipFile = Value
        End Set
    End Property

    ''' <summary>
    ''' The level is passed unchanged to SetLevel, where SharpZipLib takes 0 to 9.
    ''' </summary>
    Public Sub New()
        CompressionLevel = 6
        OverWriteZipFile = True
    End Sub

    ''' <summary>
    ''' Returns 1 and writes nothing when the output exists and overwriting is off, otherwise 0.
    ''' Each path is zipped at level 0, so its entry name is just the last separator plus the file
    ''' name, e.g. "C:\a\b.txt" gives "\b.txt".
    ''' </summary>
    Public Function ZipFile(ByVal sOutput As String, ByVal ParamArray Files() As String) As Integer
        Dim strFile As String
        Dim zipStream As ZipOutputStream

        If Not (CheckZipOutput(sOutput)) Then
            ZipFile = 1
            Exit Function
        End If

        zipStream = New ZipOutputStream(System.IO.File.Create(sOutput))
        Try
            zipStream.SetLevel(CompressionLevel)

            m_lNumFilesTotal = Files.Length
            m_lNumFilesPct = 0

            strFile = ""
            For Each strFile In Files
                ZipFile(strFile, zipStream, 0)
            Next

            ' Finish writes the archive's central directory before Close releases the file.
            zipStream.Finish()
        Finally
            zipStream.Close()
        End Try
        ZipFile = 0
    End Function

    Public Function ZipDirectory(ByVal sPath As String, ByVal sOutput As String) As Integer
        Dim zipStream As ZipOutputStream

        If Not (CheckZipOutput(sOutput)) Then
            ZipDirectory = 1
            Exit Function
        End If

        RaiseEvent ZipStarted()

        zipStream = New ZipOutputStream(System.IO.File.Create(sOutput))
        Try
            zipStream.SetLevel(CompressionLevel)

            ' Totals must be known before zipping so the directory and file percentages have
            ' denominators; they and the counters start from 0 on each call.
            m_lNumFilesTotal = 0
            m_lNumFilesPct = 0
            m_lNumDirsTotal = 0
            m_lNumDirsPct = 0
            CountTotals(sPath)

            ' Top-level files start at level 0 and each subfolder adds one, so "C:\data\sub\x.txt"
            ' under "C:\data" is stored as "\sub\x.txt".
            ZipDirectory(sPath, zipStream, 0)

            zipStream.Finish()
        Finally
            zipStream.Close()
        End Try
        ZipDirectory = 0

        ' Only raised after a successful run, because an exception leaves before this line.
        RaiseEvent ZipComplete()
    End Function

    ''' <summary>
    ''' The result is never assigned, so a call that throws no exception returns the Integer default
    ''' 0.
    ''' </summary>
    Public Function UnZip(ByVal sInput As String, ByVal sPath As String) As Integer
        Dim sPathDir As String
        Dim sFileName As String
        Dim sEntryName As String
        ' In VB the array bound is the upper index, so this buffer holds 2049 bytes and reads ask
        ' for that many.
        Dim sChunkData(2048) As [Byte]
        Dim lSize As Integer
        Dim objFile As System.IO.FileStream = Nothing

        Dim objZipStream As New ZipInputStream(System.IO.File.OpenRead(sInput))
        Dim objEntry As ZipEntry = Nothing

        Try
            objEntry = objZipStream.GetNextEntry()
            While objEntry IsNot Nothing
                ' SharpZipLib stores entry names without a leading separator, so "\" is put back in
                ' front before the name is joined to sPath.
                sEntryName = "\" & objEntry.Name
                sPathDir = sPath & System.IO.Path.GetDirectoryName(sEntryName)
                ' Folder entries end in a separator and so have an empty file name.
                sFileName = System.IO.Path.GetFileName(sEntryName)

                ' GetFullPath collapses ".." segments, so an entry such as "..\x.txt" is skipped
                ' entirely, including its folder.
                If IsInsideFolder(sPath, sPath & sEntryName) Then
                    System.IO.Directory.CreateDirectory(sPathDir)

                    If sFileName <> String.Empty Then
                        objFile = System.IO.File.Create(sPath & sEntryName)

                        lSize = 2048
                        While True
                            ' Read returns data from the current entry only and gives 0 at its
                            ' end, which ends the loop.
                            lSize = objZipStream.Read(sChunkData, 0, sChunkData.Length)
                            If lSize > 0 Then
                                objFile.Write(sChunkData, 0, lSize)
                            Else
                                Exit While
                            End If
                        End While
                        objFile.Close()
                    End If
                End If
                objEntry = objZipStream.GetNextEntry()
            End While
        Finally
            ' objFile may already be closed here, and closing a FileStream twice does no harm.
            If objFile IsNot Nothing Then objFile.Close()
            objZipStream.Close()
        End Try
    End Function

    Private Sub ZipFile(ByVal sInput As String, ByVal zipStream As ZipOutputStream, ByVal iLevel As Integer)
        Dim sFileName As String
        Dim sChunkData(2048) As [Byte]
        Dim objFile As System.IO.FileStream
        Dim lSize As Integer
        Dim lIndex As Integer
        Dim lLenCurr As Long
        Dim lNumIterTotal As Integer
        Dim lPercentDone As Integer
        Dim lIndexSlash As Integer
        Dim lIndexLevel As Integer

        ' Start at the last separator ("\" on Windows) so the entry name keeps the file name;
        ' each level below steps back one more separator.
        lIndexSlash = sInput.LastIndexOf(System.IO.Path.DirectorySeparatorChar, sInput.Length - 1, sInput.Length)
        lIndexLevel = 0
        lLenCurr = 0

        For lIndexLevel = 0 To iLevel - 1 Step 1
            ' Each pass searches left of the previous separator, e.g. level 1 on
            ' "C:\data\sub\x.txt" moves from before "x.txt" to before "sub".
            lIndexSlash = sInput.LastIndexOf(System.IO.Path.DirectorySeparatorChar, lIndexSlash - 1, lIndexSlash)
        Next lIndexLevel

        ' With too few separators the whole input path becomes the entry name.
        If lIndexSlash < 0 Then
            lIndexSlash = 0
        End If

        sFileName = sInput.Substring(lIndexSlash)

        Dim objEntry As New ZipEntry(sFileName)

        objFile = System.IO.File.OpenRead(sInput)

        lLenCurr = objFile.Length

        objEntry.DateTime = DateTime.Now
        ' The size is set before PutNextEntry, so the entry header records it.
        objEntry.Size = objFile.Length
        
        zipStream.PutNextEntry(objEntry)

        lSize = 2048
        lIndex = 0

        ' Expected 2048-byte chunks, rounded up and at least 1 so empty files do not divide by
        ' zero, e.g. 10240 bytes gives 5 chunks of 20% each.
        lNumIterTotal = CInt(Math.Ceiling(lLenCurr / lSize))
        If lNumIterTotal < 1 Then
            lNumIterTotal = 1
        End If
        While True
            lSize = objFile.Read(sChunkData, 0, lSize)
            If lSize > 0 Then
                lIndex = lIndex + 1
                RaiseEvent FileProgress(sInput, CInt(lIndex / lNumIterTotal * 100))
                zipStream.Write(sChunkData, 0, lSize)
            Else
                Exit While
            End If
        End While

        objFile.Close()
        System.GC.Collect()

        m_lNumFilesPct = m_lNumFilesPct + 1

        ' Overall share of files done, e.g. the third of four files gives 75.
        lPercentDone = CInt(m_lNumFilesPct / m_lNumFilesTotal * 100)
        RaiseEvent FileProcessed(sFileName, lPercentDone)
    End Sub

    ''' <summary>
    ''' Raises DirProcessed for a folder before zipping its contents, then goes depth-first: this
    ''' folder's files first, then each subfolder.
    ''' </summary>
    Private Sub ZipDirectory(ByVal sPath As String, ByVal zipStream As ZipOutputStream, ByVal iLevel As Integer)
        Dim sDirectories() As String
        Dim sFiles() As String
        Dim sFile As String
        Dim sDir As String
        Dim iPercentDone As Integer

        sFiles = IO.Directory.GetFiles(sPath)
        sDirectories = IO.Directory.GetDirectories(sPath)

        Try
            ' m_lNumDirsTotal counts only folders below the root, so with two subfolders the root
            ' reports 0%, then 50% and 100%. With none the division is 0/0, CInt of NaN throws,
            ' and the Catch leaves the percent at 0.
            iPercentDone = CInt(m_lNumDirsPct / m_lNumDirsTotal * 100)
        Catch Ex As Exception
        End Try

        RaiseEvent DirProcessed(sPath, iPercentDone)

        m_lNumDirsPct = m_lNumDirsPct + 1

        ' Zip the files
        For Each sFile In sFiles
            ZipFile(sFile, zipStream, iLevel)
        Next sFile

        ' Recurse
        For Each sDir In sDirectories
            ZipDirectory(sDir, zipStream, iLevel + 1)
        Next sDir
    End Sub

    ''' <summary>
    ''' Adds the files and folders under sPath recursively; sPath itself is not counted as a folder.
    ''' </summary>
    Private Sub CountTotals(ByVal sPath As String)
        Dim sDirectories() As String
        Dim sFiles() As String
        Dim sDir As String

        sFiles = IO.Directory.GetFiles(sPath)
        m_lNumFilesTotal = m_lNumFilesTotal + sFiles.Length

        sDirectories = IO.Directory.GetDirectories(sPath)
        m_lNumDirsTotal = m_lNumDirsTotal + sDirectories.Length

        For Each sDir In sDirectories
            CountTotals(sDir)
        Next sDir
    End Sub

    ''' <summary>
    ''' The trailing "\" on the base keeps "C:\out2\x" from matching a base of "C:\out". The
    ''' comparison ignores case.
    ''' </summary>
    Private Function IsInsideFolder(ByVal sBase As String, ByVal sTarget As String) As Boolean
        Dim sBaseFull As String = System.IO.Path.GetFullPath(sBase & "\")
        Dim sTargetFull As String = System.IO.Path.GetFullPath(sTarget)
        Return sTargetFull.StartsWith(sBaseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns False only when the file exists and overwriting is off; otherwise any existing file
    ''' is deleted first.
    ''' </summary>
    Private Function CheckZipOutput(ByVal sOutput As String) As Boolean
        If (System.IO.File.Exists(sOutput)) Then
            If OverWriteZipFile Then
                System.IO.File.Delete(sOutput)
            Else
                CheckZipOutput = False
                Exit Function
            End If
        End If

        CheckZipOutput = True
    End Function
End Class
