Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Microsoft.Win32
Imports NLEシーン切り替えツール
Imports Xunit

''' <summary>The panel's jobs (P1 to P8), through Form1 and Form2 as the program joins them.</summary>
<Collection("encoder")>
Public Class PanelTests
    Implements IDisposable

    ''' <summary>
    ''' The encoder keeps Placements under this key, and Form1 reads the scene on air from it. A
    ''' value with 4 between quotes marks button 5.
    ''' </summary>
    Private Const SceneKey As String = "Software\niwango\NiconicoLiveEncoder"
    Private ReadOnly mEncoder As Encoder
    ''' <summary>
    ''' scenename.cfg is read and written as Shift_JIS, so the test files use it too.
    ''' </summary>
    Private ReadOnly mShiftJis As Encoding = Encoding.GetEncoding("shift_jis")
    Private mForm As Form1

    Public Sub New(ByVal eEncoder As Encoder)
        mEncoder = eEncoder
        mEncoder.Clear()
    End Sub

    ''' <summary>
    ''' Runs after each test. Closing the form ends its wait thread, and removing the file and the
    ''' value gives the next test default names and scene 1. DeleteValue with False does not throw
    ''' when the value is absent.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mForm IsNot Nothing Then mForm.Close()
        File.Delete(Panel.ConfigPath())
        Registry.CurrentUser.CreateSubKey(SceneKey).DeleteValue("Placements", False)
    End Sub

    Private Function WaitThread() As Threading.Thread
        ' Reads Form1's private wait thread by reflection; it is Nothing when Form1 started none.
        Return CType(GetType(Form1).GetField("mEventWaitThread", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mForm), Threading.Thread)
    End Function

    Private Sub Keys(ByVal sKeys As String)
        Using pXdo As Process = Process.Start("xdotool", sKeys)
            pXdo.WaitForExit()
        End Using
    End Sub

    ''' <summary>Opens the name dialog from the menu and runs aInDialog once it shows.</summary>
    Private Sub EditNames(ByVal aInDialog As Action(Of Form2))
        ' Declared first so the lambda can remove itself; it acts on the first Idle with the
        ' dialog visible and never again.
        Dim hIdle As EventHandler = Nothing
        hIdle = Sub(s, e)
                    If My.Forms.Form2.Visible Then
                        RemoveHandler Application.Idle, hIdle
                        aInDialog(My.Forms.Form2)
                    End If
                End Sub
        AddHandler Application.Idle, hIdle
        mForm.名前編集ToolStripMenuItem.PerformClick()
    End Sub

    <Fact>
    Public Sub P1_StartShowsNamesFromConfigAndTheSceneOnAir()
        File.WriteAllLines(Panel.ConfigPath(), {"オープニング", "トーク"}, mShiftJis)
        Registry.CurrentUser.CreateSubKey(SceneKey).SetValue("Placements", "x""4""y")
        mForm = Panel.Open()
        ' Lines the file lacks leave the default sceneN names.
        Assert.Equal({"オープニング", "トーク", "scene3", "scene12"}, {mForm.Button1.Text, mForm.Button2.Text, mForm.Button3.Text, mForm.Button12.Text})
        Assert.Equal({5}, Panel.Highlighted(mForm))
        Assert.True(WaitThread().IsAlive)
    End Sub

    <Fact>
    Public Sub P1_ConfigReadsOnlyTwelveLinesAndMissingSceneGivesOne()
        ' Thirteen lines are written: the thirteenth is ignored, and with no Placements value
        ' button 1 is on air.
        File.WriteAllLines(Panel.ConfigPath(), Enumerable.Range(1, 13).Select(Function(i) "名前" & i), mShiftJis)
        mForm = Panel.Open()
        Assert.Equal("名前12", mForm.Button12.Text)
        Assert.Equal({1}, Panel.Highlighted(mForm))
    End Sub

    <Fact>
    Public Sub P2_ClickSwitchesTheEncoderAndHighlightsThatButtonAlone()
        mForm = Panel.Open()
        mForm.Button3.PerformClick()
        Assert.True(mEncoder.WaitFor("on air: Scene 3"))
        Assert.Equal({3}, Panel.Highlighted(mForm))

        ' With the encoder gone the click cannot switch, so the highlight stays on 3. Finally
        ' restarts the encoder for the tests that follow.
        mEncoder.Stop()
        Try
            mForm.Button7.PerformClick()
            Assert.Equal({3}, Panel.Highlighted(mForm))
        Finally
            mEncoder.Start()
        End Try
    End Sub

    <Fact>
    Public Sub P3_CtrlF11FiresScene11AndNotScene1()
        mForm = Panel.Open()
        Dim iColourThread As Integer
        ' Records which thread changed the colour; it is asserted below to be the test's UI thread
        ' rather than the wait thread.
        AddHandler mForm.Button11.BackColorChanged, Sub(s, e) iColourThread = Threading.Thread.CurrentThread.ManagedThreadId
        Keys("keydown ctrl F11 sleep 0.1 keyup F11 ctrl")
        Assert.True(mEncoder.WaitFor("on air: Scene 11"))
        Assert.True(Panel.WaitUntil(Function() Panel.Highlighted(mForm).SequenceEqual({11})))
        Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, iColourThread)
        ' The click holds the wait thread for 200 ms after the highlight.
        Threading.Thread.Sleep(200)
        Keys("keydown Control_R F1 sleep 0.1 keyup F1 Control_R")
        Assert.True(mEncoder.WaitFor("on air: Scene 1"))
        ' Exactly two lines: holding Ctrl+F11 fired scene 11 once and never scene 1, and right
        ' Ctrl works as well as left.
        Assert.Equal({"on air: Scene 11", "on air: Scene 1"}, mEncoder.Lines())
    End Sub

    <Fact>
    Public Sub P4_TickedBoxIgnoresShortcuts()
        mForm = Panel.Open()
        mForm.CheckBox2.Checked = True
        Keys("keydown ctrl F2 sleep 0.1 keyup F2 ctrl")
        ' The one-second wait is shorter because no line is expected.
        Assert.False(mEncoder.WaitFor("on air: Scene 2", 1000))
        mForm.CheckBox2.Checked = False
        Keys("keydown ctrl F2 sleep 0.1 keyup F2 ctrl")
        Assert.True(mEncoder.WaitFor("on air: Scene 2"))
    End Sub

    <Fact>
    Public Sub P5_BoxKeepsPanelAndNameDialogOnTop()
        mForm = Panel.Open()
        mForm.CheckBox1.Checked = True
        Assert.True(mForm.TopMost)
        Dim bDialogTopMost As Boolean
        EditNames(Sub(fDialog)
                      bDialogTopMost = fDialog.TopMost
                      fDialog.Close()
                  End Sub)
        Assert.True(bDialogTopMost)
        mForm.CheckBox1.Checked = False
        Assert.False(mForm.TopMost)
    End Sub

    <Fact>
    Public Sub P6_OkWritesNamesAndPutsThemOnTheButtons()
        mForm = Panel.Open()
        Dim sShown As String = Nothing
        EditNames(Sub(fDialog)
                      sShown = fDialog.TextBox2.Text
                      fDialog.TextBox2.Text = "エンディング"
                      fDialog.Button1.PerformClick()
                  End Sub)
        ' The dialog shows button 2's current name, here the default.
        Assert.Equal("scene2", sShown)
        Dim sLines As String() = File.ReadAllLines(Panel.ConfigPath(), mShiftJis)
        ' OK writes all twelve names, not only the changed one.
        Assert.Equal(12, sLines.Length)
        Assert.Equal({"scene1", "エンディング"}, sLines.Take(2))
        Assert.Equal("エンディング", mForm.Button2.Text)
    End Sub

    <Fact>
    Public Sub P7_NumberSwitchesAndEndsAWordOpensThePanel()
        ' The argument 5 switches the encoder and ends; 13 ends without switching, as only one
        ' line shows.
        For Each sArg As String In {"5", "13"}
            Using pApp As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App.exe") & """ " & sArg) With {.UseShellExecute = False})
                Assert.True(pApp.WaitForExit(30000), "App.exe " & sArg & " did not end")
            End Using
        Next
        Assert.Equal({"on air: Scene 5"}, mEncoder.Lines())

        ' A word opens the panel with no names loaded and no wait thread started.
        mForm = Panel.Open("word")
        Assert.True(mForm.Visible)
        Assert.Equal("Button1", mForm.Button1.Text)
        Assert.Null(WaitThread())
    End Sub

    <Fact>
    Public Sub P8_CloseEndsTheWaitThread()
        mForm = Panel.Open()
        Dim tThread As Threading.Thread = WaitThread()
        mForm.Close()
        ' The thread is already dead right after Close, so Close waits for it to end. mForm is
        ' then cleared so Dispose does not close the form again.
        Assert.False(tThread.IsAlive)
        mForm = Nothing
    End Sub

    <Fact>
    Public Sub NowscaneGivesOneWhenThePlacementsValueCannotBeRead()
        Dim miNowscane As MethodInfo = GetType(Form1).GetMethod("nowscane", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using fForm As New Form1()
            ' A value missing its closing quote, and one with no number between the quotes, both
            ' give scene 1.
            For Each sValue As String In {"x""4", "x""a""y"}
                Registry.CurrentUser.CreateSubKey(SceneKey).SetValue("Placements", sValue)
                Assert.Equal(1, miNowscane.Invoke(fForm, Nothing))
            Next
        End Using
    End Sub
End Class
