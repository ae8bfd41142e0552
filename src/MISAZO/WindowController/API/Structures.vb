Imports System.Runtime.InteropServices

Namespace MISAZO.WindowController.API
    ''' <summary>
    ''' right and bottom lie one past the last pixel, so the width is right - left.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>MENUITEMINFOW. dwTypeData is Nothing or a buffer of cch characters.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure MENUITEMINFO
        ''' <summary>
        ''' Set cbSize to Marshal.SizeOf(GetType(MENUITEMINFO)) before GetMenuItemInfo, which checks
        ''' it.
        ''' </summary>
        Public cbSize As UInteger
        Public fMask As P_MIIM
        Public fType As P_MFT
        Public fState As UInteger
        Public wID As UInteger
        Public hSubMenu As IntPtr
        Public hbmpChecked As IntPtr
        Public hbmpUnchecked As IntPtr
        Public dwItemData As UIntPtr
        ''' <summary>
        ''' With MIIM_STRING, cch gives the buffer size in characters and comes back as the text's
        ''' length without its terminating null.
        ''' </summary>
        Public dwTypeData As String
        Public cch As UInteger
        Public hbmpItem As IntPtr
    End Structure

    ''' <summary>TCITEMW. pszText points into the tab control's process.</summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure TC_ITEM
        Public mask As P_TCIF
        Public dwState As UInteger
        Public dwStateMask As UInteger
        Public pszText As IntPtr
        ''' <summary>
        ''' This is the size in characters of the buffer in the other process, and it must leave
        ''' room for the terminating null.
        ''' </summary>
        Public cchTextMax As Integer
        Public iImage As Integer
        Public lParam As IntPtr
    End Structure

    ''' <summary>TVITEMW. pszText points into the tree view's process.</summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure TV_ITEM
        Public mask As P_TVIF
        Public hItem As IntPtr
        Public state As P_TVIS
        ''' <summary>
        ''' Only bits set in stateMask are read, or written by TVM_SETITEMW, in state; other bits
        ''' keep their value.
        ''' </summary>
        Public stateMask As P_TVIS
        Public pszText As IntPtr
        Public cchTextMax As Integer
        Public iImage As Integer
        Public iSelectedImage As Integer
        Public cChildren As Integer
        Public lParam As IntPtr
    End Structure
End Namespace
