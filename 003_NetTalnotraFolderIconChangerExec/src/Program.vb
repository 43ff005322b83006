Imports Microsoft.Win32

''' <summary>
''' Changes the default folder icons for the other functions dialog, which reads only the exit code:
'''   FolderIconChangerExecute.exe "shset" "" "&lt;3|4&gt;" "&lt;icon file&gt;" "&lt;icon index&gt;"
'''   FolderIconChangerExecute.exe "shdef" "" "&lt;3|4&gt;" "" ""
''' 3 is the closed folder and 4 the open folder, the value names of the Shell Icons key.
''' </summary>
Module Program

    Private Const ShellIconsKeyName As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Icons"

    Function Main(ByVal args() As String) As Integer
        If args.Length <> 5 OrElse (args(0) <> "shset" AndAlso args(0) <> "shdef") OrElse (args(2) <> "3" AndAlso args(2) <> "4") Then
            Return 1
        End If

        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(ShellIconsKeyName)
                If args(0) = "shset" Then
                    key.SetValue(args(2), args(3) & "," & args(4))
                Else
                    key.DeleteValue(args(2), False)
                End If
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 2
        End Try

        ' シェルにアイコンの変更を知らせる
        Win32Api.SHChangeNotifyAll()
        Win32Api.SendMessageForRefleshIconCache()
        Return 0
    End Function

End Module
