Public Class IconUtil

    ''' <summary>
    ''' The icon is drawn on the menu's background color, which is why the menu drops its cached
    ''' bitmaps when that color changes.
    ''' </summary>
    Public Shared Function GetHbitmapFromIcon(ByVal icon As Icon) As IntPtr
        Using bitmap As Bitmap = icon.ToBitmap()
            Return bitmap.GetHbitmap(SystemColors.Menu)
        End Using
    End Function

End Class
