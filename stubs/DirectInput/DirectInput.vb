' Stand-in for Managed DirectX's DirectInput, which needs Windows. Only what the panel calls:
' the keyboard device reads the X server's global key state (XQueryKeymap), so like the real
' device in Background and NonExclusive mode it sees keys pressed in any window. The mouse
' device keeps its settings and never signals.
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace Microsoft.DirectX.DirectInput
    Public NotInheritable Class SystemGuid
        Public Shared ReadOnly Keyboard As New Guid("6f1d2b61-d5a0-11cf-bfc7-444553540000")
        Public Shared ReadOnly Mouse As New Guid("6f1d2b60-d5a0-11cf-bfc7-444553540000")
    End Class

    <Flags()> Public Enum CooperativeLevelFlags
        NonExclusive = 2
        Background = 8
    End Enum

    ''' <summary>Keys by their X keysym, which the stand-in turns into keycodes.</summary>
    Public Enum Key
        ''' <summary>
        ''' Real DirectInput numbers keys by scan code (F1 is 0x3B there); these keysym values are
        ''' what this stub passes to XKeysymToKeycode.
        ''' </summary>
        F1 = &HFFBE
        F2 = &HFFBF
        F3 = &HFFC0
        F4 = &HFFC1
        F5 = &HFFC2
        F6 = &HFFC3
        F7 = &HFFC4
        F8 = &HFFC5
        F9 = &HFFC6
        F10 = &HFFC7
        F11 = &HFFC8
        F12 = &HFFC9
        LeftControl = &HFFE3
        RightControl = &HFFE4
    End Enum

    Public Class DeviceProperties
        Public BufferSize As Integer
    End Class

    Public Class KeyboardState
        Private ReadOnly mDown As New HashSet(Of Key)

        Friend Sub New(ByVal display As IntPtr, ByVal keymap As Byte())
            For Each k As Key In [Enum].GetValues(GetType(Key))
                Dim code As Integer = XKeysymToKeycode(display, New IntPtr(k))
                If code > 0 AndAlso (keymap(code \ 8) And (1 << (code Mod 8))) <> 0 Then mDown.Add(k)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal k As Key) As Boolean
            Get
                Return mDown.Contains(k)
            End Get
        End Property
    End Class

    Public Class Device
        Implements IDisposable

        Public ReadOnly Properties As New DeviceProperties
        Private ReadOnly mDisplay As IntPtr
        Private mNotify As WaitHandle
        Private mPoll As Thread
        Private mAcquired As Boolean

        Public Sub New(ByVal deviceGuid As Guid)
            If deviceGuid = SystemGuid.Keyboard Then mDisplay = XOpenDisplay(IntPtr.Zero)
        End Sub

        ''' <summary>
        ''' Empty in this stub: the window and flags are ignored, whereas DirectInput applies them.
        ''' </summary>
        Public Sub SetCooperativeLevel(ByVal parent As System.Windows.Forms.Control, ByVal flags As CooperativeLevelFlags)
        End Sub

        Public Sub SetEventNotification(ByVal notify As WaitHandle)
            mNotify = notify
        End Sub

        ''' <summary>Polls the key state every 10 ms and signals the event when it changes.</summary>
        Public Sub Acquire()
            If mAcquired OrElse mDisplay = IntPtr.Zero Then Return
            mAcquired = True
            mPoll = New Thread(AddressOf Poll)
            mPoll.IsBackground = True
            mPoll.Start()
        End Sub

        Public Sub Unacquire()
            mAcquired = False
            If mPoll IsNot Nothing Then mPoll.Join()
            mPoll = Nothing
        End Sub

        Public Function GetCurrentKeyboardState() As KeyboardState
            SyncLock Me
                Return New KeyboardState(mDisplay, QueryKeymap())
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Unacquire()
            SyncLock Me
                If mDisplay <> IntPtr.Zero Then XCloseDisplay(mDisplay)
            End SyncLock
        End Sub

        Private Sub Poll()
            Dim last As Byte() = Nothing
            While mAcquired
                Dim now As Byte()
                SyncLock Me
                    now = QueryKeymap()
                End SyncLock
                If last IsNot Nothing AndAlso Not now.SequenceEqual(last) AndAlso mNotify IsNot Nothing Then
                    CType(mNotify, EventWaitHandle).Set()
                End If
                last = now
                Thread.Sleep(10)
            End While
        End Sub

        Private Function QueryKeymap() As Byte()
            Dim keymap(31) As Byte
            If mDisplay <> IntPtr.Zero Then XQueryKeymap(mDisplay, keymap)
            Return keymap
        End Function
    End Class

    Friend Module X11
        Friend Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
        Friend Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
        Friend Declare Function XQueryKeymap Lib "libX11.so.6" (ByVal display As IntPtr, <Out()> ByVal keys As Byte()) As Integer
        Friend Declare Function XKeysymToKeycode Lib "libX11.so.6" (ByVal display As IntPtr, ByVal keysym As IntPtr) As Byte
    End Module
End Namespace
