Imports System.IO
Imports Xunit

''' <summary>The program started as its users start it (mono ixtatec.exe under Xvfb, from another folder as a
''' scheduled run is), driven with xdotool.</summary>
<Collection("stands")>
Public Class StartTests

    Private Shared Function StartProgram(ByVal withSettings As Boolean, Optional ByVal version As String = "3.3") As Process
        ' The built net48 output is copied, subfolders included, into an app folder inside a fresh
        ' site.
        Dim output As String = Path.Combine(Stands.RepoRoot, "src", "bin", "Debug", "net48")
        Dim folder As String = Path.Combine(Stands.NewSite(version), "app")
        For Each source As String In Directory.GetFiles(output, "*", SearchOption.AllDirectories)
            ' Cutting output.Length + 1 characters removes the output folder and its separator,
            ' leaving the path relative to it.
            Dim target As String = Path.Combine(folder, source.Substring(output.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(source, target)
        Next
        If withSettings Then
            ' One name=value line is written per SettingNames entry, each value read from
            ' Vars.MyInfo by name through CallByName, so the started program uses the site NewSite
            ' just set up.
            File.WriteAllLines(Path.Combine(folder, "Updates.bb"), IntFunction.SettingNames.Select(Function(name) name & "=" & CStr(CallByName(Vars.MyInfo, name, CallType.Get))))
        End If
        ' The working directory is the site folder, the parent of app, so the program starts from
        ' a folder other than its own, as a scheduled run does.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(folder, "ixtatec.exe") & """") With {.WorkingDirectory = Path.GetDirectoryName(folder), .UseShellExecute = False}
        ' MONO_IOMAP=all makes Mono match file names case-insensitively and accept backslash
        ' paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    Private Shared Function Run(ByVal tool As String, ByVal args As String) As String
        Dim started As Process = Process.Start(New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' All standard output is read before waiting for exit, so a full pipe cannot stall the
        ' tool.
        Run = started.StandardOutput.ReadToEnd()
        started.WaitForExit()
    End Function

    ''' <summary>The ids of the windows whose name holds text; xwininfo reads names in any language.</summary>
    Private Shared Function Windows(ByVal text As String) As String()
        ' Each xwininfo tree line begins with the window id, so the first space-separated field of
        ' each matching line is taken.
        Return Run("xwininfo", "-root -tree").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(line) line.Contains(text)).Select(Function(line) line.Trim().Split(" "c)(0)).ToArray()
    End Function

    ''' <summary>Waits for a window of that name that is not among the known ones (the windows that
    ''' were there before the program started, such as the test host's own forms).</summary>
    Private Shared Function WaitWindow(ByVal name As String, ByVal known As String()) As String
        Dim until As Date = Now.AddSeconds(60)
        Do
            ' Wrapping the name in a space, quotes and a colon matches only a window with exactly
            ' that name, as xwininfo prints it, not a longer name containing it.
            Dim found As String = Windows(" """ & name & """:").Except(known).FirstOrDefault()
            If found IsNot Nothing Then Return found
            ' After 60 seconds the test fails, with the awaited window name as its message.
            Assert.True(Now < until, name)
            Threading.Thread.Sleep(200)
        Loop
    End Function

    Private Shared Sub Click(ByVal window As String)
        ' The pointer moves to 5,5 inside the window and left-clicks there.
        Run("xdotool", "mousemove --window " & window & " 5 5 click 1")
    End Sub

    ''' <summary>With the program started at 3.4, keeps installed_3.3.exe (readme.txt alone) and
    ''' before_3.4.bak, makes failing in the install folder a link that cannot be written, and clicks
    ''' through to the restore of 3.3 in English.</summary>
    Private Shared Sub RestoreWithAFailingFile(ByVal known As String(), ByVal failing As String)
        Dim readme As String = Path.Combine(Vars.MyInfo.MyBackupPath, "readme.txt")
        File.WriteAllText(readme, "3.3")
        ' readme.txt is packed alone into installed_3.3.exe, so restoring 3.3 copies that file
        ' into the install folder.
        Run("python3", String.Join(" ", Path.Combine(Stands.RepoRoot, "..", "shared", "mkrar.py"), Path.Combine(Vars.MyInfo.MyUpdateStorePath, "installed_3.3.exe"), readme))
        Stands.Sql("BACKUP DATABASE [" & Vars.MyInfo.OperativeDB & "] TO DISK = N'" & Vars.MyInfo.MyBackupPath & "\before_3.4.bak'")
        ' The link points into a folder that does not exist, so writing to that name in the
        ' install folder fails.
        Run("ln", "-s /no/such/folder/file " & Path.Combine(Vars.MyInfo.MyInstallPath, failing))
        ' Return alone accepts the language the dialog offers first; the window names awaited
        ' afterwards are English.
        Run("xdotool", "key --window " & WaitWindow("Update Center", known) & " Return")
        Click(WaitWindow("Close", known))
        Threading.Thread.Sleep(2000)
        Click(WaitWindow("Recovery", known))
        Click(WaitWindow("Yes", known))
        Click(WaitWindow("Restore", known))
    End Sub

    <Fact>
    Public Sub RecoveryThatCannotSaveEdocsOrCopyAFileEndsInTheErrorDialog()
        ' "0x" matches every window line, so all windows open before the start are recorded and
        ' ignored by WaitWindow.
        Dim known As String() = Windows("0x")
        Dim program As Process = StartProgram(True, "3.4")
        Dim dialog As String
        Try
            ' The first run fails while saving edocs.bak and is expected to end in the error
            ' dialog, which has a Send button.
            RestoreWithAFailingFile(known, "edocs.bak")
            dialog = WaitWindow("Send", known)
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
        ' The next program's windows can take the same ids once these are gone.
        Do While Windows("0x").Contains(dialog)
            Threading.Thread.Sleep(200)
        Loop
        known = Windows("0x")
        program = StartProgram(True, "3.4")
        Try
            ' The second run fails while copying readme.txt from the package. After a Retry
            ' question, Cancel leads to the error dialog, and edocs.exe must still be at 3.4.
            RestoreWithAFailingFile(known, "readme.txt")
            WaitWindow("Retry", known)
            Click(WaitWindow("Cancel", known))
            WaitWindow("Send", known)
            Assert.Equal("3.4", IntFunction.getAssemblyInfo())
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub StringResourcesOfEveryOfferedLanguageLoad()
        ' An empty result from CheckResources means the strings of each offered language loaded.
        Assert.Empty(CheckUpdateFrm.CheckResources())
    End Sub

    <Fact>
    Public Sub CancelInTheLanguageDialogEndsTheProgram()
        Dim known As String() = Windows("0x")
        Dim program As Process = StartProgram(False)
        Try
            ' Escape cancels the language dialog, and the program must then exit within 30
            ' seconds.
            Run("xdotool", "key --window " & WaitWindow("Update Center", known) & " Escape")
            Assert.True(program.WaitForExit(30000))
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ChosenLanguageShowsTheWelcomeWindowAndLeavingAsksFirst()
        Dim known As String() = Windows("0x")
        Dim program As Process = StartProgram(True)
        Try
            Dim dialog As String = WaitWindow("Update Center", known)
            ' Down then Return selects the second offered language, so the windows awaited next
            ' carry that language's names.
            Run("xdotool", "key --window " & dialog & " Down")
            Run("xdotool", "key --window " & dialog & " Return")
            WaitWindow("Установка обновлений", known)
            WaitWindow("Сборка: 1.0.0", known)
            Threading.Thread.Sleep(2000)
            Click(WaitWindow("Выход", known))
            Dim question As String = WaitWindow("Yes", known)
            ' While the confirmation is open the program must still be running; it exits only
            ' after the confirmation is clicked.
            Assert.False(program.HasExited)
            Click(question)
            Assert.True(program.WaitForExit(30000))
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
    End Sub
End Class
