Namespace BelvoRo.VB
''' <summary>
''' Output target that writes each message to a log file, behind the name it was sent to.
''' </summary>
Public Class LogClassMessage
    Implements MessageBehavior

    Private mLog As LogClass

    Public Sub New(ByVal vLog As LogClass)
        mLog = vLog
    End Sub

    Public Sub Output(ByVal vMessage As String, Optional ByVal vKey As String = "") Implements MessageBehavior.Output
        mLog.Write(If(vKey = "", vMessage, vKey & vbTab & vMessage))
    End Sub
End Class
End Namespace
