' Stand-in for the admin program PredatorAdmin.exe that CInstaller.Commit runs. It does none of
' the real program's work: it appends the switch it was given (/RESET or /START) as one line to
' PredatorAdmin.log beside itself, so a run shows which calls came and in which order.

Imports System.IO

Module PredatorAdmin

    Sub Main(ByVal args() As String)
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PredatorAdmin.log"), String.Join(" ", args) & vbNewLine)
    End Sub

End Module
