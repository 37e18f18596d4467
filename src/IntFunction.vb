Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports RARNET

''' <summary>
''' What every window calls: the settings, the version of edocs.exe, the error dumps, the closing
''' question, and the jobs that talk to the database and the update server.
''' </summary>
Public Module IntFunction

    ''' <summary>The MyInfoClass fields kept in Updates.bb, one "name=value" line each.</summary>
    Public ReadOnly SettingNames As String() = {"MyInstallPath", "MyUpdateStorePath", "MyBackupPath", "MyInstance", "MySQLUser", "MySQLPass", "OperativeDB", "MyHTTPUser", "MyHTTPPass"}

    Public Const UpdateServerUrl As String = "http://upsrv.example/close/update.php"

    ''' <summary>The update server's answer to the last sign-in: the signed-in address when it worked.</summary>
    Public sServerResponse As String = ""

    Private dumpCount As Integer

    Public Function SettingsFilePath() As String
        Return My.Application.Info.DirectoryPath & "\Updates.bb"
    End Function

    ''' <summary>Reads Updates.bb into Vars.MyInfo and takes the installed version of edocs.exe.</summary>
    Public Sub Initialize()
        If File.Exists(SettingsFilePath()) Then
            For Each line As String In File.ReadAllLines(SettingsFilePath())
                Dim pos As Integer = line.IndexOf("="c)
                If pos > 0 AndAlso SettingNames.Contains(line.Substring(0, pos)) Then
                    CallByName(Vars.MyInfo, line.Substring(0, pos), CallType.Let, line.Substring(pos + 1))
                End If
            Next
        End If
        Vars.MyInfo.MySoftwareVersion = getAssemblyInfo()
    End Sub

    ''' <summary>The file version "major.minor" of edocs.exe in MyInstallPath, "" when it is not there.</summary>
    Public Function getAssemblyInfo() As String
        Dim exePath As String = Vars.MyInfo.MyInstallPath & "\edocs.exe"
        If Vars.MyInfo.MyInstallPath = "" OrElse Not File.Exists(exePath) Then Return ""
        Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(exePath)
        Return info.FileMajorPart & "." & info.FileMinorPart
    End Function

    ''' <summary>Writes the exception to a dump file under %TEMP%; with record, its message and the
    ''' dump's path go into Vars.MyInfo for the error dialog.</summary>
    Public Sub WriteDump(ByVal ex As Exception, ByVal record As Boolean)
        Dim dumpPath As String = Environment.GetEnvironmentVariable("TEMP", EnvironmentVariableTarget.Process) & "\dump_" & Format(Now, "yyyyMMddHHmmss") & "_" & Threading.Interlocked.Increment(dumpCount) & ".txt"
        Try
            File.WriteAllText(dumpPath, Format(Now, "yyyy.MM.dd HH:mm:ss") & vbNewLine & ex.ToString())
        Catch writeEx As Exception
            Console.WriteLine(writeEx.Message)
        End Try
        If record Then Vars.MyInfo.AddError(ex.Message, dumpPath)
    End Sub

    ''' <summary>The FormClosing handler of every window: leaving the window leaves the program.</summary>
    Public Sub ClosingMethod(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If MessageBox.Show(GlobalizationClass.GetResourceValue("exitQuestionText"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            End
        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub MouseMoveHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
        sender.Image = My.Resources._12button_over
    End Sub

    Public Sub MouseLeaveHandler(ByVal sender As Object, ByVal e As EventArgs)
        sender.Image = My.Resources.button_nextbackquit_basic
    End Sub

    Public Function ConnectionString() As String
        Return String.Format("Data Source={0};Initial Catalog={3};Persist Security Info=True;User ID={1};Password={2}", Vars.MyInfo.MyInstance, Vars.MyInfo.MySQLUser, Vars.MyInfo.MySQLPass, Vars.MyInfo.OperativeDB)
    End Function

    Private Function Stamped(ByVal resourceName As String, ByVal ParamArray args As Object()) As String
        Return Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue(resourceName), args)
    End Function

    ''' <summary>
    ''' The logins connected to the operative database (t_Users with f_LoginStatus 3), each followed
    ''' by "; ", or "" when there are none. Runs on the UI thread; its steps go under node.
    ''' </summary>
    Public Function CheckActiveUsersInDatabase(ByVal node As TreeNode) As String
        Dim userList As String = ""
        Vars.Frm.Invoke(Vars.Frm.RecNodeDelegate, node, Stamped("action89Text", Vars.MyInfo.OperativeDB, Vars.MyInfo.MyInstance), "", "")
        Try
            Using connection As New SqlConnection(ConnectionString())
                connection.Open()
                Using command As New SqlCommand("select f_Login from t_Users where f_LoginStatus=@status", connection)
                    command.Parameters.AddWithValue("@status", 3)
                    Using reader As SqlDataReader = command.ExecuteReader()
                        Do While reader.Read
                            userList &= reader(0) & "; "
                        Loop
                    End Using
                End Using
            End Using
            If userList = "" Then
                Vars.Frm.Invoke(Vars.Frm.RecNodeDelegate, node, Stamped("action90Text"), "", "")
            Else
                Vars.Frm.Invoke(Vars.Frm.RecNodeDelegate, node, Stamped("action91Text", userList), "", "")
            End If
        Catch ex As Exception
            WriteDump(ex, True)
            Vars.Frm.Invoke(Vars.Frm.RecNodeDelegate, node, Stamped("action92Text", ex.Message), ex.Message, "")
        End Try
        Return userList
    End Function

    ''' <summary>Signs in to the update server with MyHTTPUser; returns the server's answer, "" when
    ''' the server could not be reached.</summary>
    Public Function HTTPAuth() As String
        Try
            Using client As New WebClient
                Dim values As New Specialized.NameValueCollection From {{"login", Vars.MyInfo.MyHTTPUser}, {"password", Vars.MyInfo.MyHTTPPass}}
                sServerResponse = Text.Encoding.UTF8.GetString(client.UploadValues(UpdateServerUrl, "POST", values)).Trim()
            End Using
        Catch ex As Exception
            WriteDump(ex, True)
            sServerResponse = ""
        End Try
        Return sServerResponse
    End Function

    ''' <summary>The packages newer than the installed version, oldest first: version and the
    ''' "?bin=…" query that fetches it. Needs a sign-in first.</summary>
    Public Function GetNewPackages() As SortedList(Of Version, String)
        Dim packages As New SortedList(Of Version, String)
        Using client As New WebClient
            For Each line As String In client.DownloadString(sServerResponse & "&version=" & Vars.MyInfo.MySoftwareVersion).Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim parts As String() = line.Split(";"c)
                packages.Add(New Version(parts(0)), parts(1))
            Next
        End Using
        Return packages
    End Function

    ''' <summary>
    ''' The update job (UpdateFrm's worker thread): installs the packages newer than the installed
    ''' version, oldest first, up to the version that the user picks (all of them in automatic mode).
    ''' </summary>
    Public Sub CheckUpUpdates()
        Dim frm As UpdateFrm = Vars.Frm
        Dim errCount As Integer = Vars.MyInfo.GetErrMsg.Count
        Dim node As TreeNode = frm.Invoke(frm.SubNodeDelegate, Stamped("action59Text", Vars.MyInfo.MySoftwareVersion), "", "")
        Try
            Dim packages As SortedList(Of Version, String) = GetNewPackages()
            If packages.Count = 0 Then
                frm.Invoke(frm.RecNodeDelegate, node, Stamped("action60Text"), "", "")
            Else
                frm.Invoke(frm.RecNodeDelegate, node, Stamped("action61Text", String.Join(", ", packages.Keys)), "", "")
                Dim target As Version = packages.Keys.Last()
                If packages.Count > 1 AndAlso Not Vars.IsAutoMode Then
                    target = frm.Invoke(New Func(Of IList(Of Version), Version)(AddressOf SelectTargetVersion), packages.Keys)
                End If
                If target Is Nothing Then frm.Invoke(frm.RecNodeDelegate, node, Stamped("action62Text"), "", "")
                For Each package As KeyValuePair(Of Version, String) In packages.Where(Function(p) target IsNot Nothing AndAlso p.Key <= target)
                    Dim version As String = package.Key.ToString()
                    Dim packageNode As TreeNode = frm.Invoke(frm.RecNodeDelegate, node, Stamped("action63Text", version), "", package.Value)
                    Dim packagePath As String = Vars.MyInfo.MyUpdateStorePath & "\update_" & version & ".exe"
                    Dim downloaded As Boolean = False
                    Try
                        AddStep(packageNode, "action64Text", packagePath)
                        Using client As New WebClient
                            client.DownloadFile(UpdateServerUrl & package.Value, packagePath)
                        End Using
                        downloaded = True
                    Catch ex As Exception
                        FailStep(packageNode, ex)
                    End Try
                    If Not (downloaded AndAlso InstallPackage(packageNode, packagePath, version)) Then Exit For
                Next
            End If
        Catch ex As Exception
            FailStep(node, ex)
        End Try
        FinishNode(node, errCount)
        If Vars.IsAutoMode AndAlso errCount = Vars.MyInfo.GetErrMsg.Count Then End
    End Sub

    ''' <summary>The /f=PATH job: installs the package file at path with the steps of the update job;
    ''' param is {node, path}.</summary>
    Public Sub InstallInternalUpdates(ByVal param As Object)
        Dim node As TreeNode = param(0)
        Dim packagePath As String = param(1)
        Dim errCount As Integer = Vars.MyInfo.GetErrMsg.Count
        If String.IsNullOrEmpty(packagePath) OrElse Not File.Exists(packagePath) Then
            FailStep(node, New FileNotFoundException(String.Format(GlobalizationClass.GetResourceValue("action76Text"), packagePath), packagePath))
        Else
            InstallPackage(node, packagePath, Regex.Match(Path.GetFileName(packagePath), "\d+\.\d+").Value)
        End If
        FinishNode(node, errCount)
    End Sub

    ''' <summary>Shows the picking dialog on the UI thread: the highest version checked, Nothing on Cancel.</summary>
    Private Function SelectTargetVersion(ByVal versions As IList(Of Version)) As Version
        Using dialog As New SelectionDialog
            For Each version As Version In versions
                dialog.ListView1.Items.Add(version.ToString()).Tag = version
            Next
            If dialog.ShowDialog(Vars.Frm) <> DialogResult.OK Then Return Nothing
            Return dialog.ListView1.CheckedItems.Cast(Of ListViewItem).Max(Function(item) CType(item.Tag, Version))
        End Using
    End Function

    ''' <summary>Adds a step under node; stops the run when the user went back (Vars.IsStopped).</summary>
    Private Sub AddStep(ByVal node As TreeNode, ByVal resourceName As String, ByVal ParamArray args As Object())
        If Vars.IsStopped Then Throw New OperationCanceledException(GlobalizationClass.GetResourceValue("action75Text"))
        Vars.Frm.Invoke(Vars.Frm.RecNodeDelegate, node, Stamped(resourceName, args), "", "")
    End Sub

    ''' <summary>Records a failed step under node and opens the error dialog; a stop by the user is
    ''' only noted.</summary>
    Private Sub FailStep(ByVal node As TreeNode, ByVal ex As Exception)
        If TypeOf ex Is OperationCanceledException Then
            Vars.Frm.Invoke(Vars.Frm.RecNodeDelegate, node, Format(Now, "yyyy.MM.dd HH:mm:ss") & ex.Message, "", "")
        Else
            WriteDump(ex, True)
            Vars.Frm.Invoke(Vars.Frm.RecNodeDelegate, node, Stamped("action74Text", ex.Message), ex.Message, "")
            Vars.Frm.Invoke(New MethodInvoker(AddressOf ShowErrorDialog))
        End If
    End Sub

    Private Sub ShowErrorDialog()
        ErrDlgFrm.Show()
    End Sub

    Private Sub FinishNode(ByVal node As TreeNode, ByVal errCount As Integer)
        Dim succeeded As Boolean = errCount = Vars.MyInfo.GetErrMsg.Count
        Vars.Frm.Invoke(New Action(Of TreeNode, Integer)(AddressOf Vars.Frm.UpdateSubNodeImage), node, If(succeeded, 1, 2))
        Vars.Frm.Invoke(Vars.Frm.UpdateTextDelegate, node, GlobalizationClass.GetResourceValue(If(succeeded, "withoutErrorsText", "withErrorsText")))
    End Sub

    ''' <summary>
    ''' The steps of one package, each a tree entry under node: lock edocs.exe, back up the database to
    ''' before_version.bak, unpack, run the .sql files in name order, copy the other files, keep the
    ''' package as installed_version.exe, unlock. On failure edocs.exe is put back.
    ''' </summary>
    Private Function InstallPackage(ByVal node As TreeNode, ByVal packagePath As String, ByVal version As String) As Boolean
        Dim frm As UpdateFrm = Vars.Frm
        Dim info As MyInfoClass = Vars.MyInfo
        Dim exePath As String = info.MyInstallPath & "\edocs.exe"
        Dim lockedPath As String = info.MyInstallPath & "\edocs.locked"
        Dim tempFolder As String = Environment.GetEnvironmentVariable("TEMP", EnvironmentVariableTarget.Process) & "\update_" & version & "\"
        Dim succeeded As Boolean = False
        Try
            AddStep(node, "action65Text", exePath)
            File.Move(exePath, lockedPath)
            Dim backupPath As String = info.MyBackupPath & "\before_" & version & ".bak"
            AddStep(node, "action66Text", backupPath)
            Using connection As New SqlConnection(ConnectionString())
                connection.Open()
                Using command As New SqlCommand("BACKUP DATABASE @db TO DISK = @path WITH INIT", connection)
                    command.CommandTimeout = 1800
                    command.Parameters.AddWithValue("@db", info.OperativeDB)
                    command.Parameters.AddWithValue("@path", backupPath)
                    command.ExecuteNonQuery()
                End Using
                frm.Invoke(frm.UpdateNameSet, version)
                frm.Invoke(frm.TempPathSet, tempFolder)
                frm.Invoke(frm.ExtractionPathSet, tempFolder)
                AddStep(node, "action67Text", tempFolder)
                Dim rarFile As New Decompressor(packagePath)
                For Each rarEntry As Decompressor.RAREntry In rarFile.RARFiles
                    rarFile.UnPack(rarEntry.FileName, tempFolder)
                Next
                For Each sqlFile As FileInfo In New DirectoryInfo(tempFolder).GetFiles("*.sql").OrderBy(Function(f) f.Name, StringComparer.Ordinal)
                    AddStep(node, "action68Text", sqlFile.Name)
                    Using command As New SqlCommand(File.ReadAllText(sqlFile.FullName), connection)
                        command.CommandTimeout = 1800
                        command.ExecuteNonQuery()
                    End Using
                Next
            End Using
            For Each fi As FileInfo In New DirectoryInfo(tempFolder).GetFiles()
                If fi.Extension.ToLower() <> ".sql" AndAlso fi.Name <> My.Application.Info.AssemblyName & ".exe" Then
                    AddStep(node, "action69Text", fi.Name)
                    File.Copy(fi.FullName, info.MyInstallPath & "\" & fi.Name, True)
                End If
            Next
            Dim keptPath As String = info.MyUpdateStorePath & "\installed_" & version & ".exe"
            AddStep(node, "action70Text", keptPath)
            File.Copy(packagePath, keptPath, True)
            AddStep(node, "action71Text", tempFolder)
            Directory.Delete(tempFolder, True)
            succeeded = True
        Catch ex As Exception
            FailStep(node, ex)
        Finally
            If File.Exists(lockedPath) Then
                frm.Invoke(frm.RecNodeDelegate, node, Stamped("action72Text", exePath), "", "")
                If Not (succeeded AndAlso File.Exists(exePath)) Then File.Copy(lockedPath, exePath, True)
                File.Delete(lockedPath)
            End If
        End Try
        If succeeded Then
            info.MySoftwareVersion = version
            frm.Invoke(frm.RecNodeDelegate, node, Stamped("action73Text", version), "", "")
        End If
        Return succeeded
    End Function

End Module
