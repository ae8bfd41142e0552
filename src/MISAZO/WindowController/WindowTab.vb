' Wraps a tab control in another window and exposes its tabs by sending tab-control messages to
' the owner Window's handle. Items asks for the current count and builds one WindowTabItem per
' index on every read, so an item is just a position and refers to a different tab once tabs are
' added or removed. A tab's text is read or written by placing a TC_ITEM and a text buffer in the
' owner's process with ProcessMemoryAllocator, because the control follows those pointers in its
' own address space.
Imports MISAZO.WindowController.API

Namespace MISAZO.WindowController
    Public Class WindowTab
        Public ReadOnly Owner As Window

        Public ReadOnly Property Items() As List(Of WindowTabItem)
            Get
                Dim llReturn As New List(Of WindowTabItem)

                ' A count of zero skips the loop and gives an empty list.
                Dim ipCount As IntPtr = WinAPI.SendMessage(Me.Owner.HWND, P_WM.TCM_GETITEMCOUNT, 0, 0)
                Dim iCount As Integer = ipCount.ToInt32
                If iCount > 0 Then
                    For iX As Integer = 0 To iCount - 1
                        Dim wtiItem As New WindowTabItem(Me, iX)
                        llReturn.Add(wtiItem)
                    Next
                End If

                Return llReturn
            End Get
        End Property

        Public Property FocusedIndex() As Integer
            Get
                Return WinAPI.SendMessage(Me.Owner.HWND, P_WM.TCM_GETCURFOCUS, 0, 0).ToInt32
            End Get
            Set(ByVal iIndex As Integer)
                WinAPI.SendMessage(Me.Owner.HWND, P_WM.TCM_SETCURFOCUS, CType(iIndex, IntPtr), 0)
            End Set
        End Property

        Friend Sub New(ByVal wWindow As Window)
            Me.Owner = wWindow
        End Sub


#Region "Item検索"
        Default Public Overloads ReadOnly Property Item(ByVal sString As String) As WindowTabItem
            Get
                Dim iReturn As WindowTabItem = Nothing
                ' Each lookup re-reads Items and then each tab's Text, one cross-process exchange
                ' per tab, stopping at the first exact match; Nothing when no tab matches.
                For Each wtiItem In Me.Items
                    If wtiItem.Text = sString Then
                        iReturn = wtiItem
                        Exit For
                    End If
                Next
                Return iReturn
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal rString As Text.RegularExpressions.Regex) As WindowTabItem
            Get
                Dim iReturn As WindowTabItem = Nothing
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

    End Class

    Public Class WindowTabItem
        Public ReadOnly Owner As WindowTab
        Public ReadOnly Index As Integer

        Public Property Text() As String
            Get
                ' Buffer in the target process that the control copies the tab's text into.
                Using pmaAllocator As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, 1024)
                    Dim tciInput As New API.TC_ITEM
                    tciInput.mask = P_TCIF.TCIF_TEXT
                    tciInput.pszText = pmaAllocator.DataPtr
                    tciInput.cchTextMax = 1024
                    ' The TC_ITEM is copied into the target only after pszText holds the remote
                    ' buffer's address, so the control writes the text there.
                    Using pmaInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tciInput)
                        ' SendMessage waits until the control has handled the message, so the text
                        ' is in the buffer before ReadString runs.
                        WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TCM_GETITEMW, CType(Me.Index, IntPtr), pmaInAlloc.DataPtr)
                    End Using
                    Return pmaAllocator.ReadString
                End Using
            End Get
            Set(ByVal sText As String)
                ' The string constructor puts the new text into the target's memory before the
                ' TC_ITEM that points at it is built.
                Using pmaAllocator As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, sText)
                    Dim tciInput As New API.TC_ITEM
                    tciInput.mask = P_TCIF.TCIF_TEXT
                    tciInput.pszText = pmaAllocator.DataPtr
                    tciInput.cchTextMax = pmaAllocator.DataSize
                    Using pmaInAlloc As New Tool.ProcessMemoryAllocator(Me.Owner.Owner.PID, tciInput)
                        WinAPI.SendMessage(Me.Owner.Owner.HWND, P_WM.TCM_SETITEMW, CType(Me.Index, IntPtr), pmaInAlloc.DataPtr)
                    End Using
                End Using
            End Set
        End Property

        Friend Sub New(ByVal wcbOwner As WindowTab, ByVal iIndex As Integer)
            Me.Owner = wcbOwner
            Me.Index = iIndex
        End Sub

        Public Sub Focus()
            ' Goes through the parent's setter, which sends TCM_SETCURFOCUS with this index.
            Me.Owner.FocusedIndex = Me.Index
        End Sub
    End Class

End Namespace
