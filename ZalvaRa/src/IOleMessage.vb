' Declares the standard COM message-filter interface and the integer codes its methods return, so
' that a class can implement it and tell COM how to treat incoming, rejected and pending calls.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

'IOleMessage for the Retry

Friend Enum SERVERCALL
    SERVERCALL_ISHANDLED = 0
    SERVERCALL_REJECTED = 1
    SERVERCALL_RETRYLATER = 2
End Enum

Friend Enum PENDINGMSG
    PENDINGMSG_CANCELCALL = 0
    PENDINGMSG_WAITNOPROCESS = 1
    PENDINGMSG_WAITDEFPROCESS = 2
End Enum


<ComImport(), Guid("00000016-0000-0000-C000-000000000046"),
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IOleMessageFilter
    ''' <summary>
    ''' PreserveSig makes each method return its integer directly rather than having it mapped to an
    ''' exception, so implementations return the enum codes above.
    ''' </summary>
    <PreserveSig()>
    Function HandleInComingCall(
        dwCallType As Integer,
        hTaskCaller As IntPtr,
        dwTickCount As Integer,
        lpInterfaceInfo As IntPtr) As Integer

    <PreserveSig()>
    Function RetryRejectedCall(
       hTaskCallee As IntPtr,
       dwTickCount As Integer,
       dwRejectType As Integer) As Integer

    <PreserveSig()>
    Function MessagePending(
       hTaskCallee As IntPtr,
       dwTickCount As Integer,
       dwPendingType As Integer) As Integer
End Interface
