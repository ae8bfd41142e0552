' Allocates a committed read-write block inside another process and copies data into and out of
' it, so messages whose parameters are pointers can be served from that process's address space.
' Each constructor takes a process handle per PID from two shared dictionaries: it reuses an open
' handle and raises its count, or opens a new one. Dispose frees the block, lowers the count and
' closes the handle at zero. An instance built from a type moves that structure with WriteObject
' and ReadObject; one built from a byte size, including the string constructor, holds raw bytes
' read back with ReadString.
Imports System.Runtime.InteropServices
Imports MISAZO.WindowController.API

Namespace MISAZO.WindowController.Tool
    Public Class ProcessMemoryAllocator
        Implements IDisposable
        ''' <summary>
        ''' Open handle per PID, shared by every allocator targeting that process; this map and the
        ''' count map are both guarded by locking this one.
        ''' </summary>
        Private Shared DicPidToHandle As New Dictionary(Of Integer, IntPtr)
        ''' <summary>
        ''' Live allocators per shared handle; when Dispose brings it to zero, the handle is closed
        ''' and both entries removed.
        ''' </summary>
        Private Shared DicPidToHandleRefCount As New Dictionary(Of Integer, Integer)
        ''' <summary>
        ''' Address in the target process, not in this one, so it is only useful inside messages to
        ''' that process or in Read/WriteProcessMemory; zero after Dispose.
        ''' </summary>
        Public DataPtr As IntPtr
        ''' <summary>
        ''' Left as Nothing by every constructor except the type one; Nothing is the raw-size mode
        ''' that WriteObject tests.
        ''' </summary>
        Public ReadOnly DataType As System.Type
        Public ReadOnly DataSize As Integer
        Private ProcHANDLE As IntPtr
        Private PID As Integer
#Region "コンストラクタ、デストラクタ"
        Public Sub New(ByVal iPID As Integer, ByVal tTyp As System.Type)
            ' The finalizer thread's Dispose changes the same dictionaries, hence the lock.
            SyncLock DicPidToHandle
                If DicPidToHandle.ContainsKey(iPID) = True Then
                    Me.ProcHANDLE = DicPidToHandle.Item(iPID)
                    DicPidToHandleRefCount.Item(iPID) += 1
                Else
                    ' These rights are enough for VirtualAllocEx, ReadProcessMemory and
                    ' WriteProcessMemory. A handle that opened is reused by later allocators for
                    ' the same PID.
                    Me.ProcHANDLE = WinAPI.OpenProcess(P_PROCESS.PROCESS_VM_OPERATION Or P_PROCESS.PROCESS_VM_READ Or P_PROCESS.PROCESS_VM_WRITE, True, iPID)
                    If Me.ProcHANDLE <> IntPtr.Zero Then
                        DicPidToHandle.Add(iPID, Me.ProcHANDLE)
                        DicPidToHandleRefCount.Add(iPID, 1)
                    End If
                End If
            End SyncLock
            Me.PID = iPID
            Me.DataType = tTyp
            Me.DataSize = Marshal.SizeOf(Me.DataType)
            ' VirtualAllocEx returns zero on failure, which leaves DataPtr zero and makes Dispose
            ' skip the free.
            Me.DataPtr = WinAPI.VirtualAllocEx(Me.ProcHANDLE, IntPtr.Zero, Me.DataSize, P_MEM.MEM_COMMIT, P_PAGE.PAGE_READWRITE)
        End Sub

        ''' <summary>
        ''' Raw mode: iSize bytes with no structure type, used for text buffers; the handle is
        ''' shared as in the type constructor.
        ''' </summary>
        Public Sub New(ByVal iPID As Integer, ByVal iSize As Integer)
            SyncLock DicPidToHandle
                If DicPidToHandle.ContainsKey(iPID) = True Then
                    Me.ProcHANDLE = DicPidToHandle.Item(iPID)
                    DicPidToHandleRefCount.Item(iPID) += 1
                Else
                    Me.ProcHANDLE = WinAPI.OpenProcess(P_PROCESS.PROCESS_VM_OPERATION Or P_PROCESS.PROCESS_VM_READ Or P_PROCESS.PROCESS_VM_WRITE, True, iPID)
                    If Me.ProcHANDLE <> IntPtr.Zero Then
                        DicPidToHandle.Add(iPID, Me.ProcHANDLE)
                        DicPidToHandleRefCount.Add(iPID, 1)
                    End If
                End If
            End SyncLock
            Me.PID = iPID
            Me.DataType = Nothing
            Me.DataSize = iSize
            Me.DataPtr = WinAPI.VirtualAllocEx(Me.ProcHANDLE, IntPtr.Zero, Me.DataSize, P_MEM.MEM_COMMIT, P_PAGE.PAGE_READWRITE)
        End Sub

        ''' <summary>
        ''' Sizes the block from the object's runtime type and copies the object in at once, so
        ''' DataPtr can go straight into a message or another structure.
        ''' </summary>
        Public Sub New(ByVal iPID As Integer, ByVal oTarget As Object)
            Me.New(iPID, oTarget.GetType)
            Me.WriteObject(oTarget)
        End Sub

        Public Sub New(ByVal iPID As Integer, ByVal sTarget As String)
            ' Size is in bytes, the string as the Auto calls lay it out (UTF-16 where
            ' SystemDefaultCharSize is 2, else UTF-8) plus one; "abc" gives 7 or 4.
            Me.New(iPID, If(Marshal.SystemDefaultCharSize = 2, sTarget.Length * 2, Text.Encoding.UTF8.GetByteCount(sTarget)) + 1)
            Me.WriteObject(sTarget)
        End Sub

        ''' <summary>
        ''' Releases the remote block when an instance was never disposed; Dispose zeroes DataPtr
        ''' and ProcHANDLE, so running it again after an explicit Dispose does nothing.
        ''' </summary>
        Protected Overrides Sub Finalize()
            Me.Dispose()
        End Sub

        ''' <summary>
        ''' DataTypeに合わせてメモリを解放します。
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() _
        Implements IDisposable.Dispose
            If Me.DataPtr <> IntPtr.Zero Then
                WinAPI.VirtualFreeEx(Me.ProcHANDLE, Me.DataPtr, 0, P_MEM.MEM_RELEASE)
                Me.DataPtr = IntPtr.Zero
            End If
            SyncLock DicPidToHandle
                If Me.ProcHANDLE <> IntPtr.Zero Then
                    DicPidToHandleRefCount.Item(Me.PID) -= 1
                    If DicPidToHandleRefCount.Item(Me.PID) = 0 Then
                        WinAPI.CloseHandle(Me.ProcHANDLE)
                        DicPidToHandle.Remove(Me.PID)
                        DicPidToHandleRefCount.Remove(Me.PID)
                    End If
                    ' Zeroing the handle makes a repeated Dispose skip the decrement, so one
                    ' instance never releases its share of the handle twice.
                    Me.ProcHANDLE = IntPtr.Zero
                End If
            End SyncLock
        End Sub
