Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' FolderIconChangerExecute.exe run as the other functions dialog runs it, with the registry of
''' the test run.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Starts the built executable from the test output folder with the raw command line and waits
    ''' for it to exit, so the registry is read only after the program's change is done.
    ''' </summary>
    Private Shared Function Run(ByVal arguments As String) As Integer
        Using execute As Process = Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FolderIconChangerExecute.exe"), arguments)
            execute.WaitForExit()
            Return execute.ExitCode
        End Using
    End Function

    Private Shared Function ShellIcon(ByVal name As String) As Object
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Icons")
            Return If(key Is Nothing, Nothing, key.GetValue(name))
        End Using
    End Function

    <Fact>
    Public Sub ShsetSetsTheShellIconsValueAndShdefRemovesIt()
        ' Program joins the icon file and the index with a comma, so index 2 of /icons/open.ico is
        ' stored as /icons/open.ico,2.
        Assert.Equal(0, Run("""shset"" """" ""4"" ""/icons/open.ico"" ""2"""))
        Assert.Equal("/icons/open.ico,2", ShellIcon("4"))
        Assert.Equal(0, Run("""shdef"" """" ""4"" """" """""))
        Assert.Null(ShellIcon("4"))
    End Sub

    <Fact>
    Public Sub WrongArgumentsExitNonZeroAndChangeNothing()
        ' Each call fails a different check in Program: an unknown verb, a value name other than 3
        ' or 4, and too few arguments. Each returns 1 before the registry is opened.
        Assert.NotEqual(0, Run("""shmod"" """" ""3"" ""/icons/closed.ico"" ""0"""))
        Assert.NotEqual(0, Run("""shset"" """" ""5"" ""/icons/closed.ico"" ""0"""))
        Assert.NotEqual(0, Run("""shset"""))
        Assert.NotEqual("/icons/closed.ico,0", ShellIcon("3"))
        Assert.Null(ShellIcon("5"))
    End Sub

End Class
