Option Compare Text

Public Class VersionInformationDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub AboutDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim applicationTitle As String
        ' Falls back to the assembly name without its extension when the title attribute is empty.
        If My.Application.Info.Title <> "" Then
            applicationTitle = My.Application.Info.Title
        Else
            applicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("バージョン情報 {0}", applicationTitle)
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("バージョン {0}", My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = "Copyright© 2009 Talnotra.net All Rights Reserverd."
        Me.LinkLabelJumpHomepage.Text = "http://talnotra.net"
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub LinkLabelJumpHomepage_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelJumpHomepage.LinkClicked
        ' The label's own text is passed to Process.Start, so the system's default handler opens
        ' whatever address the label displays.
        System.Diagnostics.Process.Start(Me.LinkLabelJumpHomepage.Text)
    End Sub

    Private Sub LinkLabelGoPlusIcon_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelGoPlusIcon.LinkClicked
        System.Diagnostics.Process.Start(Me.LinkLabelGoPlusIcon.Text)
    End Sub

End Class
