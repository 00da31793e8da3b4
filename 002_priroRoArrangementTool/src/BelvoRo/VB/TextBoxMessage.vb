Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Output target for a TextBox. Each message replaces the whole text instead of appending to it.
''' </summary>
Public Class TextBoxMessage
    Implements MessageBehavior

    Private mTextBox As TextBox

    ''' <summary>
    ''' テキストボックス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Control As TextBox
        Get
            Return mTextBox
        End Get
        Set(ByVal value As TextBox)
            mTextBox = value
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="vTextBox">テキストボックス</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef vTextBox As TextBox)
        mTextBox = vTextBox
    End Sub

    ''' <summary>
    ''' メッセージ出力
    ''' </summary>
    ''' <param name="vMessage"></param>
    ''' <param name="vKey"></param>
    ''' <remarks></remarks>
    Public Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "") Implements MessageBehavior.Output
        mTextBox.Text = vMessage
    End Sub
End Class
End Namespace
