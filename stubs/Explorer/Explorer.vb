' Explorer's part, played by a short example:
'   mono Explorer.exe <menu offset> <path> [<path> ...]
' It creates the shell extension for the paths as Explorer does, prints the menu it adds (with
' submenus) and the help text of the offset, then invokes the offset.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text
Imports Net.Talnotra.FolderIconChanger

Public Module Explorer

    Public Const FirstCommandId As UInteger = 100

    Public Sub Main(ByVal args() As String)
        ' Explorer is no managed program, so the extension runs in a domain without a managed entry
        ' assembly: My.Application.Info then names the extension itself, as under Explorer.
        Dim domain As AppDomain = AppDomain.CreateDomain("explorer.exe")
        domain.SetData("args", args)
        domain.DoCallBack(AddressOf Run)
    End Sub

    Private Sub Run()
        Dim args = CType(AppDomain.CurrentDomain.GetData("args"), String())
        Dim offset As Integer = CInt(args(0))
        Dim menu As IContextMenu = Initialize(args.Skip(1))
        Dim hMenu As IntPtr = Win32Helpers.CreatePopupMenu()
        menu.QueryContextMenu(hMenu, 0, FirstCommandId, FirstCommandId + 100, CMF.CMF_NORMAL)
        Console.Write(DescribeMenu(hMenu, ""))
        ' Without a menu there is nothing to choose.
        If GetMenuItemCount(hMenu) = 0 Then Return
        Console.WriteLine("help: " & HelpText(menu, offset))
        Invoke(menu, offset)
    End Sub

    ''' <summary>
    ''' Creates the extension and hands it the selection, as a data object holding CF_HDROP.
    ''' </summary>
    Public Function Initialize(ByVal paths As IEnumerable(Of String)) As IContextMenu
        WindowsShell.Apply()
        Dim handler As New FolderContextMenuManager()
        Dim dataObject As IntPtr = Marshal.GetIUnknownForObject(New Selection(paths))
        CType(handler, IShellExtInit).Initialize(IntPtr.Zero, dataObject, 0)
        Marshal.Release(dataObject)
        Return handler
    End Function

    Public Function DescribeMenu(ByVal hMenu As IntPtr, ByVal indent As String) As String
        Dim text As New StringBuilder
        Dim buffer As IntPtr = Marshal.AllocHGlobal(1024)
        For position = 0 To GetMenuItemCount(hMenu) - 1
            Dim info As New MENUITEMINFO With {.fMask = &H1C7, .dwTypeData = buffer, .cch = 512}
            info.cbSize = CUInt(Marshal.SizeOf(info))
            GetMenuItemInfo(hMenu, CUInt(position), True, info)
            If (info.fType And &H800UI) <> 0 Then
                text.AppendLine(indent & "----")
                Continue For
            End If
            text.Append(indent)
            If info.hSubMenu = IntPtr.Zero Then text.Append("[" & (info.wID - FirstCommandId) & "] ")
            text.Append(Marshal.PtrToStringAuto(buffer))
            If info.hbmpItem <> IntPtr.Zero Then text.Append(" [bitmap]")
            If (info.fState And 3UI) <> 0 Then text.Append(" (grayed)")
            text.AppendLine()
            If info.hSubMenu <> IntPtr.Zero Then text.Append(DescribeMenu(info.hSubMenu, indent & "    "))
        Next
        Marshal.FreeHGlobal(buffer)
        Return text.ToString()
    End Function

    Public Function HelpText(ByVal menu As IContextMenu, ByVal offset As Integer) As String
        Dim buffer As IntPtr = Marshal.AllocHGlobal(1024)
        Marshal.WriteInt32(buffer, 0)
        Const GCS_HELPTEXTW As UInteger = 5
        menu.GetCommandString(CUInt(offset), GCS_HELPTEXTW, IntPtr.Zero, buffer, 512)
        HelpText = Marshal.PtrToStringAuto(buffer)
        Marshal.FreeHGlobal(buffer)
    End Function

    Public Sub Invoke(ByVal menu As IContextMenu, ByVal offset As Integer)
        Dim info As New CMINVOKECOMMANDINFO With {.verb = New IntPtr(offset), .nShow = 1}
        info.cbSize = Marshal.SizeOf(info)
        Dim pici As IntPtr = Marshal.AllocHGlobal(info.cbSize)
        Marshal.StructureToPtr(info, pici, False)
        menu.InvokeCommand(pici)
        Marshal.FreeHGlobal(pici)
    End Sub

    ''' <summary>
    ''' The selection as Explorer hands it: CF_HDROP in global memory, a DROPFILES header followed
    ''' by the paths in UTF-16, each ended by a zero and the list by another.
    ''' </summary>
    Private Class Selection
        Implements ComTypes.IDataObject

        Private ReadOnly paths As IEnumerable(Of String)

        Public Sub New(ByVal paths As IEnumerable(Of String))
            Me.paths = paths.ToList()
        End Sub

        ''' <summary>
        ''' The requested format is ignored here, and CF_HDROP in global memory is always handed
        ''' back. Explorer's data object, by contrast, answers according to the format that is asked
        ''' for.
        ''' </summary>
        Public Sub GetData(ByRef format As FORMATETC, ByRef medium As STGMEDIUM) Implements ComTypes.IDataObject.GetData
            Dim names As Byte() = Encoding.Unicode.GetBytes(String.Join(vbNullChar, Me.paths) & vbNullChar & vbNullChar)
            Dim hDrop As IntPtr = Marshal.AllocHGlobal(20 + names.Length)
            Marshal.Copy(New Integer() {20, 0, 0, 0, 1}, 0, hDrop, 5)
            Marshal.Copy(names, 0, hDrop + 20, names.Length)
            medium.tymed = TYMED.TYMED_HGLOBAL
            medium.unionmember = hDrop
        End Sub

        ''' <summary>
        ''' Every other member throws NotImplementedException, which reaches a COM caller as the
        ''' failing HRESULT E_NOTIMPL. An extension that queries or enumerates formats therefore
        ''' fails here, although Explorer's data object would answer it.
        ''' </summary>
        Public Sub GetDataHere(ByRef format As FORMATETC, ByRef medium As STGMEDIUM) Implements ComTypes.IDataObject.GetDataHere
            Throw New NotImplementedException()
        End Sub
        Public Function QueryGetData(ByRef format As FORMATETC) As Integer Implements ComTypes.IDataObject.QueryGetData
            Throw New NotImplementedException()
        End Function
        Public Function GetCanonicalFormatEtc(ByRef formatIn As FORMATETC, ByRef formatOut As FORMATETC) As Integer Implements ComTypes.IDataObject.GetCanonicalFormatEtc
            Throw New NotImplementedException()
        End Function
        Public Sub SetData(ByRef formatIn As FORMATETC, ByRef medium As STGMEDIUM, ByVal release As Boolean) Implements ComTypes.IDataObject.SetData
            Throw New NotImplementedException()
        End Sub
        Public Function EnumFormatEtc(ByVal direction As DATADIR) As IEnumFORMATETC Implements ComTypes.IDataObject.EnumFormatEtc
            Throw New NotImplementedException()
        End Function
        Public Function DAdvise(ByRef pFormatetc As FORMATETC, ByVal advf As ADVF, ByVal adviseSink As IAdviseSink, ByRef connection As Integer) As Integer Implements ComTypes.IDataObject.DAdvise
            Throw New NotImplementedException()
        End Function
        Public Sub DUnadvise(ByVal connection As Integer) Implements ComTypes.IDataObject.DUnadvise
            Throw New NotImplementedException()
        End Sub
        Public Function EnumDAdvise(ByRef enumAdvise As IEnumSTATDATA) As Integer Implements ComTypes.IDataObject.EnumDAdvise
            Throw New NotImplementedException()
        End Function
    End Class

    <StructLayout(LayoutKind.Sequential)>
    Private Structure MENUITEMINFO
        Public cbSize, fMask, fType, fState, wID As UInteger
        Public hSubMenu, hbmpChecked, hbmpUnchecked, dwItemData, dwTypeData As IntPtr
        Public cch As UInteger
        Public hbmpItem As IntPtr
    End Structure

    <DllImport("User32.dll")>
    Private Function GetMenuItemCount(ByVal hMenu As IntPtr) As Integer
    End Function

    <DllImport("User32.dll", CharSet:=CharSet.Auto)>
    Private Function GetMenuItemInfo(ByVal hMenu As IntPtr, ByVal item As UInteger, ByVal byPosition As Boolean, ByRef info As MENUITEMINFO) As Boolean
    End Function

End Module
