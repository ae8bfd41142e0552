' Wraps a Win32 menu handle so a window's menu can be listed, searched and triggered. The public
' constructor reads the window's top-level menu, and each read of Items walks that menu by
' position and builds fresh WindowMenuItem objects. Any submenu handle becomes a nested WindowMenu
' that shares the same OwnerWindow, and its items are read only when its own Items is accessed.
' The three default Item overloads scan Items in order and return the first match or Nothing.
' WindowMenuItem.Select sends the item's ID to the owner window as a menu command.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace MISAZO.WindowController
''' <summary>提供されたウィンドウハンドルからメニュー操作を提供するクラスです。</summary>
Public Class WindowMenu
    ''' <summary>このメニューを所有するウィンドウを取得します。</summary>
    Public ReadOnly OwnerWindow As Window
    ''' <summary>このメニューを包含するメニューアイテムを取得します。</summary>
    Public ReadOnly OwnerItem As WindowMenuItem
    ''' <summary>メニュー　アイテムのハンドルを取得します。</summary>
    Public ReadOnly HMENU As IntPtr

    Public ReadOnly Property Items As List(Of WindowMenuItem)
        Get
            Dim MII As New API.MENUITEMINFO
            ' GetMenuItemInfo requires cbSize to equal the structure size, and the same MII is
            ' reused for every call in the loop.
            MII.cbSize = CUInt(Marshal.SizeOf(GetType(API.MENUITEMINFO)))

            Dim WMI As WindowMenuItem
            Dim WMs As New List(Of WindowMenuItem)
            ' GetMenuItemCount returns -1 on failure (for example a zero HMENU), so the check
            ' below gives an empty list for both a failed call and an empty menu.
            Dim iC As Integer = API.WinAPI.GetMenuItemCount(Me.HMENU)

            If iC > 0 Then
                For i As UInteger = 0 To CUInt(iC - 1)
                    WMI = New WindowMenuItem
                    WMI.OwnerMenu = Me

                    ' Text以外取得
                    MII.fMask = API.P_MIIM.MIIM_STATE Or API.P_MIIM.MIIM_ID Or API.P_MIIM.MIIM_SUBMENU Or API.P_MIIM.MIIM_DATA Or API.P_MIIM.MIIM_STRING Or API.P_MIIM.MIIM_FTYPE
                    ' With no buffer, this first call only reports the text length in cch, so the
                    ' buffer can be sized before the text is fetched.
                    MII.dwTypeData = Nothing
                    API.WinAPI.GetMenuItemInfo(Me.HMENU, i, True, MII)

                    WMI.ItemData = MII.dwItemData
                    WMI.ID = MII.wID
                    WMI.Type = MII.fType

                    Dim iSubHMenu As IntPtr = MII.hSubMenu

                    ' Only an exact MFT_STRING value takes this branch; a type with any other flag
                    ' bits set falls to the Else branch.
                    If MII.fType = API.P_MFT.MFT_STRING Then
                        ' Textとりに行く
                        MII.fMask = API.P_MIIM.MIIM_STRING

                        ' Adds one for the terminating character; a four-character caption gives
                        ' cch 5 and a 10-character buffer below.
                        MII.cch = MII.cch + 1UI
                        MII.dwTypeData = New String("*"c, CInt(MII.cch) * 2) ' 終端文字を含めた文字数２ byte
                        API.WinAPI.GetMenuItemInfo(Me.HMENU, i, True, MII)

                        WMI.Text = MII.dwTypeData
                    Else
                        ' Non-text items get the name of their fType value as Text, so text
                        ' searches can still match them.
                        WMI.Text = MII.fType.ToString
                    End If

                    ' SubMenu
                    If iSubHMenu <> IntPtr.Zero AndAlso iSubHMenu <> Me.HMENU Then
                        ' Skipping a submenu equal to this menu's own handle stops a menu from
                        ' listing itself as its own child.
                        WMI.Menu = New WindowMenu(Me.OwnerWindow, WMI, iSubHMenu)
                    End If

                    WMs.Add(WMI)
                Next
            End If

            ' A new list is built on every read, so changing it does not change the real menu.
            Return WMs
        End Get
    End Property

    ''' <summary>ウィンドウのメニュー　アイテムにアクセスするクラスのインスタンスを生成します。</summary>
    ''' <param name="wWindow">操作するウィンドウの<see cref="Window"/></param>
    Friend Sub New(ByVal wWindow As Window)
        Me.OwnerWindow = wWindow
        Me.OwnerItem = Nothing
        ' GetMenu returns zero for a window without a menu, and Items then returns an empty list.
        Me.HMENU = API.WinAPI.GetMenu(wWindow.HWND)
    End Sub
    ''' <summary>サブメニュー用のwindowMenuのインスタンスを生成します。</summary>
    ''' <param name="wWindow">操作するウィンドウの<see cref="Window"/></param>
    ''' <param name="wmiMenuItem">このメニューを所有するメニューアイテムの<see cref="WindowMenuItem"/></param>
    ''' <param name="ipHMENU">このメニューのHMENU</param>
    Private Sub New(ByVal wWindow As Window, ByVal wmiMenuItem As WindowMenuItem, ByVal ipHMENU As IntPtr)
        Me.OwnerWindow = wWindow
        Me.OwnerItem = wmiMenuItem
        Me.HMENU = ipHMENU
    End Sub

    ''' <summary>ID を使用してメニュー　アイテムを検索します。</summary>
    ''' <param name="iID">検索する<see cref="WindowMenuItem.ID"/></param>
    Default Public ReadOnly Property Item(ByVal iID As Integer) As WindowMenuItem
        Get
            Dim tWMI As WindowMenuItem = Nothing
            ' Each lookup re-reads the whole menu through Items, and the unsigned ID is compared
            ' with the Integer argument.
            For Each tmpWMI As WindowMenuItem In Me.Items
                If tmpWMI.ID = iID Then
                    tWMI = tmpWMI
                    Exit For
                End If
            Next
            Return tWMI
        End Get
    End Property
    ''' <summary>テキスト を使用してメニュー　アイテムを検索します。</summary>
    ''' <param name="sString">検索する<see cref="WindowMenuItem.Text"/></param>
    Default Public ReadOnly Property Item(ByVal sString As String) As WindowMenuItem
        Get
            Dim tWMI As WindowMenuItem = Nothing
            For Each tmpWMI As WindowMenuItem In Me.Items
                If tmpWMI.Text = sString Then
                    tWMI = tmpWMI
                    Exit For
                End If
            Next
            Return tWMI
        End Get
    End Property
    ''' <summary>テキスト を使用してメニュー　アイテムを検索します。</summary>
    ''' <param name="rString">検索する <see cref="WindowMenuItem.Text"/> への正規表現</param>
    Default Public ReadOnly Property Item(ByVal rString As System.Text.RegularExpressions.Regex) As WindowMenuItem
        Get
            Dim tWMI As WindowMenuItem = Nothing
            For Each tmpWMI As WindowMenuItem In Me.Items
                ' IsMatch succeeds on a match anywhere in Text unless the pattern is anchored.
                If rString.IsMatch(tmpWMI.Text) Then
                    tWMI = tmpWMI
                    Exit For
                End If
            Next
            Return tWMI
        End Get
    End Property
