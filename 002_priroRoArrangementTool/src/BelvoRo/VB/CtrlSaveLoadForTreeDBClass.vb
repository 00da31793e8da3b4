Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' CtrlSaveLoadClass kept in a TreeDB: the controls' threads go below the thread at vPath (a
''' name, which also picks the group, or a path "\a\b\"; "" for the given thread). Saving a
''' control replaces its thread.
''' </summary>
Public Class CtrlSaveLoadForTreeDBClass
    Inherits CtrlSaveLoadClass

    Public Sub New(ByVal vForm As Form)
        MyBase.New(vForm)
    End Sub

    Public Overloads Sub Save(ByVal vDb As TreeDBClass, ByVal vPath As String, ByVal vControls As Control.ControlCollection)
        Dim vData As New DataClass
        SaveControls(vData, vPath, vControls)
        Dim vTarget As TreeDBClass = If(vPath = "", vDb, vDb.CreateThreadOfPath(vPath))
        For Each vName As String In vData.Key
            vTarget.RemoveData(vName)
        Next
        vDb.ImportData(vTarget, vData)
    End Sub

    Public Overloads Sub Load(ByVal vDb As TreeDBClass, ByVal vPath As String, ByVal vControls As Control.ControlCollection)
        Dim vSource As TreeDBClass = If(vPath = "", vDb, vDb.ThreadOfPath(vPath))
        LoadControls(vSource.ThreadOfDataClass(New DataClass), vPath, vControls)
    End Sub
End Class
End Namespace
