Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Output target that replaces a Label's text with each message. The key is ignored.
''' </summary>
Public Class LabelMessage
    Implements MessageBehavior

    Private mLabel As Label

    ''' <summary>
    ''' ラベル設定
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Control As Label
        Get
            Return mLabel
        End Get
        Set(ByVal value As Label)
            mLabel = value
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="vLabel">ラベル</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef vLabel As Label)
        mLabel = vLabel
    End Sub

    ''' <summary>
    ''' メッセージ出力
    ''' </summary>
    ''' <param name="vMessage"></param>
    ''' <param name="vKey"></param>
    ''' <remarks></remarks>
    Public Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "") Implements MessageBehavior.Output
        mLabel.Text = vMessage
    End Sub
End Class
End Namespace