End Class
''' <summary>メニューのアイテムを表すクラスです。</summary>
Public Class WindowMenuItem
    ''' <summary>このアイテムを所有する<see cref="WindowMenu"/></summary>
    Public OwnerMenu As WindowMenu
    ''' <summary>このアイテムのサブメニューの<see cref="WindowMenu"/></summary>
    Public Menu As WindowMenu
    ''' <summary>IDを取得します。</summary>
    Public ID As UInteger
    ''' <summary>テキストを取得します。</summary>
    Public Text As String
    ''' <summary>Typeを取得します。</summary>
    Public Type As API.P_MFT
    ''' <summary>アイテムデータを取得します。</summary>
    Public ItemData As System.UIntPtr
    ''' <summary>
    ''' Only WindowMenu creates items, and it sets OwnerMenu, which Select relies on.
    ''' </summary>
    Friend Sub New()
    End Sub
    ''' <summary>このメニューアイテムを選択します。</summary>
    ''' <param name="bPost">PostMessageならTrue。SendMessageならFalse</param>
    Public Sub [Select](ByVal bPost As Boolean)
        ' The ID is converted to UShort because WM_COMMAND carries the command ID in the low word
        ' of wParam.
        Me.OwnerMenu.OwnerWindow.WmCommand(bPost, CUShort(Me.ID), API.P_N_CTRL.Menu, IntPtr.Zero)
    End Sub
End Class
End Namespace
