Imports System.Globalization
Imports System.Reflection
Imports System.Resources

''' <summary>
''' Shown on every start: asks the update server which packages newer than the installed version
''' are available, and shows them or why it could not ask. The user closes it.
''' </summary>
Public Class CheckUpdateFrm

    ''' <summary>Checks that the string resources of each offered culture can be loaded; says which
    ''' are missing and returns their names.</summary>
    Public Shared Function CheckResources() As List(Of String)
        Dim rm As New ResourceManager("ixtatec.ixtatec", GetType(CheckUpdateFrm).Assembly)
        Dim neutral As CultureInfo = CultureInfo.GetCultureInfo(GetType(CheckUpdateFrm).Assembly.GetCustomAttribute(Of NeutralResourcesLanguageAttribute)().CultureName)
        Dim missing As New List(Of String)
        For Each name As String In GlobalizationClass.AddCulturesToTree()
            ' A name that matches no specific culture makes First throw InvalidOperationException,
            ' which the Catch below does not take.
            Dim culture As CultureInfo = CultureInfo.GetCultures(CultureTypes.SpecificCultures).First(Function(c) c.EnglishName = name)
            Try
                ' The neutral language's strings are in the main assembly's invariant set, so only
                ' loading them is tried. If that fails with MissingManifestResourceException, the
                ' Catch adds the name.
                If culture.TwoLetterISOLanguageName = neutral.TwoLetterISOLanguageName Then
                    rm.GetResourceSet(CultureInfo.InvariantCulture, True, False)
                ElseIf rm.GetResourceSet(culture, True, False) Is Nothing AndAlso rm.GetResourceSet(culture.Parent, True, False) Is Nothing Then
                    missing.Add(name)
                End If
            Catch ex As MissingManifestResourceException
                missing.Add(name)
            End Try
        Next
        ' The warning appears only when something is missing; the list is returned either way.
        If missing.Count > 0 Then
            MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("message12Text"), String.Join(", ", missing)), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return missing
    End Function

    Public Sub New()
        InitializeComponent()
        GlobalizationClass.LocalizeForm(Me)
    End Sub

    Private Sub CheckUpdateFrm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        lstUpdates.Items.Clear()
        ' This is the same success test as in the browser window. The sign-in must come first,
        ' because GetNewPackages builds its request from sServerResponse.
        If IntFunction.HTTPAuth().Length <= IntFunction.UpdateServerUrl.Length Then
            Dim reason As String = IntFunction.sServerResponse
            ' An empty answer carries no reason, so the newest recorded error is shown instead.
            ' HTTPAuth adds one when its request throws.
            If reason = "" AndAlso Vars.MyInfo.GetErrMsg.Count > 0 Then reason = Vars.MyInfo.GetErrMsg.Last()
            lblInfo.Text = String.Format(GlobalizationClass.GetResourceValue("message13Text"), reason)
            Exit Sub
        End If
        Try
            Dim packages As SortedList(Of Version, String) = IntFunction.GetNewPackages()
            ' message14Text is used when there is nothing new and message15Text otherwise, both
            ' formatted with the installed version.
            lblInfo.Text = String.Format(GlobalizationClass.GetResourceValue(If(packages.Count = 0, "message14Text", "message15Text")), Vars.MyInfo.MySoftwareVersion)
            ' The SortedList keys ascend by Version, so 5.2 is listed before 5.10, unlike in
            ' string order.
            For Each version As Version In packages.Keys
                lstUpdates.Items.Add(version.ToString())
            Next
        Catch ex As Exception
            ' With record True, the message and dump path go into Vars.MyInfo's error lists.
            IntFunction.WriteDump(ex, True)
            lblInfo.Text = String.Format(GlobalizationClass.GetResourceValue("message13Text"), ex.Message)
        End Try
    End Sub

    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub
End Class
