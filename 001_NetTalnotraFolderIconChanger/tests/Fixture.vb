Imports System.IO

''' <summary>
''' Folders, preset icons and menus for the tests; the menus go through the example that plays
''' Explorer.
''' </summary>
Friend Module Fixture

    Public ReadOnly BlankIcon As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Blank.ico")

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A preset icon where the extension looks for it, under the system drive's root.
    ''' </summary>
    Public Function PresetIcon(ByVal name As String) As String
        Dim file As String = Path.Combine("/Icons/Talnotra.net", name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        If Not IO.File.Exists(file) Then IO.File.Copy(BlankIcon, file)
        Return file
    End Function

    Public Function DesktopIni(ByVal folder As String) As String()
        Return File.ReadAllLines(Path.Combine(folder, "desktop.ini"))
    End Function

    ''' <summary>
    ''' Has the extension fill a new popup menu and returns it as the example prints it.
    ''' </summary>
    Public Function ShowMenu(ByVal menu As IContextMenu, Optional ByVal flags As CMF = CMF.CMF_NORMAL) As String
        Dim hMenu As IntPtr = Win32Helpers.CreatePopupMenu()
        menu.QueryContextMenu(hMenu, 0, Explorer.FirstCommandId, Explorer.FirstCommandId + 100, flags)
        Return Explorer.DescribeMenu(hMenu, "")
    End Function

    Public Function OpenMenu(ByVal ParamArray folders() As String) As IContextMenu
        OpenMenu = Explorer.Initialize(folders)
        ShowMenu(OpenMenu)
    End Function

End Module
