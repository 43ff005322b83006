Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' P/Invoke declarations of the Windows DLLs that the shell extension and its dialogs call.
''' </summary>
Public Class Win32Helpers

    ''' <summary>
    ''' Fields keep the order of the Win32 MENUITEMINFO structure, which Sequential layout
    ''' preserves; CharSet Auto marshals dwTypeData as the platform's native string. InsertMenuItem
    ''' reads cbSize first, so it must hold the marshaled size of this structure.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Public Structure MENUITEMINFO
        Public cbSize As UInteger
        Public fMask As UInteger
        Public fType As UInteger
        Public fState As UInteger
        Public wID As UInteger
        Public hSubMenu As IntPtr
        Public hbmpChecked As IntPtr
        Public hbmpUnchecked As IntPtr
        Public dwItemData As IntPtr
        Public dwTypeData As String
        Public cch As UInteger
        Public hbmpItem As IntPtr
    End Structure

    ''' <summary>
    ''' Bits of fMask that tell InsertMenuItem which fields to read; they are combined with Or. For
    ''' example, MIIM_ID Or MIIM_STRING gives &amp;H42 for an item that has an id and text.
    ''' </summary>
    <Flags()>
    Public Enum MENUITEMINFOMask As UInteger
        MIIM_STATE = &H1
        MIIM_ID = &H2
        MIIM_SUBMENU = &H4
        MIIM_TYPE = &H10
        MIIM_STRING = &H40
        MIIM_BITMAP = &H80
        MIIM_FTYPE = &H100
    End Enum

    ''' <summary>
    ''' MFT_STRING is zero, so an item with MIIM_FTYPE and no other type bit is a text item.
    ''' </summary>
    Public Enum MFT As UInteger
        MFT_STRING = &H0
        MFT_SEPARATOR = &H800
    End Enum

    <DllImport("User32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function CreatePopupMenu() As IntPtr
    End Function

    ''' <summary>
    ''' With fByPosition True, uItem is a position in the menu; with False, it is an item
    ''' identifier. lpmii is ByRef so the structure goes over as a pointer.
    ''' </summary>
    <DllImport("User32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function InsertMenuItem(ByVal hMenu As IntPtr, ByVal uItem As UInteger, ByVal fByPosition As Boolean, ByRef lpmii As MENUITEMINFO) As Boolean
    End Function

    <DllImport("User32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Index UInteger.MaxValue returns the number of items; otherwise the item's path is copied.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function DragQueryFile(ByVal hDrop As IntPtr, ByVal iFile As UInteger, ByVal lpszFile As StringBuilder, ByVal cch As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' With nIcons 1, it fills at most one large handle and one small handle. Each handle that is
    ''' not zero must be released with DestroyIcon, as LargeSmallIcon.Dispose does.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function ExtractIconEx(ByVal lpszFile As String, ByVal nIconIndex As Integer, ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIcons As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' The shell's icon picker; it returns 0 when the user cancels.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function PickIconDlg(ByVal hwnd As IntPtr, ByVal pszIconPath As StringBuilder, ByVal cchIconPath As UInteger, ByRef piIconIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' With SHCNF_PATH, dwItem1 is a path. ChangeFolderIcon passes the folder path with
    ''' SHCNE_UPDATEDIR so that Explorer redraws the folder.
    ''' </summary>
    Public Const SHCNE_UPDATEDIR As Integer = &H1000
    Public Const SHCNF_PATH As UInteger = &H5

    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Public Shared Sub SHChangeNotify(ByVal wEventId As Integer, ByVal uFlags As UInteger, ByVal dwItem1 As String, ByVal dwItem2 As IntPtr)
    End Sub

    ''' <summary>
    ''' lstrcpyn copies at most iMaxLength − 1 characters into the unmanaged buffer and always ends
    ''' with a terminator, so a buffer of cchMax characters is never overrun.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function lstrcpyn(ByVal lpString1 As IntPtr, ByVal lpString2 As String, ByVal iMaxLength As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Frees a GDI bitmap such as one from GetHbitmap; IconHistoryManager.ClearIconCache calls it
    ''' for each cached handle.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

End Class
