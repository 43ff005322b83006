Option Compare Text

Imports System.IO

Public Class FolderIconChangeExecute

    ''' <summary>
    ''' The icon chosen in the shell's icon picker goes to every selected folder and into the
    ''' history; Cancel changes nothing.
    ''' </summary>
    Public Sub ChangeFolderIconByDialog(ByVal targetFolders As IEnumerable(Of DirectoryInfo), ByVal history As IconHistoryManager)
        Dim dialog As New IconDialog
        If dialog.ShowDialog(IntPtr.Zero) <> DialogResult.OK Then Return

        Dim iconFileInfo As New IconFileInfo(dialog.FileName, dialog.IconIndex)
        For Each target In targetFolders
            If target.Exists Then
                iconFileInfo.ChangeFolderIcon(target)
            Else
                Logger.WriteLog("アイコン変更対象のフォルダは存在しませんでした。フォルダ名：" + target.FullName)
            End If
        Next
        history.UpdateHistory(iconFileInfo)
    End Sub

End Class
