Option Compare Text

''' <summary>
''' Says that changing a default folder icon needs administrator rights and asks whether to go on.
''' </summary>
Public Class UacInquiryDialog

    Public Enum DialogMessage
        IconSet
        IconDefault
    End Enum

    Public Property DialogMessageType As DialogMessage = DialogMessage.IconSet

    ''' <summary>
    ''' Yes only when the user chose to go on; closing the window counts as No.
    ''' </summary>
    Public ReadOnly Property ReturnValue As DialogResult
        Get
            Return If(Me.DialogResult = DialogResult.Yes, DialogResult.Yes, DialogResult.No)
        End Get
    End Property

    Private Sub UacInquiryDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.FolderIconChanger
        Dim action As String = "デフォルトのフォルダーアイコンを変更する"
        If Me.DialogMessageType = DialogMessage.IconDefault Then
            action = "デフォルトのフォルダーアイコンを元に戻す"
        End If
        Me.LabelMessage.Text = action & "には、管理者の権限が必要です。" & vbNewLine & vbNewLine & _
                               "次に表示される確認で許可してください。続行しますか？"
    End Sub

End Class
