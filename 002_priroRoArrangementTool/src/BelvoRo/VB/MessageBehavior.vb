Namespace BelvoRo.VB
''' <summary>
''' メッセージ表示
''' </summary>
Public Interface MessageBehavior
    ''' <summary>
    ''' メッセージ出力
    ''' </summary>
    ''' <param name="vMessage">本文言</param>
    ''' <param name="vKey">キー定数（もしくはタブ名等キーとして使用したい文字）</param>
    Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "")
End Interface
End Namespace
