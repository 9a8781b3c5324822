Imports System.IO
Imports Xunit

Public Class InstallerTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own fresh APPLOG directory
    ''' from NewLogDir.
    ''' </summary>
    Private ReadOnly dir_str As String = NewLogDir()

    ''' <summary>
    ''' The order matches SETTINGS, LICENSE and SCHEDULE in the copy test. Only the license file
    ''' goes to TempPath; the other two go under its Protected subfolder.
    ''' </summary>
    Private ReadOnly targets_str() As String = {
        Common.ProtectedTempPath("Predator_Settings_setup.tmp"),
        Common.TempPath("Predator_License_setup.tmp"),
        Common.ProtectedTempPath("Predator_Schedule_setup.tmp")}

    ''' <summary>
    ''' Clears copies left by an earlier test so that they cannot satisfy the content or absence
    ''' checks. DeleteFile skips files that are not there.
    ''' </summary>
    Sub New()
        For Each path_str As String In targets_str
            Common.DeleteFile(path_str)
        Next
    End Sub

    <Fact>
    Sub Install_CopiesNamedFilesAndTraces()
        Dim names_str() As String = {"SETTINGS", "LICENSE", "SCHEDULE"}
        Dim pairs As New List(Of String)
        For Each name_str As String In names_str
            Dim src_str As String = Path.Combine(dir_str, name_str & ".src")
            File.WriteAllText(src_str, name_str & " contents")
            ' Keys and values alternate, matching the step of 2 that NewInstaller uses to read
            ' them.
            pairs.AddRange({name_str, src_str})
        Next

        NewInstaller(pairs.ToArray()).Install(New Hashtable)

        For i As Integer = 0 To 2
            Assert.Equal(names_str(i) & " contents", File.ReadAllText(targets_str(i)))
        Next
        ' Log lines are a timestamp, a tab and then the message, so only the end of the line is
        ' matched.
        Assert.Contains(LogLines(), Function(line_str) line_str.EndsWith(vbTab & "CInstaller.Install() done"))
    End Sub

    <Fact>
    Sub Install_AbsentOrEmptyParameterCopiesNothing()
        ' SETTINGS is passed as empty, while LICENSE and SCHEDULE are not passed at all. Neither
        ' case should produce a target file.
        NewInstaller("SETTINGS", "").Install(New Hashtable)

        Assert.All(targets_str, Sub(path_str) Assert.False(File.Exists(path_str)))
    End Sub

    <Theory>
    <InlineData("1", New String() {"/RESET", "/START"})>
    <InlineData(Nothing, New String() {"/START"})>
    Sub Commit_RunsAdminProgram(ByVal reset_str As String, ByVal expected_str() As String)
        ' TARGETDIR ends with a separator, as Windows Installer hands it on.
        Dim target_str As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        ' The admin stub appends its switches to this file beside itself. Deleting it first means
        ' only this run's calls are read back.
        Dim record_str As String = Path.Combine(target_str, "PredatorAdmin.log")
        Common.DeleteFile(record_str)
        Dim installer_obj As CInstaller = NewInstaller("TARGETDIR", target_str, "RESET", reset_str)
        Dim state_obj As New Hashtable

        ' One state dictionary is passed to both Install and Commit, in the same way InstallerHost
        ' does.
        installer_obj.Install(state_obj)
        installer_obj.Commit(state_obj)

        Assert.Equal(expected_str, File.ReadAllLines(record_str))
    End Sub

    <Fact>
    Sub Uninstall_ReturnsWhenGuiIsNotRunningAndFreesItsLock()
        NewInstaller().Uninstall(New Hashtable)

        ' A zero-timeout Lock can only succeed here if Uninstall left "PredatorGUI" unheld. The
        ' Unlock frees it again for later tests.
        Dim gui_obj As New CSemaphore("PredatorGUI", 0)
        Assert.True(gui_obj.Lock())
        gui_obj.Unlock()
    End Sub

End Class
