Imports System.IO
Imports System.Configuration.Install
Imports Xunit

' The tests share the log directory, the temp folders and the trace marker, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Harness

    ' Points APPLOG at a new, empty directory, so each test reads only its own log and marker.
    Function NewLogDir() As String
        Dim dir_str As String = Path.Combine(Path.GetTempPath(), "PredatorCA.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir_str)
        Environment.SetEnvironmentVariable("APPLOG", dir_str)
        Return dir_str
    End Function

    ' A CInstaller with the parameters put into its Context as the installer host does.
    Function NewInstaller(ParamArray pairs() As String) As CInstaller
        Dim installer_obj As New CInstaller()
        installer_obj.Context = New InstallContext()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            installer_obj.Context.Parameters(pairs(i)) = pairs(i + 1)
        Next
        Return installer_obj
    End Function

    Function LogLines() As String()
        Return If(File.Exists(CAppLog.LogPath), File.ReadAllLines(CAppLog.LogPath), New String() {})
    End Function

End Module
