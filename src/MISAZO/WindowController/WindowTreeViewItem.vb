' Wraps one node of a tree-view control in another process, keyed by its item handle, and reads or
' changes it by sending tree-view messages to the owning control's window. Navigation and state
' reads use values returned straight from SendMessage. Any message that takes a TV_ITEM copies it,
' plus a text buffer when needed, into the owner's process through ProcessMemoryAllocator. Parent
' and Items build new wrappers on every call, so two wrappers for the same node are separate
' objects. Focus and SetFirstVisible either send and wait, or post and return at once and raise
' WindowException when the post fails.
Imports MISAZO.WindowController.API

Namespace MISAZO.WindowController
    Public Class WindowTreeViewItem
        ''' <summary>
        ''' Item handle as issued by the control; meaningful only while that node exists in that
        ''' control.
        ''' </summary>
        Public ReadOnly HTREEITEM As IntPtr
        Public ReadOnly Owner As WindowTreeView

        Public ReadOnly Property Parent() As WindowTreeViewItem
            Get
                ' Zero means the node is at the root level, so Nothing is returned.
                Dim ipRet As IntPtr = WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETNEXTITEM, P_TVI.TVGN_PARENT, Me.HTREEITEM)
                If ipRet = IntPtr.Zero Then
                    Return Nothing
                Else
                    Return New WindowTreeViewItem(Me.Owner, ipRet)
                End If
            End Get
        End Property

        Public ReadOnly Property Items() As List(Of WindowTreeViewItem)
            Get
                Dim lResult As New List(Of WindowTreeViewItem)
                ' Starts at the first child and follows TVGN_NEXT siblings until the control
                ' returns zero; only direct children are listed, and a leaf gives an empty list.
                Dim ipCur As IntPtr = WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETNEXTITEM, P_TVI.TVGN_CHILD, Me.HTREEITEM)
                While ipCur <> IntPtr.Zero
                    lResult.Add(New WindowTreeViewItem(Me.Owner, ipCur))
                    ipCur = WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETNEXTITEM, P_TVI.TVGN_NEXT, ipCur)
                End While
                Return lResult
            End Get
        End Property

        Public Property OverLayImageIndex() As Integer
            Get
                ' The overlay index sits in bits 8-11, stored one above the zero-based index:
                ' state 0x300 masks to 0x300, shifts to 3 and gives 2, while 0 (no overlay) gives
                ' -1.
                Return ((WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETITEMSTATE, Me.HTREEITEM, CType(P_TVIS.TVIS_OVERLAYMASK, IntPtr)).ToInt32 And P_TVIS.TVIS_OVERLAYMASK) >> 8) - 1
            End Get
            Set(ByVal iOverlay As Integer)
                Dim tviInput As New TV_ITEM
                tviInput.hItem = Me.HTREEITEM
                tviInput.mask = P_TVIF.TVIF_STATE
                tviInput.stateMask = P_TVIS.TVIS_OVERLAYMASK
                ' Reverse of the getter: 2 becomes 3 << 8 = 0x300 and -1 becomes 0; stateMask
                ' limits the change to the overlay bits.
                tviInput.state = (iOverlay + 1) << 8
                Using tiInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tviInput)
                    WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_SETITEMW, 0, tiInAlloc.DataPtr)
                End Using
            End Set
        End Property

        Public Property StateImageIndex() As Integer
            Get
                ' The state image index is in bits 12-15, also stored plus one: 0x2000 shifts to 2
                ' and gives 1, while 0 gives -1.
                Return ((WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETITEMSTATE, Me.HTREEITEM, CType(P_TVIS.TVIS_STATEIMAGEMASK, IntPtr)).ToInt32 And P_TVIS.TVIS_STATEIMAGEMASK) >> 12) - 1
            End Get
            Set(ByVal iState As Integer)
                Dim tviInput As New API.TV_ITEM
                tviInput.hItem = Me.HTREEITEM
                tviInput.mask = P_TVIF.TVIF_STATE
                tviInput.stateMask = P_TVIS.TVIS_STATEIMAGEMASK
                ' Index 1 becomes 2 << 12 = 0x2000; other state bits are untouched because
                ' stateMask covers only these.
                tviInput.state = (iState + 1) << 12
                Using tiInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tviInput)
                    WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_SETITEMW, 0, tiInAlloc.DataPtr)
                End Using
            End Set
        End Property

        Public Property State() As P_TVIS
            Get
                ' Only these flags are requested and returned; the overlay and state-image bits
                ' belong to the properties above.
                Dim tvisTarget As P_TVIS = P_TVIS.TVIS_SELECTED Or P_TVIS.TVIS_CUT Or P_TVIS.TVIS_DROPHILITED Or P_TVIS.TVIS_BOLD Or P_TVIS.TVIS_EXPANDED Or P_TVIS.TVIS_EXPANDEDONCE Or P_TVIS.TVIS_EXPANDPARTIAL
                Return WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETITEMSTATE, Me.HTREEITEM, CType(tvisTarget, IntPtr)).ToInt32 And tvisTarget
            End Get
            Set(ByVal tvisInput As P_TVIS)
                Dim tviInput As New TV_ITEM
                tviInput.hItem = Me.HTREEITEM
                tviInput.mask = P_TVIF.TVIF_STATE
                tviInput.stateMask = P_TVIS.TVIS_SELECTED Or P_TVIS.TVIS_CUT Or P_TVIS.TVIS_DROPHILITED Or P_TVIS.TVIS_BOLD Or P_TVIS.TVIS_EXPANDED Or P_TVIS.TVIS_EXPANDEDONCE Or P_TVIS.TVIS_EXPANDPARTIAL
                ' Flags outside the mask are dropped, and masked flags that are not set in
                ' tvisInput are cleared on the node.
                tviInput.state = tvisInput And tviInput.stateMask
                Using tiInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tviInput)
                    WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_SETITEMW, 0, tiInAlloc.DataPtr)
                End Using
            End Set
        End Property

        Public Property Selected() As Boolean
            Get
                Dim tvisTarget As P_TVIS = WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETITEMSTATE, Me.HTREEITEM, P_TVIS.TVIS_SELECTED)
                ' Any nonzero result of the And counts as True.
                If tvisTarget And P_TVIS.TVIS_SELECTED Then Return True Else Return False
            End Get
            Set(ByVal bSelected As Boolean)
                Dim tviInput As New TV_ITEM
                tviInput.hItem = Me.HTREEITEM
                tviInput.mask = P_TVIF.TVIF_STATE
                tviInput.stateMask = P_TVIS.TVIS_SELECTED
                tviInput.state = If(bSelected = True, P_TVIS.TVIS_SELECTED, 0)
                Using tiInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tviInput)
                    WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_SETITEMW, 0, tiInAlloc.DataPtr)
                End Using
            End Set
        End Property

        Public Property Expanded() As Boolean
            Get
                Dim tvisTarget As P_TVIS = WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETITEMSTATE, Me.HTREEITEM, P_TVIS.TVIS_EXPANDED)
                If tvisTarget And P_TVIS.TVIS_EXPANDED Then Return True Else Return False
            End Get
            Set(ByVal bExpanded As Boolean)
                ' Uses TVM_EXPAND rather than setting TVIS_EXPANDED, so the control itself carries
                ' out the expand or collapse.
                WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_EXPAND, If(bExpanded = True, P_TVE.TVE_EXPAND, P_TVE.TVE_COLLAPSE), Me.HTREEITEM)
            End Set
        End Property

        Public Property Text() As String
            Get
                ' Buffer in the target process that receives the node's text; the TV_ITEM copied
                ' below carries its address.
                Using pmaAllocator As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, 1024)
                    Dim tviInput As New TV_ITEM
                    tviInput.hItem = Me.HTREEITEM
                    tviInput.mask = P_TVIF.TVIF_TEXT
                    tviInput.pszText = pmaAllocator.DataPtr
                    tviInput.cchTextMax = 1024
                    Using pmaInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tviInput)
                        ' The node is chosen by hItem inside the TV_ITEM, so wParam is 0.
                        WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_GETITEMW, 0, pmaInAlloc.DataPtr)
                    End Using
                    Return pmaAllocator.ReadString()
                End Using
            End Get
            Set(ByVal sText As String)
                ' The new text is written into the target before the TV_ITEM that points at it is
                ' built and copied over.
                Using pmaAllocator As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, sText)
                    Dim tviInput As New API.TV_ITEM
                    tviInput.hItem = Me.HTREEITEM
                    tviInput.mask = P_TVIF.TVIF_TEXT
                    tviInput.pszText = pmaAllocator.DataPtr
                    tviInput.cchTextMax = pmaAllocator.DataSize
                    Using pmaInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tviInput)
                        WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_SETITEMW, 0, pmaInAlloc.DataPtr)
                    End Using
                End Using
            End Set
        End Property

        Friend Sub New(ByVal wtvOwnerTreeView As WindowTreeView, ByVal ipHTREEITEM As IntPtr)
            Me.Owner = wtvOwnerTreeView
            Me.HTREEITEM = ipHTREEITEM
        End Sub

