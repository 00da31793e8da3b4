Imports System.IO
Imports System.Text

Namespace BelvoRo.VB
''' <summary>
''' Keeps DataClass trees in a text file of sections ("[BasicSet]"). Below its section each thread is
''' a line of its path ("\a\b\") and each value a line of its path and key ("\a\b\key=value"), in
''' the tree's order. In keys "%", "\", "=" and line breaks, and in values "%" and line breaks, are
''' written as %XX.
''' </summary>
Public Class DataSaveLoadClass

    ''' <summary>
    ''' Adds what the section vSection of vFilePath holds to vData.
    ''' </summary>
    Public Sub Load(ByVal vData As DataClass, ByVal vFilePath As String, ByVal vSection As String)
        LoadString(vData, File.ReadAllText(vFilePath, Encoding.UTF8), vSection)
    End Sub

    ''' <summary>
    ''' Adds what the section vSection of the text vText holds to vData.
    ''' </summary>
    Public Sub LoadString(ByVal vData As DataClass, ByVal vText As String, ByVal vSection As String)
        Dim vInSection As Boolean = False
        For Each vLine As String In vText.Split({vbCrLf, vbLf}, StringSplitOptions.None)
            If vLine.StartsWith("[") AndAlso vLine.EndsWith("]") Then
                vInSection = (vLine = "[" & vSection & "]")
            ElseIf vInSection AndAlso vLine.StartsWith("\") Then
                LoadLine(vData, vLine)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes vData as the section vSection of vFilePath, keeping the file's other sections.
    ''' </summary>
    Public Sub Save(ByVal vData As DataClass, ByVal vFilePath As String, ByVal vSection As String)
        Dim vText As New StringBuilder
        Dim vInSection As Boolean = False
        Dim vWritten As Boolean = False
        If File.Exists(vFilePath) Then
            For Each vLine As String In File.ReadAllLines(vFilePath, Encoding.UTF8)
                If vLine.StartsWith("[") AndAlso vLine.EndsWith("]") Then
                    vInSection = (vLine = "[" & vSection & "]")
                    If vInSection Then
                        vText.Append(GetSaveString(vData, vSection))
                        vWritten = True
                    End If
                End If
                If Not vInSection Then vText.Append(vLine & vbCrLf)
            Next
        End If
        If Not vWritten Then vText.Append(GetSaveString(vData, vSection))
        File.WriteAllText(vFilePath, vText.ToString(), New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' The text Save writes for vData, under the header of vSection unless it is "".
    ''' </summary>
    Public Function GetSaveString(ByVal vData As DataClass, ByVal vSection As String) As String
        Dim vText As New StringBuilder
        If vSection <> "" Then vText.Append("[" & vSection & "]" & vbCrLf)
        AppendThread(vText, vData, "\")
        Return vText.ToString()
    End Function

    Private Sub AppendThread(ByVal vText As StringBuilder, ByVal vData As DataClass, ByVal vPath As String)
        For Each vKey As String In vData.Key
            Dim vThread As DataClass = vData.Thread(vKey)
            If vThread Is Nothing Then
                vText.Append(vPath & Encode(vKey, True) & "=" & Encode(vData.DataValue(vKey), False) & vbCrLf)
            Else
                vText.Append(vPath & Encode(vKey, True) & "\" & vbCrLf)
                AppendThread(vText, vThread, vPath & Encode(vKey, True) & "\")
            End If
        Next
    End Sub

    Private Sub LoadLine(ByVal vData As DataClass, ByVal vLine As String)
        Dim vEqual As Integer = vLine.IndexOf("=")
        Dim vPath As String = If(vEqual < 0, vLine, vLine.Substring(0, vEqual))
        Dim vParts() As String = vPath.Substring(1).Split("\"c)
        Dim vThread As DataClass = vData
        ' The last part is the value's key, or "" after a thread's closing "\".
        For i As Integer = 0 To vParts.Length - 2
            vThread = vThread.CreateThread(Decode(vParts(i)))
        Next
        If vEqual >= 0 Then
            vThread.AddData(Decode(vLine.Substring(vEqual + 1)), Decode(vParts(vParts.Length - 1)))
        End If
    End Sub

    Private Shared Function Encode(ByVal vText As String, ByVal vIsKey As Boolean) As String
        vText = vText.Replace("%", "%25").Replace(vbCr, "%0D").Replace(vbLf, "%0A")
        If vIsKey Then vText = vText.Replace("\", "%5C").Replace("=", "%3D")
        Return vText
    End Function

    Private Shared Function Decode(ByVal vText As String) As String
        Return vText.Replace("%0D", vbCr).Replace("%0A", vbLf).Replace("%5C", "\").Replace("%3D", "=").Replace("%25", "%")
    End Function
End Class
End Namespace
