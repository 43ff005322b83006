Option Compare Text

''' <summary>
''' Chooses the preset icon set that the menu shows (My.Settings.MenuIconSetNumber): 1 Windows
''' Vista, 2 Windows XP closed, 3 Windows XP open. OK saves the choice.
''' </summary>
Public Class SettingDialog

    Private Sub SettingDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.FolderIconChanger
        Select Case My.Settings.MenuIconSetNumber
            Case 2
                Me.RadioButtonXpClosed.Checked = True
            Case 3
                Me.RadioButtonXpOpen.Checked = True
            Case Else
                Me.RadioButtonVista.Checked = True
        End Select
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Me.RadioButtonXpClosed.Checked Then
            My.Settings.MenuIconSetNumber = 2
        ElseIf Me.RadioButtonXpOpen.Checked Then
            My.Settings.MenuIconSetNumber = 3
        Else
            My.Settings.MenuIconSetNumber = 1
        End If
        My.Settings.Save()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
