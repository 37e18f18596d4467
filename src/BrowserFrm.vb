''' <summary>
''' The personal cabinet: signs in to the update server and shows the signed-in address.
''' </summary>
Public Class BrowserFrm

    Public Sub New()
        InitializeComponent()
        ' Localizes the designer texts before the handler is attached, so the window appears in
        ' the language the user picked.
        GlobalizationClass.LocalizeForm(Me)
        ' Every close, including BtnExit's Me.Close, goes through ClosingMethod, which ends the
        ' whole program on Yes or cancels the close.
        AddHandler Me.FormClosing, AddressOf IntFunction.ClosingMethod
    End Sub

    Private Sub BrowserFrm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' HTTPAuth stores the server's answer in sServerResponse. The sign-in counts as successful
        ' only if that answer is longer than the URL constant, and the answer is then the address
        ' opened. An unreachable server gives "" and fails the test.
        If IntFunction.HTTPAuth().Length > IntFunction.UpdateServerUrl.Length Then
            WebBrowser1.Navigate(IntFunction.sServerResponse)
        Else
            MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("message13Text"), IntFunction.sServerResponse), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub BtnGoBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGoBack.Click
        ' Hiding instead of closing raises no FormClosing, so the exit question is not asked.
        Me.Hide()
        WelcomeFrm.Show()
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub
End Class
