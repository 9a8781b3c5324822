Imports System.IO

Class Common

    Friend Enum SpecialDirectories
        Temp
    End Enum

    Friend Enum FileOwner
        System
    End Enum

    ' Temp is the only special directory: the system's temp directory.
    '
    Friend Shared Function SpecialDirectory(ByVal dir_enum As SpecialDirectories) As String
        Return Path.GetTempPath()
    End Function

    ' Local date and time, like 2026-12-16T02:28:18.
    '
    Friend Shared Function DateToIso8601(ByVal date_obj As Date) As String
        Return date_obj.ToString("s")
    End Function

    ' A file that is not there is no error.
    '
    Friend Shared Sub DeleteFile(ByVal path_str As String)
        If File.Exists(path_str) Then
            File.Delete(path_str)
        End If
    End Sub

    ' Creates the folders that TempPath and ProtectedTempPath point into. No access rules are
    ' set, so owner_enum and user_str change nothing.
    '
    Friend Shared Sub CreateDirectories(ByVal owner_enum As FileOwner, ByVal user_str As String)
        Directory.CreateDirectory(TempPath(""))
        Directory.CreateDirectory(ProtectedTempPath(""))
    End Sub

    Friend Shared Function TempPath(ByVal name_str As String) As String
        Return Path.Combine(SpecialDirectory(SpecialDirectories.Temp), "Predator", name_str)
    End Function

    Friend Shared Function ProtectedTempPath(ByVal name_str As String) As String
        Return Path.Combine(TempPath("Protected"), name_str)
    End Function

    ' Starts the program and waits for it to end, at most timeout_int seconds.
    '
    Friend Shared Sub Exec(ByVal path_str As String, ByVal args_str As String, ByVal timeout_int As Integer, ByVal style_enum As ProcessWindowStyle)
        Dim info_obj As New ProcessStartInfo(path_str, args_str)
        info_obj.WindowStyle = style_enum
        Using process_obj As Process = Process.Start(info_obj)
            process_obj.WaitForExit(timeout_int * 1000)
        End Using
    End Sub

End Class
