' Rolls the installed application back to an earlier version. PrepareForRecovery checks the update
' store and backup folders, fills ComboBox1 with older versions found as installed_*.exe files,
' and logs each step as nodes in TreeView1. Clicking start stores the choice in Shared fields and
' runs the Shared RecoveryMaster on a worker thread, which reaches the form only through Vars.Frm2
' and the public delegate fields passed to Invoke. RecoveryMaster waits until no user row has
' status 3, sets an install executable aside as .bak, restores the database from a
' before_<version>.bak backup, unpacks the chosen installer into a temp folder and copies its
' files into the install path. Success is judged by comparing the error message count with the
' snapshot taken at click time, and Timer1 hides the form as soon as that count grows.
Imports System.Data.SqlClient
Imports System.Threading
Imports RARNET
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions


Public Class RecoveryFrm
    ''' <summary>
    ''' Snapshot of Vars.MyInfo.GetErrMsg.Count taken when recovery starts. Timer1_Tick and the
    ''' Finally in RecoveryMaster compare the live count against it to detect new errors.
    ''' </summary>
    Private errCount As Integer
    ''' <summary>
    ''' These three paths and names are only stored and returned through the public Get/Set delegate
    ''' pairs below; no method in this class reads them itself.
    ''' </summary>
    Private sExtractionPath As String = ""
    Private sTempPath As String = ""
    Private sUpdateName As String = ""

    ''' <summary>
    ''' Each private method below is paired with a public delegate field so the worker thread can
    ''' pass it to Control.Invoke and have it run on the UI thread. ChangeState enables or disables
    ''' the version picker and the start button together.
    ''' </summary>
    Public Delegate Sub ChangeStateMethod(ByVal NewState As Boolean)
    Private Sub ChangeState(ByVal NewState As Boolean)
        ComboBox1.Enabled = NewState
        btnStartRecovery.Enabled = NewState
    End Sub
    Public ChangeStateDelegate As ChangeStateMethod = AddressOf ChangeState
    Public Delegate Sub SetErrTooltipMethod(ByVal message As String)
    ''' <summary>
    ''' Shows the message as an ErrorProvider icon beside ComboBox1; btnStartRecovery_Click clears
    ''' it before each run.
    ''' </summary>
    Private Sub SetTooltip(ByVal message As String)
        ErrorProvider1.SetError(ComboBox1, message)
    End Sub
    Public SetErrTooltipDelegate As SetErrTooltipMethod = AddressOf SetTooltip
    ''' <summary>
    ''' Shared because RecoveryMaster is Shared and runs on its own thread. PrepareForRecovery and
    ''' btnStartRecovery_Click write these before the thread starts, and the worker only reads them.
    ''' </summary>
    Private Shared bWithoutBackup As Boolean
    Private Shared sChosenVersion As String
    ''' <summary>
    ''' Version whose before_&lt;version&gt;.bak file is restored; it is usually not sChosenVersion,
    ''' see btnStartRecovery_Click.
    ''' </summary>
    Private Shared sTargetBackupVersion As String
    Private Shared iChosenIndex As Integer

    Public Delegate Function PrepareWorkLog() As String
    ''' <summary>
    ''' Writes the current tree to %TEMP%\recovery_&lt;yyyyMMddHHmmss&gt;.log in code page 1251 and
    ''' returns that path. On any exception the error goes to IntFunction.WriteDump and the same
    ''' path is still returned.
    ''' </summary>
    Private Function WorkLog() As String
        Dim fn As String = Environment.GetEnvironmentVariable("TEMP", EnvironmentVariableTarget.Process) & "\recovery_" & Format(Now, "yyyyMMddHHmmss") & ".log"
        Try
            Using file As FileStream = New FileStream(fn, FileMode.Create, FileAccess.Write)
                Using fsw As StreamWriter = New StreamWriter(file, Encoding.GetEncoding(1251))
                    Dim HeaderText As String = GlobalizationClass.GetResourceValue("LogHeaderText")
                    Dim AssemblyVersion As FileVersionInfo
                    ' The product version in the header is read from a separate executable in the
                    ' application folder, not from this assembly; if that file is missing,
                    ' GetVersionInfo throws and the Catch below handles it.
                    AssemblyVersion = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\ixtatec.exe")
                    Dim InfoText As String = String.Format(GlobalizationClass.GetResourceValue("LogFileText"), My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, AssemblyVersion.ProductVersion)
                    fsw.Write(HeaderText & vbCrLf & vbCrLf & InfoText & vbCrLf & vbCrLf)

                    ' Walks three levels: root nodes, their children and grandchildren, each
                    ' followed on the next line by its Tag. Children get one tab, grandchildren
                    ' two, and deeper nodes are not written.
                    For Each item As TreeNode In Me.TreeView1.Nodes
                        fsw.WriteLine(item.Text & vbCrLf & item.Tag)
                        If item.GetNodeCount(False) > 0 Then
                            For Each subItem As TreeNode In item.Nodes
                                ' Only second-level tags go through the regex, which drops text
                                ' from '?bin=' up to the next double quote; e.g. the tag
                                ' a?bin=xyz"b becomes a"b.
                                fsw.WriteLine(vbTab & subItem.Text & vbCrLf & Regex.Replace(subItem.Tag, "\?bin=[^""]+", ""))
                                If subItem.GetNodeCount(False) > 0 Then
                                    For Each subsubItem As TreeNode In subItem.Nodes
                                        fsw.WriteLine(vbTab & vbTab & subsubItem.Text & vbCrLf & subsubItem.Tag)
                                    Next
                                End If
                            Next
                        End If
                    Next
                    fsw.Flush()
                End Using
                file.Close()
            End Using
        Catch ex As Exception
            IntFunction.WriteDump(ex, True)
        End Try
        Return fn
    End Function
    Public WorkLogPrepare As PrepareWorkLog = AddressOf WorkLog
    Public Delegate Sub SetUpdateName(ByVal UpdateName As String)
    Private Sub SetNameOfUpdate(ByVal UpdateName As String)
        sUpdateName = UpdateName
    End Sub
    Public UpdateNameSet As SetUpdateName = AddressOf SetNameOfUpdate

    Public Delegate Function GetUpdateName() As String
    Private Function GetNameOfUpdate() As String
        Return sUpdateName
    End Function
    Public UpdateNameGet As GetUpdateName = AddressOf GetNameOfUpdate

    Public Delegate Function GetExtractionPath() As String
    Private Function GetPathOfExtraction() As String
        Return sExtractionPath
    End Function
    Public ExtractionPathGet As GetExtractionPath = AddressOf GetPathOfExtraction

    Public Delegate Sub SetExtractionPath(ByVal sPath As String)
    Private Sub SetPathOfExtraction(ByVal sPath As String)
        sExtractionPath = sPath
    End Sub
    Public ExtractionPathSet As SetExtractionPath = AddressOf SetPathOfExtraction

    Public Delegate Function GetTempPath() As String
    Private Function GetPathOfTemp() As String
        Return sTempPath
    End Function
    Public TempPathGet As GetTempPath = AddressOf GetPathOfTemp

    Public Delegate Sub SetTempPath(ByVal sPath As String)
    Private Sub SetPathOfTemp(ByVal sPath As String)
        sTempPath = sPath
    End Sub
    Public TempPathSet As SetTempPath = AddressOf SetPathOfTemp

    Public Delegate Function AddSubNodeDelegate(ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
    ''' <summary>
    ''' Adds a top-level section node and scrolls it into view. The returned node is the parent for
    ''' later AddRecNode calls, and an empty tag writes a blank line under it in the log.
    ''' </summary>
    Private Function AddSubNode(ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
        Dim myNode As New TreeNode
        With myNode
            .Text = text
            .ToolTipText = tooltip
            .Tag = tag
        End With
        TreeView1.Nodes.Add(myNode)
        myNode.EnsureVisible()
        myNode.Expand()
        Return myNode
    End Function
    Public SubNodeDelegate As AddSubNodeDelegate = AddressOf AddSubNode

    Public Delegate Function AddRecNodeDelegate(ByVal parentId As TreeNode, ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
    ''' <summary>
    ''' Adds one step line under the given section and expands that section so the new line is
    ''' visible.
    ''' </summary>
    Private Function AddRecNode(ByVal parentId As TreeNode, ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
        Dim myNode As New TreeNode
        With myNode
            .Text = text
            .ToolTipText = tooltip
            .Tag = tag
            .SelectedImageIndex = -1
            .StateImageIndex = -1
            .ImageIndex = -1
        End With
        parentId.Nodes.Add(myNode)
        parentId.Expand()
        myNode.EnsureVisible()
        Return myNode
    End Function
    Public RecNodeDelegate As AddRecNodeDelegate = AddressOf AddRecNode

    Public Delegate Sub UpdateNodeTextDelegate(ByVal Node As TreeNode, ByVal text As String)
    ''' <summary>
    ''' Appends rather than replaces, so a status text ends up after the section's timestamped
    ''' title.
    ''' </summary>
    Private Sub UpdateSubNodeText(ByVal Node As TreeNode, ByVal text As String)
        Node.Text += text
    End Sub
    Public UpdateTextDelegate As UpdateNodeTextDelegate = AddressOf UpdateSubNodeText

    ''' <summary>
    ''' Sets the normal, selected and state image indices to the same value so the icon stays the
    ''' same when the node is selected.
    ''' </summary>
    Public Sub UpdateSubNodeImage(ByVal Node As TreeNode, ByVal ImageId As Integer)
        Node.SelectedImageIndex = ImageId
        Node.StateImageIndex = ImageId
        Node.ImageIndex = ImageId
    End Sub

    Private Sub BtnExit_Click(sender As System.Object, e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

    Private Sub BtnGoBack_Click(sender As System.Object, e As System.EventArgs) Handles BtnGoBack.Click
        ' Hides instead of closing, so this form instance and its tree stay alive for the next
        ' PrepareForRecovery call.
        Me.Hide()
        WelcomeFrm.Show()
    End Sub

    Private Sub SaveLog_Click(sender As System.Object, e As System.EventArgs) Handles SaveLog.Click
        WriteWorkLog()
    End Sub

    ''' <summary>
    ''' Polls the error list while recovery runs and hides the form once any message has been added
    ''' since the click snapshot. Nothing in this class disables Timer1 again.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        If Vars.MyInfo.GetErrMsg.Count > errCount Then
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a .log file and writes the same tree dump as WorkLog, but with fixed
    ''' header text instead of resource strings.
    ''' </summary>
    Private Sub WriteWorkLog()
        Using SaveFileDialog1 As New SaveFileDialog
            With SaveFileDialog1
                .AddExtension = True
                .DefaultExt = ".log"
                .CheckPathExists = False
                .OverwritePrompt = True
                .SupportMultiDottedExtensions = True
                .Filter = "Файлы протоколов|*.log"
                .RestoreDirectory = True
                .Title = "Укажите файл для сохранения протокола восстановления"
                SaveFileDialog1.ShowDialog()

                ' Cancelling the dialog leaves FileName empty, and the string comparison is true
                ' only for a non-empty name, so nothing is written then.
                If .FileName > "" Then
                    Using file As New FileStream(SaveFileDialog1.FileName, FileMode.Create, FileAccess.Write)
                        Using fsw As New StreamWriter(file, Encoding.GetEncoding(1251))
                            Dim HeaderText As String = "Протокол Центра управления обновлениями bb update"
                            Dim InfoText As String = "Информация о приложении: " & Environment.NewLine & "Версия сборки Помощника обновления: " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision & Environment.NewLine
                            fsw.Write(HeaderText & vbCrLf & vbCrLf & InfoText & vbCrLf & vbCrLf)

                            For Each item As TreeNode In Me.TreeView1.Nodes
                                fsw.WriteLine(item.Text & vbCrLf & item.Tag)
                                If item.GetNodeCount(False) > 0 Then
                                    For Each subItem As TreeNode In item.Nodes
                                        fsw.WriteLine(vbTab & subItem.Text & vbCrLf & Regex.Replace(subItem.Tag, "\?bin=[^""]+", ""))
                                        If subItem.GetNodeCount(False) > 0 Then
                                            For Each subsubItem As TreeNode In subItem.Nodes
                                                fsw.WriteLine(vbTab & vbTab & subsubItem.Text & vbCrLf & subsubItem.Tag)
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                            fsw.Flush()
                        End Using
                        file.Close()
                    End Using
                End If
            End With
        End Using
    End Sub

    Private Sub BtnSaveLog_Click(sender As System.Object, e As System.EventArgs) Handles BtnSaveLog.Click
        WriteWorkLog()
    End Sub

    ''' <summary>
    ''' Resets the form for a new run and logs each precondition under one section node. It returns
    ''' early with the controls still enabled when the update store folder is missing, and with them
    ''' disabled when the backup folder is missing and the user declines to go on. Vars.Frm2 is set
    ''' only when every check passes.
    ''' </summary>
    Public Sub PrepareForRecovery()
        TreeView1.Nodes.Clear()

        btnStartRecovery.Enabled = True
        ComboBox1.Enabled = True

        ' Reset on each call, because the Shared flag would otherwise carry an earlier Yes answer
        ' into this run.
        bWithoutBackup = False
        ' Removed first, so a window opened again asks the closing question once.
        RemoveHandler Me.FormClosing, AddressOf IntFunction.ClosingMethod
        AddHandler Me.FormClosing, AddressOf IntFunction.ClosingMethod

        Dim Started As TreeNode
        ' Every log line starts with the current time as yyyy.MM.dd HH:mm:ss, followed by a
        ' localized resource text.
        Started = AddSubNode(Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action1Text"), "", "")

        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action2Text"), "", "")
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action3Text"), Vars.MyInfo.MyUpdateStorePath), "", "")
        If Directory.Exists(Vars.MyInfo.MyUpdateStorePath) Then
            AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action4Text"), "", "")
        Else
            AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action5Text"), GlobalizationClass.GetResourceValue("action5TooltipText"), "")
            AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action6Text"), "", "")
            Exit Sub
        End If
        ' Cleared before refilling so repeated calls don't list a version twice.
        ComboBox1.Items.Clear()
        Dim offeredVersions As List(Of String) = New List(Of String)
        ' Only top-level files named installed_*.exe are listed, in version order (3.9 before 3.10).
        ' That order becomes the list order used when picking the backup.
        Dim currentVersion As Version = Nothing
        Version.TryParse(Vars.MyInfo.MySoftwareVersion, currentVersion)
        ' The version is the first digits.digits match in each returned path, so
        ' installed_3.10.exe yields 3.10 and sorts as Version 3.10.
        For Each sFile As String In Directory.GetFiles(Vars.MyInfo.MyUpdateStorePath, "installed_*.exe").OrderBy(Function(f) New Version(Regex.Match(f, "\d+\.\d+").Value))
            Dim sVersion = Regex.Match(sFile, "\d+\.\d+").Value
            ' Only versions lower than the installed one are offered, compared as numbers.
            If currentVersion > New Version(sVersion) Then
                offeredVersions.Add(sVersion)
                ComboBox1.Items.Add(Trim(sVersion))
            End If
        Next
        ' Both counts are logged; they are equal because each offered version is also added to
        ' ComboBox1.
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action7Text"), offeredVersions.Count), "", "")
        If offeredVersions.Count > 0 Then
            ' Preselects the lowest offered version, since the list is in ascending order.
            ComboBox1.SelectedIndex = 0
        End If
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action8Text"), ComboBox1.Items.Count), "", "")
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action9Text"), Vars.MyInfo.MyBackupPath), "", "")
        If Directory.Exists(Vars.MyInfo.MyBackupPath) Then
            AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action10Text"), "", "")
        Else
            AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action11Text"), "", "")
            ' Answering Yes sets bWithoutBackup so the run goes on without a backup file check.
            ' Answering No disables starting the recovery.
            If MessageBox.Show(GlobalizationClass.GetResourceValue("message9Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action12Text"), "", "")
                bWithoutBackup = True
            Else
                btnStartRecovery.Enabled = False
                ComboBox1.Enabled = False
                AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action13Text"), "", "")
                Exit Sub
            End If
        End If
        ' The remaining lines only record install path, installed version, server instance,
        ' database and SQL user in the log.
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action14Text"), Vars.MyInfo.MyInstallPath), "", "")
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action15Text"), Vars.MyInfo.MySoftwareVersion), "", "")
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action16Text"), Vars.MyInfo.MyInstance), "", "")
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action17Text"), Vars.MyInfo.OperativeDB), "", "")
        AddRecNode(Started, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action18Text"), Vars.MyInfo.MySQLUser), "", "")

        ' btnStartRecovery_Click and RecoveryMaster reach the form through this shared reference.
        Vars.Frm2 = Me
    End Sub

    ''' <summary>
    ''' Captures the choice and the error-count snapshot on the UI thread, disables the controls,
    ''' and only then starts RecoveryMaster. The Shared fields must be set before Start because the
    ''' worker reads them without locking.
    ''' </summary>
    Private Sub btnStartRecovery_Click(sender As System.Object, e As System.EventArgs) Handles btnStartRecovery.Click
        Dim tRecovery As Thread = New Thread(AddressOf RecoveryMaster)
        tRecovery.Name = "bb recovery thread"
        tRecovery.TrySetApartmentState(ApartmentState.MTA)
        ' Both cultures are copied from Application.CurrentCulture so culture-dependent formatting
        ' and lookups on the worker use the application's culture.
        tRecovery.CurrentCulture = System.Windows.Forms.Application.CurrentCulture
        tRecovery.CurrentUICulture = System.Windows.Forms.Application.CurrentCulture
        errCount = Vars.MyInfo.GetErrMsg.Count
        Timer1.Enabled = True
        sChosenVersion = ComboBox1.Text
        iChosenIndex = ComboBox1.SelectedIndex
        ' Because the list is ascending, the backup restored is the one named after the next
        ' offered version. With items 3.8, 3.9, 3.10 and 3.9 chosen (index 1), the target is 3.10
        ' and before_3.10.bak is used; choosing 3.10, the last item, falls back to the installed
        ' version string, as does index -1.
        If iChosenIndex < (ComboBox1.Items.Count - 1) And iChosenIndex > -1 Then
            sTargetBackupVersion = ComboBox1.Items(iChosenIndex + 1).ToString
        Else
            sTargetBackupVersion = Vars.MyInfo.MySoftwareVersion
        End If
        Vars.Frm2.ErrorProvider1.Clear()
        Vars.Frm2.ComboBox1.Enabled = False
        Vars.Frm2.btnStartRecovery.Enabled = False

        tRecovery.Start()
    End Sub

    ''' <summary>
    ''' Order of steps: validate the choice, check the backup file, wait for logged-in users, set
    ''' the executable aside, restore the database, unpack the installer, copy its files, delete the
    ''' temp folder, and then report the result in Finally. Every UI change goes through
    ''' Vars.Frm2.Invoke with a delegate field.
    ''' </summary>
    Public Shared Sub RecoveryMaster()
        Dim recoveryNode As TreeNode = New TreeNode
        ' iChosenIndex is -1 when nothing is selected. The controls disabled on click are enabled
        ' again before returning.
        If iChosenIndex = -1 Or Not Regex.Match(sChosenVersion, "\d+\.\d+").Success Then
            Vars.Frm2.Invoke(Vars.Frm2.SetErrTooltipDelegate, GlobalizationClass.GetResourceValue("action19Text"))
            Vars.Frm2.Invoke(Vars.Frm2.ChangeStateDelegate, True)
            Exit Sub
        End If
        ' Invoke returns Object; it is assigned back to recoveryNode so each later step is added
        ' under this section, replacing the node created on the first line.
        recoveryNode = Vars.Frm2.Invoke(Vars.Frm2.SubNodeDelegate, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action20Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")
        Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action21Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")
        Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action22Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")

        ' bWithoutBackup is true only when the backup folder was missing and the user chose to
        ' continue, and then the backup file is not checked here.
        If bWithoutBackup = True Then
            Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action23Text"), "", "")
        Else
            ' Built the same way as bkfilepath before the restore, e.g.
            ' MyBackupPath\before_3.10.bak, so the file checked here is the file restored later.
            Dim bkFilename = Vars.MyInfo.MyBackupPath & "\before_" & Regex.Match(sTargetBackupVersion, "\d+\.\d+").Value & ".bak"
            If File.Exists(bkFilename) Then
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action24Text"), bkFilename), "", "")
            Else
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action25Text"), bkFilename), GlobalizationClass.GetResourceValue("action25TooltipText"), "")
                Vars.Frm2.Invoke(Vars.Frm2.ChangeStateDelegate, True)
                Exit Sub
            End If
        End If

        Try
            ' All database work shares this one connection, built from
            ' IntFunction.ConnectionString.
            Using sqlConnection1 As New SqlConnection(IntFunction.ConnectionString())

                sqlConnection1.Open()
                ' Closing brackets in the database name are doubled so it stays one bracketed
                ' identifier, e.g. a]b becomes [a]]b].
                Using useCommand As New SqlCommand(String.Format("USE [{0}]", Vars.MyInfo.OperativeDB.Replace("]", "]]")), sqlConnection1)
                    useCommand.ExecuteNonQuery()
                    useCommand.Dispose()
                End Using

                Dim userList As String
                ' Repeats until the query finds no logins with f_LoginStatus = 3. Retry runs it
                ' again; Cancel throws, which skips the rest of the outer Try and goes to the
                ' outer Catch and Finally.
                Do
                    Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action26Text"), "", "")
                    userList = ""
                    Using usersCommand As New SqlCommand("select f_Login from t_Users where f_LoginStatus=3", sqlConnection1)
                        Using myReader As SqlDataReader = usersCommand.ExecuteReader()
                            Do While myReader.Read
                                userList &= myReader(0) & "; "
                            Loop
                            myReader.Close()
                        End Using
                    End Using
                    If userList.Length > 0 Then
                        Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action27Text"), "", "")

                        ' Drops the '; ' added after the last login, e.g. 'ann; bob; ' becomes
                        ' 'ann; bob'.
                        userList = Mid(userList, 1, userList.Length - 2)
                        Dim result As DialogResult
                        ' One element after splitting on ';' means exactly one login and picks the
                        ' singular text; 'ann; bob' splits into two and picks action28bText.
                        If userList.Split(";").Length = 1 Then
                            result = MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("action28aText"), userList), GlobalizationClass.GetResourceValue("WarningText"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation)
                        Else
                            result = MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("action28bText"), userList), GlobalizationClass.GetResourceValue("WarningText"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation)

                        End If

                        If result = DialogResult.Retry Then
                        Else
                            Throw New Exception(GlobalizationClass.GetResourceValue("Exception1MessageText"))
                        End If

                    Else
                        Exit Do
                    End If
                Loop

                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action29Text"), "", "")
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action30Text"), "", "")

                ' The executable is copied to .bak and then deleted before the restore; the outer
                ' Finally later deletes the .bak or moves it back, depending on whether errors
                ' were recorded.
                Try
                    IO.File.Copy(Vars.MyInfo.MyInstallPath & "\edocs.exe", Vars.MyInfo.MyInstallPath & "\edocs.bak", True)
                    IO.File.Delete(Vars.MyInfo.MyInstallPath & "\edocs.exe")
                    Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action31Text"), "", "")
                Catch ex As System.Exception
                    Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action32Text"), ex.Message.Replace(vbCrLf, "")), String.Format(GlobalizationClass.GetResourceValue("action32Text"), ex.Message.Replace(vbCrLf, "")), "")
                    IntFunction.WriteDump(ex, True)
                    ErrDlgFrm.ShowDialog()
                    Vars.Frm2.Invoke(Vars.Frm2.ChangeStateDelegate, True)
                    ' The error dialog ends the program (Send and Exit call End). Like every Exit Sub
                    ' inside the outer Try, this one would still run the outer Finally.
                    Exit Sub
                End Try

                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action33Text"), "", "")
                Dim bkfilepath As String = Vars.MyInfo.MyBackupPath & "\before_" & Regex.Match(sTargetBackupVersion, "\d+\.\d+").Value & ".bak"

                ' USE master first moves this connection off the target database, since SQL Server
                ' can't restore a database the issuing connection is using. REPLACE overwrites the
                ' existing database, STATS = 10 reports progress every 10 percent, and single
                ' quotes in the path are doubled for the N'...' literal.
                Dim bkQueryString As String = String.Format("USE master RESTORE DATABASE [{0}] FROM  DISK = N'{1}' WITH  FILE = 1,  KEEP_REPLICATION,  NOUNLOAD,  REPLACE,  STATS = 10", Vars.MyInfo.OperativeDB.Replace("]", "]]"), bkfilepath.Replace("'", "''"))
                Using restoreCommand As New SqlCommand(bkQueryString, sqlConnection1)
                    Try
                        ' 1800 seconds gives the restore up to 30 minutes before the command times
                        ' out.
                        restoreCommand.CommandTimeout = 1800
                        restoreCommand.Prepare()
                        restoreCommand.ExecuteNonQuery()
                        restoreCommand.Dispose()
                        Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action34Text"), "", "")
                        Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action35Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")
                    Catch ex As System.Exception
                        IntFunction.WriteDump(ex, True)
                        Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action36Text"), ex.Message.Replace(vbCrLf, "")), String.Format(GlobalizationClass.GetResourceValue("action36Text"), ex.Message.Replace(vbCrLf, "")), "")
                        MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("message10Text"), ex.Message), GlobalizationClass.GetResourceValue("WarningText"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' Exit Sub here still runs this Try's Finally and then the outer Finally,
                        ' so the result is reported there.
                        sqlConnection1.Close()
                        sqlConnection1.Dispose()
                        SqlConnection.ClearAllPools()
                        Exit Sub

                    Finally
                        ' Closing in Finally ends the connection right after the restore, whether
                        ' or not it succeeded, and ClearAllPools drops pooled connections to the
                        ' server.
                        sqlConnection1.Close()
                        sqlConnection1.Dispose()
                        SqlConnection.ClearAllPools()
                    End Try
                End Using

            End Using

            ' The installer for the chosen version, e.g. MyUpdateStorePath\installed_3.9.exe.
            Dim UpdateFilename As String = Vars.MyInfo.MyUpdateStorePath & "\installed_" & Regex.Match(sChosenVersion, "\d+\.\d+").Value & ".exe"

            ' The temp folder is named after the installer without its extension: TEMP set to
            ' C:\Tmp\ and installed_3.9.exe give C:\Tmp\\installed_3.9\, which the next line
            ' collapses to C:\Tmp\installed_3.9\.
            Dim TempFolder As String = Environment.GetEnvironmentVariable("TEMP", EnvironmentVariableTarget.Process) & "\" & New IO.FileInfo(UpdateFilename).Name.Replace(New IO.FileInfo(UpdateFilename).Extension, "") & "\"
            TempFolder = TempFolder.Replace("\\", "\")
            Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action37Text"), TempFolder), "", "")
            Try
                ' Unpacks every archive entry into TempFolder. A failure is logged and reported,
                ' but the run still goes on to the copy step with whatever was extracted.
                Dim rarFile As Decompressor = New Decompressor(UpdateFilename)
                Dim rarEntry As Decompressor.RAREntry
                Console.WriteLine("extracting...")
                'extract all the files  
                For Each rarEntry In rarFile.RARFiles
                    rarFile.UnPack(rarEntry.FileName, TempFolder)
                Next rarEntry
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action38Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")
            Catch ex As Exception
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action39Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value, ex.Message.Replace(vbCrLf, "")), "", "")
                IntFunction.WriteDump(ex, True)
                ErrDlgFrm.ShowDialog()
            End Try

            Dim errPassCount As Integer = 0
            Dim filename As String = ""
            Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action40Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")
            ' An IOException lets the user retry, which starts the copy again from the first file.
            ' Cancelling restores edocs.exe and opens the error dialog. Any other error ends the copy
            ' loop and moves on to cleanup.
            Do While True
                Try
                    Dim dir As New IO.DirectoryInfo(TempFolder)
                    ' Only top-level files are copied, since GetFiles is not recursive. Files
                    ' whose extension contains 'sql' and the file named after this application's
                    ' assembly plus .exe are skipped; each other file overwrites the same name in
                    ' MyInstallPath.
                    For Each fi As IO.FileInfo In dir.GetFiles()
                        If Not fi.Extension.IndexOf("sql") > -1 AndAlso fi.Name <> My.Application.Info.AssemblyName & ".exe" Then
                            ' Kept outside the copy so the IOException message can name the file
                            ' that failed.
                            filename = fi.Name
                            Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action41Text"), filename), "", "")

                            IO.File.Copy(fi.FullName, Vars.MyInfo.MyInstallPath & "\" & fi.Name, True)
                            Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action42Text"), filename), "", "")

                        End If
                    Next
                    Exit Do
                Catch ex As IOException
                    ' Retry calls GetFiles again and copies from the first file, so files already
                    ' copied are copied again. After Cancel, Exit Sub still runs the outer
                    ' Finally.
                    If MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("Exception2MessageText"), filename, ex.Message.Replace(vbCrLf, "")), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Retry Then
                        Continue Do
                    Else
                        Vars.Frm2.Invoke(Vars.Frm2.UpdateTextDelegate, recoveryNode, GlobalizationClass.GetResourceValue("action43Text"))
                        IO.File.Move(Vars.MyInfo.MyInstallPath & "\edocs.bak", Vars.MyInfo.MyInstallPath & "\edocs.exe")
                        IntFunction.WriteDump(ex, True)
                        ErrDlgFrm.ShowDialog()
                        Exit Sub
                    End If
                Catch ex2 As Exception
                    IntFunction.WriteDump(ex2, True)
                    Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action44Text"), ex2.Message), String.Format(GlobalizationClass.GetResourceValue("action44Text"), ex2.Message.Replace(vbCrLf, "")), "")
                    ErrDlgFrm.Show()
                    Exit Do
                End Try
            Loop
            Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action45Text"), "", "")

            Try
                ' Deletes the temp folder and everything in it; a failure is only logged and
                ' dumped.
                Directory.Delete(TempFolder, True)
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action46Text"), "", "")
            Catch exd As Exception
                IntFunction.WriteDump(exd, True)
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action47Text"), exd.Message), String.Format(GlobalizationClass.GetResourceValue("action47Text"), exd.Message), "")
            End Try

        Catch ex As Exception
            IntFunction.WriteDump(ex, True)
            ErrDlgFrm.ShowDialog()
        Finally
            ' Success means no error message was added since the click snapshot; then the .bak is
            ' deleted, otherwise it is moved back to the executable name. This block runs on every
            ' exit from the Try, including the Exit Sub paths inside it.
            If Vars.Frm2.errCount = Vars.MyInfo.GetErrMsg.Count Then
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action48Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")
                Vars.Frm2.Invoke(Vars.Frm2.UpdateTextDelegate, recoveryNode, GlobalizationClass.GetResourceValue("withoutErrorsText"))
                IO.File.Delete(Vars.MyInfo.MyInstallPath & "\edocs.bak")
            Else
                Vars.Frm2.Invoke(Vars.Frm2.RecNodeDelegate, recoveryNode, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action49Text"), Regex.Match(sChosenVersion, "\d+\.\d+").Value), "", "")
                Vars.Frm2.Invoke(Vars.Frm2.UpdateTextDelegate, recoveryNode, GlobalizationClass.GetResourceValue("withErrorsText"))
                IO.File.Move(Vars.MyInfo.MyInstallPath & "\edocs.bak", Vars.MyInfo.MyInstallPath & "\edocs.exe")
            End If
            ' Pools are cleared again because the restore's Finally does not run when an earlier
            ' step threw, e.g. when the user check was cancelled.
            SqlConnection.ClearAllPools()
        End Try

        ' Re-enables the picker and the start button after a run that reaches the end. The Exit
        ' Sub paths inside the Try skip this line unless they call ChangeStateDelegate themselves.
        Vars.Frm2.Invoke(Vars.Frm2.ChangeStateDelegate, True)
    End Sub
    Public Sub New()
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' Добавьте все инициализирующие вызовы после вызова InitializeComponent().
        GlobalizationClass.LocalizeForm(Me)
    End Sub
End Class
