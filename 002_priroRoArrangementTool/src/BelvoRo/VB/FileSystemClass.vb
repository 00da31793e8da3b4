Imports System.IO

Namespace BelvoRo.VB
''' <summary>
''' File searches that report each hit through eFindFile, and file copies and deletes that try
''' again while another holder keeps the file.
''' </summary>
Public Class FileSystemClass
    ''' <summary>
    ''' What a search reports besides files; the values add up.
    ''' </summary>
    <Flags>
    Public Enum eFindOption
        None = 0
        ''' <summary>Folders are reported too.</summary>
        Folder = 2
        ''' <summary>Attribute holds each hit's attributes while it is reported.</summary>
        Attribute = 32
    End Enum

    ''' <summary>
    ''' Raised for each hit, with its name and the folder it is in.
    ''' </summary>
    Public Event eFindFile(ByRef vFileName As String, ByVal vFolderName As String)

    Private mFindOption As eFindOption = eFindOption.None
    Private mWithOutFile As Boolean = False
    Private mAttribute As FileAttribute = FileAttribute.Normal

    Public Property FindOption() As eFindOption
        Get
            Return mFindOption
        End Get
        Set(ByVal value As eFindOption)
            mFindOption = value
        End Set
    End Property

    ''' <summary>
    ''' When True a search reports no files, only folders.
    ''' </summary>
    Public Property WithOutFile() As Boolean
        Get
            Return mWithOutFile
        End Get
        Set(ByVal value As Boolean)
            mWithOutFile = value
        End Set
    End Property

    Public ReadOnly Property Attribute() As FileAttribute
        Get
            Return mAttribute
        End Get
    End Property

    ''' <summary>
    ''' Searches vFolder and all its subfolders for names matching one of vPatterns ("a;b", "*"),
    ''' raising eFindFile for each, in name order, a folder before what it holds.
    ''' </summary>
    Public Sub GetFilesWithEvents(ByVal vFolder As String, ByVal vPatterns As String)
        Dim vHits As New SortedDictionary(Of String, Boolean)(StringComparer.Ordinal)
        For Each vPattern As String In vPatterns.Split(";"c)
            If vPattern = "" Then Continue For
            If Not mWithOutFile Then
                For Each vFile As String In Directory.GetFiles(vFolder, vPattern)
                    vHits(Path.GetFileName(vFile)) = False
                Next
            End If
            If (mFindOption And eFindOption.Folder) = eFindOption.Folder Then
                For Each vSub As String In Directory.GetDirectories(vFolder, vPattern)
                    vHits(Path.GetFileName(vSub)) = True
                Next
            End If
        Next
        For Each vHit As KeyValuePair(Of String, Boolean) In vHits
            Dim vName As String = vHit.Key
            If (mFindOption And eFindOption.Attribute) = eFindOption.Attribute Then
                mAttribute = CType(File.GetAttributes(Path.Combine(vFolder, vName)), FileAttribute)
            End If
            RaiseEvent eFindFile(vName, vFolder)
        Next
        Dim vFolders As String() = Directory.GetDirectories(vFolder)
        Array.Sort(vFolders, StringComparer.Ordinal)
        For Each vSub As String In vFolders
            GetFilesWithEvents(vSub, vPatterns)
        Next
    End Sub

    ''' <summary>
    ''' The files of vFolder (not its subfolders) matching vPattern, each a thread holding its
    ''' path under the key of [Declare].データ項目.ファイルパス.
    ''' </summary>
    Public Function GetFiles(ByVal vFolder As String, ByVal vPattern As String) As DataClass
        Dim vData As New DataClass
        Dim vFiles As String() = Directory.GetFiles(vFolder, vPattern)
        Array.Sort(vFiles, StringComparer.Ordinal)
        For Each vFile As String In vFiles
            vData.CreateThread("").AddData(vFile, CStr([Declare].データ項目.ファイルパス))
        Next
        Return vData
    End Function

    ''' <summary>
    ''' Deletes the file, if there is one, trying vRetry more times 100 ms apart while it is held.
    ''' </summary>
    Public Shared Sub DeleteFile(ByVal vPath As String, ByVal vRetry As Integer)
        Retry(vRetry, Sub()
                          If File.Exists(vPath) Then File.Delete(vPath)
                      End Sub)
    End Sub

    ''' <summary>
    ''' Copies vFrom over vTo, trying vRetry more times 100 ms apart while either is held.
    ''' </summary>
    Public Shared Sub CopyFile(ByVal vFrom As String, ByVal vTo As String, ByVal vRetry As Integer)
        Retry(vRetry, Sub() File.Copy(vFrom, vTo, True))
    End Sub

    ''' <summary>
    ''' vPath when no file or folder has it, else the first free "name (2).ext", "name (3).ext", ...
    ''' </summary>
    Public Shared Function CreateFileName(ByVal vPath As String) As String
        Return FreeName(Path.Combine(Path.GetDirectoryName(vPath), Path.GetFileNameWithoutExtension(vPath)), Path.GetExtension(vPath), vPath)
    End Function

    ''' <summary>
    ''' vPath when no file or folder has it, else the first free "name (2)", "name (3)", ...
    ''' </summary>
    Public Shared Function CreateFolderName(ByVal vPath As String) As String
        Return FreeName(vPath, "", vPath)
    End Function

    ''' <summary>
    ''' vPath when it is free, else the first free vStem &amp; " (n)" &amp; vExtension from n = 2.
    ''' </summary>
    Private Shared Function FreeName(ByVal vStem As String, ByVal vExtension As String, ByVal vPath As String) As String
        Dim vNo As Integer = 2
        Dim vName As String = vPath
        While File.Exists(vName) OrElse Directory.Exists(vName)
            vName = vStem & " (" & vNo & ")" & vExtension
            vNo += 1
        End While
        Return vName
    End Function

    Private Shared Sub Retry(ByVal vRetry As Integer, ByVal vAction As Action)
        For i As Integer = 0 To vRetry
            Try
                vAction()
                Exit Sub
            Catch ex As IOException When i < vRetry
                CommonLibClass.Sleep(100)
            End Try
        Next
    End Sub
End Class
End Namespace
