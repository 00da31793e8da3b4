' Adds Read, Close and IDisposable to the name-keyed field access of BaseDataField, so one object
' both advances through records and exposes the current one.
Imports priroRoArrangementTool.BelvoRo.VB.priroRoArrangementTool
Imports System

Namespace BelvoRo.VB

    Public MustInherit Class BaseDataReader
        Inherits BaseDataField
        Implements IDisposable

        Public MustOverride Function Read() As Boolean

        Public MustOverride Sub Close()

        Public MustOverride Sub Dispose() Implements IDisposable.Dispose

    End Class
End Namespace
