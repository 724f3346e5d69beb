' Stand-in for Microsoft SQL Server: the TDS side of one client connection, and the answer tokens.
Imports System.Net.Sockets

Public Class TdsConnection
    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As NetworkStream
    Private LoginDatabase As String = "master"
    Private Database As String = "master"

    Public Sub New(ByVal Client As TcpClient)
        Me.Client = Client
        Stream = Client.GetStream()
    End Sub

    ''' <summary>Answers the client's messages until it closes the connection or fails to log in.</summary>
    Public Sub Serve()
        SyncLock Databases
            Sessions.Add(Me)
        End SyncLock
        Try
            Dim Type, Status As Byte
            Dim Payload As Byte() = ReadMessage(Type, Status)
            While Payload IsNot Nothing
                ' A pooled connection that is handed out again asks for a reset.
                If (Status And &H8) <> 0 Then Database = LoginDatabase
                Dim Answer As New TdsWriter
                Select Case Type
                    Case &H12
                        ' The answer always refuses encryption, unlike SQL Server, which can
                        ' encrypt the connection, so a client that requires encryption cannot
                        ' connect here.
                        Answer.Prelogin()
                    Case &H10
                        If Not Login(Payload, Answer) Then
                            Send(Answer)
                            Exit While
                        End If
                    Case &H1
                        Dim HeadersLength As Integer = BitConverter.ToInt32(Payload, 0)
                        ' The ALL_HEADERS block is skipped unread, so a transaction descriptor
                        ' sent in it has no effect in this stub.
                        Execute(Encoding.Unicode.GetString(Payload, HeadersLength, Payload.Length - HeadersLength), Database, Answer)
                    Case Else
                        Exit While
                End Select
                Send(Answer)
                Payload = ReadMessage(Type, Status)
            End While
        Catch ex As IOException
            ' The client went away.
        Finally
            SyncLock Databases
                Sessions.Remove(Me)
            End SyncLock
            Client.Close()
        End Try
    End Sub

    Private Function Login(ByVal Payload As Byte(), ByVal Answer As TdsWriter) As Boolean
        Dim User As String = Field(Payload, 40)
        Dim Password As Byte() = FieldBytes(Payload, 44)
        For Index As Integer = 0 To Password.Length - 1
            Dim Value As Integer = Password(Index) Xor &HA5
            Password(Index) = CByte(((Value << 4) And &HF0) Or (Value >> 4))
        Next
        If Not String.Equals(User, LoginName, StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(Password) <> LoginPassword Then
            Answer.Fail(18456, "Login failed for user '" & User & "'.", 14)
            Return False
        End If
        Dim Requested As String = Field(Payload, 68)
        If Requested.Length = 0 Then Requested = "master"
        SyncLock Databases
            If Not Databases.ContainsKey(Requested) Then
                Answer.Fail(4060, "Cannot open database """ & Requested & """ requested by the login. The login failed.", 11)
                Return False
            End If
            LoginDatabase = Databases(Requested)(0)
            If SingleUserFiles.Contains(If(Databases(Requested)(1), "")) AndAlso Sessions.Any(Function(Other) Other IsNot Me AndAlso Other.Database = LoginDatabase) Then
                Answer.Fail(924, "Database '" & LoginDatabase & "' is already open and can only have one user at a time.", 14)
                Return False
            End If
        End SyncLock
        Database = LoginDatabase
        ' Only a database ENVCHANGE, a LOGINACK and a DONE are sent, where SQL Server also sends
        ' collation, language and packet-size changes and INFO messages.
        Answer.LoginAccepted(Database)
        Return True
    End Function

    Private Shared Function FieldBytes(ByVal Payload As Byte(), ByVal At As Integer) As Byte()
        Dim Bytes(BitConverter.ToUInt16(Payload, At + 2) * 2 - 1) As Byte
        Array.Copy(Payload, BitConverter.ToUInt16(Payload, At), Bytes, 0, Bytes.Length)
        Return Bytes
    End Function

    Private Shared Function Field(ByVal Payload As Byte(), ByVal At As Integer) As String
        Return Encoding.Unicode.GetString(FieldBytes(Payload, At))
    End Function

    ''' <summary>Reads the packets of one message; Nothing when the client has closed.</summary>
    Private Function ReadMessage(ByRef Type As Byte, ByRef Status As Byte) As Byte()
        Dim Message As New MemoryStream
        Do
            Dim Header(7) As Byte
            If Not ReadExactly(Header) Then Return Nothing
            Type = Header(0)
            If Message.Length = 0 Then Status = Header(1)
            Dim Body((Header(2) * 256 + Header(3)) - 9) As Byte
            If Not ReadExactly(Body) Then Return Nothing
            Message.Write(Body, 0, Body.Length)
            If (Header(1) And &H1) <> 0 Then Return Message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal Buffer As Byte()) As Boolean
        Dim Done As Integer = 0
        While Done < Buffer.Length
            Dim Count As Integer = Stream.Read(Buffer, Done, Buffer.Length - Done)
            If Count = 0 Then Return False
            Done += Count
        End While
        Return True
    End Function

    ''' <summary>Sends the answer as packets of type 4 of at most 4096 bytes.</summary>
    Private Sub Send(ByVal Answer As TdsWriter)
        Dim Tokens As Byte() = Answer.ToArray()
        Dim Sent As Integer = 0
        Dim PacketId As Integer = 1
        Do
            ' Packets are always cut at 4096 bytes, whatever size the client asked for at login,
            ' unlike SQL Server, which uses the agreed size.
            Dim Count As Integer = Math.Min(4096 - 8, Tokens.Length - Sent)
            Dim Last As Boolean = Sent + Count = Tokens.Length
            Stream.Write({4, CByte(If(Last, 1, 0)), CByte((Count + 8) >> 8), CByte((Count + 8) And &HFF), 0, 0, CByte(PacketId And &HFF), 0}, 0, 8)
            Stream.Write(Tokens, Sent, Count)
            Sent += Count
            PacketId += 1
            If Last Then Exit Do
        Loop
    End Sub
End Class

''' <summary>Builds the tokens of one answer.</summary>
Public Class TdsWriter
    Private ReadOnly Buffer As New MemoryStream
    Private ReadOnly Writer As New BinaryWriter(Buffer, Encoding.Unicode)

    Public Function ToArray() As Byte()
        Writer.Flush()
        Return Buffer.ToArray()
    End Function

    Public Sub Prelogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off).
        Dim Options As Byte()() = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim Offset As Integer = Options.Length * 5 + 1
        For Token As Integer = 0 To Options.Length - 1
            Writer.Write({CByte(Token), CByte(Offset >> 8), CByte(Offset And &HFF), 0, CByte(Options(Token).Length)})
            Offset += Options(Token).Length
        Next
        Writer.Write(CByte(&HFF))
        For Each Data As Byte() In Options
            Writer.Write(Data)
        Next
    End Sub

    Public Sub LoginAccepted(ByVal Database As String)
        Dim Change As New TdsWriter
        Change.Writer.Write(CByte(1))
        Change.VarChar(Database)
        Change.VarChar("master")
        Token(&HE3, Change)
        Dim Ack As New TdsWriter
        Ack.Writer.Write({1, &H74, 0, 0, 4})
        Ack.VarChar("Microsoft SQL Server")
        Ack.Writer.Write({15, 0, 7, 208})
        Token(&HAD, Ack)
        Done(0, 0)
    End Sub

    ''' <summary>COLMETADATA, a ROW a row (int or nvarchar) and a DONE with the row count.</summary>
    Public Sub Result(ByVal Table As DataTable)
        Writer.Write(CByte(&H81))
        Writer.Write(CUShort(Table.Columns.Count))
        For Each Column As DataColumn In Table.Columns
            Writer.Write(0)
            Writer.Write(CUShort(0))
            If Column.DataType Is GetType(Integer) Then
                Writer.Write(CByte(&H38))
            Else
                Writer.Write({&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            End If
            VarChar(Column.ColumnName)
        Next
        For Each Row As DataRow In Table.Rows
            Writer.Write(CByte(&HD1))
            For Each Value As Object In Row.ItemArray
                If TypeOf Value Is Integer Then
                    Writer.Write(CInt(Value))
                Else
                    Writer.Write(CUShort(CStr(Value).Length * 2))
                    Writer.Write(CStr(Value).ToCharArray())
                End If
            Next
        Next
        Done(&H10, Table.Rows.Count)
    End Sub

    ''' <summary>An ERROR token and the DONE that marks the batch as failed.</summary>
    Public Sub Fail(ByVal Number As Integer, ByVal Message As String, Optional ByVal Severity As Byte = 16)
        Dim [Error] As New TdsWriter
        [Error].Writer.Write(Number)
        [Error].Writer.Write({1, Severity})
        [Error].Writer.Write(CUShort(Message.Length))
        [Error].Writer.Write(Message.ToCharArray())
        [Error].VarChar(Environment.MachineName)
        [Error].VarChar("")
        [Error].Writer.Write(1)
        Token(&HAA, [Error])
        Done(2, 0)
    End Sub

    Public Sub Done(ByVal Status As Integer, ByVal Count As Long)
        Writer.Write(CByte(&HFD))
        Writer.Write(CUShort(Status))
        Writer.Write(CUShort(0))
        Writer.Write(Count)
    End Sub

    Private Sub VarChar(ByVal Text As String)
        Writer.Write(CByte(Text.Length))
        Writer.Write(Text.ToCharArray())
    End Sub

    Private Sub Token(ByVal Type As Byte, ByVal Body As TdsWriter)
        Dim Bytes As Byte() = Body.ToArray()
        Writer.Write(Type)
        Writer.Write(CUShort(Bytes.Length))
        Writer.Write(Bytes)
    End Sub
End Class
