Namespace BelvoRo.VB
''' <summary>
''' Fills an HTML template from Data. Tags: "{{Key}}" writes a value, HTML-escaped;
''' "{{#each Key}}...{{/each}}" repeats for each thread of the thread Key; "{{#if Key}}",
''' "{{#if Key=Text}}", "{{#else}}" and "{{/if}}" keep a part when the value is set (not "",
''' "False" or "0", or a thread with entries) or equals Text; "{{#recurse}}" repeats the innermost
''' "#each" for the current entry's own thread of the same Key, for trees;
''' "{{#values}}...{{/values}}" repeats for each value of the current entry, which "{{@key}}" and
''' "{{@value}}" write. A key is looked up in the current entry first, then in the entries around
''' it, then in Data.
''' </summary>
Public Class ParseOfHtmlTemplateClass
    ''' <summary>
    ''' One parsed piece of the template, with Kind "text", "value", "each", "if", "values" or
    ''' "recurse". Text holds literal text or the key a tag names; CompareTo is the part after "="
    ''' in an "#if", Nothing when there is none; InElse is set by "{{#else}}" so later pieces go to
    ''' ElseChildren; Owner is the "#each" a "#recurse" repeats.
    ''' </summary>
    Private Class Node
        Public Kind As String
        Public Text As String
        Public CompareTo As String
        Public Children As New List(Of Node)
        Public ElseChildren As New List(Of Node)
        Public InElse As Boolean
        Public Owner As Node
    End Class

    Private mData As New DataClass
    Private mNodes As New List(Of Node)

    ''' <summary>
    ''' Builds the node tree in one pass: vStack holds the open "#each", "#if" and "#values" nodes,
    ''' and each new node goes into the innermost open one through Target, or to mNodes at top
    ''' level.
    ''' </summary>
    Public Sub New(ByVal vTokenizer As StringTokenizerOfHtmlTemplateClass)
        Dim vStack As New List(Of Node)
        While vTokenizer.HasMoreTokens()
            Dim vToken As String = vTokenizer.NextToken()
            Dim vNode As New Node
            If Not StringTokenizerOfHtmlTemplateClass.IsTag(vToken) Then
                vNode.Kind = "text"
                vNode.Text = vToken
                Target(vStack).Add(vNode)
                Continue While
            End If
            ' Drops the two braces on each side and trims, so "{{ Title }}" gives "Title".
            Dim vTag As String = vToken.Substring(2, vToken.Length - 4).Trim()
            If vTag.StartsWith("#each ") Then
                vNode.Kind = "each"
                vNode.Text = vTag.Substring(6).Trim()
                Target(vStack).Add(vNode)
                vStack.Add(vNode)
            ElseIf vTag.StartsWith("#if ") Then
                vNode.Kind = "if"
                Dim vCondition As String = vTag.Substring(4).Trim()
                ' Only the first "=" splits, so "#if a=b=c" compares key "a" with "b=c".
                Dim vEqual As Integer = vCondition.IndexOf("=")
                vNode.Text = If(vEqual < 0, vCondition, vCondition.Substring(0, vEqual).Trim())
                vNode.CompareTo = If(vEqual < 0, Nothing, vCondition.Substring(vEqual + 1).Trim())
                Target(vStack).Add(vNode)
                vStack.Add(vNode)
            ElseIf vTag = "#else" Then
                ' "#else" does not pop the "if"; it only switches where the following nodes go,
                ' and its "/if" still closes it.
                Close(vStack, "if", vTag).InElse = True
            ElseIf vTag = "#values" Then
                vNode.Kind = "values"
                Target(vStack).Add(vNode)
                vStack.Add(vNode)
            ElseIf vTag = "/each" OrElse vTag = "/if" OrElse vTag = "/values" Then
                ' Close throws unless the innermost open node is the same kind, so "{{/if}}"
                ' cannot close an "#each".
                Close(vStack, vTag.Substring(1), vTag)
                vStack.RemoveAt(vStack.Count - 1)
            ElseIf vTag = "#recurse" Then
                vNode.Kind = "recurse"
                ' The innermost open "#each" is the one repeated; "#recurse" is not pushed, as it
                ' has no closing tag.
                vNode.Owner = vStack.FindLast(Function(n) n.Kind = "each")
                If vNode.Owner Is Nothing Then Throw New FormatException("{{#recurse}} outside {{#each}}")
                Target(vStack).Add(vNode)
            Else
                vNode.Kind = "value"
                vNode.Text = vTag
                Target(vStack).Add(vNode)
            End If
        End While
        ' Any block still open at the end names the innermost one in the error.
        If vStack.Count > 0 Then Throw New FormatException("{{" & vStack(vStack.Count - 1).Kind & "}} is not closed")
    End Sub

    ''' <summary>
    ''' What the template is filled from.
    ''' </summary>
    Public ReadOnly Property Data() As DataClass
        Get
            Return mData
        End Get
    End Property

    ''' <summary>
    ''' Writes the filled template.
    ''' </summary>
    Public Sub Entry(ByVal vWriter As System.IO.TextWriter)
        ' The scope list starts with Data alone; "#each" and "#values" push and pop on it, so Data
        ' must be filled before Entry is called.
        Render(mNodes, New List(Of DataClass) From {mData}, vWriter)
    End Sub

    ''' <summary>
    ''' Where a new node belongs: mNodes at top level, else the else-branch or body of the innermost
    ''' open block.
    ''' </summary>
    Private Function Target(ByVal vStack As List(Of Node)) As List(Of Node)
        If vStack.Count = 0 Then Return mNodes
        Dim vTop As Node = vStack(vStack.Count - 1)
        Return If(vTop.InElse, vTop.ElseChildren, vTop.Children)
    End Function

    Private Shared Function Close(ByVal vStack As List(Of Node), ByVal vKind As String, ByVal vTag As String) As Node
        If vStack.Count = 0 OrElse vStack(vStack.Count - 1).Kind <> vKind Then
            Throw New FormatException("{{" & vTag & "}} without its {{#" & vKind & "}}")
        End If
        Return vStack(vStack.Count - 1)
    End Function

    Private Sub Render(ByVal vNodes As List(Of Node), ByVal vScopes As List(Of DataClass), ByVal vWriter As System.IO.TextWriter)
        For Each vNode As Node In vNodes
            Select Case vNode.Kind
                Case "text"
                    vWriter.Write(vNode.Text)
                Case "value"
                    Dim vScope As DataClass = Find(vNode.Text, vScopes)
                    ' "&" is replaced first so the "&" of the other escapes is not escaped again;
                    ' a key no scope holds writes nothing.
                    If vScope IsNot Nothing Then vWriter.Write(vScope.DataValue(vNode.Text).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;"))
                Case "each"
                    Dim vScope As DataClass = Find(vNode.Text, vScopes)
                    If vScope IsNot Nothing Then RenderEach(vNode, vScope.Thread(vNode.Text), vScopes, vWriter)
                Case "values"
                    ' The innermost scope is the current entry; its threads are skipped and each
                    ' plain value gets a scope of its own holding "@key" and "@value", found first
                    ' by Find.
                    Dim vEntry As DataClass = vScopes(vScopes.Count - 1)
                    For Each vKey As String In vEntry.Key
                        If vEntry.Thread(vKey) IsNot Nothing Then Continue For
                        Dim vPair As New DataClass
                        vPair.AddData(vKey, "@key")
                        vPair.AddData(vEntry.DataValue(vKey), "@value")
                        vScopes.Add(vPair)
                        Render(vNode.Children, vScopes, vWriter)
                        vScopes.RemoveAt(vScopes.Count - 1)
                    Next
                Case "recurse"
                    ' Takes the Owner's key from the current entry only, not outer scopes, and
                    ' renders the Owner's body for it; the recursion stops where an entry has no
                    ' thread of that key, as RenderEach exits on Nothing.
                    RenderEach(vNode.Owner, vScopes(vScopes.Count - 1).Thread(vNode.Owner.Text), vScopes, vWriter)
                Case "if"
                    Dim vScope As DataClass = Find(vNode.Text, vScopes)
                    Dim vTrue As Boolean = False
                    If vNode.CompareTo IsNot Nothing Then
                        ' A missing key compares as "", so "{{#if a=}}" is true when a is absent
                        ' or empty.
                        vTrue = (If(vScope Is Nothing, "", vScope.DataValue(vNode.Text)) = vNode.CompareTo)
                    ElseIf vScope IsNot Nothing Then
                        Dim vThread As DataClass = vScope.Thread(vNode.Text)
                        Dim vValue As String = vScope.DataValue(vNode.Text)
                        ' Example: a thread with no entries, or the values "", "False" or "0",
                        ' choose the else part; a missing key does too.
                        vTrue = If(vThread IsNot Nothing, vThread.Key.Count > 0, vValue <> "" AndAlso vValue <> "False" AndAlso vValue <> "0")
                    End If
                    Render(If(vTrue, vNode.Children, vNode.ElseChildren), vScopes, vWriter)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Only the threads of vThread become entries; its plain values are skipped. Each entry is
    ''' pushed while its body renders and popped after, keeping vScopes balanced.
    ''' </summary>
    Private Sub RenderEach(ByVal vNode As Node, ByVal vThread As DataClass, ByVal vScopes As List(Of DataClass), ByVal vWriter As System.IO.TextWriter)
        If vThread Is Nothing Then Exit Sub
        For Each vKey As String In vThread.Key
            Dim vEntry As DataClass = vThread.Thread(vKey)
            If vEntry Is Nothing Then Continue For
            vScopes.Add(vEntry)
            Render(vNode.Children, vScopes, vWriter)
            vScopes.RemoveAt(vScopes.Count - 1)
        Next
    End Sub

    ''' <summary>
    ''' The innermost scope that holds vKey, or Nothing.
    ''' </summary>
    Private Shared Function Find(ByVal vKey As String, ByVal vScopes As List(Of DataClass)) As DataClass
        ' Walks from the innermost scope outward, so an inner entry's key hides the same key
        ' further out and in Data.
        For i As Integer = vScopes.Count - 1 To 0 Step -1
            If vScopes(i).Exists(vKey) Then Return vScopes(i)
        Next
        Return Nothing
    End Function
End Class
End Namespace
