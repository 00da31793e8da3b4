Namespace BelvoRo.VB
''' <summary>
''' Output target that keeps each message as the next value of a DataClass.
''' </summary>
Public Class DataClassMessage
    Implements MessageBehavior

    Private mData As DataClass

    Public Sub New(ByVal vData As DataClass)
        mData = vData
    End Sub

    Public Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "") Implements MessageBehavior.Output
        mData.AddData(vMessage, "")
    End Sub
End Class
End Namespace
