' Takes a one-time snapshot of a drive's letter, type, volume label and size in whole decimal
' gigabytes, exposes them read-only, and formats them as one display line; the drive must be ready
' when constructed, since DriveInfo's label and size reads fail otherwise.
Imports System.IO

Class CDriveListLine

    Private mLetter_str As String
    Private mDriveType_int As DriveType
    Private mLabel_str As String
    Private mTotalSize_int As Integer

    Private Shared Trace_obj As New TraceSwitch("CDriveListLine", "CDriveListLine")

    Sub New(ByVal info_obj As DriveInfo)

        With info_obj

            ' Keeps only the first character of the root name, so "C:\" becomes "C".
            mLetter_str = Left(.Name, 1)
            mDriveType_int = .DriveType
            mLabel_str = .VolumeLabel
            ' Uses decimal gigabytes, rounded: 500,107,862,016 bytes gives 500.1, stored as 500.
            mTotalSize_int = Math.Round(.TotalSize / 1000000000)

        End With

    End Sub

    Friend ReadOnly Property Letter() As String
        Get
            Return Me.mLetter_str
        End Get
    End Property

    Friend ReadOnly Property DriveType() As DriveType
        Get
            Return Me.mDriveType_int
        End Get
    End Property

    Friend ReadOnly Property Label() As String
        Get
            Return Me.mLabel_str
        End Get
    End Property

    Friend ReadOnly Property TotalSize() As Integer
        Get
            Return Me.mTotalSize_int
        End Get
    End Property

    Public Overrides Function ToString() As String

        Dim ret_str As String

        ret_str = Me.mLetter_str & ":"
        ret_str = ret_str & " " & Me.DriveType.ToString
        ret_str = ret_str & " " & Me.mTotalSize_int & "G"
        ' An absent or empty label is omitted, giving e.g. C: Fixed 500G instead of C: Fixed 500G
        ' "System".
        If Me.mLabel_str IsNot Nothing AndAlso Len(Me.mLabel_str) > 0 Then
            ret_str = ret_str & " """ & Me.mLabel_str & """"
        End If

        Return ret_str

    End Function

End Class
