Imports priroRoArrangementTool.BelvoRo.VB
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool

''' <summary>
''' The rules program 002's jobs rest on, in the library classes it brought.
''' </summary>
Public Class ToolLibraryTests

    Private Shared Function NewDb() As TreeDBClass
        ' Each call makes a new folder, so tests never share a database file.
        Return New TreeDBClass(Path.Combine(NewFolder(), "tree.db"), 256)
    End Function

    <Fact>
    Public Sub ControlLayoutsAreWrittenAndReadBack()
        Dim vDb As TreeDBClass = NewDb()
        Using vForm As New Form With {.Name = "F"}
            Dim vText As New TextBox With {.Name = "txt", .Text = "a\b"}
            Dim vCheck As New CheckBox With {.Name = "chk", .Checked = True}
            Dim vCombo As New ComboBox With {.Name = "cbo", .Text = "typed"}
            Dim vLines As New ListBox With {.Name = "lst"}
            vLines.Items.AddRange({"10:00", "11:00"})
            Dim vList As New ListView With {.Name = "liv"}
            vList.Columns.Add("Folder", "フォルダ", 80).Name = "Folder"
            vList.Columns.Add("Ext", "拡張子", 90).Name = "Ext"
            Dim vItem As ListViewItem = vList.Items.Add("C:\In")
            vItem.Name = "C:\In"
            vItem.SubItems.Add("*.pdf").Name = "Ext"
            Dim vHeader As New ListView With {.Name = "log"}
            vHeader.Columns.Add("Message", "内容", 120).Name = "Message"
            vHeader.Items.Add("not kept")
            vForm.Controls.AddRange({vText, vCheck, vCombo, vLines, vList, vHeader})

            ' Controls are picked by Name within group G. Save writes each one to a thread named
            ' after its control under the G thread.
            Dim vCtrl As New CtrlSaveLoadForTreeDBClass(vForm)
            With vCtrl.Group("G")
                For Each vName As String In {"txt", "chk", "cbo", "lst", "liv", "log"}
                    .AddControlName(vName)
                Next
            End With
            ' HeaderOnly makes the log list keep only its column layout and not its items.
            vCtrl.AddListViewOption("log").HeaderOnly = True
            vCtrl.Save(vDb, "G", vForm.Controls)

            Dim vSaved As TreeDBClass = vDb.Thread("G")
            ' A backslash in control text is stored as it is.
            Assert.Equal("a\b", vSaved.Thread("txt").DataValue("Text"))
            ' A check box's state is stored as the text "True".
            Assert.Equal("True", vSaved.Thread("chk").DataValue("Checked"))
            Assert.Equal("typed", vSaved.Thread("cbo").DataValue("Text"))
            ' ListBox lines are data values under lst\List\, read back in key order.
            Assert.Equal({"10:00", "11:00"}, vSaved.ThreadOfPath("lst\List\").Keys.Select(Function(k) vSaved.ThreadOfPath("lst\List\").DataValue(k)).ToArray())
            Dim vSavedItem As TreeDBClass = vSaved.Thread("liv").Thread("ListViewItem").Thread("C:\In")
            Assert.Equal("C:\In", vSavedItem.DataValue("Text"))
            ' The item's own text shows as the key "C:\\In", with the backslash doubled. The named
            ' sub item is keyed by its name, "Ext".
            Assert.Equal({"C:\\In", "Ext"}, vSavedItem.Thread("SubItem").Keys.ToArray())
            Assert.Equal("*.pdf", vSavedItem.Thread("SubItem").DataValue("Ext"))
            ' Column widths are stored as text, here "120".
            Assert.Equal("120", vSaved.Thread("log").Thread("Column").Thread("Message").DataValue("Width"))
            Assert.False(vSaved.Thread("log").Exists("ListViewItem"))

            vText.Text = ""
            vCheck.Checked = False
            vLines.Items.Clear()
            vList.Items.Clear()
            vHeader.Columns(0).Width = 10
            ' Load restores every control that was cleared or changed above.
            vCtrl.Load(vDb, "G", vForm.Controls)
            Assert.Equal("a\b", vText.Text)
            Assert.True(vCheck.Checked)
            Assert.Equal({"10:00", "11:00"}, vLines.Items.Cast(Of String).ToArray())
            Assert.Equal("*.pdf", vList.Items("C:\In").SubItems("Ext").Text)
            Assert.Equal(120, vHeader.Columns(0).Width)
            ' Load leaves the log list's unsaved item in place, because HeaderOnly covers only the
            ' columns.
            Assert.Equal(1, vHeader.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub TreeSavedBackKeepsEachNodesOwnSettings()
        Dim vDb As TreeDBClass = NewDb()
        For Each vKey As String In {"A", "B"}
            Dim vNode As TreeDBClass = vDb.CreateThread(vKey)
            ' Only threads with ThreadType "Node" become tree nodes. The BatchType thread holds
            ' the node's own settings and is not shown.
            vNode.AddData("Node", "ThreadType")
            vNode.AddData("Text" & vKey, "Text")
            vNode.AddData("BatchType", "Tag")
            vNode.CreateThread("BatchType").CreateThread("txtName").AddData("kept " & vKey, "Text")
        Next
        vDb.Thread("A").CreateThread("A1").AddData("Node", "ThreadType")

        Using vTree As New TreeView
            Dim vLink As New TreeViewSaveLoadForTreeDBClass(vTree, Nothing) With {.TreeData = vDb}
            ' Thread keys become node Names and the Tag data becomes Tag. A has one child node,
            ' A1, because its BatchType thread is not a node.
            vLink.Load(Nothing, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add, False)
            Assert.Equal({"A", "B"}, vTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray())
            Assert.Equal("BatchType", vTree.Nodes("A").Tag)
            Assert.Equal(1, vTree.Nodes("A").Nodes.Count)

            Dim vB As TreeNode = vTree.Nodes("B")
            vTree.Nodes.Remove(vB)
            vTree.Nodes.Insert(0, vB)
            vB.Text = "renamed"
            vTree.Nodes("A").Nodes.Clear()
            ' Save writes the new order, the new text and the removed child back into the same
            ' TreeDBClass.
            vLink.Save(Nothing)
        End Using

        ' Only the node threads are compared, in the order the tree now has them.
        Assert.Equal({"B", "A"}, vDb.Keys.Where(Function(k) vDb.DataType(k) = TreeDBClass.eDataType.Thread).ToArray())
        Assert.Equal("renamed", vDb.Thread("B").DataValue("Text"))
        ' Settings that were never shown in the tree survive the save.
        Assert.Equal("kept A", vDb.ThreadOfPath("\A\BatchType\txtName\").DataValue("Text"))
        ' A child node removed from the tree is also removed from the data.
        Assert.False(vDb.Thread("A").Exists("A1"))
    End Sub

    <Fact>
    Public Sub TransactionsCommitRollBackAndHoldTheFile()
        Dim vPath As String = Path.Combine(NewFolder(), "t.db")
        Dim vDb As New TreeDBClass(vPath, 256)
        vDb.BeginTransaction()
        vDb.CreateThread("S").AddData("gone", "Text")
        ' Rollback drops everything written since BeginTransaction.
        vDb.Rollback()
        Assert.False(vDb.Exists("S"))

        vDb.BeginTransaction()
        vDb.CreateThread("S").AddData("kept", "Text")
        ' The transaction is still open after CloseTemporarily.
        vDb.CloseTemporarily()
        Dim vOther As New TreeDBClass(vPath, 100)
        ' A second instance cannot begin a transaction on the same file while the first one holds
        ' it.
        Assert.ThrowsAny(Of Exception)(Sub() vOther.BeginTransaction())
        vDb.Commit()
        vDb.CloseTemporarily()
        ' Once the commit is done, the other instance reads the committed value.
        Assert.Equal("kept", vOther.Thread("S").DataValue("Text"))
        vOther.Rollback()
        vOther.Disconnect()
    End Sub

    ''' <summary>
    ''' Two menus joined on one instance: each item calls the delegate it was added with.
    ''' </summary>
    <Fact>
    Public Sub JoinedMenusCallEachItemsOwnDelegate()
        Using vForm As New Form
            Dim vCalled As String = ""
            ' Both menu kinds are added to one instance. Items 0 and 1 follow the order of the Add
            ' calls.
            Dim vMenu As New AppMenuClass(vForm, New TreeNode, New ImageList)
            vMenu.AddCustomMenuOfArrangementIniInAppDataNode(Sub(s, e) vCalled = "ini")
            vMenu.AddCustomMenuOfFolderTopNode(Sub(s, e) vCalled = "folder")
            vMenu.ContextMenuStrip.Items(0).PerformClick()
            Assert.Equal("ini", vCalled)
            vMenu.ContextMenuStrip.Items(1).PerformClick()
            Assert.Equal("folder", vCalled)
        End Using
    End Sub

    ''' <summary>
    ''' Boxes with a margin, from boxes off and images added by index: boxes on, every image
    ''' widened to 18x16; off again gives the first list back.
    ''' </summary>
    <Fact>
    Public Sub CheckBoxMarginTurnsBoxesOnAndWidensEveryImage()
        Using vTree As New CustomTreeViewClass
            Dim vImages As New ImageList
            vImages.Images.Add(New Drawing.Bitmap(16, 16))
            vImages.Images.Add(New Drawing.Bitmap(16, 16))
            vTree.ImageList = vImages
            ' Turning the margin on sets CheckBoxes and swaps in an 18x16 image list that holds
            ' the same number of images.
            vTree.CheckBoxesWithMargin = True
            Assert.True(vTree.CheckBoxes)
            Assert.Equal(New Drawing.Size(18, 16), vTree.ImageList.ImageSize)
            Assert.Equal(2, vTree.ImageList.Images.Count)
            vTree.CheckBoxesWithMargin = False
            Assert.False(vTree.CheckBoxes)
            ' Turning it off gives back the very ImageList object that was set before, not a copy.
            Assert.Same(vImages, vTree.ImageList)
        End Using
    End Sub

    <Fact>
    Public Sub MessageListKeepsItsOrderAndLimit()
        Using vList As New ListView
            vList.Columns.Add("Message", "内容").Name = "Message"
            ' With Front and a limit of 2, each new message goes on top and the oldest is dropped:
            ' a, b, c leaves c, b.
            Dim vFront As New ListViewMessage(vList, "", ListViewMessage.eListSequence.Front, 2)
            For Each vText As String In {"a", "b", "c"}
                vFront.Output(vText)
            Next
            Assert.Equal({"c", "b"}, vList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())

            vList.Items.Clear()
            ' With Tail, messages are added at the bottom and trimmed from the top: a, b, c leaves
            ' b, c.
            Dim vTail As New ListViewMessage(vList, "", ListViewMessage.eListSequence.Tail, 2)
            For Each vText As String In {"a", "b", "c"}
                vTail.Output(vText)
            Next
            Assert.Equal({"b", "c"}, vList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())

            ' With a limit of -1, the list grows past two items. A second Output with the same key
            ' "k" replaces its item in place instead of adding one.
            Dim vKeyed As New ListViewMessage(vList, "", ListViewMessage.eListSequence.Tail, -1)
            vKeyed.Output("first", "k")
            vKeyed.Output("second", "k")
            Assert.Equal({"b", "c", "second"}, vList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' WithEvents ties Found to eFindFile, which is raised once for each hit of GetFilesWithEvents.
    ''' </summary>
    Private WithEvents mSearch As New FileSystemClass
    Private mHits As New List(Of String)

    ''' <summary>
    ''' Records the full path of each hit. It adds a "/" when Attribute has the Directory flag, so
    ''' folder hits and file hits can be told apart.
    ''' </summary>
    Private Sub Found(ByRef vFileName As String, vFolderName As String) Handles mSearch.eFindFile
        mHits.Add(Path.Combine(vFolderName, vFileName) & If((mSearch.Attribute And FileAttribute.Directory) = FileAttribute.Directory, "/", ""))
    End Sub

    <Fact>
    Public Sub SearchReportsFoldersOrMatchingFilesAtEveryDepth()
        Dim vTop As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(vTop, "a", "b"))
        For Each vFile As String In {"priroRoArrangement.ini", "a/other.txt", "a/b/priroRoArrangement2.db"}
            File.WriteAllText(Path.Combine(vTop, vFile), "")
        Next
        ' Folder together with WithOutFile reports only folders, at every depth and top down, but
        ' not the top folder itself.
        mSearch.FindOption = FileSystemClass.eFindOption.Folder Or FileSystemClass.eFindOption.Attribute
        mSearch.WithOutFile = True
        mSearch.GetFilesWithEvents(vTop, "*")
        Assert.Equal({Path.Combine(vTop, "a") & "/", Path.Combine(vTop, "a", "b") & "/"}, mHits.ToArray())

        mHits.Clear()
        mSearch.FindOption = FileSystemClass.eFindOption.Attribute
        mSearch.WithOutFile = False
        ' Names split by ";" match several files at any depth. other.txt is skipped, and the
        ' shallower hit comes first.
        mSearch.GetFilesWithEvents(vTop, "priroRoArrangement.ini;priroRoArrangement2.db")
        Assert.Equal({Path.Combine(vTop, "priroRoArrangement.ini"), Path.Combine(vTop, "a", "b", "priroRoArrangement2.db")}, mHits.ToArray())
        ' A search on a missing folder throws an IOException or a type derived from it.
        Assert.ThrowsAny(Of IOException)(Sub() mSearch.GetFilesWithEvents(Path.Combine(vTop, "gone"), "*"))
    End Sub

    <Fact>
    Public Sub NewFileAndFolderNamesAreMadeUnique()
        Dim vTop As String = NewFolder()
        Dim vZip As String = Path.Combine(vTop, "backup.zip")
        ' A free name comes back unchanged.
        Assert.Equal(vZip, FileSystemClass.CreateFileName(vZip))
        File.WriteAllText(vZip, "")
        ' A taken name gets " (2)" before its extension.
        Assert.Equal(Path.Combine(vTop, "backup (2).zip"), FileSystemClass.CreateFileName(vZip))
        Dim vFolder As String = Path.Combine(vTop, "新しいフォルダ")
        Directory.CreateDirectory(vFolder)
        Directory.CreateDirectory(vFolder & " (2)")
        ' Numbering skips names that are already taken, so " (2)" being used gives " (3)".
        Assert.Equal(vFolder & " (3)", FileSystemClass.CreateFolderName(vFolder))
        FileSystemClass.CopyFile(vZip, vFolder & ".zip", 2)
        FileSystemClass.DeleteFile(vZip, 2)
        ' Deleting a file that is already gone does not throw.
        FileSystemClass.DeleteFile(vZip, 2)
        Assert.Equal({vFolder & ".zip"}, Directory.GetFiles(vTop))
    End Sub

    <Fact>
    Public Sub EditLockIsRefusedWhileHeldAndFreedByUnlock()
        Dim vPath As String = Path.Combine(NewFolder(), "watching.db")
        ' The two instances watch the same lock file. Using disposes both at the end.
        Using vFirst As New LockDbClass(vPath), vSecond As New LockDbClass(vPath)
            Assert.True(vFirst.DoLock())
            Assert.True(vFirst.Status)
            ' A lock already held by another instance is refused, and Status reports false.
            Assert.False(vSecond.DoLock())
            Assert.False(vSecond.Status)
            vFirst.DoUnlock()
            ' DoUnlock frees the lock for the second instance.
            Assert.True(vSecond.DoLock())
        End Using
    End Sub
    <Fact>
    Public Sub PastedSettingTextGoesInAtItsPlaceWithItsThreads()
        Dim vDb As TreeDBClass = NewDb()
        Dim vList As TreeDBClass = vDb.CreateThread("BatchList")
        For Each vKey As String In {"Batch1", "Batch2"}
            vList.CreateThread(vKey).AddData("Node", "ThreadType")
        Next
        ' The stored text holds "=", a backslash and a CRLF, and must come back unchanged from its
        ' save-string form.
        vList.Thread("Batch1").CreateThreadOfPath("\BatchType\txt\").AddData("a=b\c" & vbCrLf & "d", "Text")

        Dim vData As New DataClass
        ' Batch1 is copied into the DataClass under the name "Batch" and then turned into a save
        ' string for the named section.
        vList.Thread("Batch1").ThreadOfDataClass(vData.CreateThread("Batch"))
        vData.ReStructure(1)
        Dim vText As String = New DataSaveLoadClass().GetSaveString(vData, "priroRoArrangement2Setting")

        Dim vPaste As New DataSaveLoadForTreeDBClass
        ' Position 2 puts the paste between Batch1 and Batch2. The key "Batch" is free, so it is
        ' kept.
        vPaste.InsertLoadString(vList, vText, "priroRoArrangement2Setting", 2)
        ' Count + 1 appends at the end. "Batch" is taken by now, so this paste gets the key
        ' Batch3.
        vPaste.InsertLoadString(vList, vText, "priroRoArrangement2Setting", vList.Count + 1)
        Assert.Equal({"Batch1", "Batch", "Batch2", "Batch3"}, vList.Keys.ToArray())
        ' The pasted copy keeps its nested threads and their text.
        Assert.Equal("a=b\c" & vbCrLf & "d", vList.ThreadOfNumber(2).ThreadOfPath("BatchType\txt\").DataValue("Text"))
        Assert.Equal("Node", vList.ThreadOfNumber(4).DataValue("ThreadType"))
        ' Indexing the list by a thread's name returns its position, here 2.
        Assert.Equal(2, vList(vList.ThreadOfNumber(2).Name))
    End Sub
End Class
