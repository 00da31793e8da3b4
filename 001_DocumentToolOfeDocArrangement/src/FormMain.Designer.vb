Partial Public Class FormMain

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtIniFilePath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtOutputFilePath = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtTopFolderPath = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkFolder = New System.Windows.Forms.CheckBox()
        Me.btnWriteReport = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1, Label2, Label3: the captions left of the three boxes
        '
        Me.Label1.Location = New System.Drawing.Point(8, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 20)
        Me.Label1.Text = "設定ファイル"
        Me.Label2.Location = New System.Drawing.Point(8, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(130, 20)
        Me.Label2.Text = "出力ファイル"
        Me.Label3.Location = New System.Drawing.Point(8, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 20)
        Me.Label3.Text = "トップフォルダ"
        '
        'txtIniFilePath: takes a dropped settings file
        '
        Me.txtIniFilePath.AllowDrop = True
        Me.txtIniFilePath.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtIniFilePath.Location = New System.Drawing.Point(140, 8)
        Me.txtIniFilePath.Name = "txtIniFilePath"
        Me.txtIniFilePath.Size = New System.Drawing.Size(430, 23)
        Me.txtOutputFilePath.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtOutputFilePath.Location = New System.Drawing.Point(140, 8)
        Me.txtOutputFilePath.Name = "txtOutputFilePath"
        Me.txtOutputFilePath.Size = New System.Drawing.Size(430, 23)
        Me.txtTopFolderPath.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtTopFolderPath.Location = New System.Drawing.Point(140, 8)
        Me.txtTopFolderPath.Name = "txtTopFolderPath"
        Me.txtTopFolderPath.Size = New System.Drawing.Size(430, 23)
        '
        'Panel1, Panel2, Panel3: one row each, stacked at the top
        '
        Me.Panel1.Controls.Add(Me.txtIniFilePath)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(584, 40)
        Me.Panel2.Controls.Add(Me.txtOutputFilePath)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(584, 40)
        Me.Panel3.Controls.Add(Me.txtTopFolderPath)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(584, 40)
        '
        'chkFolder
        '
        Me.chkFolder.Location = New System.Drawing.Point(140, 128)
        Me.chkFolder.Name = "chkFolder"
        Me.chkFolder.Size = New System.Drawing.Size(260, 24)
        Me.chkFolder.Text = "フォルダ構成を出力しない"
        '
        'btnWriteReport
        '
        Me.btnWriteReport.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.btnWriteReport.Location = New System.Drawing.Point(450, 126)
        Me.btnWriteReport.Name = "btnWriteReport"
        Me.btnWriteReport.Size = New System.Drawing.Size(120, 28)
        Me.btnWriteReport.Text = "仕様書出力"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus})
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Spring = True
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormMain
        '
        Me.ClientSize = New System.Drawing.Size(584, 190)
        Me.Controls.Add(Me.btnWriteReport)
        Me.Controls.Add(Me.chkFolder)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "FormMain"
        Me.Text = "DocumentToolOfeDocArrangement"
        AddHandler Me.txtIniFilePath.DragEnter, AddressOf Me.txtIniFilePath_DragEnter
        AddHandler Me.txtIniFilePath.DragDrop, AddressOf Me.txtIniFilePath_DragDrop
        AddHandler Me.btnWriteReport.Click, AddressOf Me.btnWriteReport_Click
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
