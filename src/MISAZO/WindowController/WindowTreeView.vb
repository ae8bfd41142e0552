Namespace MISAZO.WindowController
''' <summary>提供されたウィンドウハンドルからTreeView操作を提供するクラスです。</summary>
Public Class WindowTreeView
    ''' <summary>このTreeViewを所有するウィンドウを取得します。</summary>
    Public ReadOnly Owner As Window

    ''' <summary>ノードコレクションを取得します。</summary>
    Public ReadOnly Property Items() As System.Collections.Generic.List(Of WindowTreeViewItem)
        Get
            Dim vRet As New System.Collections.Generic.List(Of WindowTreeViewItem)
            ' Messages go to Owner.HWND, so Owner must be the tree view control itself. Flag 0
            ' (TVGN_ROOT) gets the first root and TVGN_NEXT the next sibling, so only top-level
            ' nodes are listed, not children.
            Dim wItem As IntPtr = API.WinAPI.SendMessage(Me.Owner.HWND, API.P_WM.TVM_GETNEXTITEM, New IntPtr(0), IntPtr.Zero)
            ' A zero handle means there is no further sibling and ends the loop.
            Do While wItem <> IntPtr.Zero
                vRet.Add(New WindowTreeViewItem(Me, wItem))
                wItem = API.WinAPI.SendMessage(Me.Owner.HWND, API.P_WM.TVM_GETNEXTITEM, API.P_TVI.TVGN_NEXT, wItem)
            Loop
            Return vRet
        End Get
    End Property
    ''' <summary>選択状態フォーカスを保持しているノードを取得します。</summary>
    Public ReadOnly Property FocusedItem() As WindowTreeViewItem
        Get
            ' TVGN_CARET is the selected node; the result is zero when nothing is selected.
            Dim wItem As IntPtr = API.WinAPI.SendMessage(Me.Owner.HWND, API.P_WM.TVM_GETNEXTITEM, API.P_TVGN.TVGN_CARET, IntPtr.Zero)
            If wItem = IntPtr.Zero Then Return Nothing
            Return New WindowTreeViewItem(Me, wItem)
        End Get
    End Property

    ''' <summary>ウィンドウのTreeView　アイテムにアクセスするクラスのインスタンスを生成します。</summary>
    ''' <param name="wWindow">操作するウィンドウの<see cref="Window"/></param>
    Friend Sub New(ByVal wWindow As Window)
        Me.Owner = wWindow
    End Sub

    ''' <summary>テキスト を使用してノードを検索します。</summary>
    ''' <param name="sString">検索するテキスト</param>
    Default Public ReadOnly Property Item(ByVal sString As String) As WindowTreeViewItem
        Get
            Dim tWTVI As WindowTreeViewItem = Nothing
            ' Enumerates the top-level nodes again on every call; the first exact match wins, and
            ' Nothing is returned if there is none.
            For Each tmpWTVI As WindowTreeViewItem In Me.Items
                If tmpWTVI.Text = sString Then
                    tWTVI = tmpWTVI
                    Exit For
                End If
            Next
            Return tWTVI
        End Get
    End Property
    ''' <summary>テキスト を使用してノードを検索します。</summary>
    ''' <param name="rString">検索する　テキスト への正規表現</param>
    Default Public ReadOnly Property Item(ByVal rString As System.Text.RegularExpressions.Regex) As WindowTreeViewItem
        Get
            Dim tWTVI As WindowTreeViewItem = Nothing
            For Each tmpWTVI As WindowTreeViewItem In Me.Items
                If rString.IsMatch(tmpWTVI.Text) Then
                    tWTVI = tmpWTVI
                    Exit For
                End If
            Next
            Return tWTVI
        End Get
    End Property
End Class
End Namespace
