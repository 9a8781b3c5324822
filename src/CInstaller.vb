' Installer component that setup runs through its custom actions, reading its inputs from
' Context.Parameters via CustomActionData. Install copies optional user-supplied settings, license
' and schedule files into fixed temporary paths. Commit refuses to go on when a 32-bit package
' runs on 64-bit Windows, and otherwise launches the admin executable with /RESET and /START.
' Uninstall blocks until the named "PredatorGUI" semaphore can be taken.
Imports System.ComponentModel
Imports System.IO
Imports System.Configuration.Install
Imports System.Collections

<RunInstaller(True)>  _
Public Class CInstaller
    Inherits System.Configuration.Install.Installer

    ' Constructor to initialize component
    '
    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' This creates the marker file in the log directory, so every TraceWriter.Write is logged
        ' from here on, including in later runs of this assembly until the file is deleted.
        TraceWriter.ForceTraceWrite = True

    End Sub

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        TraceWriter.Write("CInstaller.Install()")

        Common.CreateDirectories(Common.FileOwner.System, Nothing)

        Dim path_str As String = Me.CustomActionData("SETTINGS")
        ' Len of Nothing is 0, so a missing parameter and an empty one both skip the copy.
        If Len(path_str) > 0 Then
            copy_user_specified_file(path_str, Common.ProtectedTempPath("Predator_Settings_setup.tmp"))
        End If

        path_str = Me.CustomActionData("LICENSE")
        If Len(path_str) > 0 Then
            copy_user_specified_file(path_str, Common.TempPath("Predator_License_setup.tmp"))
        End If

        path_str = Me.CustomActionData("SCHEDULE")
        If Len(path_str) > 0 Then
            copy_user_specified_file(path_str, Common.ProtectedTempPath("Predator_Schedule_setup.tmp"))
        End If

        TraceWriter.Write("CInstaller.Install() done")
    End Sub

    ''' <summary>
    ''' Returns True only when the source exists and the copy succeeds. Install ignores the result:
    ''' a failure shows a system-modal message and the install continues. Copying with overwrite
    ''' replaces any earlier temp file.
    ''' </summary>
    Private Function copy_user_specified_file(ByVal srcpath_str As String, ByVal trg_path_str As String) As Boolean
        TraceWriter.Write("CInstaller.copy_user_specified_file(" & srcpath_str & ", " & trg_path_str & ")")

        Dim ok_bool As Boolean = False

        If File.Exists(srcpath_str) Then
            Try
                File.Copy(srcpath_str, trg_path_str, True)
                ok_bool = True
            Catch ex As Exception
                MsgBox("File copy failed " & srcpath_str & " to " & trg_path_str & vbNewLine & ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Predator Installer")
            End Try
        Else
            MsgBox("File not found " & srcpath_str, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Predator Installer")
        End If

        TraceWriter.Write("CInstaller.copy_user_specified_file() returns " & ok_bool)
        Return ok_bool
    End Function

    Public Overrides Sub Commit(ByVal savedState As System.Collections.IDictionary)
        MyBase.Commit(savedState)
        TraceWriter.Write("CInstaller.Commit()")

        ' Example: TargetPlatform "x86" with VersionNT64 "601" gives "x64", so the message is
        ' shown and the executable is never started.
        If TargetPlatform = "x86" And RunningPlatform = "x64" Then
            MsgBox("You are running a 64-bit edition of Windows," & vbNewLine & _
                     "but this installer is for 32-bit platforms only." & vbNewLine & _
                     "Uninstall Predator, and reinstall it using the 64-bit installer" & vbNewLine & _
                     "available at https://www.vendor.example/", MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "PREDATOR ERROR")
            Return
        End If

        ' TARGETDIR is concatenated directly, so it must end with a backslash; "C:\App\" yields
        ' "C:\App\PredatorAdmin.exe".
        Dim gui_exe_str As String = Me.CustomActionData("TARGETDIR") & "PredatorAdmin.exe"
        ' The reset run happens only for exactly "1", and always before the start run.
        If Me.CustomActionData("RESET") = "1" Then
            Common.Exec(gui_exe_str, "/RESET", 30, ProcessWindowStyle.Normal)
        End If

        Common.Exec(gui_exe_str, "/START", 60, ProcessWindowStyle.Normal)
        TraceWriter.Write("CInstaller.Commit() done")
    End Sub

    Public Overrides Sub Uninstall(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Uninstall(stateSaver)
        TraceWriter.Write("CInstaller.UnInstall()")

        ' Lock waits up to 5000 ms and returns False while another holder keeps the semaphore. The
        ' loop then asks the user to exit and retries without limit. Once the lock is taken it is
        ' released immediately, because it serves only as a check.
        Dim semaphore_obj As New CSemaphore("PredatorGUI", 5000)
        Dim loop_bool As Boolean = False
        Do
            If semaphore_obj.Lock() Then
                TraceWriter.Write("CInstaller.UnInstall() GUI is not running")
                semaphore_obj.Unlock()
                loop_bool = False
            Else
                TraceWriter.Write("CInstaller.UnInstall() GUI is running: ask user to close it")
                MsgBox("Predator is still running." & vbNewLine & _
                     "Exit Predator now and click OK.", MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Predator Removal Warning")
                loop_bool = True
            End If
        Loop While loop_bool

    End Sub

    ''' <summary>
    ''' A key that is absent from the parameters yields Nothing.
    ''' </summary>
    Private ReadOnly Property CustomActionData(ByVal name_str As String) As String
        Get
            Return Me.Context.Parameters(name_str)
        End Get
    End Property

    Private ReadOnly Property TargetPlatform() As String
        Get
            Return Me.CustomActionData("TargetPlatform")
        End Get
    End Property

    Private ReadOnly Property RunningPlatform() As String
        Get
            ' Val turns a missing or non-numeric value into 0, which gives "x86"; any positive
            ' number, such as "601", gives "x64".
            Return IIf(Val(Me.CustomActionData("VersionNT64")) > 0, "x64", "x86")
        End Get
    End Property

End Class
