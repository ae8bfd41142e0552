Imports System.Runtime.InteropServices

Namespace MISAZO.WindowController.API
    ''' <summary>
    ''' user32.dll and kernel32.dll entry points this library calls. Declare Auto picks the W
    ''' functions on Windows and sets SetLastError for Marshal.GetLastWin32Error.
    ''' </summary>
    Public NotInheritable Class WinAPI
        ''' <summary>
        ''' Waits until the window's thread has handled the message and returns its result. Pointers
        ''' in wParam or lParam are read in that window's process.
        ''' </summary>
        Public Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As P_WM, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        ''' <summary>
        ''' Queues the message and returns at once, without the result; False means it could not be
        ''' queued.
        ''' </summary>
        Public Declare Auto Function PostMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As P_WM, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        ''' <summary>
        ''' Zero as hWndParent searches top-level windows, and passing the last match as
        ''' hWndChildAfter resumes after it. Nothing as a string matches any text, and "" matches
        ''' only an empty one.
        ''' </summary>
        Public Declare Auto Function FindWindowEx Lib "user32.dll" (ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
        Public Declare Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
        Public Declare Function GetMenu Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
        Public Declare Function GetMenuItemCount Lib "user32.dll" (ByVal hMenu As IntPtr) As Integer
        Public Declare Auto Function GetMenuItemInfo Lib "user32.dll" (ByVal hMenu As IntPtr, ByVal uItem As UInteger, ByVal fByPosition As Boolean, ByRef lpmii As MENUITEMINFO) As Boolean
        Public Declare Function GetWindowInfo Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef pwi As WINDOWINFO) As Boolean

        ''' <summary>
        ''' Zero means failure; a returned handle stays open until CloseHandle.
        ''' </summary>
        Public Declare Function OpenProcess Lib "kernel32.dll" (ByVal dwDesiredAccess As P_PROCESS, ByVal bInheritHandle As Boolean, ByVal dwProcessId As Integer) As IntPtr
        Public Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As IntPtr) As Boolean
        ''' <summary>
        ''' Zero lpAddress lets Windows choose the address; committed pages come zero-filled, and
        ''' dwSize is rounded up to whole pages.
        ''' </summary>
        Public Declare Function VirtualAllocEx Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal lpAddress As IntPtr, ByVal dwSize As IntPtr, ByVal flAllocationType As P_MEM, ByVal flProtect As P_PAGE) As IntPtr
        Public Declare Function VirtualFreeEx Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal lpAddress As IntPtr, ByVal dwSize As IntPtr, ByVal dwFreeType As P_MEM) As Boolean
        ''' <summary>
        ''' Copies nSize bytes from lpBaseAddress in the other process into the local lpBuffer; Zero
        ''' for lpNumberOfBytesRead skips the count.
        ''' </summary>
        Public Declare Function ReadProcessMemory Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal lpBaseAddress As IntPtr, ByVal lpBuffer As IntPtr, ByVal nSize As IntPtr, ByVal lpNumberOfBytesRead As IntPtr) As Boolean
        Public Declare Function WriteProcessMemory Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal lpBaseAddress As IntPtr, ByVal lpBuffer As IntPtr, ByVal nSize As IntPtr, ByVal lpNumberOfBytesWritten As IntPtr) As Boolean
    End Class
End Namespace
