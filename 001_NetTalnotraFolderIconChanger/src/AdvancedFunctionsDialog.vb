' Lets the user change or reset the shell-wide open and closed folder icons, and repair the
' folders passed to the constructor. On load, the form finds the helper
' FolderIconChangerExecute.exe in the program folder read from the registry, and lists the two
' icon kinds with their current registry settings. Set and reset actions do no writing themselves:
' they launch the helper with quoted arguments and wait for its exit code, and only a zero code
' updates the list item. Repair is delegated to AdvancedFunctionsLib, and the recursive checkbox
' decides whether subfolders are included.
Option Compare Text

Imports IO = System.IO

Public Class AdvancedFunctionsDialog
    Inherits System.Windows.Forms.Form

    Private Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal repairTargetFolder As IEnumerable(Of IO.DirectoryInfo))
        InitializeComponent()
        Me.repairTargetFolderValue = repairTargetFolder
    End Sub

    ''' <summary>
    ''' Filled in by the Load handler from the registry, and used by both icon actions to build the
    ''' helper's full path.
    ''' </summary>
    Private programFolderValue As IO.DirectoryInfo
    ''' <summary>
    ''' The folders to repair. The description label shows the first folder's Name when there is
    ''' exactly one, and a count otherwise.
    ''' </summary>
    Private repairTargetFolderValue As IEnumerable(Of IO.DirectoryInfo)


    ''' <summary>
    ''' One row of ListBoxFolderIcons. IsCustomized records whether the registry held a setting for
    ''' FolderType, so it can be True while IconObj is Nothing when that icon failed to load.
    ''' </summary>
    Private Class IconListItem
        Public IconObj As LargeSmallIcon = Nothing
        Public IsCustomized As Boolean = False
        Public ItemCaption As String = ""
        Public FolderType As AdvancedFunctionsLib.ShellIconKeyType = AdvancedFunctionsLib.ShellIconKeyType.未指定

        ''' <summary>
        ''' Prefers the large image and falls back to the small one. It gives Nothing when neither
        ''' image exists, which the Load check and DrawItem use to treat the icon as unavailable.
        ''' </summary>
        Friend ReadOnly Property IconObjOnlyLargeOrSmall As System.Drawing.Icon
            Get
                If Me.IconObj IsNot Nothing Then
                    If Me.IconObj.LargeIcon IsNot Nothing Then
                        Return Me.IconObj.LargeIcon
                    End If
                    If Me.IconObj.SmallIcon IsNot Nothing Then
                        Return Me.IconObj.SmallIcon
                    End If
                End If
                Return Nothing
            End Get
        End Property
    End Class

    Private Sub AdvancedFunctionsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = My.Resources.FolderIconChanger
        ' Both icon buttons stay disabled until a list row is selected; SelectedIndexChanged
        ' enables them.
        Me.ButtonSetAllFolderIcon.Enabled = False
        Me.ButtonDefaultAllFolderIcon.Enabled = False

        Dim advancedLib As New AdvancedFunctionsLib
        Dim calledProgramFolderValueName As String = advancedLib.GetRegistoryBinFolderValue

        Dim idx As Integer

        ' A bad registry path or a missing helper both end up in the same message. The form then
        ' closes before any list items are added, because both icon actions depend on the helper.
        Try
            programFolderValue = New IO.DirectoryInfo(calledProgramFolderValueName)

            If IO.File.Exists(programFolderValue.FullName & "\FolderIconChangerExecute.exe") = False Then
                Throw New ApplicationException("ファイルFolderIconchangerExecute.exeがありません。")
            End If
        Catch ex As Exception
            MsgBox("ファイルFolderIconchangerExecute.exeがありません。", MsgBoxStyle.Exclamation, "エラー")
            Me.Close()
            Exit Sub
        End Try

        Dim currentIcon As AdvancedFunctionsLib.IconInfo
        Dim currentIconObject As LargeSmallIcon

        currentIcon = advancedLib.GetRegistorySetting(AdvancedFunctionsLib.ShellIconKeyType.開いたフォルダー)
        currentIconObject = advancedLib.CreateLargeSmallIconSafe(currentIcon)
        ' IsCustomized comes from whether a registry setting exists, not from whether
        ' CreateLargeSmallIconSafe produced an icon. The loop below reconciles the two.
        Me.ListBoxFolderIcons.Items.Add(New IconListItem() With {.ItemCaption = "フォルダー（開）", .IconObj = currentIconObject, .IsCustomized = (currentIcon IsNot Nothing), .FolderType = AdvancedFunctionsLib.ShellIconKeyType.開いたフォルダー})
        currentIcon = advancedLib.GetRegistorySetting(AdvancedFunctionsLib.ShellIconKeyType.閉じたフォルダー)
        currentIconObject = advancedLib.CreateLargeSmallIconSafe(currentIcon)
        Me.ListBoxFolderIcons.Items.Add(New IconListItem() With {.ItemCaption = "フォルダー（閉）", .IconObj = currentIconObject, .IsCustomized = (currentIcon IsNot Nothing), .FolderType = AdvancedFunctionsLib.ShellIconKeyType.閉じたフォルダー})

        idx = 0
        ' Counts the customized rows whose icon could not be loaded and clears their IconObj so
        ' drawing skips them. For example, if both settings point at missing files, idx reaches 2
        ' and the label reports 2 icons.
        For Each iconObjWork As IconListItem In Me.ListBoxFolderIcons.Items
            If iconObjWork.IsCustomized = True And (iconObjWork.IconObj Is Nothing OrElse iconObjWork.IconObjOnlyLargeOrSmall Is Nothing) Then
                iconObjWork.IconObj = Nothing
                idx += 1
                Me.LabelInformation.Text = String.Format("     {0}個のアイコンが見つかりません。アイコンが表示されない場合があります。", idx.ToString)
                Me.LabelInformation.Visible = True
            End If
        Next

        Me.RefreshRepairSettingDescription()
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub ListBoxFolderIcons_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBoxFolderIcons.DrawItem
        ' The top edge is worked out from the index and ItemHeight, not from e.Bounds. With
        ' ItemHeight 36, item 1 is drawn starting at y=36.
        Dim itemTopY As Integer = e.Index * Me.ListBoxFolderIcons.ItemHeight
        Dim item As IconListItem = DirectCast(Me.ListBoxFolderIcons.Items(e.Index), IconListItem)
        Dim isSelected As Boolean = (e.Index = Me.ListBoxFolderIcons.SelectedIndex)

        e.DrawBackground()
        e.DrawFocusRectangle()

        ' The icon is drawn at 32x32 only for customized rows with a usable image, so rows using
        ' the default show only the caption.
        If item.IsCustomized = True AndAlso item.IconObj IsNot Nothing AndAlso item.IconObjOnlyLargeOrSmall IsNot Nothing Then
            Using bitmap As System.Drawing.Bitmap = item.IconObjOnlyLargeOrSmall.ToBitmap
                e.Graphics.DrawImage(bitmap, 2, itemTopY, 32, 32)
            End Using
        End If

        Using brush As New System.Drawing.SolidBrush(e.ForeColor)
            ' The caption sits at x=40, to the right of the icon, and is centred vertically. With
            ' ItemHeight 36 and a 12-pixel font, it is drawn 12 pixels below the row top.
            e.Graphics.DrawString(item.ItemCaption, Me.ListBoxFolderIcons.Font, brush, 40, itemTopY + (Me.ListBoxFolderIcons.ItemHeight - e.Font.GetHeight) / 2)
        End Using
    End Sub

    ''' <summary>
    ''' Also called directly with Nothing arguments after a set or reset, so the buttons match the
    ''' changed item. Reset is only offered for rows that currently hold a registry setting.
    ''' </summary>
    Private Sub ListBoxFolderIcons_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxFolderIcons.SelectedIndexChanged
        Dim item As IconListItem = DirectCast(Me.ListBoxFolderIcons.SelectedItem, IconListItem)
        Me.ButtonSetAllFolderIcon.Enabled = True
        Me.ButtonDefaultAllFolderIcon.Enabled = item.IsCustomized
        item = Nothing
    End Sub

    Private Sub CheckBoxRepairSettingRecursive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxRepairSettingRecursive.CheckedChanged
        Me.RefreshRepairSettingDescription()
    End Sub

    ''' <summary>
    ''' Builds a format template whose {0} is filled with the folder Name or with the count text.
    ''' For example, three folders give "3個のフォルダー".
    ''' </summary>
    Private Sub RefreshRepairSettingDescription()
        Dim constantText As String = "このソフトウェアで設定したアイコンが、正しく表示されなくなった場合に、修正を試みることができます。"
        If Me.CheckBoxRepairSettingRecursive.Checked = True Then
            constantText = constantText & "{0} とそのサブフォルダーをすべて修復します。この処理には時間がかかる場合があります。"
        Else
            constantText = constantText & "{0} を修復します。"
        End If
        If Me.repairTargetFolderValue.Count = 1 Then
            Me.Label1.Text = String.Format(constantText, Me.repairTargetFolderValue(0).Name)
        Else
            Me.Label1.Text = String.Format(constantText, Me.repairTargetFolderValue.Count & "個のフォルダー")
        End If

    End Sub

    Private Sub ButtonSetAllFolderIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetAllFolderIcon.Click
        Dim item As IconListItem = DirectCast(Me.ListBoxFolderIcons.SelectedItem, IconListItem)

        ' Opens the picker on the item's current file and index when an icon is loaded, so the
        ' user starts from the existing choice.
        Dim d As New IconDialog
        If item.IconObj IsNot Nothing Then
            d.FileName = item.IconObj.FileName
            d.IconIndex = item.IconObj.IconIndex
        End If

        ' The picker is shown again after an exception, or when the UAC inquiry is not answered
        ' Yes. Only Cancel in the picker, or a completed helper run with any exit code, leaves the
        ' loop.
        Do
            Dim r As System.Windows.Forms.DialogResult = d.ShowDialog(Me.Handle)
            If r = Windows.Forms.DialogResult.OK Then
                Dim uDialog As New UacInquiryDialog
                uDialog.DialogMessageType = Net.Talnotra.FolderIconChanger.UacInquiryDialog.DialogMessage.IconSet
                uDialog.ShowDialog()
                r = uDialog.ReturnValue

                If r = System.Windows.Forms.DialogResult.Yes Then
                    Dim args As String = ""
                    Dim aexe As String = Me.programFolderValue.FullName & "\FolderIconChangerExecute.exe"
                    ' The arguments are five quoted values: "shset", an empty value, the
                    ' FolderType enum concatenated as its number, the icon file and the icon
                    ' index. For example: "shset" "" "1" "C:\a.ico" "0".
                    args = """shset"" """" """ & item.FolderType & """ """ & d.FileName & """ """ & d.IconIndex & """"
                    Try
                        Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(aexe, args)
                        ' The process is waited on so the exit code can be read. Only code 0
                        ' changes the list item.
                        proc.WaitForExit()
                        If proc.ExitCode = 0 Then

                            If item.IconObj IsNot Nothing Then
                                ' The previous icon is disposed before it is replaced, so its
                                ' handles are released.
                                item.IconObj.Dispose()
                            End If
                            item.IconObj = New LargeSmallIcon(d.FileName, d.IconIndex)
                            item.IsCustomized = True
                            Me.ListBoxFolderIcons_SelectedIndexChanged(Nothing, Nothing)
                            Me.ListBoxFolderIcons.Refresh()
                            ' DoEvents lets the list repaint with the new icon before the modal
                            ' message box appears.
                            System.Windows.Forms.Application.DoEvents()

                            MsgBox("アイコンの設定が完了しました。" & vbNewLine & vbNewLine & _
                                   "次に開くエクスプローラーのウィンドウから反映されます。" & vbNewLine & _
                                   "もし反映されない場合は再ログオンしてみてください。", MsgBoxStyle.Information, "完了")
                        Else
                            MsgBox("エラーコード：" & proc.ExitCode, MsgBoxStyle.Exclamation, "エラー")
                        End If
                        proc.Dispose()
                    Catch ex As Exception
                        ' Failures such as the helper not starting are reported, and control
                        ' returns to the picker.
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, "中止")
                        Continue Do
                    End Try
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

    End Sub

    Private Sub ButtonDefaultAllFolderIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDefaultAllFolderIcon.Click
        Dim item As IconListItem = DirectCast(Me.ListBoxFolderIcons.SelectedItem, IconListItem)

        Dim uDialog As New UacInquiryDialog
        uDialog.DialogMessageType = Net.Talnotra.FolderIconChanger.UacInquiryDialog.DialogMessage.IconDefault
        uDialog.ShowDialog()
        Dim r As System.Windows.Forms.DialogResult = uDialog.ReturnValue
        If r = System.Windows.Forms.DialogResult.Yes Then
            Dim args As String = ""
            Dim aexe As String = Me.programFolderValue.FullName & "\FolderIconChangerExecute.exe"
            ' Same layout as the set call, but with "shdef" and empty file and index values.
            args = """shdef"" """" """ & item.FolderType & """ """" """""
            Try
                Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(aexe, args)
                proc.WaitForExit()
                If proc.ExitCode = 0 Then

                    If item.IconObj IsNot Nothing Then
                        item.IconObj.Dispose()
                    End If
                    ' Clearing both fields makes DrawItem show only the caption and disables the
                    ' reset button through SelectedIndexChanged.
                    item.IconObj = Nothing
                    item.IsCustomized = False
                    Me.ListBoxFolderIcons_SelectedIndexChanged(Nothing, Nothing)
                    Me.ListBoxFolderIcons.Refresh()
                    System.Windows.Forms.Application.DoEvents()

                    MsgBox("設定をデフォルトに戻しました。" & vbNewLine & vbNewLine & _
                           "次に開くエクスプローラーのウィンドウから反映されます。" & vbNewLine & _
                           "もし反映されない場合は再ログオンしてみてください。", MsgBoxStyle.Information, "完了")
                Else
                    MsgBox("エラーコード：" & proc.ExitCode, MsgBoxStyle.Exclamation, "エラー")
                End If
                proc.Dispose()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "中止")
                Exit Sub
            End Try
        End If
    End Sub

    Private Sub ButtonRepair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRepair.Click
        Try
            Dim advancedLib As New AdvancedFunctionsLib
            ' The checkbox state decides whether subfolders are repaired too. Any exception from
            ' the library is shown as an unexpected error, and no success message appears.
            advancedLib.RepairAttributeDesktopIni(Me.repairTargetFolderValue, Me.CheckBoxRepairSettingRecursive.Checked)
            MsgBox("修復が完了しました。", MsgBoxStyle.Information, "完了")
        Catch ex As Exception
            MsgBox("予期せぬエラー：" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "エラー")
        End Try
    End Sub
End Class
