Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Joins a tree view to panels: each node kind is registered with its type (the node's Tag) and
''' image, each type with the panel that shows it. ChangePanel saves the panel of the node left
''' into the TreeDB, below the node's path of keys (Names) in a thread named by its type, shows
''' the new node's panel and loads its controls from there, raising eInitializePanel before and
''' eLoadAfter after the load. Ctrl's group of a type names the controls kept.
''' </summary>
Public Class TreeAndPanelContorlForTreeDBClass
    Public Enum eNodeRange
        ''' <summary>The node's siblings.</summary>
        CurrentLayer
    End Enum

    Public Event eLoadAfter(ByVal vName As String, ByVal vNode As TreeNode)
    Public Event eInitializePanel(ByVal vName As String, ByVal vNode As TreeNode, ByVal vCurrentPath As TreeDBClass)

    Private mForm As Form
    Private mTreeView As TreeView
    Private mCtrl As CtrlSaveLoadForTreeDBClass
    Private mPanels As New Dictionary(Of String, Control)
    Private mNodeKinds As New Dictionary(Of String, String())
    Private mCurrentNode As TreeNode
    Private mBaseKeyName As String = ""

    Public Sub New(ByVal vForm As Form, ByVal vTreeView As TreeView)
        mForm = vForm
        mTreeView = vTreeView
    End Sub

    Public ReadOnly Property Ctrl() As CtrlSaveLoadForTreeDBClass
        Get
            Return mCtrl
        End Get
    End Property

    ''' <summary>
    ''' The key AddNode gives a node when none is given.
    ''' </summary>
    Public Property BaseKeyName() As String
        Get
            Return mBaseKeyName
        End Get
        Set(ByVal value As String)
            mBaseKeyName = value
        End Set
    End Property

    Public Sub CreateControlSaveLoad(ByVal vForm As Form)
        mCtrl = New CtrlSaveLoadForTreeDBClass(vForm)
    End Sub

    Public Sub RegisterPanel(ByVal vType As String, ByVal vPanel As Control)
        mPanels(vType) = vPanel
    End Sub

    ''' <summary>
    ''' Fills every registered panel's place and hides it until its node is selected.
    ''' </summary>
    Public Sub FillAllPanel()
        For Each vPanel As Control In mPanels.Values
            vPanel.Dock = DockStyle.Fill
            vPanel.Visible = False
        Next
    End Sub

    Public Sub RegisterNode(ByVal vKind As String, ByVal vType As String, ByVal vImageKey As String, ByVal vSelectedImageKey As String)
        mNodeKinds(vKind) = {vType, vImageKey, If(vSelectedImageKey = "", vImageKey, vSelectedImageKey)}
    End Sub

    ''' <summary>
    ''' Adds a node of the registered kind vKind to vNodes and returns it. Its Name is vKey, or
    ''' BaseKeyName when vKey is "", followed by the first number that makes it unique among
    ''' vNodes when it is taken.
    ''' </summary>
    Public Function AddNode(ByVal vNodes As TreeNodeCollection, ByVal vKind As String, ByVal vText As String, ByVal vKey As String) As TreeNode
        If vKey = "" Then vKey = mBaseKeyName
        Dim vName As String = vKey
        Dim vNo As Integer = 1
        While vNodes.ContainsKey(vName)
            vName = vKey & vNo
            vNo += 1
        End While
        Dim vNode As TreeNode = vNodes.Add(vName, vText)
        vNode.Tag = mNodeKinds(vKind)(0)
        vNode.ImageKey = mNodeKinds(vKind)(1)
        vNode.SelectedImageKey = mNodeKinds(vKind)(2)
        vNode.StateImageKey = mNodeKinds(vKind)(1)
        Return vNode
    End Function

    ''' <summary>
    ''' The path of keys (Names) of vNode, "\a\b", keys' "\" doubled; "" for Nothing.
    ''' </summary>
    Public Function GetFullPathOfKey(ByVal vNode As TreeNode) As String
        If vNode Is Nothing Then Return ""
        Return GetFullPathOfKey(vNode.Parent) & "\" & vNode.Name.Replace("\", "\\")
    End Function

    ''' <summary>
    ''' The node at the path of keys vPath ("\a\b\" or "a"), or Nothing.
    ''' </summary>
    Public Function GetNode(ByVal vPath As String) As TreeNode
        Dim vNode As TreeNode = Nothing
        Dim vNodes As TreeNodeCollection = mTreeView.Nodes
        For Each vKey As String In vPath.Replace("\\", ChrW(0)).Split({"\"c}, StringSplitOptions.RemoveEmptyEntries)
            If Not vNodes.ContainsKey(vKey.Replace(ChrW(0), "\")) Then Return Nothing
            vNode = vNodes(vKey.Replace(ChrW(0), "\"))
            vNodes = vNode.Nodes
        Next
        Return vNode
    End Function

    ''' <summary>
    ''' vNode's ancestor (or vNode) at level vLevel, the top nodes being level 1.
    ''' </summary>
    Public Function GetNode(ByVal vNode As TreeNode, ByVal vLevel As Integer) As TreeNode
        While vNode IsNot Nothing AndAlso vNode.Level + 1 > vLevel
            vNode = vNode.Parent
        End While
        Return vNode
    End Function

    ''' <summary>
    ''' The nearest of vNode and its ancestors whose Tag is vType, or Nothing.
    ''' </summary>
    Public Function GetNode(ByVal vNode As TreeNode, ByVal vType As String) As TreeNode
        While vNode IsNot Nothing AndAlso CStr(vNode.Tag) <> vType
            vNode = vNode.Parent
        End While
        Return vNode
    End Function

    Public Function GetNodes(ByVal vPath As String) As TreeNodeCollection
        Return GetNode(vPath).Nodes
    End Function

    ''' <summary>
    ''' Whether a node of vNodes other than vExcept has the text vText (and, unless vType is "",
    ''' the Tag vType).
    ''' </summary>
    Public Function ExistsUniqueText(ByVal vNodes As TreeNodeCollection, ByVal vText As String, ByVal vType As String, ByVal vExcept As TreeNode) As Boolean
        For Each vNode As TreeNode In vNodes
            If vNode IsNot vExcept AndAlso vNode.Text = vText AndAlso (vType = "" OrElse CStr(vNode.Tag) = vType) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' ExistsUniqueText over vNodes and all the nodes below them.
    ''' </summary>
    Public Function ExistsUniqueTextInAllNode(ByVal vNodes As TreeNodeCollection, ByVal vText As String, ByVal vType As String, ByVal vExcept As TreeNode) As Boolean
        If ExistsUniqueText(vNodes, vText, vType, vExcept) Then Return True
        For Each vNode As TreeNode In vNodes
            If ExistsUniqueTextInAllNode(vNode.Nodes, vText, vType, vExcept) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' vText, unless vWithNo or it is taken among vNodes and below, else vText with the first
    ''' number from 1 that is free there.
    ''' </summary>
    Public Function GetUniqueTextOfNoInAllNode(ByVal vNodes As TreeNodeCollection, ByVal vText As String, ByVal vWithNo As Boolean, ByVal vType As String, ByVal vExcept As TreeNode) As String
        If Not vWithNo AndAlso Not ExistsUniqueTextInAllNode(vNodes, vText, vType, vExcept) Then Return vText
        Dim vNo As Integer = 1
        While ExistsUniqueTextInAllNode(vNodes, vText & vNo, vType, vExcept)
            vNo += 1
        End While
        Return vText & vNo
    End Function

    ''' <summary>
    ''' Checks vNode and the siblings after it, up to the next one already checked.
    ''' </summary>
    Public Sub CheckToNextCheck(ByVal vNode As TreeNode, ByVal vRange As eNodeRange)
        vNode.Checked = True
        vNode = vNode.NextNode
        While vNode IsNot Nothing AndAlso Not vNode.Checked
            vNode.Checked = True
            vNode = vNode.NextNode
        End While
    End Sub

    Public Sub ExpandAllNode(ByVal vNode As TreeNode)
        vNode.ExpandAll()
    End Sub

    Public Sub CollapseAllNode(ByVal vNode As TreeNode)
        For Each vChild As TreeNode In vNode.Nodes
            CollapseAllNode(vChild)
        Next
        vNode.Collapse()
    End Sub

    ''' <summary>
    ''' Swaps the places of two sibling nodes; the first stays selected.
    ''' </summary>
    Public Sub MoveNode(ByVal vNode1 As TreeNode, ByVal vNode2 As TreeNode)
        Dim vNodes As TreeNodeCollection = If(vNode1.Parent Is Nothing, mTreeView.Nodes, vNode1.Parent.Nodes)
        Dim vIndex1 As Integer = vNode1.Index
        Dim vIndex2 As Integer = vNode2.Index
        vNodes.Remove(vNode1)
        vNodes.Insert(vIndex2, vNode1)
        vNodes.Remove(vNode2)
        vNodes.Insert(vIndex1, vNode2)
        mTreeView.SelectedNode = vNode1
    End Sub

    Public Sub ListViewItemUp(ByVal vListView As ListView)
        For Each vItem As ListViewItem In vListView.SelectedItems.Cast(Of ListViewItem).OrderBy(Function(i) i.Index).ToList()
            If vItem.Index = 0 Then Exit Sub
            Dim vIndex As Integer = vItem.Index - 1
            vListView.Items.Remove(vItem)
            vListView.Items.Insert(vIndex, vItem)
        Next
    End Sub

    Public Sub ListViewItemDown(ByVal vListView As ListView)
        For Each vItem As ListViewItem In vListView.SelectedItems.Cast(Of ListViewItem).OrderByDescending(Function(i) i.Index).ToList()
            If vItem.Index = vListView.Items.Count - 1 Then Exit Sub
            Dim vIndex As Integer = vItem.Index + 1
            vListView.Items.Remove(vItem)
            vListView.Items.Insert(vIndex, vItem)
        Next
    End Sub

    ''' <summary>
    ''' Saves the panel of the node left, shows vNode's panel and loads it from vDb.
    ''' </summary>
    Public Sub ChangePanel(ByVal vForm As Form, ByVal vNode As TreeNode, ByVal vDb As TreeDBClass)
        If mCurrentNode IsNot Nothing AndAlso mCurrentNode.TreeView Is mTreeView Then SavePanelOfSelectedNode(vForm, vDb, mCurrentNode)
        mCurrentNode = vNode
        Dim vType As String = CStr(vNode.Tag)
        For Each vPanel As Control In mPanels.Values
            vPanel.Visible = False
        Next
        If Not mPanels.ContainsKey(vType) Then Exit Sub
        mPanels(vType).Visible = True
        If vDb Is Nothing Then Exit Sub
        Dim vThread As TreeDBClass = vDb.CreateThreadOfPath(GetFullPathOfKey(vNode))
        RaiseEvent eInitializePanel(vType, vNode, vThread)
        If mCtrl IsNot Nothing Then mCtrl.Load(vThread, vType, mPanels(vType).Controls)
        RaiseEvent eLoadAfter(vType, vNode)
    End Sub

    ''' <summary>
    ''' Saves the controls of vNode's panel into vDb, below vNode's path in the thread of its type.
    ''' </summary>
    Public Sub SavePanelOfSelectedNode(ByVal vForm As Form, ByVal vDb As TreeDBClass, ByVal vNode As TreeNode)
        If vNode Is Nothing OrElse vDb Is Nothing OrElse mCtrl Is Nothing Then Exit Sub
        Dim vType As String = CStr(vNode.Tag)
        If Not mPanels.ContainsKey(vType) Then Exit Sub
        mCtrl.Save(vDb.CreateThreadOfPath(GetFullPathOfKey(vNode)), vType, mPanels(vType).Controls)
    End Sub

    ''' <summary>
    ''' Removes what vDb keeps at the path vPath (a node's settings and those of the nodes below).
    ''' </summary>
    Public Sub RemovePanel(ByVal vDb As TreeDBClass, ByVal vPath As String)
        Dim vThread As TreeDBClass = vDb.ThreadOfPath(vPath)
        vThread.Parent.RemoveData(vThread.Name)
    End Sub
End Class
End Namespace
