Imports System.IO
Imports Xunit

''' <summary>Sign-in and the list of packages through the update-server stand-in.</summary>
<Collection("stands")>
Public Class UpdateServerTests

    <Fact>
    Public Sub SignInThenCheckUpdateFrmListsNewerPackages()
        Dim site As String = Stands.NewSite("3.3")
        ' With 3.3 installed, 3.2 is older and must be left out, and 3.10 must come after 3.4,
        ' which comparing as text would not give.
        For Each version As String In {"3.2", "3.4", "3.10"}
            File.WriteAllText(Path.Combine(Stands.ServerFolder, "update_" & version & ".exe"), version)
        Next
        Using frm As New CheckUpdateFrm
            frm.Show()
            ' The list is complete once lblInfo gets text, so messages are pumped until then.
            Stands.PumpUntil(Function() frm.lblInfo.Text <> "")
            Assert.Equal({"3.4", "3.10"}, frm.lstUpdates.Items.Cast(Of String)())
        End Using
        ' A successful sign-in leaves sServerResponse holding the update server URL followed by
        ' ?session=.
        Assert.StartsWith(IntFunction.UpdateServerUrl & "?session=", IntFunction.sServerResponse)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedWithTheServersAnswer()
        Stands.NewSite("3.3")
        Vars.MyInfo.MyHTTPPass = "wrong"
        ' The server's refusal text is returned, and sServerResponse is no longer than the bare
        ' URL, so no session was appended.
        Assert.Equal("Access denied", IntFunction.HTTPAuth())
        Assert.True(IntFunction.sServerResponse.Length <= IntFunction.UpdateServerUrl.Length)
    End Sub
End Class
