' Runs an update from a Windows form and reports each step as a timestamped line in a three-level
' TreeView. StartChildThread first loops until no database users are connected. It then either
' signs in over HTTP and starts IntFunction.CheckUpUpdates, or in force mode starts
' IntFunction.InstallInternalUpdates with the node and IntVersionPath. Code outside the form adds
' nodes and reads or sets the stored paths and update name through the public delegate fields.
' Timer1 compares the shared error list against a count taken just before the worker starts. The
' tree can be saved as a Windows-1251 log file, either to a chosen file or to a timestamped file
' in TEMP.
Option Explicit On
Option Strict Off
Imports RARNET
Imports System.IO

Public Class UpdateFrm

#Region "Variables"
    ''' <summary>
    ''' Number of entries in Vars.MyInfo.GetErrMsg just before the worker thread starts; Timer1_Tick
    ''' treats any count above this as a new error.
    ''' </summary>
    Private errCount As Integer
    ''' <summary>
    ''' Backing store for ExtractionPathGet and ExtractionPathSet; it starts empty until something
    ''' sets it through the delegate.
    ''' </summary>
    Private sExtractionPath As String = ""
    Private sTempPath As String = ""
    ''' <summary>
    ''' Shared, so the in-progress flag belongs to the class, not to one form instance; it is set
    ''' when an update starts and cleared on cancel or go-back.
    ''' </summary>
    Private Shared InProgress As Boolean
    ''' <summary>
    ''' Backing store for UpdateNameGet and UpdateNameSet.
    ''' </summary>
    Private sUpdateName As String = ""
#End Region

#Region "Private methods"
    Private Function WorkLog() As String
        ' The file goes to the process TEMP variable and is named from a 14-digit timestamp down
        ' to the second, so two calls in the same second write to the same file.
        Dim workLogFullPath As String = System.Environment.GetEnvironmentVariable("TEMP", System.EnvironmentVariableTarget.Process) & "\" & Format(Now, "yyyyMMddHHmmss") & ".log"
        Try
            Using fs As New FileStream(workLogFullPath, FileMode.Create, FileAccess.Write)
                Using sw As New StreamWriter(fs, System.Text.Encoding.GetEncoding(1251))
                    Dim logheaderText As String = GlobalizationClass.GetResourceValue("LogHeader2Text")
                    ' The version line combines Major.Minor.Build of this assembly with the
                    ' FilePrivatePart of ixtatec.exe in the application directory.
                    Dim infoVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\ixtatec.exe")
                    Dim bodylogText As String = String.Format(GlobalizationClass.GetResourceValue("LogFileText"), My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & infoVersion.FilePrivatePart)
                    sw.Write(logheaderText & vbNewLine & vbNewLine & bodylogText & vbNewLine & vbNewLine)
                    For Each myNode As TreeNode In TreeView1.Nodes
                        sw.WriteLine(myNode.Text & vbNewLine & myNode.Tag)
                        If myNode.GetNodeCount(False) > 0 Then
                            For Each childNode As TreeNode In myNode.Nodes
                                ' Only tags of second-level nodes are filtered: "?bin=" and
                                ' everything after it up to a double quote is removed, so
                                ' "pkg.zip?bin=xyz" is logged as "pkg.zip". Top-level and
                                ' third-level tags are written unchanged.
                                sw.WriteLine(vbTab & childNode.Text & vbNewLine & System.Text.RegularExpressions.Regex.Replace(childNode.Tag, "\?bin=[^""]+", ""))
                                If childNode.GetNodeCount(False) > 0 Then
                                    For Each subchildNode As TreeNode In childNode.Nodes
                                        sw.WriteLine(vbTab & vbTab & subchildNode.Text & vbNewLine & subchildNode.Tag)
                                    Next
                                End If
                            Next
                        End If
                    Next
                    sw.Flush()
                End Using
                fs.Close()
            End Using
        Catch ex As Exception
            ' On failure the error is dumped, yet the path is still returned, so the caller may
            ' get a path to a partial file or to no file at all.
            IntFunction.WriteDump(ex, True) 'пишем информацию об ошибках (exception) в файл
        End Try
        Return workLogFullPath
    End Function

    Private Sub SetNameOfUpdate(ByVal UpdateName As String)
        sUpdateName = UpdateName
    End Sub

    Private Function GetNameOfUpdate() As String
        Return sUpdateName
    End Function

    Private Function GetPathOfExtraction() As String
        Return sExtractionPath
    End Function

    Private Sub SetPathOfExtraction(ByVal sPath As String)
        sExtractionPath = sPath
    End Sub

    Private Function GetPathOfTemp() As String
        Return sTempPath
    End Function

    Private Sub SetPathOfTemp(ByVal sPath As String)
        sTempPath = sPath
    End Sub

    ''' <summary>
    ''' Adds a top-level step node, expands it and scrolls it into view; the returned node is the
    ''' parent for the AddRecNode entries that follow.
    ''' </summary>
    Private Function AddSubNode(ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
        Dim NewNode As New TreeNode
        With NewNode
            .Text = text
            .ToolTipText = tooltip
            .Tag = tag
        End With
        TreeView1.Nodes.Add(NewNode)
        NewNode.Expand()
        NewNode.EnsureVisible()
        Return NewNode
    End Function

    ''' <summary>
    ''' Adds a detail entry under parentId; index -1 clears all three images, so only
    ''' UpdateSubNodeImage gives it a status picture later.
    ''' </summary>
    Private Function AddRecNode(ByVal parentId As TreeNode, ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
        Dim NewNode As New TreeNode
        With NewNode
            .Text = text
            .ToolTipText = tooltip
            .Tag = tag
            .SelectedImageIndex = -1
            .StateImageIndex = -1
            .ImageIndex = -1
        End With
        parentId.Nodes.Add(NewNode)
        parentId.Expand()
        NewNode.EnsureVisible()
        ' The subscription is removed before it is added, so one double-click runs NodeClickHandler
        ' once however many nodes were added.
        RemoveHandler TreeView1.NodeMouseDoubleClick, AddressOf NodeClickHandler
        AddHandler TreeView1.NodeMouseDoubleClick, AddressOf NodeClickHandler
        Return NewNode
    End Function

    ''' <summary>
    ''' Appends to the node's current text rather than replacing it, so a result such as
    ''' withoutErrorsText becomes a suffix of the timestamped step line.
    ''' </summary>
    Private Sub UpdateSubNodeText(ByVal Node As TreeNode, ByVal text As String)
        With Node
            .Text = .Text & text
        End With
    End Sub
#End Region

#Region "Form events"
    Private Sub UpdateFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Publishes this form in Vars.Frm so other modules can reach it, and routes closing
        ' through IntFunction.ClosingMethod.
        AddHandler Me.FormClosing, AddressOf IntFunction.ClosingMethod
        Vars.Frm = Me
    End Sub

    ''' <summary>
    ''' Holds the worker of the normal branch only; the force branch starts a local thread of the
    ''' same name.
    ''' </summary>
    Private thr As Threading.Thread

    ''' <summary>
    ''' Start develop update in other thread
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartChildThread()
        InProgress = True
        Vars.IsStopped = False
        Dim msgtext As String = String.Empty
        Dim result As DialogResult
        ' Both branches use the same active-user loop and differ in what happens afterwards: the
        ' normal path signs in over HTTP and runs CheckUpUpdates, the force path runs
        ' InstallInternalUpdates on IntVersionPath.
        If Not IsForceMode Then
            '//работаем с MDP update
            Dim node As TreeNode = AddSubNode(Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action50Text"), "", "") 'проверяем наличие подключенных пользователей
            ' Retry repeats the user check. Cancel leaves the loop at the line after it, which
            ' warns the user, clears the flags and returns to WelcomeFrm. An empty result jumps to
            ' NoActiveUsers.
            Do
                msgtext = IntFunction.CheckActiveUsersInDatabase(node)
                If msgtext.Length > 0 Then
                    ' Drops the last two characters before splitting on ';'. For "a; b; " the
                    ' string becomes "a; b", which splits into two parts, so the plural message
                    ' action87Text is shown.
                    msgtext = Mid(msgtext, 1, msgtext.Length - 2)
                    '//сообщение если всего 1 юзер
                    If msgtext.Split(";"c).Length = 1 Then
                        result = MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("action86Text"), msgtext), GlobalizationClass.GetResourceValue("WarningText"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning)
                    Else
                        '//сообщение если пользователей больше 1
                        result = MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("action87Text"), msgtext), GlobalizationClass.GetResourceValue("WarningText"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning)
                    End If
                Else
                    GoTo NoActiveUsers
                End If
            Loop While result = DialogResult.Retry
            MessageBox.Show(GlobalizationClass.GetResourceValue("action88Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            InProgress = False
            Vars.IsStopped = True
            WelcomeFrm.Show()
            Me.Hide()
            Exit Sub
NoActiveUsers:
            AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action51Text"), Vars.MyInfo.MyHTTPUser), "", "")
            AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action52Text"), "", "")
            AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action53Text"), "", "") 'пробуем авторизоваться на HTTP-сервере
            Dim phpresponse As String = IntFunction.HTTPAuth()
            ' Sign-in counts as successful only when the response is longer than the update server's
            ' address; a response of that length or shorter takes the error branch.
            If phpresponse.Length > IntFunction.UpdateServerUrl.Length Then
                AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action54Text"), "", "")
                UpdateSubNodeText(node, GlobalizationClass.GetResourceValue("withoutErrorsText"))
            Else
                ' The raw server response becomes both the tooltip and the tag of this entry, so a
                ' double-click passes it to NodeClickHandler.
                AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action55Text"), IntFunction.sServerResponse, IntFunction.sServerResponse)
                If Vars.MyInfo.GetErrMsg.Count > 0 Then
                    ' When errors are recorded, the tooltip shows only the most recent one, the
                    ' last item in GetErrMsg.
                    AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action56Text"), String.Format(GlobalizationClass.GetResourceValue("action56TooltipText"), Vars.MyInfo.GetErrMsg.Item(Vars.MyInfo.GetErrMsg.Count - 1)), "")
                Else
                    AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action56Text"), "", "")
                End If
                UpdateSubNodeText(node, GlobalizationClass.GetResourceValue("withErrorsText"))
                ' The worker is not started on a failed sign-in; the step line keeps the
                ' withErrorsText suffix, and InProgress is left as it is.
                Exit Sub
            End If
            thr = New Threading.Thread(AddressOf IntFunction.CheckUpUpdates)
            thr.Name = "update thread"
            thr.TrySetApartmentState(Threading.ApartmentState.MTA)
            ' The worker gets the application's culture for both CurrentCulture and
            ' CurrentUICulture, so the resource texts and formats it produces match the form's
            ' language.
            thr.CurrentCulture = System.Windows.Forms.Application.CurrentCulture
            thr.CurrentUICulture = System.Windows.Forms.Application.CurrentCulture
            ' The snapshot and the timer are set before Start, so an error the worker records
            ' right away is still above errCount on the next tick.
            errCount = Vars.MyInfo.GetErrMsg.Count
            Timer1.Enabled = True
            thr.Start()
        Else
            '//работаем с force update
            Dim node As TreeNode = AddSubNode(Format(Now, "yyyy.MM.dd HH:mm:ss") & GlobalizationClass.GetResourceValue("action57Text"), "", "") 'проверяем наличие подключенных пользователей
            Do
                msgtext = IntFunction.CheckActiveUsersInDatabase(node)
                If msgtext.Length > 0 Then
                    msgtext = Mid(msgtext, 1, msgtext.Length - 2)
                    '//сообщение если всего 1 юзер
                    If msgtext.Split(";"c).Length = 1 Then
                        result = MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("action86Text"), msgtext), GlobalizationClass.GetResourceValue("WarningText"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning)
                    Else
                        '//сообщение если пользователей больше 1
                        result = MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("action87Text"), msgtext), GlobalizationClass.GetResourceValue("WarningText"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning)
                    End If
                Else
                    GoTo NoActiveUsersForce
                End If
            Loop While result = DialogResult.Retry
            MessageBox.Show(GlobalizationClass.GetResourceValue("action88Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            InProgress = False
            Vars.IsStopped = True
            WelcomeFrm.Show()
            Me.Hide()
            Exit Sub
NoActiveUsersForce:
            AddRecNode(node, Format(Now, "yyyy.MM.dd HH:mm:ss") & String.Format(GlobalizationClass.GetResourceValue("action58Text"), IntVersionPath), "", "")
            ' This local thr shadows the field, so BtnGoBack_Click, which clears the field, does
            ' not touch this thread.
            Dim thr As New Threading.Thread(AddressOf IntFunction.InstallInternalUpdates)
            thr.Name = "update thread"
            thr.TrySetApartmentState(Threading.ApartmentState.MTA)
            thr.CurrentCulture = System.Windows.Forms.Application.CurrentCulture
            thr.CurrentUICulture = System.Windows.Forms.Application.CurrentCulture
            errCount = Vars.MyInfo.GetErrMsg.Count
            Timer1.Enabled = True
            ' The worker receives a two-item object array: the step node to log under, then the
            ' version path.
            thr.Start(New Object() {node, IntVersionPath})
        End If
    End Sub

    ''' <summary>
    ''' Обновляет метку для ноды в Treeview
    ''' </summary>
    ''' <param name="Node">Нода, для которой задается метка</param>
    ''' <param name="ImageId">ID картинки</param>
    ''' <remarks>0 - токен, 1 - успешная операция, 2 - операция не выполнена</remarks>
    Public Sub UpdateSubNodeImage(ByVal Node As TreeNode, ByVal ImageId As Integer) 'процедура обновления картинок рядом со строчками
        With Node
            .SelectedImageIndex = ImageId
            .StateImageIndex = ImageId
            .ImageIndex = ImageId
        End With
    End Sub

    ''' <summary>
    ''' The tag last opened by a double-click; opening the same tag again in a row is skipped.
    ''' </summary>
    Private lastOpenedTag As String

    Private Sub NodeClickHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        If e.Node.Tag IsNot Nothing AndAlso e.Node.Tag <> lastOpenedTag Then
            Try
                Dim startInfo As New ProcessStartInfo()
                ' The target is the update server address with the node tag appended, for example
                ' UpdateServerUrl & "notes.html".
                startInfo.FileName = IntFunction.UpdateServerUrl & e.Node.Tag
                lastOpenedTag = e.Node.Tag
                System.Diagnostics.Process.Start(startInfo)
            Catch ex As Exception
                IntFunction.WriteDump(ex, True)
                ' If the start fails, the exception is dumped and the form is swapped for the
                ' error dialog.
                Me.Hide()
                ErrDlgFrm.Show()
            End Try
        End If
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns to the welcome form and resets the run state. The tree is emptied, so a later run
    ''' starts with a blank log.
    ''' </summary>
    Private Sub BtnGoBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGoBack.Click
        Me.Hide()
        WelcomeFrm.Show()
        InProgress = False
        Vars.IsStopped = True
        thr = Nothing
        TreeView1.Nodes.Clear()
        Try
            ' The Replace collapses a doubled separator: an install path ending in "\" gives
            ' "...\\edocs.exe", which becomes "...\edocs.exe".
            Dim exePath As String = (Vars.MyInfo.MyInstallPath & "\edocs.exe").Replace("\\", "\")
            ' If edocs.locked is present, it is renamed back to edocs.exe. Every ".exe" in the
            ' path becomes ".locked", so a folder name containing ".exe" changes as well.
            If File.Exists(exePath.Replace(".exe", ".locked")) Then
                File.Move(exePath.Replace(".exe", ".locked"), exePath)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("ExceptionMessage3Text"), ex.Message), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SaveLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveLog.Click
        WriteWorkLog()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Any error added since the worker started hides the form. The timer stays enabled, so it
        ' keeps checking on every tick.
        If (Vars.MyInfo.GetErrMsg.Count > errCount) Then 'Закрываем форму при ошибке
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Writes the same three-level tree as WorkLog, but to a file the user picks, and the header
    ''' uses LogBody2Text with the ProductVersion of ixtatec.exe.
    ''' </summary>
    Private Sub WriteWorkLog()
        ' The version is read from the application directory, as WorkLog does.
        Dim infoVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\ixtatec.exe")
        Using sfd As New SaveFileDialog
            With sfd
                .AddExtension = True
                .DefaultExt = ".log"
                .CheckPathExists = False
                .OverwritePrompt = True
                .SupportMultiDottedExtensions = True
                .Filter = GlobalizationClass.GetResourceValue("LogFileMaskText")
                .RestoreDirectory = True
                .Title = GlobalizationClass.GetResourceValue("BrowseDialog3TitleText")
                .ShowDialog()
                ' This is an ordinary string comparison: a cancelled dialog leaves FileName empty,
                ' so nothing is written.
                If .FileName() > "" Then
                    Using fs As New FileStream(.FileName, FileMode.Create, FileAccess.Write)
                        Using sw As New StreamWriter(fs, System.Text.Encoding.GetEncoding(1251))
                            Dim logheaderText As String = GlobalizationClass.GetResourceValue("LogHeader2Text")
                            Dim bodylogText As String = String.Format(GlobalizationClass.GetResourceValue("LogBody2Text"), infoVersion.ProductVersion)
                            sw.Write(logheaderText & vbNewLine & vbNewLine & bodylogText & vbNewLine & vbNewLine)
                            For Each myNode As TreeNode In TreeView1.Nodes
                                sw.WriteLine(myNode.Text & vbNewLine & myNode.Tag)
                                If myNode.GetNodeCount(False) > 0 Then
                                    For Each childNode As TreeNode In myNode.Nodes
                                        sw.WriteLine(vbTab & childNode.Text & vbNewLine & System.Text.RegularExpressions.Regex.Replace(childNode.Tag, "\?bin=[^""]+", ""))
                                        If childNode.GetNodeCount(False) > 0 Then
                                            For Each subchildNode As TreeNode In childNode.Nodes
                                                sw.WriteLine(vbTab & vbTab & subchildNode.Text & vbNewLine & subchildNode.Tag)
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                            sw.Flush()
                        End Using
                        fs.Close()
                    End Using
                End If
            End With
        End Using
    End Sub

