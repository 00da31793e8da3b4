Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' TreeViewSaveLoadClass for a TreeDB: loads nodes from TreeData and saves them back into it,
''' keeping the threads of each node's own settings; keeps the expanded nodes and the selected
''' node, by their path of texts, in the thread given to the constructor (TreeData when it is
''' Nothing).
''' </summary>
Public Class TreeViewSaveLoadForTreeDBClass
    Public Enum eCreateMode
        Add = TreeViewSaveLoadClass.eCreateMode.Add
        Insert = TreeViewSaveLoadClass.eCreateMode.Insert
        InsertAfter = TreeViewSaveLoadClass.eCreateMode.InsertAfter
    End Enum

    Private Const SELECTED_NODE As String = "SelectedNode"
    Private Shared ReadOnly NODE_VALUES() As String = {"ThreadType", "Text", "Tag", "ImageKey", "SelectedImageKey", "StateImageKey", "IsExpanded"}

    Private mTreeView As TreeView
    Private mThread As TreeDBClass
    Private mTreeData As TreeDBClass

    Public Sub New(ByVal vTreeView As TreeView, ByVal vThread As TreeDBClass)
        mTreeView = vTreeView
        mThread = vThread
    End Sub

    Public ReadOnly Property TreeView() As TreeView
        Get
            Return mTreeView
        End Get
    End Property

    Public Property TreeData() As TreeDBClass
        Get
            Return mTreeData
        End Get
        Set(ByVal value As TreeDBClass)
            mTreeData = value
        End Set
    End Property

    Private ReadOnly Property Store() As TreeDBClass
        Get
            Return If(mThread, mTreeData)
        End Get
    End Property

    ''' <summary>
    ''' See TreeViewSaveLoadClass.Load.
    ''' </summary>
    Public Sub Load(ByVal vNode As TreeNode, ByVal vMode As eCreateMode, ByVal vSelf As Boolean)
        Dim vData As New DataClass
        If vSelf AndAlso mTreeData.DataValue("ThreadType") = "Node" Then
            mTreeData.ThreadOfDataClass(vData.CreateThread(mTreeData.Name))
        Else
            mTreeData.ThreadOfDataClass(vData)
        End If
        With New TreeViewSaveLoadClass(mTreeView)
            .TreeData = vData
            .Load(vNode, CType(vMode, TreeViewSaveLoadClass.eCreateMode), False)
        End With
    End Sub

    ''' <summary>
    ''' Writes the nodes below vNode (the whole tree when Nothing) into TreeData, in their order:
    ''' a node's values are rewritten, its settings threads stay, and node threads whose node is
    ''' gone are removed. The selected node is kept too.
    ''' </summary>
    Public Sub Save(ByVal vNode As TreeNode)
        Dim vTarget As TreeDBClass = If(vNode Is Nothing, mTreeData, mTreeData.ThreadOfPath(GetPathOfNames(vNode)))
        SaveNodes(If(vNode Is Nothing, mTreeView.Nodes, vNode.Nodes), vTarget)
        If vNode Is Nothing AndAlso mTreeView.SelectedNode IsNot Nothing Then SaveSelectedNode("\")
    End Sub

    Private Sub SaveNodes(ByVal vNodes As TreeNodeCollection, ByVal vTarget As TreeDBClass)
        Dim vNames As New List(Of String)
        For Each vNode As TreeNode In vNodes
            If vNode.Name = "" Then vNode.Name = vTarget.CreateThread("").Name
            vNames.Add(vNode.Name)
        Next
        For Each vKey As String In vTarget.RawKeys()
            If Not vNames.Contains(vKey) AndAlso vTarget.DataType(vKey) = TreeDBClass.eDataType.Thread AndAlso vTarget.Thread(vKey).DataValue("ThreadType") = "Node" Then
                vTarget.RemoveData(vKey)
            End If
        Next
        For Each vNode As TreeNode In vNodes
            Dim vThread As TreeDBClass = vTarget.CreateThread(vNode.Name)
            vTarget.MoveToEnd(vNode.Name)
            Dim vValues() As String = {"Node", vNode.Text, If(vNode.Tag, "").ToString(), vNode.ImageKey, vNode.SelectedImageKey, vNode.StateImageKey, vNode.IsExpanded.ToString()}
            For i As Integer = 0 To NODE_VALUES.Length - 1
                vThread.AddData(vValues(i), NODE_VALUES(i))
            Next
            SaveNodes(vNode.Nodes, vThread)
        Next
    End Sub

    ''' <summary>
    ''' Writes the path of each expanded node among vNodes and below them as a key holding True.
    ''' </summary>
    Public Sub SaveTreeViewExpanded(ByVal vNodes As TreeNodeCollection, ByVal vSeparator As String)
        For Each vNode As TreeNode In vNodes
            If vNode.IsExpanded Then Store.AddData("True", GetPathOfTexts(vNode, vSeparator))
            SaveTreeViewExpanded(vNode.Nodes, vSeparator)
        Next
    End Sub

    Public Sub LoadTreeViewExpanded(ByVal vSeparator As String)
        For Each vKey As String In Store.RawKeys()
            If vKey = SELECTED_NODE OrElse Store.DataValue(vKey) <> "True" Then Continue For
            Dim vNode As TreeNode = TreeViewSaveLoadClass.GetNodeOfPath(mTreeView, vKey, vSeparator)
            If vNode IsNot Nothing Then vNode.Expand()
        Next
    End Sub

    Public Sub SaveSelectedNode(ByVal vSeparator As String)
        If mTreeView.SelectedNode IsNot Nothing Then Store.AddData(GetPathOfTexts(mTreeView.SelectedNode, vSeparator), SELECTED_NODE)
    End Sub

    Public Sub LoadSelectedNode(ByVal vSeparator As String)
        Dim vPath As String = Store.DataValue(SELECTED_NODE)
        If vPath = "" Then Exit Sub
        Dim vNode As TreeNode = TreeViewSaveLoadClass.GetNodeOfPath(mTreeView, vPath, vSeparator)
        If vNode IsNot Nothing Then mTreeView.SelectedNode = vNode
    End Sub

    ''' <summary>
    ''' The node at the path of texts vPath, parts joined by the tree's PathSeparator.
    ''' </summary>
    Public Function GetNodeFromPath(ByVal vPath As String) As TreeNode
        Return TreeViewSaveLoadClass.GetNodeOfPath(mTreeView, vPath, mTreeView.PathSeparator)
    End Function

    Private Shared Function GetPathOfTexts(ByVal vNode As TreeNode, ByVal vSeparator As String) As String
        Return If(vNode.Parent Is Nothing, "", GetPathOfTexts(vNode.Parent, vSeparator)) & vSeparator & vNode.Text
    End Function

    Private Shared Function GetPathOfNames(ByVal vNode As TreeNode) As String
        Return If(vNode.Parent Is Nothing, "\", GetPathOfNames(vNode.Parent)) & vNode.Name.Replace("\", "\\") & "\"
    End Function
End Class
End Namespace
