' Prefixes trace text with an ISO 8601 timestamp and passes it to CAppLog. A line is written when
' the caller's switch is true or when a per-assembly marker file exists in the log directory.
' Setting ForceTraceWrite creates or deletes that marker file, so forced tracing persists across
' runs until it is cleared.
Imports System.IO

Class TraceWriter

    Friend Shared Property ForceTraceWrite() As Boolean
        Get
            ' The file is checked on every call, so every Write touches the file system.
            Return File.Exists(ForceTraceWrite_path)
        End Get
        Set(ByVal value As Boolean)
            Dim path_str As String = ForceTraceWrite_path
            If value Then
                ' An existing marker is kept, which preserves the timestamp of when forcing first
                ' began.
                If Not File.Exists(path_str) Then
                    Dim writer_obj As StreamWriter = File.CreateText(path_str)
                    writer_obj.WriteLine(Common.DateToIso8601(Now))
                    writer_obj.Close()
                End If
            Else
                Common.DeleteFile(path_str)
            End If
        End Set
    End Property

    Private Shared ReadOnly Property ForceTraceWrite_path() As String
        Get
            ' The marker's location follows LogDir, so changing APPLOG moves where it is looked
            ' for.
            Return Path.Combine(CAppLog.LogDir, My.Application.Info.AssemblyName & ".ForceTraceWrite.tmp")
        End Get
    End Property

    Friend Shared Sub Write(ByVal text_str As String)
        ' The overloads without a Boolean pass True, so only the Boolean overload can ever be
        ' suppressed.
        Write(True, text_str)
    End Sub

    Friend Shared Sub Write(ByVal source_str As String, ByVal ex_obj As System.Exception)
        Write(source_str, ex_obj.GetType.FullName & ": " & ex_obj.Message & vbNewLine & ex_obj.StackTrace)
    End Sub

    Friend Shared Sub Write(ByVal source_str As String, ByVal text_str As String)
        Write(True, source_str & vbTab & text_str)
    End Sub

    Friend Shared Sub Write(ByVal switch_bool As Boolean, ByVal text_str As String)
        ' The marker overrides a false switch, such as a TraceSwitch level that is off.
        If ForceTraceWrite Then
            switch_bool = True
        End If
        If switch_bool Then
            text_str = Common.DateToIso8601(Now) & vbTab & text_str
            CAppLog.LogMessage(text_str)
        End If
    End Sub

End Class
