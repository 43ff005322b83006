Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The shell extension's jobs, with the example that plays Explorer.
''' </summary>
Public Class ShellExtensionTests

    Public Sub New()
        ' xUnit builds a new instance for each test, so each one starts on set 1, the Vista
        ' presets.
        My.Settings.MenuIconSetNumber = 1
    End Sub

    <Fact>
    Public Sub MenuForTwoFoldersHoldsHistoryPresetsAndCommands()
        Dim menu As IContextMenu = Explorer.Initialize({NewFolder(), NewFolder()})
        Dim hMenu As IntPtr = Win32Helpers.CreatePopupMenu()
        ' The return value is the highest command offset used plus one. Here the offsets reach 29,
        ' so 29 + 1 = 30.
        Assert.Equal(30UI, menu.QueryContextMenu(hMenu, 0, Explorer.FirstCommandId, Explorer.FirstCommandId + 100, CMF.CMF_NORMAL))
        Dim text As String = Explorer.DescribeMenu(hMenu, "")

        Dim offsets = Regex.Matches(text, "\[(\d+)\]").Cast(Of Match)().Select(Function(m) CInt(m.Groups(1).Value))
        ' This is the menu order: history slots 21–29, picker 1, the nine presets 11–19, standard
        ' 2, then the commands 7, 5, 3, 6 and 4.
        Assert.Equal({21, 22, 23, 24, 25, 26, 27, 28, 29, 1, 11, 12, 13, 14, 15, 16, 17, 18, 19, 2, 7, 5, 3, 6, 4}, offsets)
        ' The menu opens with a separator and the history submenu; its items print indented
        ' beneath it, as later asserts on "    [21]" show.
        Assert.StartsWith("----" & vbLf & "最近使ったアイコンに変更(&E)" & vbLf, text)
        ' The title counts the selected folders, so two folders give "2個".
        Assert.Contains(vbLf & "フォルダ2個のアイコンを変更(&F) [bitmap]" & vbLf, text)
        Assert.Contains("[11] &1 オレンジ のフォルダアイコン", text)
        Assert.Contains("[19] &9 黒 のフォルダアイコン", text)
        Assert.Contains("[2] &0 標準のフォルダアイコン", text)
        ' A closing separator sets the added items apart from the shell's own items.
        Assert.EndsWith(vbLf & "----" & vbLf, text)
    End Sub

    <Fact>
    Public Sub NoMenuForAFileInTheSelectionOrForDefaultOnlyAndVerbsOnly()
        Dim file As String = Path.Combine(NewFolder(), "a.txt")
        IO.File.WriteAllText(file, "")
        ' Any file in the selection yields no items at all, even alongside a folder.
        Assert.Equal("", ShowMenu(Explorer.Initialize({NewFolder(), file})))
        ' The CMF_DEFAULTONLY and CMF_VERBSONLY flags also give an empty menu.
        Assert.Equal("", ShowMenu(Explorer.Initialize({NewFolder()}), CMF.CMF_DEFAULTONLY))
        Assert.Equal("", ShowMenu(Explorer.Initialize({NewFolder()}), CMF.CMF_VERBSONLY))
    End Sub

    <Fact>
    Public Sub HelpTextOfMenuItems()
        Dim menu As IContextMenu = OpenMenu(NewFolder())
        Assert.Equal("ファイルを指定してフォルダのアイコンを変更します", Explorer.HelpText(menu, 1))
        Assert.Equal("赤 のフォルダアイコン に変更します。", Explorer.HelpText(menu, 12))
        ' Offset 6 has no help text, so an empty string comes back rather than an error.
        Assert.Equal("", Explorer.HelpText(menu, 6))
    End Sub

    <Fact>
    Public Sub PresetIconGoesToEveryFolderAndIntoTheHistory()
        PresetIcon("WindowsVistaFolder/UserFolder Mat Red BlueTag.ico")
        Dim folders = {NewFolder(), NewFolder()}
        ' Offset 12 is the second preset of set 1, the red one, applied to both folders at once.
        Explorer.Invoke(OpenMenu(folders), 12)

        For Each folder In folders
            Assert.Contains(DesktopIni(folder), Function(line) line Like "IconResource=*UserFolder Mat Red BlueTag.ico,0")
            ' SetDesktopIniAttributes makes each folder read-only, which Explorer needs before it
            ' reads desktop.ini.
            Assert.True(New DirectoryInfo(folder).Attributes.HasFlag(FileAttributes.ReadOnly))
        Next
        ' The history is newest first, so index 0 is the icon just applied.
        Assert.EndsWith("UserFolder Mat Red BlueTag.ico", New IconHistoryManager().GetIconInfoHistory()(0).IconFileName)
        ' Under another set the preset is a recent icon, loaded by the path the code joins.
        My.Settings.MenuIconSetNumber = 3
        Try
            ' Set 3 has no red Vista preset, so that icon now shows only as history slot 21. Its
            ' bitmap proves the stored path loads.
            Assert.Contains("    [21] &1 赤 のフォルダアイコン [bitmap]" & vbLf, ShowMenu(Explorer.Initialize({NewFolder()})))
        Finally
            My.Settings.MenuIconSetNumber = 1
        End Try
    End Sub

    <Fact>
    Public Sub MissingPresetIconChangesNothing()
        Dim icon As String = PresetIcon("WindowsVistaFolder/UserFolder Mat Pink BlueTag.ico")
        ' Moving the file aside makes the preset missing; Finally moves it back for other tests.
        File.Move(icon, icon & ".aside")
        Try
            Dim folder As String = NewFolder()
            ' Without a display the error message cannot open, so no window waits for a user.
            Dim start As New ProcessStartInfo(GetType(Explorer).Assembly.Location, "13 """ & folder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            start.EnvironmentVariables.Remove("DISPLAY")
            Using run As Process = Process.Start(start)
                ' A preset whose file is missing is listed grayed.
                Assert.Contains("[13] &3 ピンク のフォルダアイコン (grayed)", run.StandardOutput.ReadToEnd())
                run.WaitForExit()
            End Using
            ' The failed load writes no desktop.ini and adds no history entry.
            Assert.False(File.Exists(Path.Combine(folder, "desktop.ini")))
            Assert.DoesNotContain(New IconHistoryManager().GetIconInfoHistory(), Function(info) info.IconFileName.Contains("Pink"))
        Finally
            File.Move(icon & ".aside", icon)
        End Try
    End Sub

    <Fact>
    Public Sub IconFromThePickerGoesToTheFoldersAndIntoTheHistory()
        Dim icon As String = Path.Combine(NewFolder(), "Picked.ico")
        File.Copy(BlankIcon, icon)
        Dim folder As String = NewFolder()
        Dim menu As IContextMenu = OpenMenu(folder)

        ' With the variable cleared, the pick ends as a cancel, and ChangeFolderIconByDialog
        ' returns before touching the folder.
        Environment.SetEnvironmentVariable("PICKICONDLG", Nothing)
        Explorer.Invoke(menu, 1)
        Assert.False(File.Exists(Path.Combine(folder, "desktop.ini")))

        ' The value "path,0" stands for the icon the user picks.
        Environment.SetEnvironmentVariable("PICKICONDLG", icon & ",0")
        Explorer.Invoke(menu, 1)
        Environment.SetEnvironmentVariable("PICKICONDLG", Nothing)
        Assert.Contains("IconResource=" & icon & ",0", DesktopIni(folder))
        Assert.Equal(icon, New IconHistoryManager().GetIconInfoHistory()(0).IconFileName)
    End Sub

    <Fact>
    Public Sub StandardFolderIconIsShell32Index3()
        Dim folder As String = NewFolder()
        Explorer.Invoke(OpenMenu(folder), 2)
        ' The standard icon keeps %SystemRoot% unexpanded and uses index 3 of shell32.dll.
        Assert.Contains("IconResource=%SystemRoot%\system32\shell32.dll,3", DesktopIni(folder))
    End Sub

    <Fact>
    Public Sub RecentIconIsListedInTheHistoryMenuAndApplies()
        Dim icon As String = Path.Combine(NewFolder(), "Recent.ico")
        File.Copy(BlankIcon, icon)
        Environment.SetEnvironmentVariable("PICKICONDLG", icon & ",0")
        ' Picking an icon once puts it at the top of the history.
        Explorer.Invoke(OpenMenu(NewFolder()), 1)
        Environment.SetEnvironmentVariable("PICKICONDLG", Nothing)

        Dim folder As String = NewFolder()
        Dim menu As IContextMenu = Explorer.Initialize({folder})
        ' A history item is labeled with its file name without the extension, so Recent.ico shows
        ' as "Recent".
        Assert.Contains("    [21] &1 Recent [bitmap]" & vbLf, ShowMenu(menu))
        ' Offset 21 applies the newest history icon.
        Explorer.Invoke(menu, 21)
        Assert.Contains("IconResource=" & icon & ",0", DesktopIni(folder))
    End Sub

    <Fact>
    Public Sub HelpAndDownloadOpenTheirPages()
        Dim bin As String = NewFolder()
        Dim opened As String = Path.Combine(bin, "opened")
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & opened & "'" & vbLf)
        Process.Start("chmod", "+x " & bin & "/xdg-open").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))

        Dim menu As IContextMenu = OpenMenu(NewFolder())
        Explorer.Invoke(menu, 6)
        Explorer.Invoke(menu, 7)
        ' The pages open asynchronously, so the test polls for up to 10 seconds until two lines
        ' appear.
        Dim deadline As Date = Date.Now.AddSeconds(10)
        Do Until (File.Exists(opened) AndAlso File.ReadAllLines(opened).Length = 2) OrElse Date.Now > deadline
            Threading.Thread.Sleep(100)
        Loop
        ' The lines are sorted because the two launches may finish in either order.
        Assert.Equal({"http://help.example/foldericonchanger", "http://icons.example"}, File.ReadAllLines(opened).OrderBy(Function(line) line))
    End Sub

    <Fact>
    Public Sub ChangingTheIconKeepsTheOtherEntriesOfDesktopIni()
        Dim folder As String = NewFolder()
        Dim ini As String = Path.Combine(folder, "desktop.ini")
        ' Worked case: the old IconFile and IconIndex lines are dropped. The three new entries go
        ' right after the header, InfoTip follows them, and [ViewState] stays untouched.
        File.WriteAllLines(ini, {"[.ShellClassInfo]", "IconFile=old.ico", "InfoTip=memo", "IconIndex=4", "[ViewState]", "Mode=1"})
        Call New IconFileInfo("/new.ico", 2).ChangeFolderIcon(New DirectoryInfo(folder))
        Assert.Equal({"[.ShellClassInfo]", "IconResource=/new.ico,2", "IconFile=/new.ico", "IconIndex=2", "InfoTip=memo", "[ViewState]", "Mode=1"}, File.ReadAllLines(ini))
    End Sub

    <Fact>
    Public Sub HistoryKeepsTheNewestNineWhateverTheCaseAndSurvivesSaveAndLoad()
        ' A unique name keeps this history apart from other runs.
        Dim name As String = "History" & Guid.NewGuid().ToString("N")
        Using history As New FilePathHistory(name)
            ' Twelve adds keep only the newest nine, 4 to 12.
            For dayOfMonth As Integer = 1 To 12
                history.Add("/icons/" & dayOfMonth & ".ico,0", New Date(2026, 1, dayOfMonth))
            Next
            ' This path matches entry 5 without regard to case, so it replaces that entry and goes
            ' to the front. The list still holds nine items.
            history.Add("/ICONS/5.ICO,0", New Date(2026, 2, 1))
            history.Save()
        End Using
        ' A fresh instance with Load proves that Save persisted the order.
        Using history As New FilePathHistory(name)
            history.Load()
            Assert.Equal({"/ICONS/5.ICO,0", "/icons/12.ico,0", "/icons/11.ico,0", "/icons/10.ico,0", "/icons/9.ico,0", "/icons/8.ico,0", "/icons/7.ico,0", "/icons/6.ico,0", "/icons/4.ico,0"},
                         history.Items.Select(Function(item) item.FileFullPath))
        End Using
    End Sub

    <Fact>
    Public Sub LoggerWritesOnlyWhileItsFileExists()
        File.Delete(Logger.LogFilePath)
        ' The flag is refreshed after the delete, so WriteLog skips and creates no file.
        Logger.ChangeCanWriteLogPropertyIfExistLogFile()
        Logger.WriteLog("off")
        Assert.False(File.Exists(Logger.LogFilePath))

        File.WriteAllText(Logger.LogFilePath, "")
        ' Creating the file and refreshing the flag turns logging on; the single line ends with
        ' the message after the timestamp.
        Logger.ChangeCanWriteLogPropertyIfExistLogFile()
        Logger.WriteLog("on")
        Assert.EndsWith(" on", File.ReadAllLines(Logger.LogFilePath).Single())

        File.Delete(Logger.LogFilePath)
        ' Deleting the file again and refreshing turns logging off once more.
        Logger.ChangeCanWriteLogPropertyIfExistLogFile()
        Logger.WriteLog("off again")
        Assert.False(File.Exists(Logger.LogFilePath))
    End Sub

End Class
