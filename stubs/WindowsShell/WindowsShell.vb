' Stand-in for two pieces of the Windows shell that Mono lacks here, patched into the runtime by Apply:
' - the Windows system folder: Environment.SystemDirectory is empty under Mono, so it gets the value
'   it has on Windows, on this machine's system drive (its root);
' - opening a URL: Process.Start(url) finds xdg-open under Mono but never starts it, so URLs go to
'   xdg-open directly, as the shell hands them to the browser on Windows.
Imports HarmonyLib

Public Module WindowsShell

    Public Const SystemDirectory As String = "/Windows/System32"

    Private applied As Boolean

    Public Sub Apply()
        If applied Then Return
        applied = True
        Dim harmony As New Harmony("stubs.WindowsShell")
        harmony.Patch(GetType(Environment).GetProperty("SystemDirectory").GetGetMethod(), postfix:=New HarmonyMethod(GetType(WindowsShell), NameOf(GiveSystemDirectory)))
        harmony.Patch(GetType(Process).GetMethod("Start", {GetType(String)}), prefix:=New HarmonyMethod(GetType(WindowsShell), NameOf(OpenUrl)))
    End Sub

    Private Sub GiveSystemDirectory(ByRef __result As String)
        If String.IsNullOrEmpty(__result) Then __result = SystemDirectory
    End Sub

    Private Function OpenUrl(ByVal fileName As String, ByRef __result As Process) As Boolean
        If Not fileName.Contains("://") Then Return True
        __result = Process.Start(New ProcessStartInfo("xdg-open", """" & fileName & """") With {.UseShellExecute = False})
        Return False
    End Function

End Module
