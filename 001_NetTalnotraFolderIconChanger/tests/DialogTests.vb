Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The dialogs of the settings, the version and the other functions, shown without waiting.
''' </summary>
Public Class DialogTests

    <Fact>
    Public Sub SetChosenInTheSettingsReachesTheMenu()
        ' Starting at 1 makes Load check the Vista button, so the click below must change the
        ' saved set to 3.
        My.Settings.MenuIconSetNumber = 1
        ' The preset has to exist on disk; a missing preset shows grayed and without a bitmap, as
        ' the missing-preset test shows.
        PresetIcon("WindowsXpFolder/standardLha Folder Opened.ico")
        Using dialog As New SettingDialog()
            ' Show runs the Load handler, which reads the setting before the radio button is
            ' changed.
            dialog.Show()
            dialog.RadioButtonXpOpen.Checked = True
            ' PerformClick runs OK_Button_Click, which stores 3 and saves the settings.
            dialog.OK_Button.PerformClick()
        End Using
        Try
            Dim folder As String = NewFolder()
            Dim menu As IContextMenu = Explorer.Initialize({folder})
            ' Under set 3, offset 15 is the fifth preset (&5). The [bitmap] marker means the icon
            ' file loaded.
            Assert.Contains("[15] &5 アクア のフォルダアイコン [bitmap]", ShowMenu(menu))
            Explorer.Invoke(menu, 15)
            ' The * in the Like pattern takes whatever folder prefix the preset path has.
            Assert.Contains(DesktopIni(folder), Function(line) line Like "IconResource=*standardLha Folder Opened.ico,0")
        Finally
            ' Set 1 is restored even when an assert fails, so other tests see the Vista presets.
            My.Settings.MenuIconSetNumber = 1
        End Try
    End Sub

    <Fact>
    Public Sub VersionDialogNamesTheProduct()
        ' No managed program hosts the extension under Explorer: a domain without one stands for it.
        Dim domain As AppDomain = AppDomain.CreateDomain("explorer.exe", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' DoCallBack runs ShowVersionDialog inside the new domain. The label texts come back as a
        ' String array through the domain's data slot.
        domain.DoCallBack(AddressOf ShowVersionDialog)
        Assert.Equal({"フォルダのアイコンを変更", "バージョン 1.7.3.3", "http://talnotra.net"}, CType(domain.GetData("labels"), String()))
        ' Unloading the domain frees what the dialog loaded there.
        AppDomain.Unload(domain)
    End Sub

    Private Shared Sub ShowVersionDialog()
        Using dialog As New VersionInformationDialog()
            dialog.Show()
            AppDomain.CurrentDomain.SetData("labels", New String() {dialog.LabelProductName.Text, dialog.LabelVersion.Text, dialog.LinkLabelJumpHomepage.Text})
        End Using
    End Sub

    <Fact>
    Public Sub OtherFunctionsListTheDefaultFolderIconsAndWhichAreSet()
        Dim programFolder As String = NewFolder()
        ' An empty executable is enough here; only its presence in the folder that BinFolder
        ' records matters.
        File.WriteAllText(Path.Combine(programFolder, "FolderIconChangerExecute.exe"), "")
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(AdvancedFunctionsLib.ProgramKeyName)
            key.SetValue(AdvancedFunctionsLib.BinFolderValueName, programFolder)
        End Using
        ' The closed-folder value is removed and the open-folder value is set, so the list holds
        ' one unset entry and one set entry.
        SetShellIcons(Nothing, BlankIcon & ",0")

        Using dialog As New AdvancedFunctionsDialog({New DirectoryInfo(NewFolder())})
            dialog.Show()
            Assert.Equal(2, dialog.ListBoxFolderIcons.Items.Count)
            dialog.ListBoxFolderIcons.SelectedIndex = 0
            ' The entries differ only in whether their Shell Icons value is set, so these two
            ' asserts show how the button follows a set entry and an unset one.
            Assert.True(dialog.ButtonDefaultAllFolderIcon.Enabled)
            dialog.ListBoxFolderIcons.SelectedIndex = 1
            Assert.False(dialog.ButtonDefaultAllFolderIcon.Enabled)
            Assert.False(dialog.LabelInformation.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ShellIconsValueIsReadAndAnUnsetOneIsNothing()
        ' FromKey splits at the last comma, so "%SystemRoot%" stays unexpanded and "-3" parses to
        ' −3. A negative index is the shell's form for a resource id.
        SetShellIcons("%SystemRoot%\system32\imageres.dll,-3", Nothing)
        Dim advancedLib As New AdvancedFunctionsLib
        Dim closed As AdvancedFunctionsLib.IconInfo = advancedLib.GetRegistorySetting(AdvancedFunctionsLib.ShellIconKeyType.閉じたフォルダー)
        Assert.Equal("%SystemRoot%\system32\imageres.dll", closed.FileName)
        Assert.Equal(-3, closed.IconIndex)
        ' The open-folder value was deleted, so GetValue yields nothing and IsNullOrEmpty returns
        ' Nothing.
        Assert.Null(advancedLib.GetRegistorySetting(AdvancedFunctionsLib.ShellIconKeyType.開いたフォルダー))
    End Sub

    <Fact>
    Public Sub RepairGivesBackTheAttributesWithOrWithoutSubfolders()
        Dim top As String = NewFolder()
        Dim withIni As String = Directory.CreateDirectory(Path.Combine(top, "icon")).FullName
        ' "plain" gets no desktop.ini, so even a recursive repair must leave it writable.
        Dim plain As String = Directory.CreateDirectory(Path.Combine(top, "plain")).FullName
        File.WriteAllText(Path.Combine(top, "desktop.ini"), "[.ShellClassInfo]")
        File.WriteAllText(Path.Combine(withIni, "desktop.ini"), "[.ShellClassInfo]")
        Dim advancedLib As New AdvancedFunctionsLib

        ' Without recursion, only the listed folder is repaired; its subfolder "icon" keeps its
        ' attributes.
        advancedLib.RepairAttributeDesktopIni({New DirectoryInfo(top)}, False)
        Assert.True(IsReadOnly(top))
        Assert.False(IsReadOnly(withIni))

        ' Recursion walks GetDirectories, reaching "icon"; "plain" is visited but skipped because
        ' it has no desktop.ini.
        advancedLib.RepairAttributeDesktopIni({New DirectoryInfo(top)}, True)
        Assert.True(IsReadOnly(withIni))
        Assert.False(IsReadOnly(plain))
    End Sub

    Private Shared Function IsReadOnly(ByVal folder As String) As Boolean
        Return New DirectoryInfo(folder).Attributes.HasFlag(FileAttributes.ReadOnly)
    End Function

    ''' <summary>
    ''' The values 3 (closed folder) and 4 (open folder) of the Shell Icons key; Nothing removes one.
    ''' </summary>
    Private Shared Sub SetShellIcons(ByVal closedFolder As String, ByVal openFolder As String)
        ' CreateSubKey opens the key or creates it.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(AdvancedFunctionsLib.ShellIconsKeyName)
            For Each value In {New With {.Name = "3", .Data = closedFolder}, New With {.Name = "4", .Data = openFolder}}
                ' DeleteValue with False does not throw when the value is already absent.
                If value.Data Is Nothing Then key.DeleteValue(value.Name, False) Else key.SetValue(value.Name, value.Data)
            Next
        End Using
    End Sub

End Class
