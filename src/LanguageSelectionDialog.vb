Imports System.Globalization

''' <summary>
''' Shown before the welcome window: the user picks one of the languages that
''' GlobalizationClass.AddCulturesToTree offers. OK makes it the application's culture, so that every
''' LocalizeForm and GetResourceValue after it use that language.
''' </summary>
Public Class LanguageSelectionDialog

    Public Sub New()
        InitializeComponent()
        GlobalizationClass.LocalizeForm(Me)
        lstLanguages.Items.AddRange(GlobalizationClass.AddCulturesToTree().ToArray())
        lstLanguages.SelectedIndex = 0
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Application.CurrentCulture = CultureInfo.GetCultures(CultureTypes.SpecificCultures).First(Function(c) c.EnglishName = lstLanguages.SelectedItem.ToString())
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
