Option Compare Text

Imports System.IO

''' <summary>
''' The trace of the shell extension. It is written only while its log file exists: creating the
''' file turns logging on, and the existence is checked again through
''' ChangeCanWriteLogPropertyIfExistLogFile.
''' </summary>
Public Class Logger

    Public Shared ReadOnly LogFilePath As String = Path.Combine(Path.GetTempPath(), "FolderIconChanger.log")

    Private Shared canWriteLog As Boolean = File.Exists(LogFilePath)

    Public Shared Sub ChangeCanWriteLogPropertyIfExistLogFile()
        canWriteLog = File.Exists(LogFilePath)
    End Sub

    Public Shared Sub WriteLog(ByVal message As String)
        If Not canWriteLog Then Return
        Try
            File.AppendAllText(LogFilePath, DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss ") & message & vbCrLf)
        Catch ex As IOException
            ' ログが書けなくても処理は続ける
        End Try
    End Sub

End Class
