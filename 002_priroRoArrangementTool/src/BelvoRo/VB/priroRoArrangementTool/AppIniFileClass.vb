' Holds the two settings-database paths, one for processing and one for info, which
' AppCommonClass.SetIniFile fills before opening a TreeDBClass on each.
Namespace BelvoRo.VB.priroRoArrangementTool

    Public Class AppIniFileClass

        Private mProcIniFileName As String
        Public Property ProcIniFileName As String
            Get
                Return mProcIniFileName
            End Get
            Set(ByVal value As String)
                mProcIniFileName = value
            End Set
        End Property

        Private mInfoIniFileName As String
        Public Property InfoIniFileName As String
            Get
                Return mInfoIniFileName
            End Get
            Set(ByVal value As String)
                mInfoIniFileName = value
            End Set
        End Property

    End Class

End Namespace
