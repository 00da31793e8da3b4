' Sends messages and progress updates to output targets registered under a name and subkey, stored
' in a two-level DataClass tree with each target under the data key "Ref". MessageOut, CountUp,
' SetMax, SetValue and Clear each look up the name, loop over its subkeys and pass each entry to a
' private Sub, which tests the target's type and calls it. UI targets are marshalled to the Form's
' thread with Invoke. The progress and clear methods call mForm.Invoke unconditionally, so Form
' must be set before they are used. The last message box answer is kept in MessageBoxResult.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class MessageControlClass
    ''' <summary>
    ''' Raised once for each registered entry that MessageOut reaches, whatever the entry's type.
    ''' vControlName receives the entry's Name.
    ''' </summary>
    Event eMessageOut(ByVal vName As String, ByVal vControlName As String, ByVal vMessage As String)

    ''' <summary>
    ''' The delegate signatures match the private Sub methods so those methods can be passed through
    ''' Form.Invoke.
    ''' </summary>
    Private Delegate Sub mFormMessageOutDelegate(ByVal vThread As DataClass, ByVal vMessage As String, ByVal vName As String, ByVal vKey As String)
    Private Delegate Sub mFormSetMaxDelegate(ByVal vThread As DataClass, ByVal vName As String, ByVal vMax As Integer)
    Private Delegate Sub mFormClearDelegate(ByVal vThread As DataClass, ByVal vName As String)
    Private Delegate Sub mFormCountUpDelegate(ByVal vThread As DataClass, ByVal vName As String, ByVal vMany As Integer)

    Private mForm As Form
    Private mcLog As LogClass
    Private mProgressBarStack As New Stack
    Private mControlReference As New DataClass
    ''' <summary>
    ''' Written only when a MsgboxMessage target runs; otherwise it keeps the previous answer.
    ''' </summary>
    Private mMessageBoxResult As MsgBoxResult

    Public ReadOnly Property MessageBoxResult As MsgBoxResult
        Get
            Return mMessageBoxResult
        End Get
    End Property

    ''' <summary>
    ''' メッセージ出力先のフォームを設定プロパティ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Form As Form
        Get
            Return mForm
        End Get
        Set(ByVal value As Form)
            mForm = value
        End Set
    End Property

    Public ReadOnly Property ControlReference As DataClass
        Get
            Return mControlReference
        End Get
    End Property

    ''' <summary>
    ''' プログレスバー用スタックプロパティ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProgressBarStack As Stack
        Get
            Return mProgressBarStack
        End Get
        Set(ByVal value As Stack)
            mProgressBarStack = value
        End Set
    End Property

    ''' <summary>
    ''' メッセージコントロール登録
    ''' </summary>
    ''' <param name="vKey">名称</param>
    ''' <param name="vSubKey"></param>
    ''' <param name="vControlObj">コントロールオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub RegisterObject(ByVal vKey As String, ByVal vSubKey As String, ByRef vControlObj As Object)
        ' Registers the target under vKey and then vSubKey with data key "Ref", the same path that
        ' GetObject and every output method read back.
        ControlReference.CreateThread(vKey).CreateThread(vSubKey).AddReference(vControlObj, "Ref")
    End Sub

    ''' <summary>
    ''' メッセージコントロールを返す
    ''' </summary>
    ''' <param name="vName">登録名称</param>
    ''' <param name="vSubName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetObject(ByVal vName As String, ByVal vSubName As String) As Object
        Return mControlReference.Thread(vName).Thread(vSubName).DataReference("Ref")
    End Function

    ''' <summary>
    ''' メッセージコントロール削除
    ''' </summary>
    ''' <param name="vKey">登録名称</param>
    ''' <param name="vSubKey"></param>
    ''' <remarks></remarks>
    Public Sub RemoveControl(ByVal vKey As String, ByVal vSubKey As String)
        ' An unregistered name is a no-op; other subkeys under the name stay registered.
        If ControlReference.Exists(vKey) Then
            ControlReference.Thread(vKey).RemoveData(vSubKey)
        End If
    End Sub

    ''' <summary>
    ''' 名前指定でコントロールクリア
    ''' </summary>
    ''' <param name="vName">登録名称</param>
    ''' <remarks></remarks>
    Public Sub ClearControl(ByVal vName As String)
        ' Drops every target under the name, then the name itself.
        If ControlReference.Exists(vName) Then
            ControlReference.Thread(vName).Clear()
            ControlReference.RemoveData(vName)
        End If
    End Sub

    ''' <summary>
    ''' メッセージ出力（メイン）
    ''' </summary>
    ''' <param name="vMessage">出力するメッセージ文字列</param>
    ''' <param name="vName">登録名称</param>
    ''' <param name="vKey"></param>
    ''' <remarks></remarks>
    Public Sub MessageOut(ByVal vMessage As String, ByVal vName As String, Optional ByVal vKey As String = "")
        ' A message for an unregistered name is silently ignored.
        If mControlReference.Exists(vName) Then
            With mControlReference.Thread(vName)
                For Each i As String In .Key
                    ' Data and log targets run on the caller's thread; every other target goes
                    ' through Form.Invoke when Form is set, which blocks until the UI thread has
                    ' run it.
                    If TypeOf .Thread(i).DataReference("Ref") Is DataClassMessage Or TypeOf .Thread(i).DataReference("Ref") Is LogClassMessage Then
                        Call MessageOutSub(.Thread(i), vMessage, vName, vKey)
                    Else
                        If mForm Is Nothing Then
                            Call MessageOutSub(.Thread(i), vMessage, vName, vKey)
                        Else
                            Call mForm.Invoke(New mFormMessageOutDelegate(AddressOf MessageOutSub), .Thread(i), vMessage, vName, vKey)
                        End If
                    End If
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' vKey reaches only TextBox, ListBox and ListView targets, LogClassMessage receives vName
    ''' instead, and the rest receive an empty key.
    ''' </summary>
    Private Sub MessageOutSub(ByVal vThread As DataClass, ByVal vMessage As String, ByVal vName As String, ByVal vKey As String)
        With vThread
            If TypeOf .DataReference("Ref") Is LabelMessage Then
                CType(.DataReference("Ref"), LabelMessage).Output(vMessage, "")
            ElseIf TypeOf .DataReference("Ref") Is TextBoxMessage Then
                CType(.DataReference("Ref"), TextBoxMessage).Output(vMessage, vKey)
            ElseIf TypeOf .DataReference("Ref") Is ListBoxMessage Then
                CType(.DataReference("Ref"), ListBoxMessage).Output(vMessage, vKey)
            ElseIf TypeOf .DataReference("Ref") Is StatusLabelMessage Then
                CType(.DataReference("Ref"), StatusLabelMessage).Output(vMessage, "")
            ElseIf TypeOf .DataReference("Ref") Is MsgboxMessage Then
                ' The message box answer is kept so a caller can read MessageBoxResult after
                ' MessageOut returns.
                mMessageBoxResult = CType(.DataReference("Ref"), MsgboxMessage).Output(vMessage, "")
            ElseIf TypeOf .DataReference("Ref") Is ListViewMessage Then
                CType(.DataReference("Ref"), ListViewMessage).Output(vMessage, vKey)
            ElseIf TypeOf .DataReference("Ref") Is DataClassMessage Then
                CType(.DataReference("Ref"), DataClassMessage).Output(vMessage, "")
            ElseIf TypeOf .DataReference("Ref") Is LogClassMessage Then
                CType(.DataReference("Ref"), LogClassMessage).Output(vMessage, vName)
            End If

            ' Raised even when the target matched none of the types above, on whichever thread ran
            ' this Sub.
            RaiseEvent eMessageOut(vName, .Name, vMessage)
        End With
    End Sub

    ''' <summary>
    ''' プログレスバーの現在値をカウントアップ
    ''' </summary>
    ''' <param name="vName">登録名称</param>
    ''' <param name="vMany">一辺に増加する数</param>
    ''' <remarks></remarks>
    Public Sub CountUp(ByVal vName As String, Optional ByVal vMany As Integer = 1)
        ' Requires Form to be set; entries under the name that are not progress bars are skipped
        ' by CountUpSub.
        If mControlReference.Exists(vName) Then
            With mControlReference.Thread(vName)
                For Each i As String In .Key
                    mForm.Invoke(New mFormCountUpDelegate(AddressOf CountUpSub), .Thread(i), vName, vMany)
                Next
            End With
        End If
    End Sub

    Private Sub CountUpSub(ByVal vThread As DataClass, ByVal vName As String, Optional ByVal vMany As Integer = 1)
        With vThread
            If TypeOf .DataReference("Ref") Is ProgressBarMessage Then
                CType(.DataReference("Ref"), ProgressBarMessage).CountUp(vMany)
            End If
        End With
    End Sub

    ''' <summary>
    ''' プログレスバーの指定値を設定
    ''' </summary>
    ''' <param name="vName">登録名称</param>
    ''' <param name="vMax">プログレスバー最大値</param>
    ''' <remarks></remarks>
    Public Sub SetMax(ByVal vName As String, ByVal vMax As Integer)
        If mControlReference.Exists(vName) Then
            With mControlReference.Thread(vName)
                For Each i As String In .Key
                    mForm.Invoke(New mFormSetMaxDelegate(AddressOf SetMaxSub), .Thread(i), vName, vMax)
                Next
            End With
        End If
    End Sub

    Private Sub SetMaxSub(ByVal vThread As DataClass, ByVal vName As String, ByVal vMax As Integer)
        With vThread
            If TypeOf .DataReference("Ref") Is ProgressBarMessage Then
                ' Max is assigned only when it differs from the current value.
                If CType(.DataReference("Ref"), ProgressBarMessage).Max <> vMax Then
                    CType(.DataReference("Ref"), ProgressBarMessage).Max = vMax
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' 現在のプログレスバー値を設定
    ''' </summary>
    ''' <param name="vName">登録名称</param>
    ''' <param name="vValue">プログレスバーの値</param>
    ''' <remarks></remarks>
    Public Sub SetValue(ByVal vName As String, ByVal vValue As Integer)
        If mControlReference.Exists(vName) Then
            With mControlReference.Thread(vName)
                For Each i As String In .Key
                    ' Reuses the SetMax delegate type because SetValueSub has the same parameter
                    ' list.
                    mForm.Invoke(New mFormSetMaxDelegate(AddressOf SetValueSub), .Thread(i), vName, vValue)
                Next
            End With
        End If
    End Sub

    Private Sub SetValueSub(ByVal vThread As DataClass, ByVal vName As String, ByVal vValue As Integer)
        With vThread
            If TypeOf .DataReference("Ref") Is ProgressBarMessage Then
                ' A value above Max is dropped, not clamped: with Max 100, 120 leaves the bar
                ' unchanged and 100 sets it.
                If CType(.DataReference("Ref"), ProgressBarMessage).Max >= vValue Then
                    CType(.DataReference("Ref"), ProgressBarMessage).Value = vValue
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' コントロールの内容をクリア
    ''' </summary>
    ''' <param name="vName">登録名称</param>
    ''' <remarks></remarks>
    Public Sub Clear(ByVal vName As String)
        If mControlReference.Exists(vName) Then
            With mControlReference.Thread(vName)
                For Each i As String In .Key
                    Call mForm.Invoke(New mFormClearDelegate(AddressOf ClearSub), .Thread(i), vName)
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Only progress bar, list box, list view and status label targets are cleared; every other
    ''' type is left untouched.
    ''' </summary>
    Private Sub ClearSub(ByVal vThread As DataClass, ByVal vName As String)
        With vThread
            If TypeOf vThread.DataReference("Ref") Is ProgressBarMessage Then
                CType(vThread.DataReference("Ref"), ProgressBarMessage).Clear()
            ElseIf TypeOf vThread.DataReference("Ref") Is ListBoxMessage Then
                CType(vThread.DataReference("Ref"), ListBoxMessage).Clear()
            ElseIf TypeOf vThread.DataReference("Ref") Is ListViewMessage Then
                CType(vThread.DataReference("Ref"), ListViewMessage).Clear()
            ElseIf TypeOf vThread.DataReference("Ref") Is StatusLabelMessage Then
                CType(vThread.DataReference("Ref"), StatusLabelMessage).Clear()
            End If
        End With
    End Sub


End Class
End Namespace