#End Region

#Region "メモリ操作メソッド"
        ''' <summary>
        ''' Stages oTarget in a local unmanaged buffer, writes iSize bytes of it to DataPtr in the
        ''' target, then frees the local buffer.
        ''' </summary>
        Public Sub WriteObject(ByVal oTarget As Object)
            Dim iSize As UInteger
            Dim ipData As IntPtr
            If Me.DataType Is Nothing = True Then
                '※サイズを手動で指定する モードの場合
                If oTarget.GetType Is GetType(String) Then
                    '文字列の場合tは必要ない
                    ' The local copy holds the string in the same layout plus a terminator. No more
                    ' than that is written, and no more than DataSize.
                    iSize = Math.Min(Me.DataSize, If(Marshal.SystemDefaultCharSize = 2, oTarget.Length * 2 + 2, Text.Encoding.UTF8.GetByteCount(CStr(oTarget)) + 1))
                    ipData = Marshal.StringToHGlobalAuto(oTarget)
                Else
                    '非文字列の場合Marshalを使って下準備が必要
                    iSize = Marshal.SizeOf(oTarget.GetType)
                    ipData = Marshal.AllocHGlobal(Me.DataSize)
                    ' False because the buffer is freshly allocated, so there is no old content to
                    ' release first.
                    Marshal.StructureToPtr(oTarget, ipData, False)
                End If
            Else
                'Typeを事前に指定してある場合は常に(マネージ)構造体を相手にすることになるのでMarshalを使って下準備を行う
                iSize = Me.DataSize
                ipData = Marshal.AllocHGlobal(Me.DataSize)
                Marshal.StructureToPtr(oTarget, ipData, False)
            End If

            WinAPI.WriteProcessMemory(Me.ProcHANDLE, Me.DataPtr, ipData, iSize, 0)

            Marshal.FreeHGlobal(ipData)
        End Sub

        Public Sub WriteString(ByVal sString As String)
            Me.WriteObject(sString)
        End Sub

        ''' <summary>
        ''' Copies all DataSize bytes back and rebuilds a DataType object from them, so it only
        ''' makes sense for an instance built with a type.
        ''' </summary>
        Public Function ReadObject() As Object
            Dim ipData As IntPtr = Marshal.AllocHGlobal(Me.DataSize)
            Dim tReturn As Object

            WinAPI.ReadProcessMemory(Me.ProcHANDLE, Me.DataPtr, ipData, Me.DataSize, 0)
            tReturn = Marshal.PtrToStructure(ipData, Me.DataType)

            Marshal.FreeHGlobal(ipData)

            Return tReturn
        End Function

        Public Function ReadString() As String
            Dim ipData As IntPtr = Marshal.AllocHGlobal(Me.DataSize)
            Dim sReturn As String

            WinAPI.ReadProcessMemory(Me.ProcHANDLE, Me.DataPtr, ipData, Me.DataSize, 0)
            ' The text ends at the first terminator, so the result can be shorter than DataSize.
            sReturn = Marshal.PtrToStringAuto(ipData)

            Marshal.FreeHGlobal(ipData)

            Return sReturn
        End Function
#End Region
    End Class
End Namespace
