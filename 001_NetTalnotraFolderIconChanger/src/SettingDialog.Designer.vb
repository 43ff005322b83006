<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBoxIconSet = New System.Windows.Forms.GroupBox
        Me.RadioButtonVista = New System.Windows.Forms.RadioButton
        Me.RadioButtonXpClosed = New System.Windows.Forms.RadioButton
        Me.RadioButtonXpOpen = New System.Windows.Forms.RadioButton
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.GroupBoxIconSet.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxIconSet
        '
        Me.GroupBoxIconSet.Controls.Add(Me.RadioButtonVista)
        Me.GroupBoxIconSet.Controls.Add(Me.RadioButtonXpClosed)
        Me.GroupBoxIconSet.Controls.Add(Me.RadioButtonXpOpen)
        Me.GroupBoxIconSet.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBoxIconSet.Location = New System.Drawing.Point(12, 12)
        Me.GroupBoxIconSet.Name = "GroupBoxIconSet"
        Me.GroupBoxIconSet.Size = New System.Drawing.Size(330, 120)
        Me.GroupBoxIconSet.TabIndex = 0
        Me.GroupBoxIconSet.TabStop = False
        Me.GroupBoxIconSet.Text = "メニューに表示するアイコン"
        '
        'RadioButtonVista
        '
        Me.RadioButtonVista.AutoSize = True
        Me.RadioButtonVista.Location = New System.Drawing.Point(16, 26)
        Me.RadioButtonVista.Name = "RadioButtonVista"
        Me.RadioButtonVista.TabIndex = 0
        Me.RadioButtonVista.Text = "Windows Vista のフォルダアイコン (&V)"
        '
        'RadioButtonXpClosed
        '
        Me.RadioButtonXpClosed.AutoSize = True
        Me.RadioButtonXpClosed.Location = New System.Drawing.Point(16, 56)
        Me.RadioButtonXpClosed.Name = "RadioButtonXpClosed"
        Me.RadioButtonXpClosed.TabIndex = 1
        Me.RadioButtonXpClosed.Text = "Windows XP のフォルダアイコン・閉 (&C)"
        '
        'RadioButtonXpOpen
        '
        Me.RadioButtonXpOpen.AutoSize = True
        Me.RadioButtonXpOpen.Location = New System.Drawing.Point(16, 86)
        Me.RadioButtonXpOpen.Name = "RadioButtonXpOpen"
        Me.RadioButtonXpOpen.TabIndex = 2
        Me.RadioButtonXpOpen.Text = "Windows XP のフォルダアイコン・開 (&O)"
        '
        'OK_Button
        '
        Me.OK_Button.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OK_Button.Location = New System.Drawing.Point(110, 144)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(110, 32)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Cancel_Button.Location = New System.Drawing.Point(232, 144)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(110, 32)
        Me.Cancel_Button.TabIndex = 2
        Me.Cancel_Button.Text = "キャンセル"
        '
        'SettingDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(354, 188)
        Me.Controls.Add(Me.GroupBoxIconSet)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "設定 - フォルダのアイコンを変更"
        Me.GroupBoxIconSet.ResumeLayout(False)
        Me.GroupBoxIconSet.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxIconSet As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonVista As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonXpClosed As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonXpOpen As System.Windows.Forms.RadioButton
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
