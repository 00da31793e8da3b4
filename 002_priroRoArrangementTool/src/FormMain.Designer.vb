<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.tvIniFileList = New priroRoArrangementTool.BelvoRo.VB.CustomTreeViewClass()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.panelIniFile = New System.Windows.Forms.Panel()
        Me.tabArrangementInfo = New System.Windows.Forms.TabControl()
        Me.tabInfo = New System.Windows.Forms.TabPage()
        Me.panelGlobalDataInfo = New System.Windows.Forms.Panel()
        Me.txtGlobalDataInfo = New System.Windows.Forms.TextBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tabGlobalData = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.splitGlobalDataTree = New System.Windows.Forms.SplitContainer()
        Me.tvGlobalData = New priroRoArrangementTool.BelvoRo.VB.CustomTreeViewClass()
        Me.panelGlobalDataFolder = New System.Windows.Forms.Panel()
        Me.panelGlobalDataEdit = New System.Windows.Forms.Panel()
        Me.splitGlobalDataEdit = New System.Windows.Forms.SplitContainer()
        Me.livGlobalDataList = New System.Windows.Forms.ListView()
        Me.Panel89 = New System.Windows.Forms.Panel()
        Me.txtGlobalDataString = New System.Windows.Forms.TextBox()
        Me.chkGlobalDataMultiLine = New System.Windows.Forms.CheckBox()
        Me.Panel87 = New System.Windows.Forms.Panel()
        Me.txtGlobalDataName = New System.Windows.Forms.TextBox()
        Me.Panel88 = New System.Windows.Forms.Panel()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Panel92 = New System.Windows.Forms.Panel()
        Me.btnGlobalDataAdd = New System.Windows.Forms.Button()
        Me.btnGlobalDataUpdate = New System.Windows.Forms.Button()
        Me.btnGlobalDataDelete = New System.Windows.Forms.Button()
        Me.Panel111 = New System.Windows.Forms.Panel()
        Me.btnGlobalDataListUp = New System.Windows.Forms.Button()
        Me.btnGlobalDataListDown = New System.Windows.Forms.Button()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tabSetting = New System.Windows.Forms.TabPage()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.tvSettingList = New priroRoArrangementTool.BelvoRo.VB.CustomTreeViewClass()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tabSetting2 = New System.Windows.Forms.TabPage()
        Me.tvSettingList2 = New priroRoArrangementTool.BelvoRo.VB.CustomTreeViewClass()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.chkSaveLock = New System.Windows.Forms.CheckBox()
        Me.btnSaveIniFile = New System.Windows.Forms.Button()
        Me.panelFolder = New System.Windows.Forms.Panel()
        Me.livLogList = New System.Windows.Forms.ListView()
        Me.CustomMenuStripClass1 = New priroRoArrangementTool.BelvoRo.VB.CustomMenuStripClass()
        Me.menuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenConfigFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenBackupFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenBackupFolderV2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSetting = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpIndex = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.panelIniFile.SuspendLayout()
        Me.tabArrangementInfo.SuspendLayout()
        Me.tabInfo.SuspendLayout()
        Me.panelGlobalDataInfo.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.tabGlobalData.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.splitGlobalDataTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitGlobalDataTree.Panel1.SuspendLayout()
        Me.splitGlobalDataTree.Panel2.SuspendLayout()
        Me.splitGlobalDataTree.SuspendLayout()
        Me.panelGlobalDataEdit.SuspendLayout()
        CType(Me.splitGlobalDataEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitGlobalDataEdit.Panel1.SuspendLayout()
        Me.splitGlobalDataEdit.Panel2.SuspendLayout()
        Me.splitGlobalDataEdit.SuspendLayout()
        Me.Panel89.SuspendLayout()
        Me.Panel87.SuspendLayout()
        Me.Panel88.SuspendLayout()
        Me.Panel92.SuspendLayout()
        Me.Panel111.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.tabSetting.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.tabSetting2.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.CustomMenuStripClass1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel1, Me.ToolStripProgressBar1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 720)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 16, 0)
        Me.StatusStrip1.Size = New System.Drawing.Size(1015, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabel1
        '
        Me.StatusLabel1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.StatusLabel1.Name = "StatusLabel1"
        Me.StatusLabel1.Size = New System.Drawing.Size(896, 17)
        Me.StatusLabel1.Spring = True
        Me.StatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 25)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Panel1MinSize = 400
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.livLogList)
        Me.SplitContainer1.Panel2MinSize = 70
        Me.SplitContainer1.Size = New System.Drawing.Size(1015, 695)
        Me.SplitContainer1.SplitterDistance = 549
        Me.SplitContainer1.TabIndex = 3
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel2)
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.panelIniFile)
        Me.SplitContainer2.Panel2.Controls.Add(Me.panelFolder)
        Me.SplitContainer2.Size = New System.Drawing.Size(1015, 549)
        Me.SplitContainer2.SplitterDistance = 316
        Me.SplitContainer2.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.tvIniFileList)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 28)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(316, 521)
        Me.Panel2.TabIndex = 1
        '
        'tvIniFileList
        '
        Me.tvIniFileList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvIniFileList.HideSelection = False
        Me.tvIniFileList.ImageIndex = 0
        Me.tvIniFileList.ImageList = Me.ImageList1
        Me.tvIniFileList.LabelEdit = True
        Me.tvIniFileList.Location = New System.Drawing.Point(0, 0)
        Me.tvIniFileList.Name = "tvIniFileList"
        Me.tvIniFileList.SelectedImageIndex = 0
        Me.tvIniFileList.Size = New System.Drawing.Size(316, 521)
        Me.tvIniFileList.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(316, 28)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(7, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "設定ファイルリスト"
        '
        'panelIniFile
        '
        Me.panelIniFile.Controls.Add(Me.tabArrangementInfo)
        Me.panelIniFile.Controls.Add(Me.Panel8)
        Me.panelIniFile.Location = New System.Drawing.Point(17, 73)
        Me.panelIniFile.Name = "panelIniFile"
        Me.panelIniFile.Size = New System.Drawing.Size(653, 462)
        Me.panelIniFile.TabIndex = 5
        '
        'tabArrangementInfo
        '
        Me.tabArrangementInfo.Controls.Add(Me.tabInfo)
        Me.tabArrangementInfo.Controls.Add(Me.tabGlobalData)
        Me.tabArrangementInfo.Controls.Add(Me.tabSetting)
        Me.tabArrangementInfo.Controls.Add(Me.tabSetting2)
        Me.tabArrangementInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabArrangementInfo.Location = New System.Drawing.Point(0, 0)
        Me.tabArrangementInfo.Name = "tabArrangementInfo"
        Me.tabArrangementInfo.SelectedIndex = 0
        Me.tabArrangementInfo.Size = New System.Drawing.Size(653, 424)
        Me.tabArrangementInfo.TabIndex = 3
        '
        'tabInfo
        '
        Me.tabInfo.Controls.Add(Me.panelGlobalDataInfo)
        Me.tabInfo.Controls.Add(Me.Panel5)
        Me.tabInfo.Location = New System.Drawing.Point(4, 24)
        Me.tabInfo.Name = "tabInfo"
        Me.tabInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tabInfo.Size = New System.Drawing.Size(645, 396)
        Me.tabInfo.TabIndex = 1
        Me.tabInfo.Text = "情報"
        Me.tabInfo.UseVisualStyleBackColor = True
        '
        'panelGlobalDataInfo
        '
        Me.panelGlobalDataInfo.Controls.Add(Me.txtGlobalDataInfo)
        Me.panelGlobalDataInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelGlobalDataInfo.Location = New System.Drawing.Point(3, 31)
        Me.panelGlobalDataInfo.Name = "panelGlobalDataInfo"
        Me.panelGlobalDataInfo.Padding = New System.Windows.Forms.Padding(5)
        Me.panelGlobalDataInfo.Size = New System.Drawing.Size(639, 362)
        Me.panelGlobalDataInfo.TabIndex = 0
        '
        'txtGlobalDataInfo
        '
        Me.txtGlobalDataInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtGlobalDataInfo.Location = New System.Drawing.Point(5, 5)
        Me.txtGlobalDataInfo.Multiline = True
        Me.txtGlobalDataInfo.Name = "txtGlobalDataInfo"
        Me.txtGlobalDataInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtGlobalDataInfo.Size = New System.Drawing.Size(629, 352)
        Me.txtGlobalDataInfo.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel5.Controls.Add(Me.Label4)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(3, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(639, 28)
        Me.Panel5.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(7, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 17)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "情報"
        '
        'tabGlobalData
        '
        Me.tabGlobalData.Controls.Add(Me.Panel4)
        Me.tabGlobalData.Controls.Add(Me.Panel3)
        Me.tabGlobalData.Location = New System.Drawing.Point(4, 22)
        Me.tabGlobalData.Name = "tabGlobalData"
        Me.tabGlobalData.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGlobalData.Size = New System.Drawing.Size(645, 398)
        Me.tabGlobalData.TabIndex = 0
        Me.tabGlobalData.Text = "グローバルデータ"
        Me.tabGlobalData.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.splitGlobalDataTree)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(3, 31)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(639, 364)
        Me.Panel4.TabIndex = 4
        '
        'splitGlobalDataTree
        '
        Me.splitGlobalDataTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitGlobalDataTree.Location = New System.Drawing.Point(0, 0)
        Me.splitGlobalDataTree.Name = "splitGlobalDataTree"
        '
        'splitGlobalDataTree.Panel1
        '
        Me.splitGlobalDataTree.Panel1.Controls.Add(Me.tvGlobalData)
        Me.splitGlobalDataTree.Panel1MinSize = 50
        '
        'splitGlobalDataTree.Panel2
        '
        Me.splitGlobalDataTree.Panel2.Controls.Add(Me.panelGlobalDataFolder)
        Me.splitGlobalDataTree.Panel2.Controls.Add(Me.panelGlobalDataEdit)
        Me.splitGlobalDataTree.Panel2MinSize = 250
        Me.splitGlobalDataTree.Size = New System.Drawing.Size(639, 364)
        Me.splitGlobalDataTree.SplitterDistance = 210
        Me.splitGlobalDataTree.TabIndex = 0
        '
        'tvGlobalData
        '
        Me.tvGlobalData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvGlobalData.HideSelection = False
        Me.tvGlobalData.ImageIndex = 0
        Me.tvGlobalData.ImageList = Me.ImageList1
        Me.tvGlobalData.LabelEdit = True
        Me.tvGlobalData.Location = New System.Drawing.Point(0, 0)
        Me.tvGlobalData.Name = "tvGlobalData"
        Me.tvGlobalData.SelectedImageIndex = 0
        Me.tvGlobalData.Size = New System.Drawing.Size(210, 364)
        Me.tvGlobalData.TabIndex = 1
        '
        'panelGlobalDataFolder
        '
        Me.panelGlobalDataFolder.Location = New System.Drawing.Point(3, 6)
        Me.panelGlobalDataFolder.Name = "panelGlobalDataFolder"
        Me.panelGlobalDataFolder.Size = New System.Drawing.Size(140, 40)
        Me.panelGlobalDataFolder.TabIndex = 6
        '
        'panelGlobalDataEdit
        '
        Me.panelGlobalDataEdit.Controls.Add(Me.splitGlobalDataEdit)
        Me.panelGlobalDataEdit.Controls.Add(Me.Panel92)
        Me.panelGlobalDataEdit.Controls.Add(Me.Panel111)
        Me.panelGlobalDataEdit.Location = New System.Drawing.Point(18, 52)
        Me.panelGlobalDataEdit.Name = "panelGlobalDataEdit"
        Me.panelGlobalDataEdit.Size = New System.Drawing.Size(391, 295)
        Me.panelGlobalDataEdit.TabIndex = 5
        '
        'splitGlobalDataEdit
        '
        Me.splitGlobalDataEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitGlobalDataEdit.Location = New System.Drawing.Point(0, 35)
        Me.splitGlobalDataEdit.Name = "splitGlobalDataEdit"
        Me.splitGlobalDataEdit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitGlobalDataEdit.Panel1
        '
        Me.splitGlobalDataEdit.Panel1.Controls.Add(Me.livGlobalDataList)
        Me.splitGlobalDataEdit.Panel1.Padding = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.splitGlobalDataEdit.Panel1MinSize = 80
        '
        'splitGlobalDataEdit.Panel2
        '
        Me.splitGlobalDataEdit.Panel2.Controls.Add(Me.Panel89)
        Me.splitGlobalDataEdit.Panel2.Controls.Add(Me.chkGlobalDataMultiLine)
        Me.splitGlobalDataEdit.Panel2.Controls.Add(Me.Panel87)
        Me.splitGlobalDataEdit.Panel2.Controls.Add(Me.Panel88)
        Me.splitGlobalDataEdit.Panel2MinSize = 100
        Me.splitGlobalDataEdit.Size = New System.Drawing.Size(391, 222)
        Me.splitGlobalDataEdit.SplitterDistance = 80
        Me.splitGlobalDataEdit.TabIndex = 11
        '
        'livGlobalDataList
        '
        Me.livGlobalDataList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.livGlobalDataList.FullRowSelect = True
        Me.livGlobalDataList.HideSelection = False
        Me.livGlobalDataList.Location = New System.Drawing.Point(0, 0)
        Me.livGlobalDataList.Name = "livGlobalDataList"
        Me.livGlobalDataList.Size = New System.Drawing.Size(391, 75)
        Me.livGlobalDataList.TabIndex = 0
        Me.livGlobalDataList.UseCompatibleStateImageBehavior = False
        Me.livGlobalDataList.View = System.Windows.Forms.View.Details
        '
        'Panel89
        '
        Me.Panel89.Controls.Add(Me.txtGlobalDataString)
        Me.Panel89.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel89.Location = New System.Drawing.Point(50, 60)
        Me.Panel89.Name = "Panel89"
        Me.Panel89.Padding = New System.Windows.Forms.Padding(10, 5, 0, 5)
        Me.Panel89.Size = New System.Drawing.Size(341, 78)
        Me.Panel89.TabIndex = 4
        '
        'txtGlobalDataString
        '
        Me.txtGlobalDataString.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtGlobalDataString.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtGlobalDataString.Location = New System.Drawing.Point(10, 5)
        Me.txtGlobalDataString.Name = "txtGlobalDataString"
        Me.txtGlobalDataString.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.txtGlobalDataString.Size = New System.Drawing.Size(331, 27)
        Me.txtGlobalDataString.TabIndex = 2
        Me.txtGlobalDataString.WordWrap = False
        '
        'chkGlobalDataMultiLine
        '
        Me.chkGlobalDataMultiLine.AutoSize = True
        Me.chkGlobalDataMultiLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkGlobalDataMultiLine.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkGlobalDataMultiLine.Location = New System.Drawing.Point(50, 36)
        Me.chkGlobalDataMultiLine.Name = "chkGlobalDataMultiLine"
        Me.chkGlobalDataMultiLine.Padding = New System.Windows.Forms.Padding(15, 0, 0, 0)
        Me.chkGlobalDataMultiLine.Size = New System.Drawing.Size(341, 24)
        Me.chkGlobalDataMultiLine.TabIndex = 3
        Me.chkGlobalDataMultiLine.Text = "複数行入力"
        Me.chkGlobalDataMultiLine.UseVisualStyleBackColor = True
        '
        'Panel87
        '
        Me.Panel87.Controls.Add(Me.txtGlobalDataName)
        Me.Panel87.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel87.Location = New System.Drawing.Point(50, 0)
        Me.Panel87.Name = "Panel87"
        Me.Panel87.Padding = New System.Windows.Forms.Padding(10, 5, 0, 5)
        Me.Panel87.Size = New System.Drawing.Size(341, 36)
        Me.Panel87.TabIndex = 2
        '
        'txtGlobalDataName
        '
        Me.txtGlobalDataName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtGlobalDataName.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtGlobalDataName.Location = New System.Drawing.Point(10, 5)
        Me.txtGlobalDataName.Name = "txtGlobalDataName"
        Me.txtGlobalDataName.Size = New System.Drawing.Size(331, 27)
        Me.txtGlobalDataName.TabIndex = 2
        '
        'Panel88
        '
        Me.Panel88.Controls.Add(Me.Label78)
        Me.Panel88.Controls.Add(Me.Label74)
        Me.Panel88.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel88.Location = New System.Drawing.Point(0, 0)
        Me.Panel88.Name = "Panel88"
        Me.Panel88.Size = New System.Drawing.Size(50, 138)
        Me.Panel88.TabIndex = 1
        '
        'Label78
        '
        Me.Label78.AutoSize = True
        Me.Label78.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label78.Location = New System.Drawing.Point(0, 59)
        Me.Label78.Name = "Label78"
        Me.Label78.Padding = New System.Windows.Forms.Padding(0, 8, 10, 5)
        Me.Label78.Size = New System.Drawing.Size(58, 33)
        Me.Label78.TabIndex = 4
        Me.Label78.Text = "文字列"
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label74.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label74.Location = New System.Drawing.Point(0, 0)
        Me.Label74.Name = "Label74"
        Me.Label74.Padding = New System.Windows.Forms.Padding(0, 8, 10, 5)
        Me.Label74.Size = New System.Drawing.Size(45, 33)
        Me.Label74.TabIndex = 3
        Me.Label74.Text = "名前"
        '
        'Panel92
        '
        Me.Panel92.Controls.Add(Me.btnGlobalDataAdd)
        Me.Panel92.Controls.Add(Me.btnGlobalDataUpdate)
        Me.Panel92.Controls.Add(Me.btnGlobalDataDelete)
        Me.Panel92.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel92.Location = New System.Drawing.Point(0, 257)
        Me.Panel92.Name = "Panel92"
        Me.Panel92.Padding = New System.Windows.Forms.Padding(10, 0, 0, 12)
        Me.Panel92.Size = New System.Drawing.Size(391, 38)
        Me.Panel92.TabIndex = 12
        '
        'btnGlobalDataAdd
        '
        Me.btnGlobalDataAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGlobalDataAdd.Location = New System.Drawing.Point(203, 6)
        Me.btnGlobalDataAdd.Name = "btnGlobalDataAdd"
        Me.btnGlobalDataAdd.Size = New System.Drawing.Size(57, 29)
        Me.btnGlobalDataAdd.TabIndex = 6
        Me.btnGlobalDataAdd.Text = "追加"
        Me.btnGlobalDataAdd.UseVisualStyleBackColor = True
        '
        'btnGlobalDataUpdate
        '
        Me.btnGlobalDataUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGlobalDataUpdate.Location = New System.Drawing.Point(268, 6)
        Me.btnGlobalDataUpdate.Name = "btnGlobalDataUpdate"
        Me.btnGlobalDataUpdate.Size = New System.Drawing.Size(57, 29)
        Me.btnGlobalDataUpdate.TabIndex = 7
        Me.btnGlobalDataUpdate.Text = "変更"
        Me.btnGlobalDataUpdate.UseVisualStyleBackColor = True
        '
        'btnGlobalDataDelete
        '
        Me.btnGlobalDataDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGlobalDataDelete.Location = New System.Drawing.Point(331, 6)
        Me.btnGlobalDataDelete.Name = "btnGlobalDataDelete"
        Me.btnGlobalDataDelete.Size = New System.Drawing.Size(57, 29)
        Me.btnGlobalDataDelete.TabIndex = 8
        Me.btnGlobalDataDelete.Text = "削除"
        Me.btnGlobalDataDelete.UseVisualStyleBackColor = True
        '
        'Panel111
        '
        Me.Panel111.Controls.Add(Me.btnGlobalDataListUp)
        Me.Panel111.Controls.Add(Me.btnGlobalDataListDown)
        Me.Panel111.Controls.Add(Me.Label79)
        Me.Panel111.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel111.Location = New System.Drawing.Point(0, 0)
        Me.Panel111.Name = "Panel111"
        Me.Panel111.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.Panel111.Size = New System.Drawing.Size(391, 35)
        Me.Panel111.TabIndex = 1
        '
        'btnGlobalDataListUp
        '
        Me.btnGlobalDataListUp.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnGlobalDataListUp.Location = New System.Drawing.Point(239, 5)
        Me.btnGlobalDataListUp.Name = "btnGlobalDataListUp"
        Me.btnGlobalDataListUp.Size = New System.Drawing.Size(76, 25)
        Me.btnGlobalDataListUp.TabIndex = 0
        Me.btnGlobalDataListUp.Text = "上へ"
        Me.btnGlobalDataListUp.UseVisualStyleBackColor = True
        '
        'btnGlobalDataListDown
        '
        Me.btnGlobalDataListDown.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnGlobalDataListDown.Location = New System.Drawing.Point(315, 5)
        Me.btnGlobalDataListDown.Name = "btnGlobalDataListDown"
        Me.btnGlobalDataListDown.Size = New System.Drawing.Size(76, 25)
        Me.btnGlobalDataListDown.TabIndex = 1
        Me.btnGlobalDataListDown.Text = "下へ"
        Me.btnGlobalDataListDown.UseVisualStyleBackColor = True
        '
        'Label79
        '
        Me.Label79.AutoSize = True
        Me.Label79.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label79.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label79.Location = New System.Drawing.Point(0, 5)
        Me.Label79.Name = "Label79"
        Me.Label79.Padding = New System.Windows.Forms.Padding(0, 3, 0, 5)
        Me.Label79.Size = New System.Drawing.Size(87, 28)
        Me.Label79.TabIndex = 8
        Me.Label79.Text = "文字列リスト"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(639, 28)
        Me.Panel3.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "グローバルデータ"
        '
        'tabSetting
        '
        Me.tabSetting.Controls.Add(Me.Panel7)
        Me.tabSetting.Controls.Add(Me.Panel6)
        Me.tabSetting.Location = New System.Drawing.Point(4, 22)
        Me.tabSetting.Name = "tabSetting"
        Me.tabSetting.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSetting.Size = New System.Drawing.Size(645, 398)
        Me.tabSetting.TabIndex = 2
        Me.tabSetting.Text = "設定一覧"
        Me.tabSetting.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.tvSettingList)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(3, 31)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(639, 364)
        Me.Panel7.TabIndex = 4
        '
        'tvSettingList
        '
        Me.tvSettingList.CheckBoxes = True
        Me.tvSettingList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSettingList.ImageIndex = 0
        Me.tvSettingList.ImageList = Me.ImageList1
        Me.tvSettingList.Indent = 19
        Me.tvSettingList.LabelEdit = True
        Me.tvSettingList.Location = New System.Drawing.Point(0, 0)
        Me.tvSettingList.Name = "tvSettingList"
        Me.tvSettingList.SelectedImageIndex = 0
        Me.tvSettingList.Size = New System.Drawing.Size(639, 364)
        Me.tvSettingList.TabIndex = 2
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(3, 3)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(639, 28)
        Me.Panel6.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(7, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 17)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "設定一覧"
        '
        'tabSetting2
        '
        Me.tabSetting2.Controls.Add(Me.tvSettingList2)
        Me.tabSetting2.Controls.Add(Me.Panel9)
        Me.tabSetting2.Location = New System.Drawing.Point(4, 22)
        Me.tabSetting2.Name = "tabSetting2"
        Me.tabSetting2.Size = New System.Drawing.Size(645, 398)
        Me.tabSetting2.TabIndex = 3
        Me.tabSetting2.Text = "設定一覧"
        Me.tabSetting2.UseVisualStyleBackColor = True
        '
        'tvSettingList2
        '
        Me.tvSettingList2.CheckBoxes = True
        Me.tvSettingList2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSettingList2.ImageIndex = 0
        Me.tvSettingList2.ImageList = Me.ImageList2
        Me.tvSettingList2.Indent = 19
        Me.tvSettingList2.LabelEdit = True
        Me.tvSettingList2.Location = New System.Drawing.Point(0, 28)
        Me.tvSettingList2.Name = "tvSettingList2"
        Me.tvSettingList2.SelectedImageIndex = 0
        Me.tvSettingList2.Size = New System.Drawing.Size(645, 370)
        Me.tvSettingList2.TabIndex = 4
        '
        'ImageList2
        '
        Me.ImageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList2.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel9.Controls.Add(Me.Label5)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(645, 28)
        Me.Panel9.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(7, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 17)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "設定一覧"
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.chkSaveLock)
        Me.Panel8.Controls.Add(Me.btnSaveIniFile)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel8.Location = New System.Drawing.Point(0, 424)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(653, 38)
        Me.Panel8.TabIndex = 4
        '
        'chkSaveLock
        '
        Me.chkSaveLock.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSaveLock.AutoSize = True
        Me.chkSaveLock.Location = New System.Drawing.Point(453, 11)
        Me.chkSaveLock.Name = "chkSaveLock"
        Me.chkSaveLock.Size = New System.Drawing.Size(74, 19)
        Me.chkSaveLock.TabIndex = 1
        Me.chkSaveLock.Text = "保存許可"
        Me.chkSaveLock.UseVisualStyleBackColor = True
        '
        'btnSaveIniFile
        '
        Me.btnSaveIniFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveIniFile.Location = New System.Drawing.Point(544, 5)
        Me.btnSaveIniFile.Name = "btnSaveIniFile"
        Me.btnSaveIniFile.Size = New System.Drawing.Size(98, 28)
        Me.btnSaveIniFile.TabIndex = 0
        Me.btnSaveIniFile.Text = "保存"
        Me.btnSaveIniFile.UseVisualStyleBackColor = True
        '
        'panelFolder
        '
        Me.panelFolder.Location = New System.Drawing.Point(26, 14)
        Me.panelFolder.Name = "panelFolder"
        Me.panelFolder.Size = New System.Drawing.Size(140, 40)
        Me.panelFolder.TabIndex = 4
        '
        'livLogList
        '
        Me.livLogList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.livLogList.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.livLogList.FullRowSelect = True
        Me.livLogList.GridLines = True
        Me.livLogList.HideSelection = False
        Me.livLogList.Location = New System.Drawing.Point(0, 0)
        Me.livLogList.Name = "livLogList"
        Me.livLogList.Size = New System.Drawing.Size(1015, 142)
        Me.livLogList.SmallImageList = Me.ImageList1
        Me.livLogList.TabIndex = 6
        Me.livLogList.UseCompatibleStateImageBehavior = False
        Me.livLogList.View = System.Windows.Forms.View.Details
        '
        'CustomMenuStripClass1
        '
        Me.CustomMenuStripClass1.EnableClickThrough = True
        Me.CustomMenuStripClass1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.menuTool, Me.menuHelp})
        Me.CustomMenuStripClass1.Location = New System.Drawing.Point(0, 0)
        Me.CustomMenuStripClass1.Name = "CustomMenuStripClass1"
        Me.CustomMenuStripClass1.Size = New System.Drawing.Size(1015, 25)
        Me.CustomMenuStripClass1.TabIndex = 4
        Me.CustomMenuStripClass1.Text = "CustomMenuStripClass1"
        '
        'menuFile
        '
        Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenConfigFolder, Me.mnuOpenBackupFolder, Me.mnuOpenBackupFolderV2, Me.menuExit})
        Me.menuFile.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.menuFile.Name = "menuFile"
        Me.menuFile.Size = New System.Drawing.Size(71, 21)
        Me.menuFile.Text = "ファイル(&F)"
        '
        'mnuOpenConfigFolder
        '
        Me.mnuOpenConfigFolder.Name = "mnuOpenConfigFolder"
        Me.mnuOpenConfigFolder.Size = New System.Drawing.Size(255, 22)
        Me.mnuOpenConfigFolder.Text = "設定ファイルのフォルダを開く(&O)"
        '
        'mnuOpenBackupFolder
        '
        Me.mnuOpenBackupFolder.Name = "mnuOpenBackupFolder"
        Me.mnuOpenBackupFolder.Size = New System.Drawing.Size(255, 22)
        Me.mnuOpenBackupFolder.Text = "バックアップフォルダ(ver.1)を開く(&B)"
        '
        'mnuOpenBackupFolderV2
        '
        Me.mnuOpenBackupFolderV2.Name = "mnuOpenBackupFolderV2"
        Me.mnuOpenBackupFolderV2.Size = New System.Drawing.Size(255, 22)
        Me.mnuOpenBackupFolderV2.Text = "バックアップフォルダ(ver.2)を開く(&B)"
        '
        'menuExit
        '
        Me.menuExit.Name = "menuExit"
        Me.menuExit.Size = New System.Drawing.Size(255, 22)
        Me.menuExit.Text = "終了(&X)"
        '
        'menuTool
        '
        Me.menuTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuSetting, Me.mnuUpdateFolder})
        Me.menuTool.Name = "menuTool"
        Me.menuTool.Size = New System.Drawing.Size(60, 21)
        Me.menuTool.Text = "ツール(&T)"
        '
        'menuSetting
        '
        Me.menuSetting.Name = "menuSetting"
        Me.menuSetting.Size = New System.Drawing.Size(225, 22)
        Me.menuSetting.Text = "設定(&S)"
        '
        'mnuUpdateFolder
        '
        Me.mnuUpdateFolder.Name = "mnuUpdateFolder"
        Me.mnuUpdateFolder.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.mnuUpdateFolder.Size = New System.Drawing.Size(225, 22)
        Me.mnuUpdateFolder.Text = "設定ファイル一覧の更新(&U)"
        '
        'menuHelp
        '
        Me.menuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHelpIndex, Me.menuAbout})
        Me.menuHelp.Name = "menuHelp"
        Me.menuHelp.Size = New System.Drawing.Size(65, 21)
        Me.menuHelp.Text = "ヘルプ(&H)"
        '
        'menuHelpIndex
        '
        Me.menuHelpIndex.Name = "menuHelpIndex"
        Me.menuHelpIndex.Size = New System.Drawing.Size(158, 22)
        Me.menuHelpIndex.Text = "目次(&I)"
        '
        'menuAbout
        '
        Me.menuAbout.Name = "menuAbout"
        Me.menuAbout.Size = New System.Drawing.Size(158, 22)
        Me.menuAbout.Text = "バージョン情報(&A)"
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1015, 742)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.CustomMenuStripClass1)
        Me.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(700, 600)
        Me.Name = "FormMain"
        Me.Text = "priroRoArrangement Tool"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.panelIniFile.ResumeLayout(False)
        Me.tabArrangementInfo.ResumeLayout(False)
        Me.tabInfo.ResumeLayout(False)
        Me.panelGlobalDataInfo.ResumeLayout(False)
        Me.panelGlobalDataInfo.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.tabGlobalData.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.splitGlobalDataTree.Panel1.ResumeLayout(False)
        Me.splitGlobalDataTree.Panel2.ResumeLayout(False)
        CType(Me.splitGlobalDataTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitGlobalDataTree.ResumeLayout(False)
        Me.panelGlobalDataEdit.ResumeLayout(False)
        Me.splitGlobalDataEdit.Panel1.ResumeLayout(False)
        Me.splitGlobalDataEdit.Panel2.ResumeLayout(False)
        Me.splitGlobalDataEdit.Panel2.PerformLayout()
        CType(Me.splitGlobalDataEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitGlobalDataEdit.ResumeLayout(False)
        Me.Panel89.ResumeLayout(False)
        Me.Panel89.PerformLayout()
        Me.Panel87.ResumeLayout(False)
        Me.Panel87.PerformLayout()
        Me.Panel88.ResumeLayout(False)
        Me.Panel88.PerformLayout()
        Me.Panel92.ResumeLayout(False)
        Me.Panel111.ResumeLayout(False)
        Me.Panel111.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.tabSetting.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.tabSetting2.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.CustomMenuStripClass1.ResumeLayout(False)
        Me.CustomMenuStripClass1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents livLogList As System.Windows.Forms.ListView
    Friend WithEvents tvIniFileList As BelvoRo.VB.CustomTreeViewClass
    Friend WithEvents CustomMenuStripClass1 As BelvoRo.VB.CustomMenuStripClass
    Friend WithEvents menuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabArrangementInfo As System.Windows.Forms.TabControl
    Friend WithEvents tabInfo As System.Windows.Forms.TabPage
    Friend WithEvents tabGlobalData As System.Windows.Forms.TabPage
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents splitGlobalDataTree As System.Windows.Forms.SplitContainer
    Friend WithEvents tvGlobalData As BelvoRo.VB.CustomTreeViewClass
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tabSetting As System.Windows.Forms.TabPage
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents menuTool As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSetting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelpIndex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents panelIniFile As System.Windows.Forms.Panel
    Friend WithEvents panelFolder As System.Windows.Forms.Panel
    Friend WithEvents mnuUpdateFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panelGlobalDataFolder As System.Windows.Forms.Panel
    Friend WithEvents tvSettingList As BelvoRo.VB.CustomTreeViewClass
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents panelGlobalDataEdit As System.Windows.Forms.Panel
    Friend WithEvents splitGlobalDataEdit As System.Windows.Forms.SplitContainer
    Friend WithEvents livGlobalDataList As System.Windows.Forms.ListView
    Friend WithEvents Panel89 As System.Windows.Forms.Panel
    Friend WithEvents txtGlobalDataString As System.Windows.Forms.TextBox
    Friend WithEvents chkGlobalDataMultiLine As System.Windows.Forms.CheckBox
    Friend WithEvents Panel87 As System.Windows.Forms.Panel
    Friend WithEvents txtGlobalDataName As System.Windows.Forms.TextBox
    Friend WithEvents Panel88 As System.Windows.Forms.Panel
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents Panel92 As System.Windows.Forms.Panel
    Friend WithEvents btnGlobalDataAdd As System.Windows.Forms.Button
    Friend WithEvents btnGlobalDataUpdate As System.Windows.Forms.Button
    Friend WithEvents btnGlobalDataDelete As System.Windows.Forms.Button
    Friend WithEvents Panel111 As System.Windows.Forms.Panel
    Friend WithEvents btnGlobalDataListUp As System.Windows.Forms.Button
    Friend WithEvents btnGlobalDataListDown As System.Windows.Forms.Button
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents panelGlobalDataInfo As System.Windows.Forms.Panel
    Friend WithEvents txtGlobalDataInfo As System.Windows.Forms.TextBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents btnSaveIniFile As System.Windows.Forms.Button
    Friend WithEvents mnuOpenConfigFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenBackupFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkSaveLock As System.Windows.Forms.CheckBox
    Friend WithEvents mnuOpenBackupFolderV2 As ToolStripMenuItem
    Friend WithEvents ImageList2 As ImageList
    Friend WithEvents tabSetting2 As TabPage
    Friend WithEvents tvSettingList2 As BelvoRo.VB.CustomTreeViewClass
    Friend WithEvents Panel9 As Panel
    Friend WithEvents Label5 As Label
End Class
