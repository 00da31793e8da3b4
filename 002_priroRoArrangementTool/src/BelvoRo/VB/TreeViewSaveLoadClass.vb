Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Builds tree nodes from a DataClass and keeps nodes' expanded state across a rebuild. A node
''' is a thread holding ThreadType=Node, Text, Tag, ImageKey, SelectedImageKey, StateImageKey and
''' IsExpanded; its key becomes the node's Name, and its threads that are nodes its child nodes.
''' Other threads (a node's own settings) are no nodes.
''' </summary>
Public Class TreeViewSaveLoadClass
    ''' <summary>
    ''' Where Load puts the nodes: Add below the given node (or at the top), Insert before it,
    ''' InsertAfter after it.
    ''' </summary>
    Public Enum eCreateMode
        Add
        Insert
        InsertAfter
    End Enum

    Private mTreeView As TreeView
    Private mTreeData As DataClass
    Private mExpanded As New List(Of String)

    Public Sub New(ByVal vTreeView As TreeView)
        mTreeView = vTreeView
    End Sub

    Public Property TreeData() As DataClass
        Get
            Return mTreeData
        End Get
        Set(ByVal value As DataClass)
            mTreeData = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the nodes of TreeData at vNode as vMode says. With vSelf True a TreeData that is a
    ''' node itself is loaded as that one node, else its threads are. A node added where one of
    ''' the same Name already is takes that node's place in the tree: it is updated, not doubled.
    ''' </summary>
    Public Sub Load(ByVal vNode As TreeNode, ByVal vMode As eCreateMode, ByVal vSelf As Boolean)
        Dim vData As DataClass = mTreeData
        If vSelf AndAlso mTreeData.DataValue("ThreadType") = "Node" Then
            vData = New DataClass
            vData.SetThread(mTreeData.Name, mTreeData)
        End If
        Dim vNodes As TreeNodeCollection = If(vNode Is Nothing, mTreeView.Nodes, vNode.Nodes)
        Dim vIndex As Integer = -1
        If vMode <> eCreateMode.Add AndAlso vNode IsNot Nothing Then
            vNodes = If(vNode.Parent Is Nothing, mTreeView.Nodes, vNode.Parent.Nodes)
            vIndex = vNode.Index + If(vMode = eCreateMode.InsertAfter, 1, 0)
        End If
        LoadNodes(vData, vNodes, vIndex)
    End Sub

    ''' <summary>
    ''' Adds the node threads of vData to vNodes (at vIndex, or at the end when it is -1).
    ''' </summary>
    Private Sub LoadNodes(ByVal vData As DataClass, ByVal vNodes As TreeNodeCollection, ByVal vIndex As Integer)
        For Each vKey As String In vData.Key
            Dim vThread As DataClass = vData.Thread(vKey)
            If vThread Is Nothing OrElse vThread.DataValue("ThreadType") <> "Node" Then Continue For
            Dim vNode As TreeNode = Nothing
            If vIndex < 0 AndAlso vNodes.ContainsKey(vKey) Then vNode = vNodes(vKey)
            If vNode Is Nothing Then
                vNode = New TreeNode
                If vIndex < 0 Then
                    vNodes.Add(vNode)
                Else
                    vNodes.Insert(vIndex, vNode)
                    vIndex += 1
                End If
            End If
            vNode.Name = vKey
            vNode.Text = vThread.DataValue("Text")
            vNode.Tag = vThread.DataValue("Tag")
            vNode.ImageKey = vThread.DataValue("ImageKey")
            vNode.SelectedImageKey = vThread.DataValue("SelectedImageKey")
            vNode.StateImageKey = vThread.DataValue("StateImageKey")
            LoadNodes(vThread, vNode.Nodes, -1)
            If vThread.DataValue("IsExpanded") = "True" Then vNode.Expand()
        Next
    End Sub

    ''' <summary>
    ''' Remembers which of vNodes and the nodes below them are expanded, by their path of texts.
    ''' </summary>
    Public Sub SaveTreeViewExpanded(ByVal vNodes As TreeNodeCollection)
        For Each vNode As TreeNode In vNodes
            If vNode.IsExpanded Then mExpanded.Add(vNode.FullPath)
            SaveTreeViewExpanded(vNode.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Expands again the nodes SaveTreeViewExpanded remembered, where they now are.
    ''' </summary>
    Public Sub LoadTreeViewExpanded()
        For Each vPath As String In mExpanded
            Dim vNode As TreeNode = GetNodeOfPath(mTreeView, vPath, mTreeView.PathSeparator)
            If vNode IsNot Nothing Then vNode.Expand()
        Next
    End Sub

    ''' <summary>
    ''' The node at the path of texts vPath (parts joined by vSeparator, a leading one allowed), or
    ''' Nothing.
    ''' </summary>
    Friend Shared Function GetNodeOfPath(ByVal vTreeView As TreeView, ByVal vPath As String, ByVal vSeparator As String) As TreeNode
        If vPath.StartsWith(vSeparator) Then vPath = vPath.Substring(vSeparator.Length)
        Dim vNodes As TreeNodeCollection = vTreeView.Nodes
        Dim vFound As TreeNode = Nothing
        For Each vText As String In vPath.Split({vSeparator}, StringSplitOptions.None)
            vFound = Nothing
            For Each vNode As TreeNode In vNodes
                If vNode.Text = vText Then
                    vFound = vNode
                    Exit For
                End If
            Next
            If vFound Is Nothing Then Return Nothing
            vNodes = vFound.Nodes
        Next
        Return vFound
    End Function
End Class
End Namespace
