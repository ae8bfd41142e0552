Imports MISAZO.WindowController.API

Namespace MISAZO.WindowController
    ''' <summary>A window of another process, found by its class and text.</summary>
    Public Class Window
        Public ReadOnly HWND As IntPtr
        Public ReadOnly PID As Integer

        Private Sub New(ByVal ipHWND As IntPtr)
            Me.HWND = ipHWND
            ' Fills PID through the ByRef argument with the process that owns the window.
            WinAPI.GetWindowThreadProcessId(ipHWND, Me.PID)
        End Sub

        ''' <summary>The first top-level window of a process named sProcessName with this class and text.</summary>
        Public Shared Function GetTopChild(ByVal sProcessName As String, ByVal sClassName As String, ByVal sWindowText As String) As Window
            ' The PIDs are gathered first because windows of other processes may share the same
            ' class and text.
            Dim iPIDs As New List(Of Integer)
            For Each pProcess As Process In Process.GetProcessesByName(sProcessName)
                iPIDs.Add(pProcess.Id)
            Next
            Dim ipHWND As IntPtr = WinAPI.FindWindowEx(IntPtr.Zero, IntPtr.Zero, sClassName, sWindowText)
            ' Each FindWindowEx call resumes after the previous match, so every matching top-level
            ' window is tried once until Zero ends the walk.
            While ipHWND <> IntPtr.Zero
                Dim wWindow As New Window(ipHWND)
                ' The first match owned by any process of that name wins; a match from another
                ' process is skipped.
                If iPIDs.Contains(wWindow.PID) Then Return wWindow
                ipHWND = WinAPI.FindWindowEx(IntPtr.Zero, ipHWND, sClassName, sWindowText)
            End While
            Throw New WindowException(WindowExceptionType.WindowNotFound, sProcessName & " のウィンドウ " & sClassName & " """ & sWindowText & """ が見つかりません")
        End Function

        ''' <summary>The first child window with this class and text; "" matches only an empty text.</summary>
        Public Function GetChild(ByVal sClassName As String, ByVal sWindowText As String) As Window
            ' Only direct children are searched, so a deeper window needs one GetChild per level.
            Dim ipHWND As IntPtr = WinAPI.FindWindowEx(Me.HWND, IntPtr.Zero, sClassName, sWindowText)
            If ipHWND = IntPtr.Zero Then
                Throw New WindowException(WindowExceptionType.WindowNotFound, "子ウィンドウ " & sClassName & " """ & sWindowText & """ が見つかりません")
            End If
            Return New Window(ipHWND)
        End Function

        Public Function SendMessage(ByVal wmMsg As P_WM, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
            Return WinAPI.SendMessage(Me.HWND, wmMsg, wParam, lParam)
        End Function

        ''' <summary>WM_COMMAND with iID in the low word and the code in the high word of wParam.</summary>
        ''' <param name="bPost">PostMessageならTrue。SendMessageならFalse</param>
        Public Sub WmCommand(ByVal bPost As Boolean, ByVal iID As UShort, ByVal nCode As P_N_CTRL, ByVal lParam As IntPtr)
            ' The code goes in the high 16 bits and the ID in the low 16 bits. ID 201 with Menu
            ' (0) gives 201, while a code of 1 would give 0x100C9.
            Dim wParam As New IntPtr(CInt(nCode) << 16 Or iID)
            If bPost = True Then
                ' Posting returns before the window handles the command, while sending waits;
                ' either result is dropped.
                WinAPI.PostMessage(Me.HWND, P_WM.WM_COMMAND, wParam, lParam)
            Else
                WinAPI.SendMessage(Me.HWND, P_WM.WM_COMMAND, wParam, lParam)
            End If
        End Sub

        Public ReadOnly Property Menu() As WindowMenu
            Get
                ' Each read builds a new wrapper, so keep one in a variable to reuse it.
                Return New WindowMenu(Me)
            End Get
        End Property

        Public ReadOnly Property Tab() As WindowTab
            Get
                Return New WindowTab(Me)
            End Get
        End Property

        Public ReadOnly Property TreeView() As WindowTreeView
            Get
                Return New WindowTreeView(Me)
            End Get
        End Property
    End Class
End Namespace
