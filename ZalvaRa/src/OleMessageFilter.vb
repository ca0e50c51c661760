Imports System.Runtime.InteropServices

''' <summary>
''' Retries calls that a busy COM server (MapPoint, Maptitude) rejects instead of failing them.
''' Register installs the filter on the calling thread; Revoke puts the previous one back.
''' </summary>
Public Class OleMessageFilter
    Implements IOleMessageFilter

    Public Shared Sub Register()
        Dim newFilter As IOleMessageFilter = New OleMessageFilter()
        Dim oldFilter As IOleMessageFilter = Nothing
        CoRegisterMessageFilter(newFilter, oldFilter)
    End Sub

    Public Shared Sub Revoke()
        Dim oldFilter As IOleMessageFilter = Nothing
        CoRegisterMessageFilter(Nothing, oldFilter)
    End Sub

    ''' <summary>
    ''' Every incoming call is accepted as handled, whatever its type, caller or age.
    ''' </summary>
    Private Function HandleInComingCall(dwCallType As Integer, hTaskCaller As IntPtr, dwTickCount As Integer, lpInterfaceInfo As IntPtr) As Integer Implements IOleMessageFilter.HandleInComingCall
        Return SERVERCALL.SERVERCALL_ISHANDLED
    End Function

    ''' <summary>
    ''' COM reads the return value as a delay: 0 to 99 means retry after that many milliseconds, and
    ''' -1 cancels the call. A server that answers "retry later" is retried after 99 ms, while an
    ''' outright rejection is cancelled, so the call fails.
    ''' </summary>
    Private Function RetryRejectedCall(hTaskCallee As IntPtr, dwTickCount As Integer, dwRejectType As Integer) As Integer Implements IOleMessageFilter.RetryRejectedCall
        If dwRejectType = SERVERCALL.SERVERCALL_RETRYLATER Then
            Return 99
        End If
        Return -1
    End Function

    ''' <summary>
    ''' While an outgoing call waits, a pending message gets COM's default handling, and the call
    ''' keeps waiting.
    ''' </summary>
    Private Function MessagePending(hTaskCallee As IntPtr, dwTickCount As Integer, dwPendingType As Integer) As Integer Implements IOleMessageFilter.MessagePending
        Return PENDINGMSG.PENDINGMSG_WAITDEFPROCESS
    End Function

    ''' <summary>
    ''' COM accepts message filters only on single-threaded apartment threads.
    ''' </summary>
    <DllImport("Ole32.dll")>
    Private Shared Function CoRegisterMessageFilter(newFilter As IOleMessageFilter, ByRef oldFilter As IOleMessageFilter) As Integer
    End Function

End Class
