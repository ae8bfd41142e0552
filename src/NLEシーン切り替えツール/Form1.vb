' Switches the scenes of another application's window through twelve buttons, through Ctrl+F1–F12
' shortcuts read in the background, or once through a scene number given on the command line. Each
' ButtonN_Click walks that window's hierarchy down to its "Scene N" button and sends it a message.
' buttonbackcolor then highlights the matching local button and stores N in scene. With no
' arguments, Form1_Load runs directxini, which ties DirectInput keyboard and mouse devices to
' AutoResetEvents and starts EventWaitThreadMain; that thread runs OnKeyEvent whenever the
' keyboard event fires. The closing handler signals mExitThreadEvent, waits for the thread to end,
' then releases the devices.
Namespace NLEシーン切り替えツール
Public Class Form1

    ''' <summary>
    ''' Keyboard device polled by OnKeyEvent on the wait thread; DirectInput signals mDIDevKeyEvent
    ''' when its state changes.
    ''' </summary>
    Private mDIDevKey As Microsoft.DirectX.DirectInput.Device
    Private mDIDevKeyEvent As System.Threading.AutoResetEvent

    Private mDIDevMouse As Microsoft.DirectX.DirectInput.Device
    Private mDIDevMouseEvent As System.Threading.AutoResetEvent

    ''' <summary>
    ''' Runs EventWaitThreadMain; Frm_Main_FormClosing uses Nothing here to tell that directxini
    ''' never ran or cleanup is already done.
    ''' </summary>
    Private mEventWaitThread As System.Threading.Thread
    ''' <summary>
    ''' Set only by the closing handler to make the wait thread leave its loop.
    ''' </summary>
    Private mExitThreadEvent As System.Threading.AutoResetEvent
    ''' <summary>
    ''' Last scene chosen (1–12), set by buttonbackcolor and written out by Button13_Click.
    ''' </summary>
    Dim scene As Integer = 1
    ''' <summary>
    ''' Mirrors CheckBox2; while True, OnKeyEvent still reads keys but dispatches no shortcut.
    ''' </summary>
    Dim shortcutsDisabled As Boolean

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Private Sub Form1_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles Me.GiveFeedback

    End Sub
    Private Sub directxini()
        mDIDevKey = New Microsoft.DirectX.DirectInput.Device(Microsoft.DirectX.DirectInput.SystemGuid.Keyboard)
        ' Background plus NonExclusive lets the keyboard state be read while this form is not
        ' focused, without taking the keyboard from other programs.
        mDIDevKey.SetCooperativeLevel(Me, (Microsoft.DirectX.DirectInput.CooperativeLevelFlags.Background Or Microsoft.DirectX.DirectInput.CooperativeLevelFlags.NonExclusive))

        mDIDevKeyEvent = New System.Threading.AutoResetEvent(False)
        mDIDevKey.SetEventNotification(mDIDevKeyEvent)

        ' マウス
        mDIDevMouse = New Microsoft.DirectX.DirectInput.Device(Microsoft.DirectX.DirectInput.SystemGuid.Mouse)
        ' Buffer of 100 input records is set before the cooperative level and the event
        ' notification, while the device is not yet acquired.
        mDIDevMouse.Properties.BufferSize = 100
        mDIDevMouse.SetCooperativeLevel(Me, (Microsoft.DirectX.DirectInput.CooperativeLevelFlags.Background Or Microsoft.DirectX.DirectInput.CooperativeLevelFlags.NonExclusive))

        mDIDevMouseEvent = New System.Threading.AutoResetEvent(False)
        mDIDevMouse.SetEventNotification(mDIDevMouseEvent)

        ' スレッド
        mExitThreadEvent = New System.Threading.AutoResetEvent(False)
        ' The thread starts before the keyboard is acquired; until Acquire, mDIDevKeyEvent simply
        ' never fires.
        mEventWaitThread = New System.Threading.Thread(AddressOf EventWaitThreadMain)
        ' 別スレッドなので，エントリーポイントを指定 
        mEventWaitThread.Start()

        ' キーボード取得開始
        mDIDevKey.Acquire()
    End Sub
    Private Delegate Sub LogAddDelegate(ByVal Msg As String)
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        Dim args As String() = Environment.GetCommandLineArgs()
        ' The first argument is always the program path, so a count of 1 means no user arguments:
        ' interactive mode.
        If args.Count = 1 Then

            directxini()


            ' Default captions "scene1".."scene12" and tags 1–12; scenename.cfg below may
            ' overwrite the captions.
            For i = 1 To 12

                Button(i).Text = "scene" & i
                Button(i).Tag = i


            Next
            ' Highlights the button for the number nowscane reads from the registry, or button 1
            ' if that read fails.
            Button(nowscane()).BackColor = ColorTranslator.FromOle(RGB(2, 92, 142))


            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\scenename.cfg") = True Then


                Dim reader As New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\scenename.cfg", System.Text.Encoding.GetEncoding("shift_jis"))

                Dim i As Integer = 1
                ' Reads at most 12 lines, one caption per button in order; a file with 3 lines
                ' renames buttons 1–3 and leaves "scene4".."scene12", and an empty line gives an
                ' empty caption.
                While reader.Peek() > -1
                    Button(i).Text = reader.ReadLine()
                    If (i = 12) Then
                        Exit While
                    End If
                    i = i + 1
                End While

                reader.Close()

            End If
        Else

            Try
                ' CInt rounds a numeric string ("3.6" gives 4); non-numeric text throws into the
                ' Catch, which skips End, so the window opens without shortcuts. A number outside
                ' 1–12 matches no case and the program just ends.
                Select Case CInt(args(1))
                    Case 1
                        Button1_Click(Nothing, Nothing)
                    Case 2
                        Button2_Click(Nothing, Nothing)
                    Case 3
                        Button3_Click(Nothing, Nothing)
                    Case 4
                        Button4_Click(Nothing, Nothing)
                    Case 5
                        Button5_Click(Nothing, Nothing)
                    Case 6
                        Button6_Click(Nothing, Nothing)
                    Case 7
                        Button7_Click(Nothing, Nothing)
                    Case 8
                        Button8_Click(Nothing, Nothing)
                    Case 9
                        Button9_Click(Nothing, Nothing)
                    Case 10
                        Button10_Click(Nothing, Nothing)
                    Case 11
                        Button11_Click(Nothing, Nothing)
                    Case 12
                        Button12_Click(Nothing, Nothing)
                End Select

                End

            Catch

            End Try
        End If
    End Sub


    ''' <summary>
    ''' Resets all twelve buttons to the plain colour, then colours only the chosen one, so exactly
    ''' one button is highlighted; number must name an existing ButtonN.
    ''' </summary>
    Private Sub buttonbackcolor(ByVal number As Integer)
        ' Shortcuts run the click handlers on the wait thread; the colours are set on the panel's.
        If Me.InvokeRequired Then
            ' Invoke is synchronous, so a calling wait thread blocks until the form thread has
            ' applied the colours and the scene value.
            Me.Invoke(New Action(Of Integer)(AddressOf buttonbackcolor), number)
            Exit Sub
        End If
        For i = 1 To 12
            Button(i).BackColor = ColorTranslator.FromOle(RGB(212, 208, 200))
        Next

        Button(number).BackColor = ColorTranslator.FromOle(RGB(2, 92, 142))
        scene = number

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try


            ' Finds a top-level window by class and title, goes down through two dialog-class
            ' children to the button captioned "Scene 1"; Buttons 2–12 differ only in that caption
            ' and the number passed on.
            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 1")
            ' Message &HF5 is sent with zero wParam and lParam; if the lookup or the send throws,
            ' the Catch skips buttonbackcolor, so the highlight stays unchanged.
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(1)
            ' Holds the calling thread for 200 ms: the form thread for a mouse click, or the wait
            ' thread for a shortcut.
            System.Threading.Thread.Sleep(200)
            scene = 1
        Catch

        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try

            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 2")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(2)
            System.Threading.Thread.Sleep(200)
            scene = 2
        Catch

        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try

            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 3")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(3)
            System.Threading.Thread.Sleep(200)
            scene = 3
        Catch

        End Try
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try


            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 4")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(4)
            System.Threading.Thread.Sleep(200)
            scene = 4
        Catch

        End Try
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try

            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 5")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(5)
            System.Threading.Thread.Sleep(200)
            scene = 5
        Catch

        End Try
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Try


            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 6")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(6)
            System.Threading.Thread.Sleep(200)
            scene = 6
        Catch

        End Try
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Try


            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 7")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(7)
            System.Threading.Thread.Sleep(200)
            scene = 7

        Catch
        End Try
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Try

            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 8")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(8)
            System.Threading.Thread.Sleep(200)
        Catch

        End Try
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try


            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 9")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(9)
            System.Threading.Thread.Sleep(200)
        Catch

        End Try
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try


            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 10")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(10)
            System.Threading.Thread.Sleep(200)
        Catch

        End Try
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Try


            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 11")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(11)
            System.Threading.Thread.Sleep(200)
        Catch

        End Try
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Try

            Dim win As MISAZO.WindowController.Window = MISAZO.WindowController.Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder").GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "").GetChild("Button", "Scene 12")
            win.SendMessage(CType(&HF5, MISAZO.WindowController.API.P_WM), New IntPtr(0), New IntPtr(0))
            buttonbackcolor(12)
            System.Threading.Thread.Sleep(200)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Finds the control by its name among the form's own Controls; a number with no matching
    ''' ButtonN yields Nothing, and the caller's member access then throws.
    ''' </summary>
    Private Function Button(ByVal index As Integer) As Button
        Return CType(Me.Controls("Button" + index.ToString()), Button)
    End Function

    Private Function textbox(ByVal index As Integer) As TextBox
        ' Reads from the default Form2 instance, so the text boxes keep their values between
        ' dialogs.
        Return CType(Form2.Controls("TextBox" + index.ToString()), TextBox)
    End Function


    Private Sub 名前編集ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 名前編集ToolStripMenuItem.Click
        ' Loads the current captions into the dialog, and after ShowDialog returns copies the
        ' twelve boxes back whichever way the dialog was closed.
        For i = 1 To 12

            textbox(i).Text = Button(i).Text

        Next
        ' A modal dialog that was not topmost could open behind this form while this form is
        ' topmost.
        If Me.TopMost = True Then
            Form2.TopMost = True
        End If


        Form2.ShowDialog()
        For i = 1 To 12
            Button(i).Text = textbox(i).Text
        Next

    End Sub
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Me.TopMost = CheckBox1.Checked
    End Sub

    'scene.cfgに記録
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Overwrites scene.cfg (append False) with the scene number as plain text, then ends the
        ' program.
        Dim writer As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\scene.cfg", False, System.Text.Encoding.GetEncoding("shift_jis"))
        writer.Write(scene)
        writer.Close()
        End
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.WindowState = FormWindowState.Minimized


    End Sub

    Private Sub Frm_Main_FormClosing(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
    Handles Me.FormClosing

        ' Nothing here means directxini never ran (command-line mode) or cleanup has already run.
        If mEventWaitThread Is Nothing Then
            Exit Sub
        End If

        ' スレッド終了
        mExitThreadEvent.Set()
        ' Unacquiring and disposal wait until the thread has left its loop, because OnKeyEvent
        ' reads mDIDevKey. DoEvents keeps the window pumping meanwhile, which can last through a
        ' click's 200 ms pause.
        While mEventWaitThread.IsAlive = True
            My.Application.DoEvents()
        End While

        ' デバイス取得終了
        mDIDevKey.Unacquire()
        mDIDevMouse.Unacquire()

        ' 開放
        mDIDevKey.Dispose()
        mDIDevKey = Nothing
        mDIDevKeyEvent = Nothing

        mDIDevMouse.Dispose()
        mDIDevMouse = Nothing
        mDIDevMouseEvent = Nothing

        mExitThreadEvent = Nothing
        mEventWaitThread = Nothing
    End Sub
    Private Sub EventWaitThreadMain()
        ' Index 0 is the exit event; WaitAny reports the lowest signalled index, so a pending exit
        ' wins over key input.
        Dim aWaitHandles(2) As System.Threading.WaitHandle
        aWaitHandles(0) = mExitThreadEvent
        aWaitHandles(1) = mDIDevKeyEvent
        aWaitHandles(2) = mDIDevMouseEvent

        While True
            ' The 1000 ms timeout only makes the loop wake up and wait again; it does no work of
            ' its own.
            Dim ret As Integer = System.Threading.WaitHandle.WaitAny(aWaitHandles, 1000, False)
            Select Case ret
                ' Case values are computed on every pass by Array.IndexOf, giving 0 for exit and 1
                ' for keyboard; index 2, the mouse event, matches no case and is ignored.
                Case Array.IndexOf(aWaitHandles, mExitThreadEvent)
                    ' 終了
                    Exit While

                Case Array.IndexOf(aWaitHandles, mDIDevKeyEvent)
                    OnKeyEvent()

                Case System.Threading.WaitHandle.WaitTimeout
            End Select

        End While
    End Sub
    ' キーイベント発生
    Private Sub OnKeyEvent()
        ' キーの状況を取得
        Dim kState As Microsoft.DirectX.DirectInput.KeyboardState = mDIDevKey.GetCurrentKeyboardState

        ' ログメッセージ作成
        Dim sb As New System.Text.StringBuilder
        ' Builds a space-separated list of the names of all pressed keys, such as "LeftControl F5
        ' ", and each name also goes to the console.
        For Each key As Microsoft.DirectX.DirectInput.Key In [Enum].GetValues(GetType(Microsoft.DirectX.DirectInput.Key))
            If kState(key) Then
                sb.AppendFormat("{0} ", key)
                Console.WriteLine(key)
            End If
        Next
        ' ログに出力
        Dim str As String = sb.ToString()
        If shortcutsDisabled = True Then
            Exit Sub
        End If
        ' Matching is by substring, so the checks for F2–F9 do not return and several can fire in
        ' one pass.
        If (str.Contains("RightControl") = True And str.Contains("F2") = True) Then
            Button2_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F2") = True) Then
            Button2_Click(Nothing, Nothing)

        End If
        If (str.Contains("RightControl") = True And str.Contains("F3") = True) Then
            Button3_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F3") = True) Then
            Button3_Click(Nothing, Nothing)

        End If

        If (str.Contains("RightControl") = True And str.Contains("F4") = True) Then
            Button4_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F4") = True) Then
            Button4_Click(Nothing, Nothing)

        End If
        If (str.Contains("RightControl") = True And str.Contains("F5") = True) Then
            Button5_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F5") = True) Then
            Button5_Click(Nothing, Nothing)

        End If
        If (str.Contains("RightControl") = True And str.Contains("F6") = True) Then
            Button6_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F6") = True) Then
            Button6_Click(Nothing, Nothing)

        End If
        If (str.Contains("RightControl") = True And str.Contains("F7") = True) Then
            Button7_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F7") = True) Then
            Button7_Click(Nothing, Nothing)

        End If
        If (str.Contains("RightControl") = True And str.Contains("F8") = True) Then
            Button8_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F8") = True) Then
            Button8_Click(Nothing, Nothing)

        End If
        If (str.Contains("RightControl") = True And str.Contains("F9") = True) Then
            Button9_Click(Nothing, Nothing)

        End If
        If (str.Contains("LeftControl") = True And str.Contains("F9") = True) Then
            Button9_Click(Nothing, Nothing)

        End If
        ' F10–F12 are checked before F1 and return at once, because their names contain "F1";
        ' Ctrl+F10 thus never reaches the F1 branch.
        If (str.Contains("RightControl") = True And str.Contains("F10") = True) Then
            Button10_Click(Nothing, Nothing)
            Exit Sub
        End If
        If (str.Contains("LeftControl") = True And str.Contains("F10") = True) Then
            Button10_Click(Nothing, Nothing)
            Exit Sub
        End If
        If (str.Contains("RightControl") = True And str.Contains("F11") = True) Then
            Button11_Click(Nothing, Nothing)
            Exit Sub
        End If
        If (str.Contains("LeftControl") = True And str.Contains("F11") = True) Then
            Button11_Click(Nothing, Nothing)
            Exit Sub
        End If

        If (str.Contains("RightControl") = True And str.Contains("F12") = True) Then
            Button12_Click(Nothing, Nothing)
            Exit Sub
        End If
        If (str.Contains("LeftControl") = True And str.Contains("F12") = True) Then
            Button12_Click(Nothing, Nothing)
            Exit Sub
        End If
        If (str.Contains("RightControl") = True And str.Contains("F1") = True) Then
            Button1_Click(Nothing, Nothing)
            Exit Sub
        End If
        If (str.Contains("LeftControl") = True And str.Contains("F1") = True) Then
            Button1_Click(Nothing, Nothing)
            Exit Sub
        End If
    End Sub

    Private Function nowscane() As Integer
        Try
            '変数定義
            Dim targetRegKey As String
            Dim targetValues As String
            Dim targetParameter As String
            Dim p As String
            'レジストリキーの指定
            targetRegKey = "Software\niwango\NiconicoLiveEncoder"
            targetValues = "Placements"
            'キーの情報を取得
            Dim regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(targetRegKey)
            'REG_SZ,REG_EXPAND_SZ,REG_MULTI_SZのデータの取得
            targetParameter = regkey.GetValue(targetValues)
            ' Takes the text between the first two double quotes of the value, so a value of a"3"b
            ' gives "3". VB then converts it, and "3" + 1 returns 4.
            p = Mid(targetParameter, InStr(1, targetParameter, """") + 1, Len(targetParameter))
            ' If no quote is found, InStr gives 0 and Mid gets length -1 and throws. A missing key
            ' or value also throws, and every failure returns 1.
            p = Mid(p, 1, InStr(1, p, """") - 1)
            Return p + 1
        Catch
            Return 1
        End Try
    End Function
    Private Sub MenuStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        shortcutsDisabled = CheckBox2.Checked
    End Sub
End Class
End Namespace
