Imports System.Data.SqlClient
Imports System.IO
Imports Xunit

''' <summary>Installing updates from the update server (BtnUpdates' job) and one package file (/f=).</summary>
<Collection("stands")>
Public Class UpdateTests

    ''' <summary>
    ''' Checks each trace of an install: the version in edocs.exe and settings, the script's value
    ''' in t_Version, the before_ backup and installed_ copy, no leftover edocs.locked or
    ''' 01_update.sql, and no error.
    ''' </summary>
    Private Shared Sub AssertInstalled(ByVal version As String)
        Assert.Equal(version, IntFunction.getAssemblyInfo())
        Assert.Equal(version, Vars.MyInfo.MySoftwareVersion)
        SqlConnection.ClearAllPools()
        Assert.Equal("script " & version, Stands.Sql("select v from t_Version"))
        Assert.True(File.Exists(Path.Combine(Vars.MyInfo.MyBackupPath, "before_" & version & ".bak")))
        Assert.True(File.Exists(Path.Combine(Vars.MyInfo.MyUpdateStorePath, "installed_" & version & ".exe")))
        Assert.False(File.Exists(Path.Combine(Vars.MyInfo.MyInstallPath, "edocs.locked")))
        Assert.False(File.Exists(Path.Combine(Vars.MyInfo.MyInstallPath, "01_update.sql")))
        Assert.Empty(Vars.MyInfo.GetErrMsg)
    End Sub

    Private Shared Sub AssertFailedWithEdocsInPlace(ByVal jobNode As TreeNode)
        ' A failed job must end with withErrorsText, have opened the error dialog that is closed
        ' here, and leave edocs.exe at 3.3 with no edocs.locked.
        Assert.EndsWith(GlobalizationClass.GetResourceValue("withErrorsText"), jobNode.Text)
        Assert.True(Stands.CloseErrorDialog())
        Assert.Equal("3.3", IntFunction.getAssemblyInfo())
        Assert.False(File.Exists(Path.Combine(Vars.MyInfo.MyInstallPath, "edocs.locked")))
    End Sub

    <Fact>
    Public Sub UpdateInstallsTheNewerPackageFromTheServer()
        Stands.NewSite("3.3")
        Stands.Package(Path.Combine(Stands.ServerFolder, "update_3.4.exe"), "3.4", "update t_Version set v = 'script 3.4'")
        Using frm As New UpdateFrm
            frm.Show()
            frm.StartChildThread()
            ' Child 1 of the job node keeps the download query in Tag. Its first 28 characters,
            ' "?bin=update_3.4.exe&session=", stop just before the session value, which changes
            ' per run.
            Assert.Equal("?bin=update_3.4.exe&session=", Stands.WaitForJob(frm, 1).Nodes(1).Tag.ToString().Substring(0, 28))
        End Using
        AssertInstalled("3.4")
    End Sub

    <Fact>
    Public Sub PackageThatIsNotARarArchiveEndsInTheErrorDialog()
        Stands.NewSite("3.3")
        ' The server lists this file as 3.4, but its content is plain text rather than an archive.
        File.WriteAllText(Path.Combine(Stands.ServerFolder, "update_3.4.exe"), "not an archive")
        Using frm As New UpdateFrm
            frm.Show()
            frm.StartChildThread()
            AssertFailedWithEdocsInPlace(Stands.WaitForJob(frm, 1))
        End Using
    End Sub

    Private Shared Function ForceInstall(ByVal packagePath As String) As UpdateFrm
        ' In force mode, showing the form starts installing the file at IntVersionPath, and its
        ' job is top node 0.
        Dim frm As New UpdateFrm With {.IsForceMode = True, .IntVersionPath = packagePath}
        frm.Show()
        Stands.WaitForJob(frm, 0)
        Return frm
    End Function

    <Fact>
    Public Sub ForcedRunInstallsThePackageFile()
        Dim site As String = Stands.NewSite("3.3")
        ' The package is made in the site folder, not the server folder, and is handed over only
        ' as a file path.
        Using frm As UpdateFrm = ForceInstall(Stands.Package(Path.Combine(site, "update_3.4.exe"), "3.4", "update t_Version set v = 'script 3.4'"))
        End Using
        AssertInstalled("3.4")
    End Sub

    <Fact>
    Public Sub ForcedRunOfAMissingFileEndsInTheErrorDialog()
        Stands.NewSite("3.3")
        ' A path that does not exist must fail the forced job the same way a bad package does,
        ' with edocs.exe left at 3.3.
        Using frm As UpdateFrm = ForceInstall("/no/such/file.exe")
            AssertFailedWithEdocsInPlace(frm.TreeView1.Nodes(0))
        End Using
    End Sub
End Class
