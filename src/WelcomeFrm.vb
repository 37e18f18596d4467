' Start screen of the program, which initializes shared helpers and asks for a language before the
' form is shown, exiting if none is chosen. On load it shows the product version and quits for
' non-administrators. It opens settings first when Updates.bb is absent, shows CheckUpdateFrm, and
' then handles command-line switches. Buttons placed directly on the form share one click handler
' that dispatches on the sender's name, plus hover handlers that swap images. The updates button
' and the /f= switch both require paths, SQL settings and assembly info in Vars.MyInfo before
' UpdateFrm opens.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices

Public Class WelcomeFrm

    Private Sub WelcomeFrm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Проверим версию сборки
        Dim fileVersion As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\ixtatec.exe")
        Dim ctrl, arg
        ' Appended, so the label's designer text acts as a prefix to the version.
        lblVersion.Text &= fileVersion.ProductVersion
        'Проверяем права пользователя
        If My.User.IsInRole(BuiltInRole.Administrator) = False Then
            ' End terminates the whole process, so nothing below runs for a non-administrator.
            MessageBox.Show(GlobalizationClass.GetResourceValue("warningMessage1Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If

        AddHandler FormClosing, AddressOf IntFunction.ClosingMethod
        ' Only direct children are scanned, so buttons inside containers get none of these
        ' handlers.
        For Each ctrl In Me.Controls
            If TypeOf ctrl Is Button Then
                AddHandler DirectCast(ctrl, Button).Click, AddressOf LinkClickedHandler
                AddHandler DirectCast(ctrl, Button).MouseMove, AddressOf MouseMoveHandler
                AddHandler DirectCast(ctrl, Button).MouseLeave, AddressOf MouseLeaveHandler
            End If
        Next

        ' ShowDialog is modal, so loading pauses until settings are closed, and then the form is
        ' shown again.
        If Not System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Updates.bb") Then
            Me.Hide()
            SettingsFrm.ShowDialog()
            Me.Show()
        End If

        CheckUpdateFrm.Show()

        If My.Application.CommandLineArgs.Count > 0 Then
            For Each arg In My.Application.CommandLineArgs
                ' Switches are matched case-insensitively, so "/F=" works too.
                If arg.ToString.ToLower.StartsWith("/f=") Then
                    If Vars.MyInfo.MyBackupPath = "" Or Vars.MyInfo.MyInstallPath = "" Or Vars.MyInfo.MyUpdateStorePath = "" Or IntFunction.getAssemblyInfo() = "" Then
                        MessageBox.Show(GlobalizationClass.GetResourceValue("warningMessage2Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    If Vars.MyInfo.MyInstance = "" Or Vars.MyInfo.MySQLUser = "" Or Vars.MyInfo.MySQLPass = "" Or Vars.MyInfo.OperativeDB = "" Then
                        MessageBox.Show(GlobalizationClass.GetResourceValue("warningMessage3Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ElseIf IntFunction.getAssemblyInfo() = "" Then
                        MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("warningMessage4Text"), Vars.MyInfo.MyInstallPath), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        Me.Hide()
                        ' Only the second piece is kept: "/f=C:\v=2" yields "C:\v", and a bare
                        ' "/f=" yields an empty string.
                        UpdateFrm.IntVersionPath = arg.ToString.Split("="c)(1)
                        UpdateFrm.IsForceMode = True
                        UpdateFrm.Show()
                    End If

                ElseIf arg.ToString.ToLower.StartsWith("/a") Then
                    ' Any argument starting with "/a" matches; it reuses the updates-button path,
                    ' including its checks and pressed image.
                    Vars.IsAutoMode = True
                    LinkClickedHandler(BtnUpdates, New EventArgs)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' sender's image, name and tag are accessed late-bound, so the sender must expose these
    ''' members.
    ''' </summary>
    Private Sub LinkClickedHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The pressed image is set before dispatch, so it stays even when a check below fails.
        sender.image = My.Resources._12button_pressed
        Select Case sender.name
            Case BtnPersCab.Name
                Me.Hide()
                BrowserFrm.Show()

            Case BtnUpdates.Name
                ' An empty value in any of the four fields aborts with a warning.
                If Vars.MyInfo.MyBackupPath = "" Or Vars.MyInfo.MyInstallPath = "" Or Vars.MyInfo.MyUpdateStorePath = "" Or IntFunction.getAssemblyInfo() = "" Then
                    MessageBox.Show(GlobalizationClass.GetResourceValue("warningMessage2Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' After these warnings the welcome form stays visible, and the user can retry.
                If Vars.MyInfo.MyInstance = "" Or Vars.MyInfo.MySQLUser = "" Or Vars.MyInfo.MySQLPass = "" Or Vars.MyInfo.OperativeDB = "" Then
                    MessageBox.Show(GlobalizationClass.GetResourceValue("warningMessage3Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ElseIf IntFunction.getAssemblyInfo() = "" Then
                    MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("warningMessage4Text"), Vars.MyInfo.MyInstallPath), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    Me.Hide()
                    UpdateFrm.Show()
                    ' Called after Show, so the update window is visible before its work starts.
                    UpdateFrm.StartChildThread()
                End If

            Case BtnSite.Name
                Try
                    Dim processStartInfo As New System.Diagnostics.ProcessStartInfo
                    With processStartInfo
                        ' The button's Tag holds the target that Process.Start opens.
                        .FileName = sender.tag
                    End With

                    System.Diagnostics.Process.Start(processStartInfo)
                Catch ex As Exception
                    ' On failure the error is dumped and the error dialog replaces this form.
                    IntFunction.WriteDump(ex, True)
                    Me.Hide()
                    ErrDlgFrm.Show()
                End Try


            Case btnSettings.Name
                Me.Hide()
                SettingsFrm.Show()

            Case btnRecovery.Name
                If IntFunction.getAssemblyInfo() = "" Then
                    MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("warningMessage4Text"), Vars.MyInfo.MyInstallPath), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    ' Recovery proceeds only when the user answers Yes.
                    If MessageBox.Show(GlobalizationClass.GetResourceValue("warningMessage5Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                        Me.Hide()
                        RecoveryFrm.Show()
                        RecoveryFrm.PrepareForRecovery()
                    End If
                End If


            Case BtnExit.Name
                ' Close raises FormClosing, which runs the ClosingMethod attached in Load.
                Me.Close()

        End Select

    End Sub

    Private Sub MouseMoveHandler(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Hover image; MouseLeave restores the default.
        sender.Image = My.Resources._12button_over
    End Sub

    Private Sub MouseLeaveHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        sender.Image = My.Resources._12button_default
    End Sub

    ''' <summary>
    ''' Helpers and resources are prepared before the language dialog, and cancelling it ends the
    ''' process.
    ''' </summary>
    Sub New()
        InitializeComponent()
        IntFunction.Initialize()
        CheckUpdateFrm.CheckResources()
        Using selectLanguage As New LanguageSelectionDialog()
            If (selectLanguage.ShowDialog() <> System.Windows.Forms.DialogResult.OK) Then 'If No language was selected, don't bother running the form
                End
            Else
                ' Runs after InitializeComponent so that the controls exist to be localized.
                GlobalizationClass.LocalizeForm(Me)
            End If
        End Using
    End Sub

End Class
