<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedFunctionsDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                For Each item As IconListItem In Me.ListBoxFolderIcons.Items
                    If item.IconObj IsNot Nothing Then item.IconObj.Dispose()
                Next
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.LabelInformation = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListBoxFolderIcons = New System.Windows.Forms.ListBox()
        Me.ButtonDefaultAllFolderIcon = New System.Windows.Forms.Button()
        Me.ButtonSetAllFolderIcon = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.CheckBoxRepairSettingRecursive = New System.Windows.Forms.CheckBox()
        Me.ButtonRepair = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonClose.Location = New System.Drawing.Point(416, 253)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(131, 33)
        Me.ButtonClose.TabIndex = 2
        Me.ButtonClose.Text = "閉じる (&X)"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(3, 9)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(12, 6)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(559, 229)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.LabelInformation)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.ListBoxFolderIcons)
        Me.TabPage1.Controls.Add(Me.ButtonDefaultAllFolderIcon)
        Me.TabPage1.Controls.Add(Me.ButtonSetAllFolderIcon)
        Me.TabPage1.Location = New System.Drawing.Point(4, 35)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(551, 190)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "デフォルトのフォルダーアイコンを変更"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'LabelInformation
        '
        Me.LabelInformation.AutoSize = True
        Me.LabelInformation.ForeColor = System.Drawing.Color.Blue
        Me.LabelInformation.Image = My.Resources.Resources.WarningHS
        Me.LabelInformation.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelInformation.Location = New System.Drawing.Point(8, 157)
        Me.LabelInformation.Name = "LabelInformation"
        Me.LabelInformation.Size = New System.Drawing.Size(478, 20)
        Me.LabelInformation.TabIndex = 4
        Me.LabelInformation.Text = "     x個のアイコンが見つかりません。アイコンが表示されない場合がありま" &
    "す。"
        Me.LabelInformation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelInformation.Visible = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 125)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(4)
        Me.Label3.Size = New System.Drawing.Size(542, 62)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "アイコンを個別に指定しない場合の、フォルダーのアイコンを指定できます。"
        '
        'ListBoxFolderIcons
        '
        Me.ListBoxFolderIcons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxFolderIcons.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListBoxFolderIcons.FormattingEnabled = True
        Me.ListBoxFolderIcons.ItemHeight = 34
        Me.ListBoxFolderIcons.Location = New System.Drawing.Point(12, 13)
        Me.ListBoxFolderIcons.Name = "ListBoxFolderIcons"
        Me.ListBoxFolderIcons.Size = New System.Drawing.Size(329, 106)
        Me.ListBoxFolderIcons.TabIndex = 0
        '
        'ButtonDefaultAllFolderIcon
        '
        Me.ButtonDefaultAllFolderIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDefaultAllFolderIcon.Enabled = False
        Me.ButtonDefaultAllFolderIcon.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonDefaultAllFolderIcon.Location = New System.Drawing.Point(357, 58)
        Me.ButtonDefaultAllFolderIcon.Name = "ButtonDefaultAllFolderIcon"
        Me.ButtonDefaultAllFolderIcon.Size = New System.Drawing.Size(183, 33)
        Me.ButtonDefaultAllFolderIcon.TabIndex = 3
        Me.ButtonDefaultAllFolderIcon.Text = "デフォルトに戻す (&D) ..."
        '
        'ButtonSetAllFolderIcon
        '
        Me.ButtonSetAllFolderIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSetAllFolderIcon.Enabled = False
        Me.ButtonSetAllFolderIcon.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonSetAllFolderIcon.Location = New System.Drawing.Point(357, 12)
        Me.ButtonSetAllFolderIcon.Name = "ButtonSetAllFolderIcon"
        Me.ButtonSetAllFolderIcon.Size = New System.Drawing.Size(183, 33)
        Me.ButtonSetAllFolderIcon.TabIndex = 2
        Me.ButtonSetAllFolderIcon.Text = "変更する (&S) ..."
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CheckBoxRepairSettingRecursive)
        Me.TabPage2.Controls.Add(Me.ButtonRepair)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 35)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(551, 190)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "アイコン表示を修復"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CheckBoxRepairSettingRecursive
        '
        Me.CheckBoxRepairSettingRecursive.AutoSize = True
        Me.CheckBoxRepairSettingRecursive.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckBoxRepairSettingRecursive.Location = New System.Drawing.Point(15, 17)
        Me.CheckBoxRepairSettingRecursive.Name = "CheckBoxRepairSettingRecursive"
        Me.CheckBoxRepairSettingRecursive.Size = New System.Drawing.Size(235, 24)
        Me.CheckBoxRepairSettingRecursive.TabIndex = 0
        Me.CheckBoxRepairSettingRecursive.Text = "サブフォルダーを再帰的に修復 (&R)"
        Me.CheckBoxRepairSettingRecursive.UseVisualStyleBackColor = True
        '
        'ButtonRepair
        '
        Me.ButtonRepair.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRepair.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonRepair.Location = New System.Drawing.Point(409, 12)
        Me.ButtonRepair.Name = "ButtonRepair"
        Me.ButtonRepair.Size = New System.Drawing.Size(131, 33)
        Me.ButtonRepair.TabIndex = 2
        Me.ButtonRepair.Text = "修復を実行 (&E)"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 63)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(4)
        Me.Label1.Size = New System.Drawing.Size(542, 124)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "このソフトウェアで設定したアイコンが、正しく表示されなくなった場合に、修正を試みることができます。xxxx を修復します。"
        Me.Label1.UseMnemonic = False
        '
        'AdvancedFunctionsDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(564, 299)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ButtonClose)
        Me.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdvancedFunctionsDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "追加の機能（ベータ版）"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListBoxFolderIcons As System.Windows.Forms.ListBox
    Friend WithEvents ButtonDefaultAllFolderIcon As System.Windows.Forms.Button
    Friend WithEvents ButtonSetAllFolderIcon As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents CheckBoxRepairSettingRecursive As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonRepair As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelInformation As System.Windows.Forms.Label
End Class
