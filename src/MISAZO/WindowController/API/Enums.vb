Namespace MISAZO.WindowController.API
    ''' <summary>
    ''' Message numbers for SendMessage and PostMessage. The TVM_ values are offsets from 0x1100 and
    ''' the TCM_ values are offsets from 0x1300. The ...W forms exchange the Unicode item
    ''' structures, so any text they pass is UTF-16.
    ''' </summary>
    Public Enum P_WM As UInteger
        WM_COMMAND = &H111
        TVM_EXPAND = &H1102
        TVM_GETNEXTITEM = &H110A
        TVM_SELECTITEM = &H110B
        TVM_GETITEMSTATE = &H1127
        TVM_GETITEMW = &H113E
        TVM_SETITEMW = &H113F
        TCM_GETITEMCOUNT = &H1304
        TCM_GETCURFOCUS = &H132F
        TCM_SETCURFOCUS = &H1330
        TCM_GETITEMW = &H133C
        TCM_SETITEMW = &H133D
    End Enum

    ''' <summary>Notification code in the high word of WM_COMMAND's wParam.</summary>
    Public Enum P_N_CTRL As UShort
        ''' <summary>
        ''' Zero marks a command sent from a menu, so Window.WmCommand leaves only the item ID in
        ''' wParam.
        ''' </summary>
        Menu = 0
    End Enum

    ''' <summary>
    ''' The bits set in MENUITEMINFO.fMask tell GetMenuItemInfo which fields to fill; combine them
    ''' with Or.
    ''' </summary>
    <Flags()> Public Enum P_MIIM As UInteger
        MIIM_STATE = &H1
        MIIM_ID = &H2
        MIIM_SUBMENU = &H4
        MIIM_DATA = &H20
        MIIM_STRING = &H40
        MIIM_FTYPE = &H100
    End Enum

    <Flags()> Public Enum P_MFT As UInteger
        ''' <summary>
        ''' MFT_STRING is zero, so HasFlag(MFT_STRING) is True for every value.
        ''' </summary>
        MFT_STRING = &H0
    End Enum

    <Flags()> Public Enum P_TCIF As UInteger
        TCIF_TEXT = &H1
    End Enum

    <Flags()> Public Enum P_TVIF As UInteger
        TVIF_TEXT = &H1
        TVIF_STATE = &H8
    End Enum

    ''' <summary>
    ''' Bits 8 to 11 (mask 0xF00) hold the overlay image index and bits 12 to 15 (mask 0xF000) hold
    ''' the state image index. For example, overlay 2 with state image 1 gives 0x200 Or 0x1000 =
    ''' 0x1200.
    ''' </summary>
    <Flags()> Public Enum P_TVIS As UInteger
        TVIS_SELECTED = &H2
        TVIS_CUT = &H4
        TVIS_DROPHILITED = &H8
        TVIS_BOLD = &H10
        TVIS_EXPANDED = &H20
        TVIS_EXPANDEDONCE = &H40
        TVIS_EXPANDPARTIAL = &H80
        TVIS_OVERLAYMASK = &HF00
        TVIS_STATEIMAGEMASK = &HF000
    End Enum

    ''' <summary>TVM_GETNEXTITEM flags.</summary>
    Public Enum P_TVI As Integer
        ''' <summary>
        ''' Passed as wParam, with the start item in lParam. CHILD, then repeated NEXT calls, lists
        ''' an item's children until Zero comes back.
        ''' </summary>
        TVGN_NEXT = &H1
        TVGN_PARENT = &H3
        TVGN_CHILD = &H4
    End Enum

    ''' <summary>TVM_EXPAND actions.</summary>
    Public Enum P_TVE As Integer
        TVE_COLLAPSE = &H1
        TVE_EXPAND = &H2
    End Enum

    ''' <summary>TVM_SELECTITEM flags.</summary>
    Public Enum P_TVGN As Integer
        TVGN_FIRSTVISIBLE = &H5
        TVGN_CARET = &H9
    End Enum

    <Flags()> Public Enum P_PROCESS As UInteger
        PROCESS_VM_OPERATION = &H8
        PROCESS_VM_READ = &H10
        PROCESS_VM_WRITE = &H20
    End Enum

    ''' <summary>
    ''' VirtualFreeEx with MEM_RELEASE frees the whole block VirtualAllocEx reserved, so its size
    ''' argument must be Zero.
    ''' </summary>
    <Flags()> Public Enum P_MEM As UInteger
        MEM_COMMIT = &H1000
        MEM_RELEASE = &H8000
    End Enum

    <Flags()> Public Enum P_PAGE As UInteger
        PAGE_READWRITE = &H4
    End Enum

    <Flags()> Public Enum P_WS As UInteger
        WS_CHILD = &H40000000
        WS_VISIBLE = &H10000000
    End Enum

    <Flags()> Public Enum P_WS_EX As UInteger
        WS_EX_CONTROLPARENT = &H10000
    End Enum
End Namespace
