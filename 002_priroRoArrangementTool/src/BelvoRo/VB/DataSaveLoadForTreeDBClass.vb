Namespace BelvoRo.VB
''' <summary>
''' DataSaveLoadClass's text for TreeDB threads.
''' </summary>
Public Class DataSaveLoadForTreeDBClass
    Private mSaveLoad As New DataSaveLoadClass

    ''' <summary>
    ''' The text of the thread vDb, under the header of vSection unless it is "".
    ''' </summary>
    Public Function GetSaveString(ByVal vDb As TreeDBClass, ByVal vSection As String) As String
        Return mSaveLoad.GetSaveString(vDb.ThreadOfDataClass(New DataClass), vSection)
    End Function

    ''' <summary>
    ''' Writes the thread vDb as the section vSection of the file vFilePath ("" writes the text
    ''' with no header, in place of the whole file).
    ''' </summary>
    Public Sub Save(ByVal vDb As TreeDBClass, ByVal vFilePath As String, ByVal vSection As String)
        If vSection = "" Then
            System.IO.File.WriteAllText(vFilePath, GetSaveString(vDb, ""), New System.Text.UTF8Encoding(False))
        Else
            mSaveLoad.Save(vDb.ThreadOfDataClass(New DataClass), vFilePath, vSection)
        End If
    End Sub

    ''' <summary>
    ''' Puts the threads that the section vSection of vText holds into vDb from position vNumber
    ''' (from 1) on, each under its own key or, when vDb has that key, the first free key of it
    ''' with a number. A thread's flat keys ("\a\b\", "\a\b\key", as DataClass.ReStructure makes
    ''' them) become its threads again.
    ''' </summary>
    Public Sub InsertLoadString(ByVal vDb As TreeDBClass, ByVal vText As String, ByVal vSection As String, ByVal vNumber As Integer)
        Dim vData As New DataClass
        mSaveLoad.LoadString(vData, vText, vSection)
        For Each vKey As String In vData.Key
            If vData.Thread(vKey) Is Nothing Then Continue For
            Dim vName As String = vKey
            Dim vNo As Integer = 1
            While vDb.Exists(vName)
                vName = vKey & vNo
                vNo += 1
            End While
            Dim vTarget As TreeDBClass = vDb.InsertThread(vNumber, vName)
            vNumber += 1
            For Each vFlatKey As String In vData.Thread(vKey).Key
                If vFlatKey.EndsWith("\") Then
                    vTarget.CreateThreadOfPath(vFlatKey)
                ElseIf vFlatKey.StartsWith("\") Then
                    Dim vAt As Integer = vFlatKey.LastIndexOf("\")
                    vTarget.CreateThreadOfPath(vFlatKey.Substring(0, vAt + 1)).AddData(vData.Thread(vKey).DataValue(vFlatKey), vFlatKey.Substring(vAt + 1))
                ElseIf vData.Thread(vKey).Thread(vFlatKey) IsNot Nothing Then
                    vDb.ImportData(vTarget.CreateThread(vFlatKey), vData.Thread(vKey).Thread(vFlatKey))
                Else
                    vTarget.AddData(vData.Thread(vKey).DataValue(vFlatKey), vFlatKey)
                End If
            Next
        Next
    End Sub
End Class
End Namespace
