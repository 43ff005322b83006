Option Compare Text

Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' What the other functions dialog reads and repairs: the default folder icons in the Shell Icons
''' key, the program folder that the setup records, and the attributes of desktop.ini.
''' </summary>
Public Class AdvancedFunctionsLib

    ''' <summary>
    ''' The value names of the Shell Icons key for the two default folder icons.
    ''' </summary>
    Public Enum ShellIconKeyType
        未指定 = 0
        閉じたフォルダー = 3
        開いたフォルダー = 4
    End Enum

    Public Class IconInfo
        Public ReadOnly FileName As String
        Public ReadOnly IconIndex As Integer

        Public Sub New(ByVal fileName As String, ByVal iconIndex As Integer)
            Me.FileName = fileName
            Me.IconIndex = iconIndex
        End Sub
    End Class

    Public Const ShellIconsKeyName As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Icons"
    ''' <summary>
    ''' The setup records the program folder, which holds FolderIconChangerExecute.exe, here.
    ''' </summary>
    Public Const ProgramKeyName As String = "SOFTWARE\Talnotra.net\FolderIconChanger"
    Public Const BinFolderValueName As String = "BinFolder"

    Public Function GetRegistoryBinFolderValue() As String
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(ProgramKeyName)
            If key Is Nothing Then Return Nothing
            Return CStr(key.GetValue(BinFolderValueName))
        End Using
    End Function

    ''' <summary>
    ''' The icon that FolderIconChangerExecute.exe set for the folder type, or Nothing when none is set.
    ''' </summary>
    Public Function GetRegistorySetting(ByVal keyType As ShellIconKeyType) As IconInfo
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(ShellIconsKeyName)
            If key Is Nothing Then Return Nothing
            Dim value As String = CStr(key.GetValue(ToValueText(keyType)))
            If String.IsNullOrEmpty(value) Then Return Nothing
            Dim icon As IconFileInfo = IconFileInfo.FromKey(value)
            Return New IconInfo(icon.IconFileName, icon.IconIndex)
        End Using
    End Function

    Public Function CreateLargeSmallIconSafe(ByVal icon As IconInfo) As LargeSmallIcon
        If icon Is Nothing Then Return Nothing
        Try
            Return New LargeSmallIcon(icon.FileName, icon.IconIndex)
        Catch ex As Exception
            Logger.WriteLog("アイコンを読み込めませんでした。" + icon.FileName + " " + ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every folder that holds a desktop.ini gets back the attributes that ChangeFolderIcon sets;
    ''' with recursive, all their subfolders too.
    ''' </summary>
    Public Sub RepairAttributeDesktopIni(ByVal folders As IEnumerable(Of DirectoryInfo), ByVal recursive As Boolean)
        For Each folder In folders
            If File.Exists(Path.Combine(folder.FullName, "desktop.ini")) Then
                IconFileInfo.SetDesktopIniAttributes(folder)
            End If
            If recursive Then
                RepairAttributeDesktopIni(folder.GetDirectories(), True)
            End If
        Next
    End Sub

End Class
