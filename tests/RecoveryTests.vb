Imports System.Data.SqlClient
Imports System.IO
Imports Xunit

''' <summary>Recovery of an earlier version through RecoveryFrm, the SQL Server and RARNET stand-ins.</summary>
<Collection("stands")>
Public Class RecoveryTests

    ''' <summary>Version 3.4 installed; installed_3.2.exe, installed_3.3.exe, before_3.3.bak (the
    ''' database at 3.2) and before_3.4.bak (at 3.3) kept.</summary>
    Private Shared Function NewRecoveryFrm() As RecoveryFrm
        ' The site starts at 3.4. Each stored package's script sets v to 'script run', so the
        ' later expected "3.2" shows the restored backup, not that script's result.
        Stands.NewSite("3.4")
        For Each version As String In {"3.2", "3.3"}
            Stands.Package(Path.Combine(Vars.MyInfo.MyUpdateStorePath, "installed_" & version & ".exe"), version, "update t_Version set v = 'script run'")
        Next
        Dim versions As String() = {"3.2", "3.3", "3.4"}
        ' Each pass sets t_Version to versions(i) and saves it under the next version's name: i =
        ' 0 writes before_3.3.bak holding 3.2, and i = 1 writes before_3.4.bak holding 3.3.
        For i As Integer = 0 To 1
            Stands.Sql("update t_Version set v = '" & versions(i) & "'")
            Stands.Sql("BACKUP DATABASE [" & Vars.MyInfo.OperativeDB & "] TO DISK = N'" & Vars.MyInfo.MyBackupPath & "\before_" & versions(i + 1) & ".bak'")
        Next
        ' After both backups the database reads 3.4 again, matching the installed edocs.exe.
        Stands.Sql("update t_Version set v = '3.4'")
        Dim frm As New RecoveryFrm
        frm.Show()
        frm.PrepareForRecovery()
        Return frm
    End Function

    <Fact>
    Public Sub RecoveryRestoresTheBackupAndFilesOfTheChosenVersion()
        Using frm As RecoveryFrm = NewRecoveryFrm()
            ' The two stored versions below 3.4 are expected oldest first, so index 0 selects 3.2.
            Assert.Equal({"3.2", "3.3"}, frm.ComboBox1.Items.Cast(Of String)())
            frm.ComboBox1.SelectedIndex = 0
            frm.btnStartRecovery.PerformClick()
            ' The recovery runs on another thread, and the button is enabled again when it ends;
            ' pumping messages lets that thread's Invoke calls on the form complete meanwhile.
            Stands.PumpUntil(Function() frm.btnStartRecovery.Enabled)
            Assert.EndsWith(GlobalizationClass.GetResourceValue("withoutErrorsText"), frm.TreeView1.Nodes(1).Text)
            Assert.StartsWith("recovery_", Path.GetFileName(CStr(frm.Invoke(frm.WorkLogPrepare))))
        End Using
        ' Clearing the pools makes the next query open a new connection instead of reusing one
        ' opened before the restore.
        SqlConnection.ClearAllPools()
        Assert.Equal("3.2", Stands.Sql("select v from t_Version"))
        Assert.Equal("3.2", IntFunction.getAssemblyInfo())
        ' After a successful restore, no working files are left behind: no edocs.bak in the
        ' install folder, no unpacked 01_update.sql, and no installed_3.2 folder under TEMP.
        Assert.False(File.Exists(Path.Combine(Vars.MyInfo.MyInstallPath, "edocs.bak")))
        Assert.False(File.Exists(Path.Combine(Vars.MyInfo.MyInstallPath, "01_update.sql")))
        Assert.False(Directory.Exists(Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "installed_3.2")))
    End Sub

    <Fact>
    Public Sub MissingBackupFileStopsBeforeAnythingChanges()
        Using frm As RecoveryFrm = NewRecoveryFrm()
            ' Index 1 chooses 3.3, whose restore reads before_3.4.bak. With that file deleted, the
            ' run must report action25Text naming the full path.
            File.Delete(Path.Combine(Vars.MyInfo.MyBackupPath, "before_3.4.bak"))
            frm.ComboBox1.SelectedIndex = 1
            frm.btnStartRecovery.PerformClick()
            Stands.PumpUntil(Function() frm.btnStartRecovery.Enabled)
            Dim missing As String = String.Format(GlobalizationClass.GetResourceValue("action25Text"), Vars.MyInfo.MyBackupPath & "\before_3.4.bak")
            Assert.Contains(frm.TreeView1.Nodes(1).Nodes.Cast(Of TreeNode)(), Function(n) n.Text.EndsWith(missing))
        End Using
        ' Both the database and edocs.exe still read 3.4, which shows that nothing changed before
        ' the missing backup was found.
        Assert.Equal("3.4", Stands.Sql("select v from t_Version"))
        Assert.Equal("3.4", IntFunction.getAssemblyInfo())
    End Sub

    <Fact>
    Public Sub VersionsBelowTheInstalledOneAreOfferedInNumberOrder()
        ' Compared as text, "3.10" < "3.11" < "3.9". Expecting {"3.9", "3.10"} therefore checks
        ' numeric ordering and that 3.12, above the installed 3.11, is dropped; the files need no
        ' archive content for listing.
        Stands.NewSite("3.11")
        For Each version As String In {"3.10", "3.9", "3.12"}
            File.WriteAllText(Path.Combine(Vars.MyInfo.MyUpdateStorePath, "installed_" & version & ".exe"), version)
        Next
        Using frm As New RecoveryFrm
            frm.Show()
            frm.PrepareForRecovery()
            Assert.Equal({"3.9", "3.10"}, frm.ComboBox1.Items.Cast(Of String)())
        End Using
    End Sub
End Class
