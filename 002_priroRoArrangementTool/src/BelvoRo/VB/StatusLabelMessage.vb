' Shows messages in a ToolStripStatusLabel, with each message replacing the previous text; Clear
' empties the label.
Imports System.Windows.Forms

Namespace BelvoRo.VB
Public Class StatusLabelMessage
    Implements MessageBehavior

    Private mStatusLabel As ToolStripStatusLabel

    Public Property Control As ToolStripStatusLabel
        Get
            Return mStatusLabel
        End Get
        Set(ByVal value As ToolStripStatusLabel)
            mStatusLabel = value
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="vStatusLabel">ステータスラベル</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef vStatusLabel As ToolStripStatusLabel)
        mStatusLabel = vStatusLabel
    End Sub

    ''' <summary>
    ''' メッセージ出力
    ''' </summary>
    ''' <param name="vMessage">出力するメッセージ</param>
    ''' <param name="vKey"></param>
    ''' <remarks></remarks>
    Public Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "") Implements MessageBehavior.Output
        ' vKey is ignored, and this runs on the UI thread when MessageControlClass marshals it
        ' through Form.Invoke.
        mStatusLabel.Text = vMessage
    End Sub

    Public Sub Clear()
        mStatusLabel.Text = ""
    End Sub
End Class
End Namespace
