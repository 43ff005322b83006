' Adds a "change folder icon" submenu to Explorer's right-click menu for folders, as a COM shell
' extension that Explorer calls in a fixed order: IShellExtInit.Initialize, then QueryContextMenu,
' then GetCommandString or InvokeCommand. Initialize stores the CF_HDROP handle for the selection
' and builds three shared maps from command offsets 11–19 to icon files on first use.
' QueryContextMenu turns that handle into a folder list and inserts two submenus, filled by
' PopulateHistoryMenu and PopulateDefaultMenu through AddMenuItem. InvokeCommand receives the
' chosen offset and applies an icon, opens a dialog or launches a page. The icon maps, cached
' bitmap handles and history manager are Shared and outlive each instance; the drop handle, folder
' list and history mapping belong to one instance. Option Compare Text makes the = and <> string
' comparisons here case-insensitive.
Option Compare Text

Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Security.Principal
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Exposes the class to COM under the three GUIDs below; RegisterServer and UnregisterServer write
''' and remove the ClassId, wrapped in braces, as the handler's CLSID.
''' </summary>
<ComClass(FolderContextMenuManager.ClassId, FolderContextMenuManager.InterfaceId, FolderContextMenuManager.EventsId)>
Public Class FolderContextMenuManager
    Implements IShellExtInit
    Implements IContextMenu

