Namespace BelvoRo.VB
''' <summary>
''' Splits a text into the values of Data, keyed 1, 2, ... in their order.
''' </summary>
Public Class SplitClass
    Private mData As New DataClass

    Public ReadOnly Property Data() As DataClass
        Get
            Return mData
        End Get
    End Property

    Public Sub SplitD(ByVal vText As String, ByVal vSeparator As String)
        mData.Clear()
        For Each vPart As String In vText.Split({vSeparator}, StringSplitOptions.None)
            mData.AddData(vPart, "")
        Next
    End Sub
End Class
End Namespace