#Region "Item検索"
        Default Public ReadOnly Property Item(ByVal sString As String) As WindowTreeViewItem
            Get
                Dim iReturn As WindowTreeViewItem = Nothing
                ' Re-reads the children and each child's Text on every lookup and returns the
                ' first exact match, or Nothing.
                For Each wtiItem In Me.Items
                    If wtiItem.Text = sString Then
                        iReturn = wtiItem
                        Exit For
                    End If
                Next
                Return iReturn
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal rString As Text.RegularExpressions.Regex) As WindowTreeViewItem
            Get
                Dim iReturn As WindowTreeViewItem = Nothing
                ' Returns the first direct child whose text the regex matches anywhere, or
                ' Nothing.
                For Each wtiItem In Me.Items
                    If rString.IsMatch(wtiItem.Text) = True Then
                        iReturn = wtiItem
                        Exit For
                    End If
                Next
                Return iReturn
            End Get
        End Property
#End Region

#Region "フォーカス操作メソッド"
        ''' <summary>
        ''' With bPost True the message is queued and the call returns without waiting, so the
        ''' selection may not have moved yet; False sends and waits for the control.
        ''' </summary>
        Public Sub Focus(ByVal bPost As Boolean)
            If bPost = True Then
                If WinAPI.PostMessage(Me.Owner.Owner.HWND, P_WM.TVM_SELECTITEM, P_TVGN.TVGN_CARET, Me.HTREEITEM) = False Then
                    ' Only the Win32 error's message text is kept, folded into the WindowException
                    ' message.
                    Dim t As New System.ComponentModel.Win32Exception(System.Runtime.InteropServices.Marshal.GetLastWin32Error)
                    Throw New WindowException(WindowExceptionType.Win32Error, "WindowTreeView.Focus-Postに失敗しました(" & t.Message & ")")
                End If
            Else
                WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_SELECTITEM, P_TVGN.TVGN_CARET, Me.HTREEITEM)
            End If
        End Sub

        ''' <summary>
        ''' TVGN_FIRSTVISIBLE scrolls the tree so this node is the top visible one, without
        ''' selecting it.
        ''' </summary>
        Public Sub SetFirstVisible(ByVal bPost As Boolean)
            If bPost = True Then
                If WinAPI.PostMessage(Me.Owner.Owner.HWND, P_WM.TVM_SELECTITEM, P_TVGN.TVGN_FIRSTVISIBLE, Me.HTREEITEM) = False Then
                    Dim t As New System.ComponentModel.Win32Exception(System.Runtime.InteropServices.Marshal.GetLastWin32Error)
                    Throw New WindowException(WindowExceptionType.Win32Error, "WindowTreeView.SetFirstVisible-Postに失敗しました(" & t.Message & ")")
                End If
            Else
                WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TVM_SELECTITEM, P_TVGN.TVGN_FIRSTVISIBLE, Me.HTREEITEM)
            End If
        End Sub
#End Region

    End Class
End Namespace
