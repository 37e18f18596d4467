Public Class SelectionDialog

    Private IsLoaded As Boolean = False

    ''' <summary>
    ''' Select button click:
    ''' DialogResult = OK only when something is checked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Select_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Select_Button.Click
        If ListView1.CheckedItems.Count > 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MessageBox.Show(GlobalizationClass.GetResourceValue("message11Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Cancel button click
    ''' DialogResult = Cancel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Enables the button when at least one item is checked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ListView1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListView1.ItemChecked
        ' The button starts disabled in the designer and is enabled only while at least one item
        ' is checked.
        Me.Select_Button.Enabled = (ListView1.CheckedItems.Count > 0)
    End Sub

    Private Sub SelectionDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        IsLoaded = True
    End Sub

    Private Sub SelectionDialog_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = False
        ' Any result other than OK, such as closing from the title bar, becomes Cancel, so callers
        ' only ever see OK or Cancel.
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Sets up the dialog
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' This must run after InitializeComponent, which sets placeholder texts that would
        ' otherwise overwrite the localized ones.
        GlobalizationClass.LocalizeForm(Me)

    End Sub
End Class
