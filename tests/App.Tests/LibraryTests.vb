Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports MISAZO.WindowController
Imports MISAZO.WindowController.API
Imports MISAZO.WindowController.Tool
Imports Xunit

''' <summary>The window library's public calls (L1 to L6) against the stand-in encoder's windows.</summary>
<Collection("encoder")>
Public Class LibraryTests
    ''' <summary>
    ''' This is the one shared fixture of the encoder collection. Clearing it in the constructor
    ''' leaves each test only the lines its own calls cause.
    ''' </summary>
    Private ReadOnly mEncoder As Encoder
    Private ReadOnly mTop As Window

    Public Sub New(ByVal eEncoder As Encoder)
        mEncoder = eEncoder
        mEncoder.Clear()
        mTop = Window.GetTopChild("Nicoliveenc", "#32770", "Niconico Live Encoder")
    End Sub

    <Fact>
    Public Sub L1_WindowsAreFoundAndMessagedAndMissingOnesThrow()
        ' Proves GetTopChild kept the window owned by the fixture's process.
        Assert.Equal(mEncoder.Process.Id, mTop.PID)
        ' The scene buttons sit two levels down: first the broadcaster dialog, then its untitled
        ' #32770 child, which "" matches.
        Dim wScenes As Window = mTop.GetChild("#32770", "XSplit Broadcaster #1").GetChild("#32770", "")
        ' 0xF5 is BM_CLICK, which P_WM lacks, so it is cast. Sending it clicks the button, and the
        ' encoder prints the scene.
        wScenes.GetChild("Button", "Scene 12").SendMessage(CType(&HF5, P_WM), IntPtr.Zero, IntPtr.Zero)
        Assert.True(mEncoder.WaitFor("on air: Scene 12"))
        Assert.Throws(Of WindowException)(Function() wScenes.GetChild("Button", "Scene 13"))
        ' Throws because the untitled dialog is a grandchild of mTop, and GetChild does not search
        ' past direct children.
        Assert.Throws(Of WindowException)(Function() mTop.GetChild("#32770", ""))
        ' The window exists but belongs to Nicoliveenc, so the PID filter rejects it for a process
        ' named App.
        Assert.Throws(Of WindowException)(Function() Window.GetTopChild("App", "#32770", "Niconico Live Encoder"))
        ' Sent rather than posted, so the command is handled before the wait starts; Menu (0)
        ' leaves wParam at 201.
        mTop.WmCommand(False, 201, P_N_CTRL.Menu, IntPtr.Zero)
        Assert.True(mEncoder.WaitFor("command: 201 ヘルプ(&H)"))
    End Sub

    <Fact>
    Public Sub L2_MenuListsItemsFindsThemAndSelects()
        Dim wmMenu As WindowMenu = mTop.Menu
        Assert.Equal({"ファイル(&F)", "ヘルプ(&H)"}, wmMenu.Items.Select(Function(i) i.Text))
        Dim wmiFile As WindowMenuItem = wmMenu(New Regex("^ファイル"))
        Assert.Equal({"開く", "終了"}, wmiFile.Menu.Items.Select(Function(i) i.Text))
        ' Gives Nothing, not an exception: a text lookup covers only the menu's own items, not its
        ' submenus.
        Assert.Null(wmMenu("開く"))
        ' 102 is no position in a two-item submenu; it is the command ID the encoder prints below.
        Assert.Equal("終了", wmiFile.Menu(102).Text)
        wmiFile.Menu("終了").Select(True)
        Assert.True(mEncoder.WaitFor("command: 102 終了"))
    End Sub

    <Fact>
    Public Sub L3_TabsAreListedRenamedAndFocused()
        Dim wtTab As WindowTab = mTop.GetChild("SysTabControl32", "").Tab
        Assert.Equal({"Tab 1", "Tab 2", "Tab 3"}, wtTab.Items.Select(Function(i) i.Text))
        ' Renamed here and restored at the end, since later tests see the same encoder windows.
        wtTab("Tab 2").Text = "二番目のタブ"
        Assert.Equal(1, wtTab(New Regex("^二番目")).Index)
        wtTab.Items(2).Focus()
        Assert.Equal(2, wtTab.FocusedIndex)
        wtTab.Items(1).Text = "Tab 2"
    End Sub

    <Fact>
    Public Sub L4_TreeIsWalkedEditedExpandedAndSelected()
        Dim wtvTree As WindowTreeView = mTop.GetChild("SysTreeView32", "").TreeView
        Assert.Equal({"Root 1", "Root 2"}, wtvTree.Items.Select(Function(i) i.Text))
        Dim wtviRoot As WindowTreeViewItem = wtvTree("Root 1")
        Dim wtviChild As WindowTreeViewItem = wtviRoot(New Regex("2$"))
        Assert.Equal("Root 1", wtviChild.Parent.Text)
        ' A root item has no parent, so Parent gives Nothing.
        Assert.Null(wtviRoot.Parent)
        Assert.Empty(wtviChild.Items)

        wtviChild.Text = "葉ノード"
        Assert.Equal({"Child 1", "葉ノード"}, wtviRoot.Items.Select(Function(i) i.Text))
        wtviChild.Text = "Child 2"

        wtviRoot.Expanded = True
        Assert.True(wtviRoot.Expanded)
        wtviChild.Focus(False)
        Assert.Equal("Child 2", wtvTree.FocusedItem.Text)
        Assert.True(wtviChild.Selected)
        Assert.Equal(P_TVIS.TVIS_SELECTED, wtviChild.State)
        ' Setting State replaces the bits rather than adding to them: on reading back, SELECTED is
        ' gone.
        wtviChild.State = P_TVIS.TVIS_BOLD
        Assert.Equal(P_TVIS.TVIS_BOLD, wtviChild.State)

        ' State below still reads BOLD alone, so the image indexes never show up in State.
        wtviChild.OverLayImageIndex = 2
        wtviChild.StateImageIndex = 1
        Assert.Equal({2, 1}, {wtviChild.OverLayImageIndex, wtviChild.StateImageIndex})
        Assert.Equal(P_TVIS.TVIS_BOLD, wtviChild.State)
        wtviRoot.Expanded = False
        Assert.False(wtviRoot.Expanded)
    End Sub

    <Fact>
    Public Sub L5_WindowInfoGivesRectanglesAndFailsOnAMissingWindow()
        Dim wiInfo As WINDOWINFO = WINDOWINFO.GetWindowInfo(mTop.GetChild("SysTabControl32", "").HWND)
        Assert.True(wiInfo.rcWindow.right > wiInfo.rcWindow.left AndAlso wiInfo.rcClient.bottom > wiInfo.rcClient.top)
        Assert.True(wiInfo.dwStyle.HasFlag(P_WS.WS_CHILD))
        ' Relies on 0x7FFF being no window; the failed GetWindowInfo surfaces as a Win32Exception.
        Assert.Throws(Of Win32Exception)(Function() WINDOWINFO.GetWindowInfo(New IntPtr(&H7FFF)))
    End Sub

    <Fact>
    Public Sub L6_BlocksHoldStringsAndStructuresAndShareOneHandle()
        ' This is the private per-PID count of open allocators, read by reflection, so renaming
        ' that field breaks this test.
        Dim fiCount As FieldInfo = GetType(ProcessMemoryAllocator).GetField("DicPidToHandleRefCount", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim dCount As Dictionary(Of Integer, Integer) = fiCount.GetValue(Nothing)
        Dim rRect As New RECT With {.left = 1, .top = 2, .right = 3, .bottom = 4}
        Using pmaText As New ProcessMemoryAllocator(mTop.PID, "こんにちは")
            Using pmaRect As New ProcessMemoryAllocator(mTop.PID, rRect)
                ' Two blocks in one process share one count of 2.
                Assert.Equal(2, dCount(mTop.PID))
                Assert.Equal(rRect, pmaRect.ReadObject())
                pmaRect.Dispose()
                ' A second Dispose changes nothing: the count drops once, to 1, and the third call
                ' at End Using leaves it alone too.
                pmaRect.Dispose()
                Assert.Equal(1, dCount(mTop.PID))
                Assert.Equal("こんにちは", pmaText.ReadString())
            End Using
            Using pmaItem As New ProcessMemoryAllocator(mTop.PID, New MENUITEMINFO With {.wID = 101, .dwTypeData = "開く"})
                Assert.Equal(101UI, CType(pmaItem.ReadObject(), MENUITEMINFO).wID)
            End Using
        End Using
        ' Once the last block is freed, the PID key is removed rather than kept at zero.
        Assert.False(dCount.ContainsKey(mTop.PID))

        ' A short string in a larger block leaves the bytes after it as they were (zero).
        Using pmaBlock As New ProcessMemoryAllocator(mTop.PID, 4096)
            pmaBlock.WriteString("abc")
            Dim ipHandle As IntPtr = WinAPI.OpenProcess(P_PROCESS.PROCESS_VM_READ, False, mTop.PID)
            Dim ipBuffer As IntPtr = Marshal.AllocHGlobal(4096)
            Dim bBlock(4095) As Byte
            WinAPI.ReadProcessMemory(ipHandle, pmaBlock.DataPtr, ipBuffer, 4096, 0)
            Marshal.Copy(ipBuffer, bBlock, 0, 4096)
            Marshal.FreeHGlobal(ipBuffer)
            WinAPI.CloseHandle(ipHandle)
            Assert.Equal("abc", pmaBlock.ReadString())
            ' Skip(8) passes over "abc" as three UTF-16 units plus a two-byte terminator; the rest
            ' stays zero, as freshly committed pages are.
            Assert.All(bBlock.Skip(8), Sub(b) Assert.Equal(0, b))
        End Using
    End Sub
End Class
