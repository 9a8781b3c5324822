Imports System.IO
Imports Xunit

Public Class TraceTests

    Private ReadOnly dir_str As String = NewLogDir()

    <Fact>
    Sub Write_FollowsSwitchUnlessMarkerForcesIt()
        TraceWriter.ForceTraceWrite = True
        TraceWriter.Write(False, "forced")
        ' With forcing on, a write whose switch is False is still logged. The line holds the
        ' "s"-format local time, a tab and the message.
        Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d\tforced$", LogLines().Single())

        TraceWriter.ForceTraceWrite = False
        TraceWriter.Write(False, "off")
        TraceWriter.Write(True, "on")
        ' Once forcing is off, the False write "off" is dropped and only the True write is added.
        Assert.Equal({"forced", "on"}, LogLines().Select(Function(line_str) line_str.Split(vbTab)(1)))

        TraceWriter.ForceTraceWrite = True
        ' Turning forcing on leaves exactly one marker file. After it is overwritten with a fixed
        ' timestamp, turning forcing on again must keep the existing contents.
        Dim marker_str As String = Directory.GetFiles(dir_str, "*.ForceTraceWrite.tmp").Single()
        File.WriteAllText(marker_str, "2000-01-01T00:00:00")
        TraceWriter.ForceTraceWrite = True
        Assert.Equal("2000-01-01T00:00:00", File.ReadAllText(marker_str))
        TraceWriter.ForceTraceWrite = False
    End Sub

    <Fact>
    Sub LogDir_IsApplogOnlyWhenItExists()
        CAppLog.LogMessage("here")
        Assert.Equal(dir_str, Path.GetDirectoryName(CAppLog.LogPath))
        Assert.Equal({"here"}, LogLines())

        ' When APPLOG names a directory that does not exist, LogDir falls back to the system temp
        ' path.
        Environment.SetEnvironmentVariable("APPLOG", Path.Combine(dir_str, "missing"))
        Assert.Equal(Path.GetTempPath(), CAppLog.LogDir)
    End Sub

    <Fact>
    Sub LogException_WritesTypeMessageAndStack()
        Try
            Throw New InvalidOperationException("broken")
        Catch ex As InvalidOperationException
            CAppLog.LogException(ex)
        End Try

        Dim log_str As String = File.ReadAllText(CAppLog.LogPath)
        ' The stack trace in the log names the throwing test method.
        Assert.StartsWith("System.InvalidOperationException: broken", log_str)
        Assert.Contains("LogException_WritesTypeMessageAndStack", log_str)
    End Sub

    <Fact>
    Sub DriveListLine_DescribesReadyDrive()
        Dim info_obj As DriveInfo = DriveInfo.GetDrives().First(Function(d) d.IsReady)
        Dim label_str As String = If(info_obj.VolumeLabel = "", "", " """ & info_obj.VolumeLabel & """")

        ' The size is decimal gigabytes rounded by CLng, so 256,060,514,304 bytes gives 256.06 and
        ' prints as "256G". The label is added in quotes only when it is not empty.
        Assert.Equal(info_obj.Name(0) & ": " & info_obj.DriveType.ToString() & " " & CLng(info_obj.TotalSize / 1000000000.0) & "G" & label_str,
                     New CDriveListLine(info_obj).ToString())
    End Sub

End Class
