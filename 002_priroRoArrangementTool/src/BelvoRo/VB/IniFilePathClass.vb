' Builds paths to an ini file kept in a CompanyName\ApplicationName subfolder of the per-user or
' all-users application data folder, so CompanyName, ApplicationName and IniFileName must be set
' before any path member is used. IniFilePathForSave and GetUserAppDataIniFilePath only compose
' the per-user path and touch no disk. The CreateFolder functions make the folder and return it.
' GetIniFilePathForOpen chooses the file to read and leaves its choice in MyAppDataPath and
' AllUsersFlag, so those two properties only mean something after it has run.
Namespace BelvoRo.VB
Public Class IniFilePathClass
    Private mIniFileName As String
    Private mIniFilePathForSave As String
    Private mCompanyName As String
    Private mApplicationName As String
    Private mAllUsersFlag As Boolean = False

    Private mMyAppDataPath As String

    Public Property CompanyName As String
        Get
            Return mCompanyName
        End Get
        Set(value As String)
            mCompanyName = value
        End Set
    End Property

    Public Property ApplicationName As String
        Get
            Return mApplicationName
        End Get
        Set(value As String)
            mApplicationName = value
        End Set
    End Property

    'Iniファイル名はセット
    Public Property IniFileName As String
        Get
            Return mIniFileName
        End Get
        Set(value As String)
            mIniFileName = value
        End Set
    End Property

    ''' <summary>
    ''' iniファイルパスを返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IniFilePathForSave As String
        Get
            ' Yields the same string as GetUserAppDataIniFilePath; nothing is created or checked
            ' here.
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & mCompanyName & "\" & mApplicationName & "\" & mIniFileName
        End Get
    End Property

    Public ReadOnly Property MyAppDataPath As String
        Get
            Return mMyAppDataPath
        End Get
    End Property

    ''' <summary>
    ''' Starts False and is set True only inside GetIniFilePathForOpen; nothing in this class sets
    ''' it back to False.
    ''' </summary>
    Public ReadOnly Property AllUsersFlag As String
        Get
            Return mAllUsersFlag
        End Get
    End Property

    Public Function GetUserAppDataIniFilePath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & mCompanyName & "\" & mApplicationName & "\" & mIniFileName
    End Function

    Public Function GetAllUsersAppDataIniFilePath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & mCompanyName & "\" & mApplicationName & "\" & mIniFileName
    End Function

    ''' <summary>
    ''' Directory.CreateDirectory does nothing when the folder already exists, so repeated calls are
    ''' harmless; the return value is the folder path without the file name.
    ''' </summary>
    Public Function CreateFolderUserAppData()
        Dim tMyAppDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & mCompanyName & "\" & mApplicationName

        IO.Directory.CreateDirectory(tMyAppDataPath)

        Return tMyAppDataPath

    End Function

    Public Function CreateFolderAllUsersAppData()
        Dim tMyAppDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & mCompanyName & "\" & mApplicationName

        IO.Directory.CreateDirectory(tMyAppDataPath)

        Return tMyAppDataPath
    End Function

    ''' <summary>
    ''' iniファイルパス
    ''' 存在判定無し
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetIniFilePathForOpen(Optional ByVal AllUserMode As Boolean = False) As String
        Dim RetIniFilePath As String

        'ローカル実行
        mMyAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim MyAppCommonDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

        ' If no user application data folder resolves, the executable's folder is used and
        ' returned with the file name, without checking that the file exists.
        If mMyAppDataPath = "" Then

            mMyAppDataPath = My.Application.Info.DirectoryPath
            RetIniFilePath = My.Application.Info.DirectoryPath & "\" & mIniFileName

        Else
            '優先順位１：全ユーザー用データパス
            If AllUserMode And MyAppCommonDataPath <> "" Then
                If My.Computer.FileSystem.FileExists(MyAppCommonDataPath & "\" & mCompanyName & "\" & mApplicationName & "\" & mIniFileName) Then
                    mMyAppDataPath = MyAppCommonDataPath
                    mAllUsersFlag = True
                End If

            End If

            mMyAppDataPath = mMyAppDataPath & "\" & mCompanyName & "\" & mApplicationName

            ' The chosen folder is created even when no ini file will be found in it.
            If Not My.Computer.FileSystem.DirectoryExists(mMyAppDataPath) Then
                My.Computer.FileSystem.CreateDirectory(mMyAppDataPath)
            End If

            ' Example: with IniFileName "app.ini", an existing per-user or all-users copy wins;
            ' otherwise the path falls back to app.ini beside the executable.
            If My.Computer.FileSystem.FileExists(mMyAppDataPath & "\" & mIniFileName) Then
                RetIniFilePath = mMyAppDataPath & "\" & mIniFileName
            Else
                RetIniFilePath = My.Application.Info.DirectoryPath & "\" & mIniFileName
            End If
        End If

        Return RetIniFilePath
    End Function

End Class
End Namespace
