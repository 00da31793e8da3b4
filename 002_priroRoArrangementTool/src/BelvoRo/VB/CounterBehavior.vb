Namespace BelvoRo.VB
''' <summary>
''' カウンター
''' </summary>
Public Interface CounterBehavior
    ''' <summary>
    ''' カウントアップ
    ''' </summary>
    ''' <param name="vMany">カウントアップする数</param>
    Sub CountUp(ByVal vMany As Integer)

    ''' <summary>
    ''' クリア
    ''' </summary>
    Sub Clear()

End Interface
End Namespace
