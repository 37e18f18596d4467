Imports System.IO
Imports Xunit

<Collection("stands")>
Public Class SettingsTests

    <Fact>
    Public Sub SavedSettingsAreReadByTheNextStart()
        Dim site As String = Stands.NewSite("3.3")
        Using frm As New SettingsFrm
            frm.Show()
            Assert.Equal(Vars.MyInfo.MyInstallPath, frm.TableLayoutPanel1.Controls("txtMyInstallPath").Text)
            ' This changes the database name and empties the HTTP password, so the reload must
            ' return "" for a saved empty value.
            frm.TableLayoutPanel1.Controls("txtOperativeDB").Text = "other"
            frm.TableLayoutPanel1.Controls("txtMyHTTPPass").Text = ""
            frm.SaveSettings()
        End Using
        Try
            ' A new MyInfoClass discards the values NewSite set, so what Initialize fills in comes
            ' back from the saved settings.
            Vars.MyInfo = New MyInfoClass
            IntFunction.Initialize()
            Assert.Equal(Path.Combine(site, "install"), Vars.MyInfo.MyInstallPath)
            Assert.Equal("other", Vars.MyInfo.OperativeDB)
            Assert.Equal("", Vars.MyInfo.MyHTTPPass)
            Assert.Equal("3.3", Vars.MyInfo.MySoftwareVersion)
        Finally
            ' The settings file is deleted even when an assertion fails, so later tests do not
            ' start from these settings.
            File.Delete(IntFunction.SettingsFilePath())
        End Try
    End Sub
End Class
