' SqlServer stub: a stand-in for Microsoft SQL Server used by the ixtatec update centre's tests
' and tries. It is NOT a real server. It speaks enough TDS 7.4 for Mono's System.Data.SqlClient
' (PRELOGIN without encryption, LOGIN7 with SQL authentication, SQL batches, sp_executesql RPCs,
' attention and transaction manager requests) and keeps each database as a SQLite file
' <data folder>/<name>.db. USE, BACKUP DATABASE and RESTORE DATABASE (... DISK = '<file>') are
' handled here, BACKUP/RESTORE by SQLite's online backup; every other statement is run by SQLite
' as it is written, and every result column comes back as an NVARCHAR string.
'
' Usage: SqlServer <port> <user> <password> <data folder>
' It listens on 127.0.0.1:<port> only, prints "listening on 127.0.0.1:<port>" once ready and runs
' until it is killed. Each connection has its own thread.

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Friend LoginUser, LoginPassword, DataFolder As String

    Function Main(args As String()) As Integer
        Dim port As Integer
        If args.Length <> 4 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: SqlServer <port> <user> <password> <data folder>")
            Return 2
        End If
        LoginUser = args(1) : LoginPassword = args(2)
        DataFolder = Path.GetFullPath(args(3))
        Directory.CreateDirectory(DataFolder)
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"listening on 127.0.0.1:{port}")
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New Session(client)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module

Friend Module Tds
    Public Const DoneMore = &H1, DoneError = &H2, DoneCount = &H10, DoneAttention = &H20
    Public Const TokDone = &HFD, TokDoneProc = &HFE, TokDoneInProc = &HFF, TokError = &HAA, TokInfo = &HAB
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, flags 0xD0, sort id 52 (code page 1252).
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
End Module

' An error to answer with ERROR tokens (class 16), e.g. SQL Server's own numbers.
Friend NotInheritable Class TdsError
    Inherits Exception
    Public ReadOnly Errors As (Number As Integer, Text As String)()

    Sub New(ParamArray errors As (Number As Integer, Text As String)())
        MyBase.New(errors(0).Text)
        Me.Errors = errors
    End Sub
End Class

' Builds the token stream of one response (TDS numbers are little-endian).
Friend NotInheritable Class TdsWriter
    Private ReadOnly ms As New MemoryStream()
    Private lastDone As Integer = -1

    Public Function HasDone() As Boolean
        Return lastDone >= 0
    End Function

    Public Sub B(v As Integer)
        ms.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub Bytes(b As Byte())
        ms.Write(b, 0, b.Length)
    End Sub

    Public Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub

    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub BVarChar(s As String) ' B_VARCHAR: length in characters as a byte, then UTF-16
        If s.Length > 255 Then s = s.Substring(0, 255)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Function BeginLength() As Integer ' a USHORT length placeholder that EndLength fills in
        U16(0)
        Return CInt(ms.Position) - 2
    End Function

    Public Sub EndLength(p As Integer)
        Dim n = CInt(ms.Position) - p - 2
        ms.GetBuffer()(p) = CByte(n And &HFF) : ms.GetBuffer()(p + 1) = CByte(n >> 8)
    End Sub

    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        B(token)
        lastDone = CInt(ms.Position)
        U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub Final() ' clears the "more" bit of the last DONE written: the response ends there
        If lastDone >= 0 Then ms.GetBuffer()(lastDone) = CByte(ms.GetBuffer()(lastDone) And &HFE)
    End Sub

    Public Sub Message(token As Integer, number As Integer, state As Integer, cls As Integer, text As String)
        If text.Length > 4000 Then text = text.Substring(0, 4000)
        B(token)
        Dim p = BeginLength()
        I32(number) : B(state) : B(cls)
        U16(text.Length) : Bytes(Encoding.Unicode.GetBytes(text))
        BVarChar(Environment.MachineName) : BVarChar("") : I32(1) ' server, procedure, line
        EndLength(p)
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        B(&HE3)
        Dim p = BeginLength()
        B(type) : BVarChar(newValue) : BVarChar(oldValue)
        EndLength(p)
    End Sub

    Public Sub EnvChangeBin(type As Integer, newValue As Byte(), oldValue As Byte())
        B(&HE3)
        Dim p = BeginLength()
        B(type) : B(newValue.Length) : Bytes(newValue) : B(oldValue.Length) : Bytes(oldValue)
        EndLength(p)
    End Sub

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function
End Class