#End Region

#Region "Exported Types"
    ''' <summary>
    ''' Public delegate fields hand private members of the form to code outside it. Each field is
    ''' bound once, when the instance is created.
    ''' </summary>
    Public Delegate Function PrepareWorkLog() As String
    Public WorkLogPrepare As PrepareWorkLog = AddressOf WorkLog
    ''' <summary>
    ''' Chooses the branch in StartChildThread, and when set, makes the Shown event start the run
    ''' automatically.
    ''' </summary>
    Public IsForceMode As Boolean
    ''' <summary>
    ''' Folder or version path used by the force install; it goes into the log line and is passed to
    ''' the worker.
    ''' </summary>
    Public IntVersionPath As String

    Public Delegate Sub SetUpdateName(ByVal UpdateName As String)
    Public UpdateNameSet As SetUpdateName = AddressOf SetNameOfUpdate

    Public Delegate Function GetUpdateName() As String
    Public UpdateNameGet As GetUpdateName = AddressOf GetNameOfUpdate

    Public Delegate Function GetExtractionPath() As String
    Public ExtractionPathGet As GetExtractionPath = AddressOf GetPathOfExtraction

    Public Delegate Sub SetExtractionPath(ByVal sPath As String)
    Public ExtractionPathSet As SetExtractionPath = AddressOf SetPathOfExtraction

    Public Delegate Function GetTempPath() As String
    Public TempPathGet As GetTempPath = AddressOf GetPathOfTemp

    Public Delegate Sub SetTempPath(ByVal sPath As String)
    Public TempPathSet As SetTempPath = AddressOf SetPathOfTemp

    Public Delegate Function AddSubNodeDelegate(ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
    Public SubNodeDelegate As AddSubNodeDelegate = AddressOf AddSubNode

    Public Delegate Function AddRecNodeDelegate(ByVal parentId As TreeNode, ByVal text As String, ByVal tooltip As String, ByVal tag As String) As TreeNode
    Public RecNodeDelegate As AddRecNodeDelegate = AddressOf AddRecNode

    Public Delegate Sub UpdateNodeTextDelegate(ByVal Node As TreeNode, ByVal text As String)
    Public UpdateTextDelegate As UpdateNodeTextDelegate = AddressOf UpdateSubNodeText
#End Region

    Public Sub New()
        InitializeComponent()
        ' Localization runs after InitializeComponent because it needs the controls that call
        ' creates.
        GlobalizationClass.LocalizeForm(Me)
    End Sub

    Private Sub BtnSaveLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSaveLog.Click
        WriteWorkLog()
    End Sub

    Private Sub UpdateFrm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Only force mode starts on display; in normal mode the run begins when something calls
        ' the public StartChildThread.
        If IsForceMode Then StartChildThread()
    End Sub

    Private Sub UpdateFrm_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
    End Sub
End Class
