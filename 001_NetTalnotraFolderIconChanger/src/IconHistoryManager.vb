Option Compare Text

''' <summary>
''' The recently used icons, kept as "file,index" keys through FilePathHistory (nine, the menu's
''' slots), each with the menu bitmap made from its icon.
''' </summary>
Public Class IconHistoryManager

    Private ReadOnly history As New FilePathHistory("IconHistory")
    Private ReadOnly bitmapCache As New Dictionary(Of String, IntPtr)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        Me.history.Load()
    End Sub

    ''' <summary>
    ''' Newest first. An icon that cannot be loaded gets no bitmap, and the menu grays it.
    ''' </summary>
    Public Function GetIconInfoHistory() As List(Of IconFileInfo)
        Dim list As New List(Of IconFileInfo)
        For Each item In Me.history.Items
            Dim info As IconFileInfo = IconFileInfo.FromKey(item.FileFullPath)
            info.BitmapHandle = GetBitmapHandle(info)
            list.Add(info)
        Next
        Return list
    End Function

    Private Function GetBitmapHandle(ByVal info As IconFileInfo) As IntPtr
        Dim handle As IntPtr = IntPtr.Zero
        If Me.bitmapCache.TryGetValue(info.Key, handle) Then Return handle
        Try
            Using icon As New LargeSmallIcon(info.IconFileName, info.IconIndex)
                If icon.SmallIcon IsNot Nothing Then
                    handle = IconUtil.GetHbitmapFromIcon(icon.SmallIcon)
                    Me.bitmapCache(info.Key) = handle
                End If
            End Using
        Catch ex As Exception
            Logger.WriteLog("履歴のアイコンを読み込めませんでした。" + info.Key + " " + ex.Message)
        End Try
        Return handle
    End Function

    Public Sub UpdateHistory(ByVal iconFileInfo As IconFileInfo)
        Me.history.Add(iconFileInfo.Key, DateTime.Now)
        Me.history.Save()
    End Sub

    Public Sub ClearIconCache()
        For Each handle In Me.bitmapCache.Values
            Win32Helpers.DeleteObject(handle)
        Next
        Me.bitmapCache.Clear()
    End Sub

End Class
