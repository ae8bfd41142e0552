' Mirrors the Win32 WINDOWINFO layout field by field, so it can be marshalled sequentially.
' GetWindowInfo fills one for a window handle through the wrapped API call and raises the last
' Win32 error when that call returns False.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace MISAZO.WindowController.API
    <StructLayout(LayoutKind.Sequential)> Public Structure WINDOWINFO
        Public cbSize As UInteger
        Public rcWindow As RECT
        Public rcClient As RECT
        Public dwStyle As P_WS
        Public dwExStyle As P_WS_EX
        Public dwWindowStatus As UInteger  '現在、この値はすべてのウィンドウにおいてWS_ACTIVECAPTIONです。 
        Public cxWindowBorders As UInteger
        Public cyWindowBorders As UInteger
        Public atomWindowType As UShort    'ウィンドウクラスの原子 
        Public wCreatorVersion As UShort   'ウィンドウを作成したOSのバージョン 

        Public Shared Function GetWindowInfo(ByVal ipHWND As IntPtr) As WINDOWINFO
            Dim wiReturn As New WINDOWINFO
            ' cbSize must hold the structure's marshalled size before the call, so it is set here
            ' rather than left to the caller.
            wiReturn.cbSize = Marshal.SizeOf(GetType(WINDOWINFO))

            If WinAPI.GetWindowInfo(ipHWND, wiReturn) = True Then
                Return wiReturn
            Else
                Throw New Win32Exception(Marshal.GetLastWin32Error)
            End If
        End Function
    End Structure
End Namespace
