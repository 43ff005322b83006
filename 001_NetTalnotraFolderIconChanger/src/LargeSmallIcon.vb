Option Compare Text

''' <summary>
''' The large and the small icon at an index of an icon file or library; either is Nothing when
''' the file does not hold it.
''' </summary>
Public Class LargeSmallIcon
    Implements IDisposable

    Public ReadOnly Property FileName As String
    Public ReadOnly Property IconIndex As Integer
    Public ReadOnly Property LargeIcon As Icon
    Public ReadOnly Property SmallIcon As Icon

    Private ReadOnly largeHandle As IntPtr
    Private ReadOnly smallHandle As IntPtr

    Public Sub New(ByVal fileName As String, ByVal iconIndex As Integer)
        Me.FileName = fileName
        Me.IconIndex = iconIndex
        ' アイコンピッカーやレジストリのパスは %SystemRoot% などを含むことがある
        Win32Helpers.ExtractIconEx(Environment.ExpandEnvironmentVariables(fileName), iconIndex, Me.largeHandle, Me.smallHandle, 1)
        If Me.largeHandle <> IntPtr.Zero Then Me.LargeIcon = Icon.FromHandle(Me.largeHandle)
        If Me.smallHandle <> IntPtr.Zero Then Me.SmallIcon = Icon.FromHandle(Me.smallHandle)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Icon.FromHandle does not own the handles, so they are destroyed here.
        If Me.LargeIcon IsNot Nothing Then Me.LargeIcon.Dispose()
        If Me.SmallIcon IsNot Nothing Then Me.SmallIcon.Dispose()
        If Me.largeHandle <> IntPtr.Zero Then Win32Helpers.DestroyIcon(Me.largeHandle)
        If Me.smallHandle <> IntPtr.Zero Then Win32Helpers.DestroyIcon(Me.smallHandle)
    End Sub

End Class
