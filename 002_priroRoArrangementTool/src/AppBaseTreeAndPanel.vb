''' <summary>
''' Base for the tree-and-panel screens: it keeps the main form and a message control, blocks saving
''' while the related service or app processes are running, and converts between TreeNode chains and
''' backslash-separated paths. GetPath builds the path that GetLevel, GetFolder and GetDifference
''' then take apart. Msg should be set before either process check runs, since both report through
''' mMsg.
''' </summary>
Public Class AppBaseTreeAndPanel
    Protected mForm As FormMain
    Protected mMsg As BelvoRo.VB.MessageControlClass

    Public Enum eListLocation
        PreviousNode
        NextNode
    End Enum
    Public Enum eNodeLocation
        InnerEndNode
        PreviousNode
        NextNode
    End Enum
    Public Sub New(aForm As FormMain)
        mForm = aForm
    End Sub

    Public WriteOnly Property Msg As BelvoRo.VB.MessageControlClass
        Set(value As BelvoRo.VB.MessageControlClass)
            mMsg = value
        End Set
    End Property

    Protected Sub MenuEnabled(aMenuSender As Object, aEnabled As Boolean)
        If aMenuSender IsNot Nothing Then
            CType(aMenuSender, ToolStripMenuItem).Enabled = aEnabled
        End If
    End Sub

    Protected Function CheckProcess() As Boolean
        Dim aResult = True
        ' Every process is scanned without stopping early, so each matching instance adds its own
        ' message; the result is False if any matched.
        For Each objProcess As Process In Process.GetProcesses()
            If objProcess.ProcessName = "priroRoArrangementService" Then
                mMsg.MessageOut("priroRoArrangementServiceが実行中です。保存できませんでした。サービスを停止してください。", "エラー", "")
                aResult = False
            End If
            If objProcess.ProcessName = "priroRoArrangement" Then
                mMsg.MessageOut("priroRoArrangementが起動しています。保存できませんでした。priroRoArrangementを終了してください。", "エラー", "")
                aResult = False
            End If
        Next
        Return aResult
    End Function
    Protected Function CheckProcess2() As Boolean
        Dim aResult = True
        For Each objProcess As Process In Process.GetProcesses()
            If objProcess.ProcessName = "priroRoArrangement2Service" Then
                mMsg.MessageOut("priroRoArrangement2Serviceが実行中です。保存できませんでした。サービスを停止してください。", "エラー", "")
                aResult = False
            End If
            If objProcess.ProcessName = "priroRoArrangement2" Then
                mMsg.MessageOut("priroRoArrangement2が起動しています。保存できませんでした。priroRoArrangement2を終了してください。", "エラー", "")
                aResult = False
            End If
        Next
        Return aResult
    End Function
    Protected Function GetLevel(aPath As String) As Integer
        ' One leading backslash is removed before counting segments: "\A\B" becomes "A\B", giving
        ' level 2.
        Return Text.RegularExpressions.Regex.Replace(aPath, "^\\", "").Split("\"c).Length
    End Function

    Protected Function GetFolder(aPath As String) As String
        ' Takes the text after the last backslash: "A\B\C" gives "C".
        Return BelvoRo.VB.CommonLibClass.GetStringWithRegEx(aPath, "([^\\]+)$", Text.RegularExpressions.RegexOptions.None)
    End Function

    Protected Function GetDifference(aString1 As String, aString2 As String) As String
        ' Drops the first Len(aString2) characters, treating aString2 as a prefix: "A\B\C" minus
        ' "A\B" gives "\C".
        Return Mid(aString1, Len(aString2) + 1, Len(aString1) - Len(aString2))
    End Function

    Protected Function GetPath(aNode As TreeNode) As String
        Dim aResult = aNode.Text
        If aNode.Parent IsNot Nothing Then
            ' Recursion puts the root's text first, so root "A" with child "B" gives "A\B", with
            ' no leading backslash.
            aResult = GetPath(aNode.Parent) & "\" & aResult
        End If
        Return aResult
    End Function

End Class
