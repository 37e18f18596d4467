Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

''' <summary>
''' Starts the stand-ins for SQL Server and the update server once for all tests, on 127.0.0.1, and
''' lays out an installation (edocs.exe, update store, backups, database) for each test.
''' </summary>
Public Class Stands
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ixtatec-tests-" & Process.GetCurrentProcess().Id)
    Public Shared ReadOnly RepoRoot As String = FindRepoRoot()
    Public Shared ReadOnly ServerFolder As String = Path.Combine(Root, "server")
    Public Shared SqlPort As Integer
    Private ReadOnly servers As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(ServerFolder)
        File.WriteAllText(Path.Combine(ServerFolder, "users.txt"), "demo:pass" & vbLf)
        Environment.SetEnvironmentVariable("TEMP", Path.Combine(Root, "temp"))
        Directory.CreateDirectory(Path.Combine(Root, "temp"))
        SqlPort = FreePort()
        Start("SqlServer", SqlPort & " sa secret " & Path.Combine(Root, "sqldata"))
        Dim httpPort As Integer = FreePort()
        Start("UpdateServer", httpPort & " " & ServerFolder)
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & httpPort & "/")
    End Sub

    Private Shared Function FindRepoRoot() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(folder, "stubs"))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        Loop
        Return folder
    End Function

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Sub Start(ByVal name As String, ByVal args As String)
        Dim dll As String = Path.Combine(RepoRoot, "stubs", name, "bin", "Debug", "net10.0", name & ".dll")
        Dim server As Process = Process.Start(New ProcessStartInfo("dotnet", """" & dll & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        servers.Add(server)
        Assert.Contains("listening", server.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each server As Process In servers
            server.Kill()
        Next
    End Sub

    ''' <summary>A new installation with edocs.exe at version, set into Vars.MyInfo; returns its folder.</summary>
    Public Shared Function NewSite(ByVal version As String) As String
        Dim site As String = Path.Combine(Root, "site" & Interlocked.Increment(siteCount))
        For Each folder As String In {"install", "store", "backup"}
            Directory.CreateDirectory(Path.Combine(site, folder))
        Next
        File.Copy(Edocs(version), Path.Combine(site, "install", "edocs.exe"))
        Vars.MyInfo = New MyInfoClass With {.MyInstallPath = Path.Combine(site, "install"), .MyUpdateStorePath = Path.Combine(site, "store"),
            .MyBackupPath = Path.Combine(site, "backup"), .MyInstance = "127.0.0.1," & SqlPort, .MySQLUser = "sa", .MySQLPass = "secret",
            .OperativeDB = "db" & siteCount, .MyHTTPUser = "demo", .MyHTTPPass = "pass"}
        Vars.MyInfo.MySoftwareVersion = IntFunction.getAssemblyInfo()
        Vars.IsAutoMode = False
        For Each served As String In Directory.GetFiles(ServerFolder, "update_*.exe")
            File.Delete(served)
        Next
        Sql("create table t_Users (f_Login text, f_LoginStatus int); create table t_Version (v text); insert into t_Version values ('" & version & "')")
        Return site
    End Function
    Private Shared siteCount As Integer

    Public Shared Function Edocs(ByVal version As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "edocs", version, "edocs.exe")
    End Function

    ''' <summary>Runs a batch on the operative database; returns the first column of the first row.</summary>
    Public Shared Function Sql(ByVal batch As String) As String
        Using connection As New SqlConnection(IntFunction.ConnectionString())
            connection.Open()
            Using command As New SqlCommand(batch, connection)
                Return CStr(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>A package (a stored RAR archive made by ../shared/mkrar.py) with edocs.exe at version
    ''' and the given .sql file.</summary>
    Public Shared Function Package(ByVal output As String, ByVal version As String, ByVal sqlText As String) As String
        Dim folder As String = Path.Combine(Root, "pkg" & Interlocked.Increment(siteCount))
        Directory.CreateDirectory(folder)
        File.Copy(Edocs(version), Path.Combine(folder, "edocs.exe"))
        File.WriteAllText(Path.Combine(folder, "01_update.sql"), sqlText)
        Dim maker As Process = Process.Start("python3", String.Join(" ", Path.Combine(RepoRoot, "..", "shared", "mkrar.py"), output, Path.Combine(folder, "edocs.exe"), Path.Combine(folder, "01_update.sql")))
        maker.WaitForExit()
        Return output
    End Function

    ''' <summary>Runs the message loop of this thread until condition holds (the workers reach the
    ''' forms through Invoke).</summary>
    Public Shared Sub PumpUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until condition()
            Assert.True(Now < until, "timed out")
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Waits until the job on UpdateFrm's worker thread has marked its node (the top node at
    ''' index) done; returns that node.</summary>
    Public Shared Function WaitForJob(ByVal frm As UpdateFrm, ByVal index As Integer) As TreeNode
        Dim marks As String() = {GlobalizationClass.GetResourceValue("withoutErrorsText"), GlobalizationClass.GetResourceValue("withErrorsText")}
        PumpUntil(Function() frm.TreeView1.Nodes.Count > index AndAlso marks.Any(Function(mark) frm.TreeView1.Nodes(index).Text.EndsWith(mark)))
        Return frm.TreeView1.Nodes(index)
    End Function

    ''' <summary>Closes the error dialog that a failing job opened; returns whether there was one.</summary>
    Public Shared Function CloseErrorDialog() As Boolean
        Dim dialog As ErrDlgFrm = Application.OpenForms.OfType(Of ErrDlgFrm).FirstOrDefault()
        If dialog IsNot Nothing Then dialog.Dispose()
        Return dialog IsNot Nothing
    End Function
End Class

<CollectionDefinition("stands")>
Public Class StandsCollection
    Implements ICollectionFixture(Of Stands)
End Class
