' Stand-in for Microsoft SQL Server: serves the databases of one data folder to one SQL login over
' TDS on 127.0.0.1, and runs only the statements that frmMain sends.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Module Program
    ''' <summary>Name, data file and log file of each attached database, by name in any case.</summary>
    Public ReadOnly Databases As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Data files of the databases set to SINGLE_USER; the mode stays with the files through detach and attach.</summary>
    Public ReadOnly SingleUserFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The open client connections.</summary>
    Public ReadOnly Sessions As New List(Of TdsConnection)
    Public LoginName As String
    Public LoginPassword As String

    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 3 Then
            Console.Error.WriteLine("usage: SqlServer.exe DATAFOLDER USER PASSWORD [PORT]")
            Return 2
        End If
        LoginName = Args(1)
        LoginPassword = Args(2)
        Databases("master") = {"master", Nothing, Nothing}
        For Each DataFile As String In Directory.GetFiles(Path.GetFullPath(Args(0)), "*.mdf")
            Dim Name As String = Path.GetFileNameWithoutExtension(DataFile)
            Dim LogFile As String = Path.Combine(Path.GetDirectoryName(DataFile), Name & "_log.ldf")
            If File.Exists(LogFile) Then Databases(Name) = {Name, DataFile, LogFile}
        Next

        Dim Listener As New TcpListener(IPAddress.Loopback, If(Args.Length > 3, CInt(Args(3)), 1433))
        Listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & CType(Listener.LocalEndpoint, IPEndPoint).Port)
        Do
            Dim Connection As New TdsConnection(Listener.AcceptTcpClient())
            Dim Worker As New Thread(AddressOf Connection.Serve)
            Worker.IsBackground = True
            Worker.Start()
        Loop
    End Function

    ''' <summary>Runs one batch in the connection's current database and writes its answer.</summary>
    Public Sub Execute(ByVal Sql As String, ByRef Database As String, ByVal Answer As TdsWriter)
        Dim Text As String = Sql.Trim()
        Dim Found As Match
        SyncLock Databases
            ' Lists master plus each data-folder database whose log file lies beside it, and
            ' has_dbaccess is never checked; SQL Server also lists tempdb, model and msdb.
            If Regex.IsMatch(Text, "^select name as DBName from master\.dbo\.sysdatabases where has_dbaccess\(name\) = 1 Order by name$", RegexOptions.IgnoreCase) Then
                Dim Table As New DataTable
                Table.Columns.Add("DBName", GetType(String))
                Dim Names As New List(Of String)(From Entry In Databases.Values Select Entry(0))
                Names.Sort(StringComparer.OrdinalIgnoreCase)
                For Each Name As String In Names
                    Table.Rows.Add(Name)
                Next
                Answer.Result(Table)
                Return
            End If

            ' Gives only fileid and filename, and no rows for master, unlike SQL Server, whose
            ' sysfiles has more columns and lists master's own files.
            If Regex.IsMatch(Text, "^SELECT \* FROM sysfiles order by fileid$", RegexOptions.IgnoreCase) Then
                If Not Databases.ContainsKey(Database) Then
                    Answer.Fail(911, "Database '" & Database & "' does not exist. Make sure that the name is entered correctly.")
                    Return
                End If
                Dim Table As New DataTable
                Table.Columns.Add("fileid", GetType(Integer))
                Table.Columns.Add("filename", GetType(String))
                Dim Entry As String() = Databases(Database)
                If Entry(1) IsNot Nothing Then
                    Table.Rows.Add(1, Entry(1))
                    Table.Rows.Add(2, Entry(2))
                End If
                Answer.Result(Table)
                Return
            End If

            Const Bracketed As String = "\[((?:[^\]]|\]\])*)\]"
            ' Other sessions in the database stay open in this stub, unlike SQL Server, where
            ' ROLLBACK IMMEDIATE ends them before the detach.
            Found = Regex.Match(Text, "^USE master; ALTER DATABASE " & Bracketed & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE; exec sp_detach_db " & Bracketed & "$", RegexOptions.IgnoreCase)
            If Found.Success AndAlso Found.Groups(1).Value = Found.Groups(2).Value Then
                Database = "master"
                Dim Name As String = Found.Groups(1).Value.Replace("]]", "]")
                If Not Databases.ContainsKey(Name) Then
                    Answer.Fail(15010, "The database '" & Name & "' does not exist. Supply a valid database name.")
                Else
                    SingleUserFiles.Add(Databases(Name)(1))
                    Databases.Remove(Name)
                    Answer.Done(0, 0)
                End If
                Return
            End If

            Found = Regex.Match(Text, "^ALTER DATABASE " & Bracketed & " SET MULTI_USER$", RegexOptions.IgnoreCase)
            If Found.Success Then
                Dim Name As String = Found.Groups(1).Value.Replace("]]", "]")
                If Not Databases.ContainsKey(Name) Then
                    Answer.Fail(5011, "User does not have permission to alter database '" & Name & "', the database does not exist, or the database is not in a state that allows access checks.")
                Else
                    SingleUserFiles.Remove(Databases(Name)(1))
                    Answer.Done(0, 0)
                End If
                Return
            End If

            Const Quoted As String = "'((?:[^']|'')*)'"
            Found = Regex.Match(Text, "^sp_attach_db @dbname = " & Quoted & ",\s*@filename1 = " & Quoted & ",\s*@filename2 = " & Quoted & "$", RegexOptions.IgnoreCase)
            If Found.Success Then
                Dim Entry As String() = (From Group In {Found.Groups(1), Found.Groups(2), Found.Groups(3)} Select Group.Value.Replace("''", "'")).ToArray()
                If Databases.ContainsKey(Entry(0)) Then
                    Answer.Fail(1801, "Database '" & Entry(0) & "' already exists. Choose a different database name.")
                ElseIf Not File.Exists(Entry(1)) OrElse Not File.Exists(Entry(2)) Then
                    Answer.Fail(5120, "Unable to open the physical file """ & If(File.Exists(Entry(1)), Entry(2), Entry(1)) & """. Operating system error 2: ""2(The system cannot find the file specified.)"".")
                ElseIf File.GetAttributes(Entry(1)).HasFlag(FileAttributes.ReadOnly) Then
                    Answer.Fail(5120, "Unable to open the physical file """ & Entry(1) & """. Operating system error 5: ""5(Access is denied.)"".")
                Else
                    Databases(Entry(0)) = Entry
                    Answer.Done(0, 0)
                End If
                Return
            End If
        End SyncLock
        ' Any other statement fails here, where SQL Server would run it.
        Answer.Fail(50000, "The SQL Server stand-in does not support this statement: " & Text)
    End Sub
End Module
