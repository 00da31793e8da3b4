Imports System.IO
Imports System.Text

Namespace BelvoRo.VB
''' <summary>
''' Reads and writes a text file through Data: Read gives one entry a line, ReadToEnd the whole
''' text as the one entry, and Write puts each entry on a line of its own.
''' </summary>
Public Class FileStreamClass
    Private mData As New List(Of String)
    Private mEncoding As Encoding = Encoding.UTF8

    Public ReadOnly Property Data() As List(Of String)
        Get
            Return mData
        End Get
    End Property

    Public Property Encoding() As Encoding
        Get
            Return mEncoding
        End Get
        Set(ByVal value As Encoding)
            mEncoding = value
        End Set
    End Property

    Public Sub Read(ByVal vFileName As String)
        mData.Clear()
        mData.AddRange(File.ReadAllLines(vFileName, mEncoding))
    End Sub

    Public Sub ReadToEnd(ByVal vFileName As String)
        mData.Clear()
        mData.Add(File.ReadAllText(vFileName, mEncoding))
    End Sub

    Public Sub Write(ByVal vFileName As String, ByVal vAppend As Boolean)
        Using vWriter As New StreamWriter(vFileName, vAppend, mEncoding)
            For Each vLine As String In mData
                vWriter.WriteLine(vLine)
            Next
        End Using
    End Sub
End Class
End Namespace
