Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Output target that writes each message as a row of a list view. The column named NameOfMessage
''' takes the message, columns given to SetSubItemMessage their fixed text, columns given to
''' SetSubItemDateFormat the time of output in their format; each sub-item is named like its
''' column. A key names the row, and a row already holding that name is rewritten in place.
''' </summary>
Public Class ListViewMessage
    Implements MessageBehavior

    Public Enum eListSequence
        Front
        Tail
    End Enum

    ''' <summary>
    ''' Asked after each output; while it answers True the form is redrawn at once, so rows show
    ''' during a long run.
    ''' </summary>
    Public Delegate Function DispControlFlagDelegate() As Boolean

    Private mForm As Form
    Private mListView As ListView
    Private mImageKey As String
    Private mSequence As eListSequence
    Private mLimit As Integer
    Private mSubItemMessages As New Dictionary(Of String, String)
    Private mSubItemDateFormats As New Dictionary(Of String, String)
    Private mNameOfMessage As String = "Message"
    Private mDispControlFlag As DispControlFlagDelegate

    ''' <param name="vLimit">most rows kept; the oldest go first. 0 or less keeps all.</param>
    Public Sub New(ByVal vForm As Form, ByVal vListView As ListView, ByVal vImageKey As String, ByVal vSequence As eListSequence, ByVal vLimit As Integer)
        Me.New(vListView, vImageKey, vSequence, vLimit)
        mForm = vForm
    End Sub

    Public Sub New(ByVal vListView As ListView, ByVal vImageKey As String, ByVal vSequence As eListSequence, ByVal vLimit As Integer)
        mListView = vListView
        mImageKey = vImageKey
        mSequence = vSequence
        mLimit = vLimit
    End Sub

    Public Property NameOfMessage() As String
        Get
            Return mNameOfMessage
        End Get
        Set(ByVal value As String)
            mNameOfMessage = value
        End Set
    End Property

    Public Property RefDispControlFlag() As DispControlFlagDelegate
        Get
            Return mDispControlFlag
        End Get
        Set(ByVal value As DispControlFlagDelegate)
            mDispControlFlag = value
        End Set
    End Property

    Public Sub SetSubItemMessage(ByVal vColumnName As String, ByVal vText As String)
        mSubItemMessages(vColumnName) = vText
    End Sub

    Public Sub SetSubItemDateFormat(ByVal vColumnName As String, ByVal vFormat As String)
        mSubItemDateFormats(vColumnName) = vFormat
    End Sub

    Public Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "") Implements MessageBehavior.Output
        Dim vNow As Date = Now
        Dim vTexts As New List(Of String)
        For Each vColumn As ColumnHeader In mListView.Columns
            If vColumn.Name = mNameOfMessage Then
                vTexts.Add(vMessage)
            ElseIf mSubItemMessages.ContainsKey(vColumn.Name) Then
                vTexts.Add(mSubItemMessages(vColumn.Name))
            ElseIf mSubItemDateFormats.ContainsKey(vColumn.Name) Then
                vTexts.Add(vNow.ToString(mSubItemDateFormats(vColumn.Name)))
            Else
                vTexts.Add("")
            End If
        Next
        If vTexts.Count = 0 Then vTexts.Add(vMessage)

        Dim vItem As ListViewItem = Nothing
        If vKey <> "" AndAlso mListView.Items.ContainsKey(vKey) Then vItem = mListView.Items(vKey)
        If vItem Is Nothing Then
            vItem = New ListViewItem(vTexts(0))
            For i As Integer = 1 To vTexts.Count - 1
                vItem.SubItems.Add(vTexts(i))
            Next
            For i As Integer = 0 To mListView.Columns.Count - 1
                vItem.SubItems(i).Name = mListView.Columns(i).Name
            Next
            vItem.Name = vKey
            If mImageKey <> "" Then vItem.ImageKey = mImageKey
            If mSequence = eListSequence.Front Then
                mListView.Items.Insert(0, vItem)
            Else
                mListView.Items.Add(vItem)
            End If
            While mLimit > 0 AndAlso mListView.Items.Count > mLimit
                mListView.Items.RemoveAt(If(mSequence = eListSequence.Front, mListView.Items.Count - 1, 0))
            End While
        Else
            vItem.Text = vTexts(0)
            For i As Integer = 1 To vTexts.Count - 1
                vItem.SubItems(i).Text = vTexts(i)
            Next
        End If

        If mForm IsNot Nothing AndAlso mDispControlFlag IsNot Nothing AndAlso mDispControlFlag() Then mForm.Refresh()
    End Sub

    Public Sub Clear()
        mListView.Items.Clear()
    End Sub
End Class
End Namespace
