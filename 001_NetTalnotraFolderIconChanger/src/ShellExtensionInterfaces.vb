Imports System.Runtime.InteropServices

''' <summary>
''' The shell hands an extension its selection through this interface before it asks for a menu.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214E8-0000-0000-C000-000000000046")>
Public Interface IShellExtInit
    <PreserveSig()>
    Function Initialize(ByVal pidlFolder As IntPtr, ByVal lpdobj As IntPtr, ByVal hKeyProgID As UInteger) As Integer
End Interface

''' <summary>
''' The shell's context menu handler: the methods stay in the order of the shell's vtable.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214E4-0000-0000-C000-000000000046")>
Public Interface IContextMenu
    <PreserveSig()>
    Function QueryContextMenu(ByVal hMenu As IntPtr, ByVal iMenu As UInteger, ByVal idCmdFirst As UInteger, ByVal idCmdLast As UInteger, ByVal uFlags As CMF) As UInteger
    Sub InvokeCommand(ByVal pici As IntPtr)
    Sub GetCommandString(ByVal idCmd As UInteger, ByVal uFlags As UInteger, ByVal pwReserved As IntPtr, ByVal commandString As IntPtr, ByVal cchMax As UInteger)
End Interface

<Flags()>
Public Enum CMF As UInteger
    CMF_NORMAL = &H0
    CMF_DEFAULTONLY = &H1
    CMF_VERBSONLY = &H2
    CMF_EXPLORE = &H4
    CMF_OPTIMIZEFORINVOKE = &H800
End Enum

<StructLayout(LayoutKind.Sequential)>
Public Structure CMINVOKECOMMANDINFO
    Public cbSize As Integer
    Public fMask As Integer
    Public hwnd As IntPtr
    ''' <summary>
    ''' A command offset in its low word, or a pointer to a verb string.
    ''' </summary>
    Public verb As IntPtr
    Public parameters As IntPtr
    Public directory As IntPtr
    Public nShow As Integer
    Public dwHotKey As Integer
    Public hIcon As IntPtr
End Structure

Public Enum ClipboardFormat As Short
    CF_HDROP = 15
End Enum
