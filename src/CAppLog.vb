' Appends text lines to a log file named after the machine, the assembly and the current day,
' placed in the directory from the APPLOG environment variable when that directory exists and
' otherwise in the one Common.SpecialDirectory returns for Temp. Every public call funnels into
' write_line, which opens, writes and closes the file each time and swallows any failure.
Imports System.IO

Class CAppLog

    Friend Shared ReadOnly Property LogPath() As String
        Get
            ' Now is read on every call, so entries written after midnight go to a new file.
            ' Example: machine PC1 and assembly App give PC1_App_yyyyMMdd.log.
            Return Path.Combine(LogDir, My.Computer.Name & "_" & My.Application.Info.AssemblyName & "_" & Format(Now, "yyyyMMdd") & ".log")
        End Get
    End Property

    ' LogDir may return directories that do not exist,
    ' but it is certain that LogDir is not the empty string ""
    '
    Friend Shared ReadOnly Property LogDir() As String
        Get
            Dim dir_str As String = Common.SpecialDirectory(Common.SpecialDirectories.Temp)
            Dim APPLOG_str As String = Environment.GetEnvironmentVariable("APPLOG")
            ' APPLOG is used only when it names an existing directory; a missing variable or a bad
            ' path silently falls back to the temp directory.
            If APPLOG_str IsNot Nothing Then
                If My.Computer.FileSystem.DirectoryExists(APPLOG_str) Then
                    dir_str = APPLOG_str
                End If
            End If
            Return dir_str
        End Get
    End Property

    Friend Shared Sub LogMessage(ByVal line_str As String)
        write_line(line_str)
    End Sub

    Friend Shared Sub LogMessage(ByVal source_str As String, ByVal text_str As String)
        write_line(source_str & vbTab & text_str)
    End Sub

    Friend Shared Sub LogException(ByVal ex_obj As System.Exception)
        ' The entry spans several lines: "TypeFullName: Message", then the stack trace.
        write_line(ex_obj.GetType.FullName & ": " & ex_obj.Message & vbNewLine & ex_obj.StackTrace)
    End Sub

    ' Never throws an exception.
    '
    Private Shared Sub write_line(ByVal line_str As String)
        Try
            Dim writer_obj As StreamWriter
            Dim path_str As String = LogPath
            ' The writer is closed after each line, so the file is not held open between calls.
            If Not File.Exists(path_str) Then
                writer_obj = File.CreateText(path_str)
            Else
                writer_obj = File.AppendText(path_str)
            End If
            writer_obj.WriteLine(line_str)
            writer_obj.Close()
        Catch ex As Exception
        End Try
    End Sub

End Class
