<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConfig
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConfig))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.Panel168 = New System.Windows.Forms.Panel()
        Me.Panel169 = New System.Windows.Forms.Panel()
        Me.txtIniFileFolder = New System.Windows.Forms.TextBox()
        Me.Panel77 = New System.Windows.Forms.Panel()
        Me.btnIniFileFolderRefFolderTo = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtBackupFolder = New System.Windows.Forms.TextBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnBackupFolderRefFolderTo = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.txtBackupFolderV2 = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.btnBackupFolderV2RefFolderTo = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PanelBottom.SuspendLayout()
        Me.Panel168.SuspendLayout()
        Me.Panel169.SuspendLayout()
        Me.Panel77.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(5, 180)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Padding = New System.Windows.Forms.Padding(10, 5, 10, 5)
        Me.PanelBottom.Size = New System.Drawing.Size(652, 42)
        Me.PanelBottom.TabIndex = 2
        '
        'ButtonOK
        '
        Me.ButtonOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonOK.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonOK.Location = New System.Drawing.Point(442, 5)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(100, 32)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonCancel.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonCancel.Location = New System.Drawing.Point(542, 5)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(100, 32)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "キャンセル"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'Panel168
        '
        Me.Panel168.Controls.Add(Me.Panel169)
        Me.Panel168.Controls.Add(Me.Panel77)
        Me.Panel168.Controls.Add(Me.Label2)
        Me.Panel168.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel168.Location = New System.Drawing.Point(5, 5)
        Me.Panel168.Name = "Panel168"
        Me.Panel168.Size = New System.Drawing.Size(652, 93)
        Me.Panel168.TabIndex = 3
        '
        'Panel169
        '
        Me.Panel169.Controls.Add(Me.txtIniFileFolder)
        Me.Panel169.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel169.Location = New System.Drawing.Point(206, 0)
        Me.Panel169.Name = "Panel169"
        Me.Panel169.Padding = New System.Windows.Forms.Padding(10, 10, 5, 5)
        Me.Panel169.Size = New System.Drawing.Size(367, 93)
        Me.Panel169.TabIndex = 14
        '
        'txtIniFileFolder
        '
        Me.txtIniFileFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIniFileFolder.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtIniFileFolder.Location = New System.Drawing.Point(10, 10)
        Me.txtIniFileFolder.Multiline = True
        Me.txtIniFileFolder.Name = "txtIniFileFolder"
        Me.txtIniFileFolder.Size = New System.Drawing.Size(352, 78)
        Me.txtIniFileFolder.TabIndex = 0
        '
        'Panel77
        '
        Me.Panel77.Controls.Add(Me.btnIniFileFolderRefFolderTo)
        Me.Panel77.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel77.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Panel77.Location = New System.Drawing.Point(573, 0)
        Me.Panel77.Name = "Panel77"
        Me.Panel77.Padding = New System.Windows.Forms.Padding(5, 8, 10, 4)
        Me.Panel77.Size = New System.Drawing.Size(79, 93)
        Me.Panel77.TabIndex = 15
        '
        'btnIniFileFolderRefFolderTo
        '
        Me.btnIniFileFolderRefFolderTo.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnIniFileFolderRefFolderTo.Location = New System.Drawing.Point(5, 8)
        Me.btnIniFileFolderRefFolderTo.Name = "btnIniFileFolderRefFolderTo"
        Me.btnIniFileFolderRefFolderTo.Size = New System.Drawing.Size(64, 29)
        Me.btnIniFileFolderRefFolderTo.TabIndex = 3
        Me.btnIniFileFolderRefFolderTo.Text = "参照..."
        Me.btnIniFileFolderRefFolderTo.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label2.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(10, 13, 5, 5)
        Me.Label2.Size = New System.Drawing.Size(206, 93)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "設定ファイル管理フォルダ" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(改行して複数パスを指定可能です。)"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(5, 98)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(652, 41)
        Me.Panel1.TabIndex = 4
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.txtBackupFolder)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(206, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(10, 10, 5, 5)
        Me.Panel3.Size = New System.Drawing.Size(367, 41)
        Me.Panel3.TabIndex = 17
        '
        'txtBackupFolder
        '
        Me.txtBackupFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBackupFolder.Location = New System.Drawing.Point(10, 10)
        Me.txtBackupFolder.Name = "txtBackupFolder"
        Me.txtBackupFolder.Size = New System.Drawing.Size(352, 25)
        Me.txtBackupFolder.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnBackupFolderRefFolderTo)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Panel2.Location = New System.Drawing.Point(573, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(5, 8, 10, 4)
        Me.Panel2.Size = New System.Drawing.Size(79, 41)
        Me.Panel2.TabIndex = 18
        '
        'btnBackupFolderRefFolderTo
        '
        Me.btnBackupFolderRefFolderTo.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBackupFolderRefFolderTo.Location = New System.Drawing.Point(5, 8)
        Me.btnBackupFolderRefFolderTo.Name = "btnBackupFolderRefFolderTo"
        Me.btnBackupFolderRefFolderTo.Size = New System.Drawing.Size(64, 29)
        Me.btnBackupFolderRefFolderTo.TabIndex = 3
        Me.btnBackupFolderRefFolderTo.Text = "参照..."
        Me.btnBackupFolderRefFolderTo.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(10, 13, 5, 5)
        Me.Label1.Size = New System.Drawing.Size(206, 41)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "バックアップフォルダ(ver.1)"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Controls.Add(Me.Panel6)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(5, 139)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(652, 41)
        Me.Panel4.TabIndex = 5
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.txtBackupFolderV2)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(206, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Padding = New System.Windows.Forms.Padding(10, 10, 5, 5)
        Me.Panel5.Size = New System.Drawing.Size(367, 41)
        Me.Panel5.TabIndex = 17
        '
        'txtBackupFolderV2
        '
        Me.txtBackupFolderV2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBackupFolderV2.Location = New System.Drawing.Point(10, 10)
        Me.txtBackupFolderV2.Name = "txtBackupFolderV2"
        Me.txtBackupFolderV2.Size = New System.Drawing.Size(352, 25)
        Me.txtBackupFolderV2.TabIndex = 0
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.btnBackupFolderV2RefFolderTo)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Panel6.Location = New System.Drawing.Point(573, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Padding = New System.Windows.Forms.Padding(5, 8, 10, 4)
        Me.Panel6.Size = New System.Drawing.Size(79, 41)
        Me.Panel6.TabIndex = 18
        '
        'btnBackupFolderV2RefFolderTo
        '
        Me.btnBackupFolderV2RefFolderTo.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBackupFolderV2RefFolderTo.Location = New System.Drawing.Point(5, 8)
        Me.btnBackupFolderV2RefFolderTo.Name = "btnBackupFolderV2RefFolderTo"
        Me.btnBackupFolderV2RefFolderTo.Size = New System.Drawing.Size(64, 29)
        Me.btnBackupFolderV2RefFolderTo.TabIndex = 3
        Me.btnBackupFolderV2RefFolderTo.Text = "参照..."
        Me.btnBackupFolderV2RefFolderTo.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label3.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(10, 13, 5, 5)
        Me.Label3.Size = New System.Drawing.Size(206, 41)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "バックアップフォルダ(ver.2)"
        '
        'FormConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(662, 227)
        Me.Controls.Add(Me.Panel168)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.PanelBottom)
        Me.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(474, 185)
        Me.Name = "FormConfig"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Text = "priroRoArrangementTool 設定"
        Me.PanelBottom.ResumeLayout(False)
        Me.Panel168.ResumeLayout(False)
        Me.Panel169.ResumeLayout(False)
        Me.Panel169.PerformLayout()
        Me.Panel77.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As Panel
    Friend WithEvents ButtonOK As Button
    Friend WithEvents ButtonCancel As Button
    Friend WithEvents Panel168 As Panel
    Friend WithEvents Panel169 As Panel
    Friend WithEvents txtIniFileFolder As TextBox
    Friend WithEvents Panel77 As Panel
    Friend WithEvents btnIniFileFolderRefFolderTo As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents txtBackupFolder As TextBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents btnBackupFolderRefFolderTo As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Panel5 As Panel
    Friend WithEvents txtBackupFolderV2 As TextBox
    Friend WithEvents Panel6 As Panel
    Friend WithEvents btnBackupFolderV2RefFolderTo As Button
    Friend WithEvents Label3 As Label
End Class
