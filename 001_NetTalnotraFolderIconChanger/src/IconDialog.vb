Option Compare Text

Imports System.Text

''' <summary>
''' The shell's icon picker, opened at FileName and IconIndex; OK leaves the choice in both.
''' </summary>
Public Class IconDialog

    Public Property FileName As String = ""
    Public Property IconIndex As Integer = 0

    Public Function ShowDialog(ByVal ownerHandle As IntPtr) As DialogResult
        Dim iconPath As New StringBuilder(Me.FileName, 260)
        Dim index As Integer = Me.IconIndex
        If Win32Helpers.PickIconDlg(ownerHandle, iconPath, CUInt(iconPath.Capacity), index) = 0 Then
            Return DialogResult.Cancel
        End If
        Me.FileName = iconPath.ToString()
        Me.IconIndex = index
        Return DialogResult.OK
    End Function

End Class
