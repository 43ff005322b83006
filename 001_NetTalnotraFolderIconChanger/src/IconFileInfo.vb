Option Compare Text

Imports System.IO
Imports System.Text

''' <summary>
''' An icon as a file and an index within it, with its menu text and the menu bitmap made from it.
''' </summary>
Public Class IconFileInfo

    Public Property IconFileName As String
    Public Property IconIndex As Integer
    Public Property IconExplane As String
    Public Property BitmapHandle As IntPtr = IntPtr.Zero

    Public Sub New()
    End Sub

    Public Sub New(ByVal iconFileName As String, ByVal iconIndex As Integer)
        Me.IconFileName = iconFileName
        Me.IconIndex = iconIndex
    End Sub

    ''' <summary>
    ''' "file,index", the form that desktop.ini and the Shell Icons key use and the history keeps.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return Me.IconFileName & "," & CStr(Me.IconIndex)
        End Get
    End Property

    ''' <summary>
    ''' Reads a Key back; a value without an index means index 0.
    ''' </summary>
    Friend Shared Function FromKey(ByVal key As String) As IconFileInfo
        Dim separator As Integer = key.LastIndexOf(","c)
        If separator < 0 Then Return New IconFileInfo(key, 0)
        Return New IconFileInfo(key.Substring(0, separator), CInt(key.Substring(separator + 1)))
    End Function

    ''' <summary>
    ''' Writes the icon into the folder's desktop.ini, keeping its other entries, and tells the shell.
    ''' </summary>
    Public Sub ChangeFolderIcon(ByVal folder As DirectoryInfo)
        Dim iniPath As String = Path.Combine(folder.FullName, "desktop.ini")
        Dim lines As New List(Of String)
        If File.Exists(iniPath) Then
            ' 隠しファイル・システムファイルのままでは上書きできない
            File.SetAttributes(iniPath, FileAttributes.Normal)
            lines.AddRange(File.ReadAllLines(iniPath, Encoding.Default))
        End If

        Dim section As Integer = lines.FindIndex(Function(line) line.Trim() = "[.ShellClassInfo]")
        If section < 0 Then
            lines.Add("[.ShellClassInfo]")
            section = lines.Count - 1
        End If
        Dim iconEntryNames = New String() {"IconResource", "IconFile", "IconIndex"}
        Dim i As Integer = section + 1
        Do While i < lines.Count AndAlso Not lines(i).TrimStart().StartsWith("[")
            If iconEntryNames.Contains(lines(i).Split("="c)(0).Trim(), StringComparer.OrdinalIgnoreCase) Then
                lines.RemoveAt(i)
            Else
                i += 1
            End If
        Loop
        lines.InsertRange(section + 1, {"IconResource=" & Me.Key, "IconFile=" & Me.IconFileName, "IconIndex=" & CStr(Me.IconIndex)})
        File.WriteAllLines(iniPath, lines, Encoding.Unicode)

        SetDesktopIniAttributes(folder)
        Win32Helpers.SHChangeNotify(Win32Helpers.SHCNE_UPDATEDIR, Win32Helpers.SHCNF_PATH, folder.FullName, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Explorer reads desktop.ini only when it is hidden and system and its folder is read-only.
    ''' </summary>
    Friend Shared Sub SetDesktopIniAttributes(ByVal folder As DirectoryInfo)
        File.SetAttributes(Path.Combine(folder.FullName, "desktop.ini"), FileAttributes.Hidden Or FileAttributes.System)
        folder.Attributes = folder.Attributes Or FileAttributes.ReadOnly
    End Sub

End Class
