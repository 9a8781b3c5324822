Imports System.Threading
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Security.Principal

''' <summary>
''' Named lock shared across processes with a count of one, so only one holder of a given name at a
''' time.
''' </summary>
Class CSemaphore

    Private Shared Trace_obj As New TraceSwitch("CSemaphore", "CSemaphore")

    Private mSemaphore_obj As Semaphore = Nothing
    Private mName_str As String = Nothing
    Private mTimeout_int As Integer = Nothing

    ' The default timeout is no timeout.
    '
    Public Sub New(ByVal name_str As String, Optional ByVal timeout_int As Integer = -1)
        mName_str = name_str
        mTimeout_int = timeout_int
    End Sub

    Friend Function Lock() As Boolean

        Dim locked_bool As Boolean = False

        ' This Lock() method is recursive.
        '
        If mSemaphore_obj IsNot Nothing Then
            ' A second Lock() on an instance that already holds the semaphore returns at once
            ' instead of waiting on itself; one Unlock() then releases it.
            Return True
        End If

        Dim createdNew_bool As Boolean = False

        Dim security As SemaphoreSecurity = New SemaphoreSecurity()

        Dim sid As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.AuthenticatedUserSid, Nothing)

        Dim rule As SemaphoreAccessRule = New SemaphoreAccessRule(sid, SemaphoreRights.FullControl, AccessControlType.Allow)

        security.AddAccessRule(rule)

        ' By giving the rule object "Allow" for all authenticated users, the system service process
        ' will be able to write to the process that the user started.
        '

        ' Create a Semaphore with local scope.

        mSemaphore_obj = New Semaphore(1, 1, mName_str, createdNew_bool, security)

        TraceWriter.Write(Trace_obj.TraceInfo, "CSemaphore.Lock(" & mName_str & ", " & mTimeout_int & ") " & My.Application.Info.AssemblyName & " waiting")

        ' Lock the Semaphore, block until reply or timeout expired.
        Try
            ' A timeout of -1 waits without limit, 5000 waits five seconds. An exception is logged
            ' and counts as not locked.
            locked_bool = mSemaphore_obj.WaitOne(mTimeout_int)
        Catch ex As Exception
            TraceWriter.Write(Trace_obj.TraceError, "CSemaphore.Lock(" & mName_str & ", " & mTimeout_int & ") " & My.Application.Info.AssemblyName & " failed: " & vbNewLine & ex.Message)
        End Try

        If locked_bool Then
            TraceWriter.Write(Trace_obj.TraceInfo, "CSemaphore.Lock(" & mName_str & ", " & mTimeout_int & ") " & My.Application.Info.AssemblyName & " entered")
        Else
            ' Closing the handle and clearing the field on failure stops the early return from
            ' reporting a lock never taken, and lets a later call retry without leaking a handle.
            mSemaphore_obj.Dispose()
            mSemaphore_obj = Nothing
        End If
        Return locked_bool
    End Function

    Friend Sub Unlock()
        TraceWriter.Write(Trace_obj.TraceInfo, "CSemaphore.Unlock(" & mName_str & ", " & mTimeout_int & ") " & My.Application.Info.AssemblyName & " released")
        If mSemaphore_obj IsNot Nothing Then
            ' Unlock() does nothing unless Lock() succeeded.
            mSemaphore_obj.Release()
            mSemaphore_obj.Dispose()
            mSemaphore_obj = Nothing
        End If
    End Sub

End Class
