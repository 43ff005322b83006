' Wraps two native Windows calls that make the shell pick up changed icons. One tells the shell,
' through shell32, that file associations changed. The other sends a message to windows, through
' User32, with a timeout. The public shared methods of the outer class only forward to a nested
' private class that holds the P/Invoke declarations, so callers never deal with native
' signatures. The two calls share no state.
Imports System.Runtime.InteropServices

Public Class Win32Api
    Private Class NativeMethods
        <Flags()>
        Private Enum WEventsId As UInteger
            SHCNE_ALLEVENTS = &H7FFFFFFF
            SHCNE_ASSOCCHANGED = &H8000000
            SHCNE_ATTRIBUTES = &H800
            SHCNE_CREATE = &H2
            SHCNE_DELETE = &H4
            SHCNE_DRIVEADD = &H100
            SHCNE_DRIVEADDGUI = &H10000
            SHCNE_DRIVEREMOVED = &H80
            SHCNE_EXTENDED_EVENT = &H80000
            SHCNE_FREESPACE = &H40000
            SHCNE_MEDIAINSERTED = &H20
            SHCNE_MEDIAREMOVED = &H40
            SHCNE_MKDIR = &H8
            SHCNE_NETSHARE = &H200
            SHCNE_NETUNSHARE = &H400
            SHCNE_RENAMEFOLDER = &H20000
            SHCNE_RENAMEITEM = &H1
            SHCNE_RMDIR = &H10
            SHCNE_SERVERDISCONNECT = &H4000
            SHCNE_UPDATEDIR = &H1000
            SHCNE_UPDATEIMAGE = &H8000
            SHCNE_UPDATEITEM = &H2000
            SHCNE_DISKEVENTS = &H2381F
            SHCNE_GLOBALEVENTS = &HC0581E0
            SHCNE_INTERRUPT = 2147483648
        End Enum

        <Flags()>
        Private Enum UFlags As UInteger
            SHCNF_DWORD = 3
            SHCNF_IDLIST = 0
            SHCNF_PATH = 5
            SHCNF_PRINTER = 2
            SHCNF_FLUSH = 4096
            SHCNF_FLUSHNOWAIT = &H2000
        End Enum

        Public Shared Sub SHChangeNotifyAll()
            ' Nothing for an IntPtr parameter becomes IntPtr.Zero, so no items are passed, which
            ' fits an association-wide event.
            SHChangeNotify(WEventsId.SHCNE_ASSOCCHANGED, UFlags.SHCNF_IDLIST, Nothing, Nothing)
        End Sub


        <DllImport("shell32.dll", EntryPoint:="SHChangeNotify", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Private Shared Sub SHChangeNotify(ByVal wEventId As WEventsId, ByVal uFlags As UFlags, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)
        End Sub

        Public Shared Sub SendMessageForRefleshIconCache()
            Try
                Dim dwResult As IntPtr
                ' The timeout is 5000 milliseconds. The return value and dwResult are ignored, and
                ' the empty Catch swallows any exception, so a failed refresh never reaches the
                ' caller.
                SendMessageTimeout(New IntPtr(&HFFFF), &H1A, Nothing, Nothing, &H2, 5000, dwResult)
            Catch ex As Exception

            End Try
        End Sub

        <DllImport("User32.dll", EntryPoint:="SendMessageTimeout", CharSet:=CharSet.Auto, SetLastError:=True)>
        Private Shared Function SendMessageTimeout( _
            ByVal hWnd As IntPtr, _
            ByVal msg As Integer, _
            ByVal wParam As IntPtr, _
            ByVal lParam As IntPtr, _
            ByVal fuFlags As Integer, _
            ByVal uTimeout As Integer, _
            <Out()> ByRef lpdwResult As IntPtr) As Integer
        End Function
    End Class

    Public Shared Sub SHChangeNotifyAll()
        NativeMethods.SHChangeNotifyAll()
    End Sub

    Public Shared Sub SendMessageForRefleshIconCache()
        NativeMethods.SendMessageForRefleshIconCache()
    End Sub

End Class