#Region "ComRegistration"

    Public Const ClassId As String = "8e14ab4d-2df4-4a68-a1d1-5722adeaf136"
    Public Const InterfaceId As String = "81cf6a0a-ca09-4588-8f15-d645d93db993"
    Public Const EventsId As String = "f5ccd37b-6a71-4827-9875-720f417040ff"

    ''' <summary>
    ''' Runs when the assembly is registered for COM. It adds the CLSID to the machine-wide approved
    ''' shell extensions and makes it the default value of a context-menu handler key under
    ''' Directory, which makes Explorer load this class for folder menus. Errors are only logged, so
    ''' registration is not reported as failed.
    ''' </summary>
    <ComRegisterFunction()>
    Private Shared Sub RegisterServer(ByVal str1 As String)
        Try
            Dim regkey As RegistryKey
            Dim ClassName As String = "{" & ClassId & "}"

            ' This key is opened for writing under HKLM. Both steps share one Try, so an exception
            ' here also leaves the handler key unwritten.
            regkey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", True)
            Using regkey
                regkey.SetValue(ClassName, "FolderIconChanger")
            End Using

            ' CreateSubKey opens the key if it already exists; the empty value name sets the key's
            ' default value to the CLSID.
            regkey = Registry.ClassesRoot.CreateSubKey("Directory\shellex\ContextMenuHandlers\FolderIconChanger")
            Using regkey
                regkey.SetValue("", ClassName)
            End Using

        Catch ex As Exception
            Logger.WriteLog(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Undoes RegisterServer in the same order: it removes the approval value, then the handler
    ''' key. Exceptions, such as a value or key that is already gone, are logged and swallowed.
    ''' </summary>
    <ComUnregisterFunction()>
    Private Shared Sub UnregisterServer(ByVal str1 As String)
        Try
            Dim regkey As RegistryKey
            Dim ClassName As String = "{" & ClassId & "}"

            regkey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", True)
            Using regkey
                regkey.DeleteValue(ClassName)
            End Using

            Registry.ClassesRoot.DeleteSubKey("Directory\shellex\ContextMenuHandlers\FolderIconChanger")

        Catch ex As Exception
            Logger.WriteLog(ex.ToString())
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Root of the drive that holds the system directory, e.g. "C:\" for "C:\Windows\system32"; the
    ''' icon folders below sit under it.
    ''' </summary>
    Private Shared SystemRootPath As String = Path.GetPathRoot(Environment.SystemDirectory)

    Private Shared WindowsVistaFolderRootPath As String = Path.Combine(SystemRootPath, "Icons\Talnotra.net\WindowsVistaFolder")
    Private Shared WindowsXpFolderRootPath As String = Path.Combine(SystemRootPath, "Icons\Talnotra.net\WindowsXpFolder")

    ''' <summary>
    ''' Menu colour recorded when the type was first loaded; Initialize compares it with the current
    ''' colour to detect a theme change and drop cached bitmaps.
    ''' </summary>
    Private Shared LastMenuColorString As String = MenuColorString

    ''' <summary>
    ''' HBITMAP shown on the main submenu entry. It is created once in QueryContextMenu, shared by
    ''' all instances, and freed only by Initialize after a menu colour change on OS versions below
    ''' 6.0.
    ''' </summary>
    Private Shared MainMenuBitmapHandle As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' HDROP taken from the data object in Initialize. If it stays zero, QueryContextMenu inserts
    ''' nothing.
    ''' </summary>
    Private m_hDrop As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Folders selected for this menu, set by QueryContextMenu and read by InvokeCommand, so
    ''' InvokeCommand depends on QueryContextMenu having run on the same instance.
    ''' </summary>
    Private targetDirInfoList As List(Of DirectoryInfo)

    ''' <summary>
    ''' Three icon sets keyed by command offsets 11–19, built once per process in Initialize. Their
    ''' IconFileInfo entries also carry a cached BitmapHandle that PopulateDefaultMenu fills and
    ''' Initialize may free.
    ''' </summary>
    Private Shared Map_idCmdとVistaFolderIcon As SortedDictionary(Of Integer, IconFileInfo)
    Private Shared Map_idCmdとXpClosedFolderIcon As SortedDictionary(Of Integer, IconFileInfo)
    Private Shared Map_idCmdとXpOpenFolderIcon As SortedDictionary(Of Integer, IconFileInfo)

    ''' <summary>
    ''' Shared history of applied icons. It is created at the end of the first Initialize, updated
    ''' by InvokeCommand and read by PopulateHistoryMenu.
    ''' </summary>
    Private Shared MenuIconHitory As IconHistoryManager
    ''' <summary>
    ''' Maps history offsets 21–29 to the entries shown in this instance's history submenu. Only
    ''' filled slots have a key; placeholder slots do not.
    ''' </summary>
    Private cmdIdToIconFileInfoMapping As New Dictionary(Of Integer, IconFileInfo)

    ''' <summary>
    ''' Returns a new separator description on each call; cbSize must carry the marshalled size for
    ''' InsertMenuItem to accept the structure.
    ''' </summary>
    Public ReadOnly Property MenuSeperator() As Win32Helpers.MENUITEMINFO
        Get
            Dim menuSepInfo = New Win32Helpers.MENUITEMINFO()
            menuSepInfo.cbSize = CUInt(Marshal.SizeOf(menuSepInfo))
            menuSepInfo.fMask = CUInt(Win32Helpers.MENUITEMINFOMask.MIIM_TYPE)
            menuSepInfo.fType = CUInt(Win32Helpers.MFT.MFT_SEPARATOR)
            Return menuSepInfo
        End Get
    End Property

    ''' <summary>
    ''' Current system menu colour as zero-padded decimal RGB, e.g. R=240, G=240, B=5 gives
    ''' "240-240-005".
    ''' </summary>
    Private Shared ReadOnly Property MenuColorString() As String
        Get
            Dim color As System.Drawing.Color = System.Drawing.SystemColors.Menu
            Return color.R.ToString("000") _
                & "-" & color.G.ToString("000") _
                & "-" & color.B.ToString("000")
        End Get
    End Property

    ''' <summary>
    ''' Chooses the icon set from the saved setting: 1 Vista, 2 XP closed, 3 XP open, and any other
    ''' value falls back to Vista without being saved. A value of 0 means no choice yet, so the set
    ''' is picked from the OS version (6.0 or later gets Vista) and the choice is saved, making
    ''' later calls take case 1 or 2. The shared map itself is returned, so changes to its entries
    ''' are seen by every caller.
    ''' </summary>
    Private Shared ReadOnly Property MenuIconSetMap() As IDictionary(Of Integer, IconFileInfo)
        Get
            Select Case My.Settings.MenuIconSetNumber
                Case 0
                    If System.Environment.OSVersion.Version >= New System.Version(6, 0, 0, 0) Then
                        ' Windows Vistaアイコンセットを設定
                        My.Settings.MenuIconSetNumber = 1
                        My.Settings.Save()

                        Return Map_idCmdとVistaFolderIcon
                    Else
                        ' Windows XPクローズドアイコンセットを設定
                        My.Settings.MenuIconSetNumber = 2
                        My.Settings.Save()

                        Return Map_idCmdとXpClosedFolderIcon
                    End If

                Case 1
                    Return Map_idCmdとVistaFolderIcon

                Case 2
                    Return Map_idCmdとXpClosedFolderIcon

                Case 3
                    Return Map_idCmdとXpOpenFolderIcon

                Case Else
                    Return Map_idCmdとVistaFolderIcon
            End Select

        End Get
    End Property

    ''' <summary>
    ''' idCmdFirst passed to QueryContextMenu. AddMenuItem adds it to each offset, so a menu ID is
    ''' idCmdFirst + offset, and InvokeCommand receives the plain offset as the verb.
    ''' </summary>
    Private m_firstCmdId As UInteger

    ''' <summary>
    ''' Always returns 0 (S_OK), even after an exception. On failure m_hDrop is cleared, so the
    ''' later QueryContextMenu adds nothing instead of the shell seeing an error.
    ''' </summary>
    Private Function _
        Initialize(ByVal pidlFolder As IntPtr, _
                   ByVal lpdobj As IntPtr, _
                   ByVal hKeyProgID As UInteger) _
        As Integer Implements IShellExtInit.Initialize

        Try

            Logger.WriteLog("")
            Logger.WriteLog("------------------------------------------------")
            Logger.WriteLog("IShellExtInit.Initialize() が呼ばれました。")
            Logger.WriteLog("OSバージョン＝" & My.Computer.Info.OSVersion)

            ' With no data object, success is returned with m_hDrop still zero.
            If lpdobj = IntPtr.Zero Then Return 0

            Dim oData As ComTypes.IDataObject = _
                CType(Marshal.GetObjectForIUnknown(lpdobj), ComTypes.IDataObject)

            ' Requests the file-drop list (CF_HDROP) as global memory for the whole content;
            ' lindex -1 means all of the data.
            Dim format As New FORMATETC()
            format.cfFormat = CShort(ClipboardFormat.CF_HDROP)
            format.ptd = IntPtr.Zero
            format.dwAspect = DVASPECT.DVASPECT_CONTENT
            format.lindex = -1
            format.tymed = TYMED.TYMED_HGLOBAL

            Dim medium As New STGMEDIUM()
            oData.GetData(format, medium)

            ' For TYMED_HGLOBAL the union member is the HGLOBAL, which for CF_HDROP is the HDROP
            ' that DragQueryFile reads in GetSelectedFolderList.
            m_hDrop = medium.unionmember

            ' The maps are Shared, so they are built only by the first Initialize in the process.
            ' Their keys 11–19 must match the Case 11 To 19 branch in InvokeCommand and the help
            ' lookup in GetCommandString.
            If Map_idCmdとVistaFolderIcon Is Nothing Then
                Map_idCmdとVistaFolderIcon = New SortedDictionary(Of Integer, IconFileInfo)
                With Map_idCmdとVistaFolderIcon
                    .Add(11, New IconFileInfo With {.IconFileName = "Orange", .IconExplane = "オレンジ"})
                    .Add(12, New IconFileInfo With {.IconFileName = "Red", .IconExplane = "赤"})
                    .Add(13, New IconFileInfo With {.IconFileName = "Pink", .IconExplane = "ピンク"})
                    .Add(14, New IconFileInfo With {.IconFileName = "Purple", .IconExplane = "紫"})
                    .Add(15, New IconFileInfo With {.IconFileName = "Blue", .IconExplane = "青"})
                    .Add(16, New IconFileInfo With {.IconFileName = "Green", .IconExplane = "緑"})
                    .Add(17, New IconFileInfo With {.IconFileName = "Yellow", .IconExplane = "黄"})
                    .Add(18, New IconFileInfo With {.IconFileName = "White", .IconExplane = "白"})
                    .Add(19, New IconFileInfo With {.IconFileName = "Black", .IconExplane = "黒"})
                End With

                For Each fileInfo In Map_idCmdとVistaFolderIcon.Values
                    ' For example, Orange becomes <system drive
                    ' root>\Icons\Talnotra.net\WindowsVistaFolder\UserFolder Mat Orange
                    ' BlueTag.ico.
                    fileInfo.IconFileName = Path.Combine(WindowsVistaFolderRootPath, "UserFolder Mat " + fileInfo.IconFileName + " BlueTag.ico")
                    ' The suffix is appended once, since the null check above keeps this loop from
                    ' running again.
                    fileInfo.IconExplane &= " のフォルダアイコン"
                Next
            End If

            ' The XP sets use the same keys but a different palette from the Vista set: "Lha" with
            ' the aqua caption at 14→15 and "Clear" at 18 take the place of Purple and White.
            If Map_idCmdとXpClosedFolderIcon Is Nothing Then
                Map_idCmdとXpClosedFolderIcon = New SortedDictionary(Of Integer, IconFileInfo)
                With Map_idCmdとXpClosedFolderIcon
                    .Add(11, New IconFileInfo With {.IconFileName = "Orange", .IconExplane = "オレンジ"})
                    .Add(12, New IconFileInfo With {.IconFileName = "Red", .IconExplane = "赤"})
                    .Add(13, New IconFileInfo With {.IconFileName = "Pink", .IconExplane = "ピンク"})
                    .Add(14, New IconFileInfo With {.IconFileName = "Blue", .IconExplane = "青"})
                    .Add(15, New IconFileInfo With {.IconFileName = "Lha", .IconExplane = "アクア"})
                    .Add(16, New IconFileInfo With {.IconFileName = "Green", .IconExplane = "緑"})
                    .Add(17, New IconFileInfo With {.IconFileName = "Yellow", .IconExplane = "黄"})
                    .Add(18, New IconFileInfo With {.IconFileName = "Clear", .IconExplane = "クリア"})
                    .Add(19, New IconFileInfo With {.IconFileName = "Black", .IconExplane = "黒"})
                End With

                For Each fileInfo In Map_idCmdとXpClosedFolderIcon.Values
                    ' No space follows "standard", e.g. Blue becomes <system drive
                    ' root>\Icons\...\WindowsXpFolder\standardBlue Folder Closed.ico.
                    fileInfo.IconFileName = Path.Combine(WindowsXpFolderRootPath, "standard" + fileInfo.IconFileName + " Folder Closed.ico")
                    fileInfo.IconExplane &= " のフォルダアイコン"
                Next
            End If

            ' Same names and keys as the closed set; only the file suffix differs ("Folder
            ' Opened.ico").
            If Map_idCmdとXpOpenFolderIcon Is Nothing Then
                Map_idCmdとXpOpenFolderIcon = New SortedDictionary(Of Integer, IconFileInfo)
                With Map_idCmdとXpOpenFolderIcon
                    .Add(11, New IconFileInfo With {.IconFileName = "Orange", .IconExplane = "オレンジ"})
                    .Add(12, New IconFileInfo With {.IconFileName = "Red", .IconExplane = "赤"})
                    .Add(13, New IconFileInfo With {.IconFileName = "Pink", .IconExplane = "ピンク"})
                    .Add(14, New IconFileInfo With {.IconFileName = "Blue", .IconExplane = "青"})
                    .Add(15, New IconFileInfo With {.IconFileName = "Lha", .IconExplane = "アクア"})
                    .Add(16, New IconFileInfo With {.IconFileName = "Green", .IconExplane = "緑"})
                    .Add(17, New IconFileInfo With {.IconFileName = "Yellow", .IconExplane = "黄"})
                    .Add(18, New IconFileInfo With {.IconFileName = "Clear", .IconExplane = "クリア"})
                    .Add(19, New IconFileInfo With {.IconFileName = "Black", .IconExplane = "黒"})
                End With

                For Each fileInfo In Map_idCmdとXpOpenFolderIcon.Values
                    fileInfo.IconFileName = Path.Combine(WindowsXpFolderRootPath, "standard" + fileInfo.IconFileName + " Folder Opened.ico")
                    fileInfo.IconExplane &= " のフォルダアイコン"
                Next
            End If

            ' メニュー色の値が前回から変わっていた場合、Hbitmapをキャッシュしている変数をnullに設定する
            If LastMenuColorString <> MenuColorString Then
                ' The current colour is stored before any bitmaps are freed, so later Initialize
                ' calls see no change and do not free them again.
                Logger.WriteLog(String.Format("メニューの色が変わりました。前＝{0}、今＝{1}", LastMenuColorString, MenuColorString))
                LastMenuColorString = MenuColorString

                ' Only on OS versions below 6.0 are cached bitmaps freed and zeroed; the zero
                ' handles make QueryContextMenu and PopulateDefaultMenu create them again against
                ' the new menu colour. On 6.0 and later the cached bitmaps are kept.
                If System.Environment.OSVersion.Version < New System.Version(6, 0, 0, 0) Then

                    If MainMenuBitmapHandle <> IntPtr.Zero Then
                        Win32Helpers.DeleteObject(MainMenuBitmapHandle)
                        MainMenuBitmapHandle = IntPtr.Zero
                    End If

                    For Each info As IconFileInfo In Map_idCmdとVistaFolderIcon.Values
                        If info.BitmapHandle <> IntPtr.Zero Then
                            Win32Helpers.DeleteObject(info.BitmapHandle)
                            info.BitmapHandle = IntPtr.Zero
                        End If
                    Next

                    For Each info As IconFileInfo In Map_idCmdとXpClosedFolderIcon.Values
                        If info.BitmapHandle <> IntPtr.Zero Then
                            Win32Helpers.DeleteObject(info.BitmapHandle)
                            info.BitmapHandle = IntPtr.Zero
                        End If
                    Next

                    For Each info As IconFileInfo In Map_idCmdとXpOpenFolderIcon.Values
                        If info.BitmapHandle <> IntPtr.Zero Then
                            Win32Helpers.DeleteObject(info.BitmapHandle)
                            info.BitmapHandle = IntPtr.Zero
                        End If
                    Next

                    MenuIconHitory.ClearIconCache()
                End If
            End If

            ' Created once and shared by every later instance.
            If MenuIconHitory Is Nothing Then
                MenuIconHitory = New IconHistoryManager
            End If

            Return 0

        Catch ex As Exception
            ' Clearing m_hDrop makes QueryContextMenu return early without adding items.
            Logger.WriteLog("Initializeで例外が発生しました。" + ex.Message)
            m_hDrop = IntPtr.Zero
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Supplies help text for offsets 1–5 and for the current set's offsets 11–19; every other
    ''' offset, including the history items 21–29, gets an empty string.
    ''' </summary>
    Private Sub _
        GetCommandString(ByVal idCmd As UInteger, _
                         ByVal uFlags As UInteger, _
                         ByVal pwReserved As IntPtr, _
                         ByVal commandString As IntPtr, _
                         ByVal cchMax As UInteger) _
        Implements IContextMenu.GetCommandString

        Dim helpString As String = ""
        Select Case idCmd
            Case 1
                helpString = "ファイルを指定してフォルダのアイコンを変更します"
            Case 2
                helpString = "標準のフォルダのアイコンに変更します"
            Case 3
                helpString = "「フォルダのアイコンを変更」を設定します"
            Case 4
                helpString = "「フォルダのアイコンを変更」についての情報を表示します"
            Case 5
                helpString = "デフォルトのアイコンを変更したり、アイコンの表示を修復します"
        End Select

        ' Runs after the Select, so a matching icon key sets the text. For example, offset 15 in
        ' the Vista set gives "青 のフォルダアイコン に変更します。".
        For Each iconInfoKeyValue In MenuIconSetMap
            If idCmd = iconInfoKeyValue.Key Then
                helpString = iconInfoKeyValue.Value.IconExplane + " に変更します。"
            End If
        Next

        ' Only the help-text requests (1 and 5, the ANSI and Unicode GCS_HELPTEXT flags) copy
        ' text, truncated to cchMax by lstrcpyn. Verb requests (0 and 4) and all other flags get
        ' nothing.
        Select Case uFlags
            Case 0, 4
                Return

            Case 1, 5
                Win32Helpers.lstrcpyn(commandString, helpString, CInt(cchMax))

            Case Else
                Return
        End Select

    End Sub

    ''' <summary>
    ''' Reads the invocation info from unmanaged memory and dispatches on the command offset. Every
    ''' exception is logged and swallowed, so the shell never sees a failure.
    ''' </summary>
    Private Sub _
        InvokeCommand(ByVal pici As IntPtr) _
        Implements IContextMenu.InvokeCommand

        Logger.WriteLog("InvokeCommand()を実行します。")

        Try

            Dim cmi = _
                CType( _
                    Marshal.PtrToStructure(pici, GetType(CMINVOKECOMMANDINFO)), _
                    CMINVOKECOMMANDINFO)


            ' A verb value above Int32.MaxValue returns without any action; this check also keeps
            ' ToInt32 below from overflowing.
            If cmi.verb.ToInt64 > Int32.MaxValue Then
                Return
            End If
            Dim verb As Integer = cmi.verb.ToInt32()

            Logger.WriteLog("myCmdId=" & verb.ToString)

            ' Offsets 1–7 are fixed commands created by PopulateDefaultMenu, 11–19 come from the
            ' current icon set, and 21–29 come from the history submenu.
            Select Case verb
                Case 1
                    Dim pexc = New FolderIconChangeExecute()
                    pexc.ChangeFolderIconByDialog(targetDirInfoList, MenuIconHitory)

                Case 2
                    For Each target In targetDirInfoList

                        If target.Exists Then
                            ' Applies resource index 3 of shell32.dll, which the "標準のフォルダアイコン"
                            ' item restores; the path is passed with %SystemRoot% unexpanded.
                            Dim ico = New IconFileInfo("%SystemRoot%\system32\shell32.dll", 3)
                            ico.ChangeFolderIcon(target)

                        Else
                            Logger.WriteLog("アイコン変更対象のフォルダは存在しませんでした。フォルダ名：" + target.FullName)
                        End If

                    Next

                Case 3
                    Dim sdlg = New SettingDialog()
                    sdlg.ShowDialog()

                Case 4
                    Dim vidlg = New VersionInformationDialog()
                    vidlg.ShowDialog()

                    ' ログファイルが存在する場合、出力可能にする
                    Logger.ChangeCanWriteLogPropertyIfExistLogFile()

                Case 5 ' その他の機能ダイアログを表示
                    Dim advancedFunctionsForm = New AdvancedFunctionsDialog(targetDirInfoList)
                    ' Visual styles are enabled before the form is shown so its controls draw
                    ' themed. The form is disposed explicitly after the modal dialog closes.
                    Application.EnableVisualStyles()
                    advancedFunctionsForm.ShowDialog()
                    advancedFunctionsForm.Dispose()

                Case 6
                    ' Opens the help page through the shell's default handler for the URL.
                    System.Diagnostics.Process.Start("http://help.example/foldericonchanger")

                Case 7
                    System.Diagnostics.Process.Start("http://icons.example")

                Case 11 To 19

                    ' The set is looked up again at invoke time, and each set defines all nine
                    ' keys 11–19.
                    Dim iconFileInfo = MenuIconSetMap(verb)

                    ' If the icon file is missing, an error box is shown and no folder or history
                    ' is changed.
                    If Not System.IO.File.Exists(iconFileInfo.IconFileName) Then
                        MessageBox.Show("指定のアイコンが見つかりませんでした。" + vbCrLf + iconFileInfo.IconFileName, "フォルダのアイコンを変更", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If

                    For Each target In targetDirInfoList

                        If target.Exists Then
                            iconFileInfo.ChangeFolderIcon(target)

                        Else
                            Logger.WriteLog("アイコン変更対象のフォルダは存在しませんでした。フォルダ名：" + target.FullName)
                        End If

                    Next

                    ' Records the applied icon so it can appear in the history submenu of later
                    ' menus.
                    MenuIconHitory.UpdateHistory(iconFileInfo)

                Case 21 To 29
                    ' Only filled history slots are in the mapping. A missing key throws
                    ' KeyNotFoundException, which the Catch below logs.
                    Dim iconFileInfo = cmdIdToIconFileInfoMapping(verb)

                    If Not System.IO.File.Exists(iconFileInfo.IconFileName) Then
                        MessageBox.Show("指定のアイコンが見つかりませんでした。" + vbCrLf + iconFileInfo.IconFileName, "フォルダのアイコンを変更", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If

                    For Each target In targetDirInfoList

                        If target.Exists Then
                            iconFileInfo.ChangeFolderIcon(target)

                        Else
                            Logger.WriteLog("アイコン変更対象のフォルダは存在しませんでした。フォルダ名：" + target.FullName)
                        End If

                    Next

                    MenuIconHitory.UpdateHistory(iconFileInfo)

                    ' For a source that is not a .ico file, such as a DLL icon library, a notice
                    ' follows the change; the folders have already been updated at that point.
                    Dim ext As String = Path.GetExtension(iconFileInfo.IconFileName).ToLower()
                    If ext <> ".ico" Then
                        MessageBox.Show("フォルダのアイコンをアイコンライブラリ（" + ext + "）のアイコンに変更しました。" + vbCrLf + "アイコンファイル（.ico）以外を指定した場合、他のコンピュータから見ることができません。", "フォルダのアイコンを変更", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                ' Offsets 8–10 and 20 are accepted and do nothing.
                Case 8, 9, 10, 20

                Case Else
                    Return

            End Select

        Catch ex As Exception
            Logger.WriteLog("InvokeCommandで例外が発生しました。" + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Returns the selected folders, or an empty list, which tells QueryContextMenu to add no menu.
    ''' The list is empty for a zero handle, for default-only or verbs-only requests, and for any
    ''' selected item that is not an existing directory. The menu therefore appears only when every
    ''' selected item is a folder. On OS version 6.1 and later, CMF_OPTIMIZEFORINVOKE throws instead
    ''' of returning.
    ''' </summary>
    Private Shared Function GetSelectedFolderList(ByVal hDrop As IntPtr, ByVal uFlags As CMF) As List(Of DirectoryInfo)
        Dim dirInfoList As New List(Of DirectoryInfo)

        If hDrop = IntPtr.Zero Then
            Return dirInfoList
        End If

        ' CMF_DEFAULTONLY asks only for a default verb, and this handler supplies none.
        If (uFlags And CMF.CMF_DEFAULTONLY) <> 0 Then
            Logger.WriteLog("DEFAULTONLYなので抜けます")
            Return dirInfoList
        End If

        ' CMF_VERBSONLY is used for shortcut menus, and no folder items are offered there.
        If (uFlags And CMF.CMF_VERBSONLY) <> 0 Then
            Logger.WriteLog("ショートカットから")
            Return dirInfoList
        End If


        ' OSが Windows 7 以上の場合、CMF_OPTIMIZEFORINVOKE が指定された時はメニューを作成しない
        If System.Environment.OSVersion.Version >= New System.Version(6, 1, 0, 0) Then
            ' The exception is not caught by QueryContextMenu, so COM interop returns it to the
            ' shell as a failure HRESULT and no items are inserted.
            If (uFlags And CMF.CMF_OPTIMIZEFORINVOKE) <> 0 Then
                Logger.WriteLog("uFlags=CMF_OPTIMIZEFORINVOKE なのでメニュー作成しません。")
                Throw New Exception("uFlags=CMF_OPTIMIZEFORINVOKE なのでメニュー作成しません。")
            End If
        End If

        ' If all four low flag bits are clear, the call is logged as coming from a right-button
        ' drag; this branch only logs.
        If (uFlags And &HF) = 0 Then
            Logger.WriteLog("右ボタンドラッグから")
        ElseIf (uFlags And CMF.CMF_EXPLORE) <> 0 Then
            Logger.WriteLog("エクスプローラから")
        End If

        ' Index 0xFFFFFFFF with a null buffer makes DragQueryFile return the number of dropped
        ' items instead of a name.
        Dim countSelected As UInteger = Win32Helpers.DragQueryFile(hDrop, UInteger.MaxValue, Nothing, 0)
        Logger.WriteLog("countSelected=" + countSelected.ToString())

        If countSelected < 1 Then
            Return dirInfoList
        End If

        ' The loop counts from 1, so index i - 1 reads items 0 through count - 1.
        For i As UInteger = 1 To countSelected

            Try


                Dim sb As New StringBuilder(1024)
                Win32Helpers.DragQueryFile(hDrop, i - 1, sb, (sb.Capacity + 1))
                Dim selectedName As String = sb.ToString()
                Logger.WriteLog(i.ToString("00") + " selectedName=" + selectedName)
                Dim selectedFolder As New DirectoryInfo(selectedName)
                ' One item that is not an existing directory empties the list and stops, so mixed
                ' file and folder selections get no menu. An exception on one item is only logged,
                ' and that item is skipped.
                If selectedFolder.Exists Then
                    dirInfoList.Add(selectedFolder)
                Else
                    dirInfoList.Clear()
                    Return dirInfoList
                End If

            Catch ex As Exception
                Logger.WriteLog("選択されたアイテムがディレクトリかのチェック中に例外が発生。" + ex.Message)
            End Try

        Next

        Return dirInfoList
    End Function

    ''' <summary>
    ''' The Integer overload converts with CUInt, which throws OverflowException for a negative
    ''' position; callers pass 0 or more.
    ''' </summary>
    Private Sub InsertMenuSeperator(ByVal hMenu As IntPtr, ByVal position As Integer)
        InsertMenuSeperator(hMenu, CUInt(position))
    End Sub
    Private Sub InsertMenuSeperator(ByVal hMenu As IntPtr, ByVal position As UInteger)
        ' True makes the position an index in hMenu, not a command ID.
        Win32Helpers.InsertMenuItem(hMenu, position, True, MenuSeperator)
    End Sub

    ''' <summary>
    ''' Inserts, starting at iMenu, a separator, the history submenu, the main submenu and another
    ''' separator. It returns 30 after inserting, and 1 without inserting when there is no drop
    ''' handle or no qualifying folder. The selection check runs outside the Try, so its exception
    ''' reaches the shell directly.
    ''' </summary>
    Private Function _
        QueryContextMenu(ByVal hMenu As IntPtr, _
                         ByVal iMenu As UInteger, _
                         ByVal idCmdFirst As UInteger, _
                         ByVal idCmdLast As UInteger, _
                         ByVal uFlags As CMF) _
        As UInteger Implements IContextMenu.QueryContextMenu
        Logger.WriteLog("IContextMenu.QueryContextMenu() が呼ばれました。")
        Logger.WriteLog(String.Format("  uFlag={0}、idCmdFirst={1}、idCmdLast={2}", Hex(CUInt(uFlags)), idCmdFirst, idCmdLast))
        If m_hDrop = IntPtr.Zero Then Return 1

        targetDirInfoList = GetSelectedFolderList(m_hDrop, uFlags)
        If targetDirInfoList.Count = 0 Then
            Return 1
        End If

        ' OSが Windows 7 未満で、かつ、フォルダが1つ選択されている場合に対処
        If System.Environment.OSVersion.Version < New System.Version(6, 1, 0, 0) Then
            If targetDirInfoList.Count = 1 Then
                If targetDirInfoList(0).FullName.StartsWith(System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)) Then
                    Dim message = "Windows Vista、XP の場合、スタートメニュー直下のフォルダにおいては、右クリックメニューは対応していません。"
                    Logger.WriteLog(message)
                    Logger.WriteLog("スタートメニューパス＝" + System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu))
                    ' 右クリックメニューは作成せず、例外を発生する
                    Throw New Exception(message)
                End If
            End If
        End If

        ' Must be set before the Populate calls, since AddMenuItem adds it to every item ID.
        m_firstCmdId = idCmdFirst

        Try
            InsertMenuSeperator(hMenu, iMenu)

            '
            ' 履歴メニューを配置
            '
            Dim historyMenuHMenu = Win32Helpers.CreatePopupMenu()
            ' The popup is filled before it is attached. PopulateHistoryMenu also fills this
            ' instance's history mapping, which InvokeCommand reads.
            PopulateHistoryMenu(historyMenuHMenu)

            Dim historyMenuInfo = New Win32Helpers.MENUITEMINFO()
            historyMenuInfo.cbSize = CUInt(Marshal.SizeOf(historyMenuInfo))
            historyMenuInfo.fMask = _
                CUInt( _
                    Win32Helpers.MENUITEMINFOMask.MIIM_ID _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_SUBMENU _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_STRING _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_BITMAP _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_FTYPE)
            historyMenuInfo.hSubMenu = historyMenuHMenu
            historyMenuInfo.fType = CUInt(Win32Helpers.MFT.MFT_STRING)
            historyMenuInfo.dwTypeData = "最近使ったアイコンに変更(&E)"
            Win32Helpers.InsertMenuItem(hMenu, iMenu + 1UI, True, historyMenuInfo)

            '
            ' デフォルトメニューを配置
            '
            Dim folderIconMenuHMenu = Win32Helpers.CreatePopupMenu()
            PopulateDefaultMenu(folderIconMenuHMenu)

            Dim folderIconMenuInfo = New Win32Helpers.MENUITEMINFO()
            folderIconMenuInfo.cbSize = CUInt(Marshal.SizeOf(folderIconMenuInfo))
            folderIconMenuInfo.fMask = _
                CUInt( _
                    Win32Helpers.MENUITEMINFOMask.MIIM_ID _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_SUBMENU _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_STRING _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_BITMAP _
                    Or Win32Helpers.MENUITEMINFOMask.MIIM_FTYPE)
            folderIconMenuInfo.hSubMenu = folderIconMenuHMenu
            folderIconMenuInfo.fType = CUInt(Win32Helpers.MFT.MFT_STRING)

            ' Count prefix only for several folders, e.g. three gives "フォルダ3個のアイコンを変更(&F)"; one
            ' folder gives "フォルダのアイコンを変更(&F)".
            Dim folderSuu = ""
            If targetDirInfoList.Count > 1 Then
                folderSuu = targetDirInfoList.Count.ToString & "個"
            End If
            folderIconMenuInfo.dwTypeData = "フォルダ" & folderSuu & "のアイコンを変更(&F)"
            ' サンプルアイコンの設定
            If MainMenuBitmapHandle = IntPtr.Zero Then
                Using icon As Icon = New Icon(My.Resources.FolderIconChanger, 16, 16)
                    MainMenuBitmapHandle = IconUtil.GetHbitmapFromIcon(icon)
                End Using
            End If
            folderIconMenuInfo.hbmpItem = MainMenuBitmapHandle

            Win32Helpers.InsertMenuItem(hMenu, iMenu + 2UI, True, folderIconMenuInfo)

            InsertMenuSeperator(hMenu, iMenu + 3UI)

        Catch ex As Exception
            Logger.WriteLog("メニュー追加中に例外が発生。" + ex.Message)
            ' The exception is rethrown after logging, so the shell receives a failure; items
            ' inserted before the failure stay in hMenu.
            Throw
        End Try

        ' The highest offset used is 29, so 30 reports 29 + 1 command IDs as taken from
        ' idCmdFirst.
        Return 30
    End Function

    ''' <summary>
    ''' Inserts one string item whose ID is m_firstCmdId plus the offset, e.g. idCmdFirst 100 and
    ''' offset 15 give wID 115. Below OS version 6.0 the text gets two leading spaces. isGray adds
    ''' MIIM_STATE and sets fState to 1; callers pass it when an item has no bitmap or is an empty
    ''' history slot.
    ''' </summary>
    Private Sub AddMenuItem(ByVal hMenu As IntPtr, ByVal text As String, ByVal myCmdId As Integer, ByVal position As Integer, ByVal hBitmap As IntPtr, Optional ByVal isGray As Boolean = False)

        Dim menuItemInfo = New Win32Helpers.MENUITEMINFO()
        menuItemInfo.cbSize = CUInt(Marshal.SizeOf(menuItemInfo))
        menuItemInfo.fMask = _
            CUInt( _
                Win32Helpers.MENUITEMINFOMask.MIIM_ID _
                Or Win32Helpers.MENUITEMINFOMask.MIIM_STRING _
                Or Win32Helpers.MENUITEMINFOMask.MIIM_BITMAP _
                Or Win32Helpers.MENUITEMINFOMask.MIIM_FTYPE)
        menuItemInfo.wID = m_firstCmdId + CUInt(myCmdId)
        menuItemInfo.fType = CUInt(Win32Helpers.MFT.MFT_STRING)
        If System.Environment.OSVersion.Version < New System.Version(6, 0, 0, 0) Then
            menuItemInfo.dwTypeData = "  " + text
        Else
            menuItemInfo.dwTypeData = text
        End If
        menuItemInfo.hbmpItem = hBitmap
        If isGray Then
            menuItemInfo.fMask = menuItemInfo.fMask Or CUInt(Win32Helpers.MENUITEMINFOMask.MIIM_STATE)
            menuItemInfo.fState = 1UI
        End If
        Win32Helpers.InsertMenuItem(hMenu, CUInt(position), True, menuItemInfo)

    End Sub


    ''' <summary>
    ''' Shows up to nine history entries with offsets 21 to 29, numbered &amp;1 to &amp;9 in history
    ''' order. Entries already in the current icon set are skipped without using a number. Remaining
    ''' slots up to 9 are filled with greyed placeholders, so the submenu always has nine items; two
    ''' usable entries give live offsets 21 and 22 and placeholders 23 to 29.
    ''' </summary>
    Private Sub PopulateHistoryMenu(ByVal hMenu As IntPtr)

        Logger.WriteLog("履歴メニューアイテムを配置します。")

        Dim iconText As String = ""
        Dim myCmdId As Integer
        ' Starts at -1 so the first increment inserts at position 0.
        Dim menuPos As Integer = -1

        Dim nowHistoryNumber As Integer = 0

        For Each iconInfo In MenuIconHitory.GetIconInfoHistory()

            If nowHistoryNumber >= 9 Then
                Exit For
            End If

            iconText = ""

            Dim exists As Boolean = False
            ' Keys are compared case-insensitively; a history icon that the current set already
            ' shows in the main submenu is not repeated here.
            For Each iconInfo2 In MenuIconSetMap.Values
                If String.Compare(iconInfo2.Key, iconInfo.Key, True) = 0 Then
                    exists = True
                    Exit For
                End If
            Next

            If exists Then
                Continue For
            End If

            ' The caption comes from whichever built-in set defines the icon, checked in the order
            ' Vista, XP closed, XP open. This matters when the history holds an icon from a set
            ' other than the current one.
            If String.IsNullOrEmpty(iconText) Then
                ' Windows Vistaアイコンセット内から捜す
                For Each verFileInfo In Map_idCmdとVistaFolderIcon.Values
                    If String.Compare(verFileInfo.Key, iconInfo.Key, True) = 0 Then
                        iconText = verFileInfo.IconExplane
                        Exit For
                    End If
                Next
            End If

            If String.IsNullOrEmpty(iconText) Then
                ' Windows Xpアイコンセット(Closed)内から捜す
                For Each verFileInfo In Map_idCmdとXpClosedFolderIcon.Values
                    If String.Compare(verFileInfo.Key, iconInfo.Key, True) = 0 Then
                        iconText = verFileInfo.IconExplane
                        Exit For
                    End If
                Next
            End If

            If String.IsNullOrEmpty(iconText) Then
                ' Windows Xpアイコンセット(Open)内から捜す
                For Each verFileInfo In Map_idCmdとXpOpenFolderIcon.Values
                    If String.Compare(verFileInfo.Key, iconInfo.Key, True) = 0 Then
                        iconText = verFileInfo.IconExplane
                        Exit For
                    End If
                Next
            End If

            ' Fallback caption when no set matched: the entry's own explanation, else the file
            ' name. For a .ico file the extension is dropped; otherwise the name and index are
            ' shown, e.g. "set.dll , 4".
            If String.IsNullOrEmpty(iconText) Then
                If String.IsNullOrEmpty(iconInfo.IconExplane) Then
                    If Path.GetExtension(iconInfo.IconFileName).ToLower = ".ico" Then
                        iconText = Path.GetFileNameWithoutExtension(iconInfo.IconFileName)
                    Else
                        iconText = Path.GetFileName(iconInfo.IconFileName) + " , " + CStr(iconInfo.IconIndex)
                    End If
                Else
                    iconText = iconInfo.IconExplane
                End If
            End If

            nowHistoryNumber += 1
            ' The leading &n makes the digit the access key, e.g. "&1 赤 のフォルダアイコン".
            iconText = "&" & CStr(nowHistoryNumber) & " " & iconText

            myCmdId = 20 + nowHistoryNumber
            menuPos += 1
            ' An entry with no cached bitmap is shown greyed but still gets a mapping below.
            AddMenuItem(hMenu, iconText, myCmdId, menuPos, iconInfo.BitmapHandle, iconInfo.BitmapHandle = IntPtr.Zero)
            cmdIdToIconFileInfoMapping(myCmdId) = iconInfo

        Next

        ' 履歴が無い場合、無効に見せるためnullを渡す

        For nowHistoryNumber2 = nowHistoryNumber + 1 To 9
            ' Placeholders get no mapping entry and have only a number as text.
            iconText = "&" & CStr(nowHistoryNumber2) & " "
            myCmdId = 20 + nowHistoryNumber2
            menuPos += 1
            AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero, True)
        Next

    End Sub

    ''' <summary>
    ''' Fills the main submenu in a fixed order: file choice (1), separator, the nine set icons
    ''' (11–19), default icon (2), separator, download (7), other functions (5), separator, settings
    ''' (3), help (6), version (4). The positions advance one by one from 0, so inserting an item
    ''' means shifting only the later increments.
    ''' </summary>
    Private Sub PopulateDefaultMenu(ByVal hMenu As IntPtr)

        Logger.WriteLog("デフォルトメニューアイテムを配置します。")

        Dim iconText As String = ""
        Dim myCmdId As Integer

        Dim menuPos As Integer = 0
        myCmdId = 0

        iconText = "ファイルの選択(&F)..."
        myCmdId = 1
        menuPos = 0
        AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero)

        menuPos += 1
        InsertMenuSeperator(hMenu, menuPos)

        Dim menuIconNumber As Integer = 0
        Dim iconFileInfo As IconFileInfo
        ' SortedDictionary enumerates keys in ascending order, so offset 11 is labelled &1 and
        ' offset 19 is labelled &9.
        For Each idCmdToIcon In MenuIconSetMap

            iconFileInfo = idCmdToIcon.Value

            ' メニュー用のアイコンファイルをロードしHBITMAPキャッシュに格納する
            If iconFileInfo.BitmapHandle = IntPtr.Zero Then
                Try
                    If File.Exists(iconFileInfo.IconFileName) Then
                        Using icon As Icon = New Icon(iconFileInfo.IconFileName, 24, 24)
                            iconFileInfo.BitmapHandle = IconUtil.GetHbitmapFromIcon(icon)
                        End Using
                    End If
                Catch ex As Exception
                    Logger.WriteLog("メニューフォルダアイコンのBITMAPハンドルの初期化に失敗しました。" + ex.ToString())
                End Try
            End If

            menuIconNumber += 1
            iconText = "&" & CStr(menuIconNumber) & " " & iconFileInfo.IconExplane
            myCmdId = idCmdToIcon.Key
            menuPos += 1
            AddMenuItem(hMenu, iconText, myCmdId, menuPos, iconFileInfo.BitmapHandle, iconFileInfo.BitmapHandle = IntPtr.Zero)
        Next

        ' &0 gives the default icon the access key after the nine numbered colours.
        iconText = "&0 標準のフォルダアイコン"
        myCmdId = 2
        menuPos += 1
        AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero)

        menuPos += 1
        InsertMenuSeperator(hMenu, menuPos)

        iconText = "他のアイコンをダウンロード(&D)..."
        myCmdId = 7
        menuPos += 1
        AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero)

        iconText = "その他の機能(&O)..."
        myCmdId = 5
        menuPos += 1
        AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero)

        menuPos += 1
        InsertMenuSeperator(hMenu, menuPos)

        iconText = "設定(&S)..."
        myCmdId = 3
        menuPos += 1
        AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero)

        iconText = "オンラインヘルプの表示(&H)..."
        myCmdId = 6
        menuPos += 1
        AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero)

        iconText = "バージョン情報(&V)..."
        myCmdId = 4
        menuPos += 1
        AddMenuItem(hMenu, iconText, myCmdId, menuPos, IntPtr.Zero)

    End Sub

End Class
