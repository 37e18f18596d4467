Imports System.IO

''' <summary>
''' The settings of the update centre: one field for each name in IntFunction.SettingNames. Saving
''' writes Updates.bb beside the program and updates Vars.MyInfo; leaving returns to the welcome
''' window.
''' </summary>
Public Class SettingsFrm

    Public Sub New()
        InitializeComponent()
        For Each name As String In IntFunction.SettingNames
            TableLayoutPanel1.Controls.Add(New Label With {.Name = "lbl" & name, .AutoSize = True, .Anchor = AnchorStyles.Left})
            TableLayoutPanel1.Controls.Add(New TextBox With {.Name = "txt" & name, .Dock = DockStyle.Fill, .UseSystemPasswordChar = name.EndsWith("Pass")})
        Next
        GlobalizationClass.LocalizeForm(Me)
    End Sub

    ''' <summary>Set while the window is left through Back or Save, which return to the welcome window.</summary>
    Private leaving As Boolean

    ''' <summary>Fills the fields with the current values each time the window opens.</summary>
    Private Sub SettingsFrm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            leaving = False
            For Each name As String In IntFunction.SettingNames
                TableLayoutPanel1.Controls("txt" & name).Text = CallByName(Vars.MyInfo, name, CallType.Get)
            Next
        End If
    End Sub

    ''' <summary>Takes the fields into Vars.MyInfo and writes them to Updates.bb. Empty fields are
    ''' kept: the welcome window refuses to update with them.</summary>
    Friend Sub SaveSettings()
        For Each name As String In IntFunction.SettingNames
            CallByName(Vars.MyInfo, name, CallType.Let, TableLayoutPanel1.Controls("txt" & name).Text)
        Next
        File.WriteAllLines(IntFunction.SettingsFilePath(), IntFunction.SettingNames.Select(Function(name) name & "=" & CStr(CallByName(Vars.MyInfo, name, CallType.Get))))
        Vars.MyInfo.MySoftwareVersion = IntFunction.getAssemblyInfo()
    End Sub

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        SaveSettings()
        GoBack()
    End Sub

    Private Sub BtnGoBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGoBack.Click
        GoBack()
    End Sub

    ''' <summary>Opened modally on the first start, the welcome window shows itself again.</summary>
    Private Sub GoBack()
        leaving = True
        If Me.Modal Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.Hide()
            WelcomeFrm.Show()
        End If
    End Sub

    ''' <summary>Any closing other than leaving asks whether to leave the program.</summary>
    Private Sub SettingsFrm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not leaving Then IntFunction.ClosingMethod(sender, e)
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub
End Class
