Namespace BelvoRo.VB
''' <summary>
''' Constants shared by the library's classes.
''' </summary>
Public Class [Declare]
    ''' <summary>
    ''' State of an edit lock (LockDbClass).
    ''' </summary>
    Public Enum 編集状態
        編集可能
        排他中
    End Enum

    ''' <summary>
    ''' Keys of the values FileSystemClass.GetFiles gives for each file.
    ''' </summary>
    Public Enum データ項目
        ファイルパス
    End Enum
End Class
End Namespace
