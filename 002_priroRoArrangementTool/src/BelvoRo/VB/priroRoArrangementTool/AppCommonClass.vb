' Works out where the application's settings databases and working folders live, and manages files
' in them. SetIniFile fills an AppIniFileClass with two database paths, opens a TreeDBClass on
' each and hands both back through ByRef. The temp-folder helpers place folders beside the
' settings file, named after TempFolderName members.
Namespace BelvoRo.VB.priroRoArrangementTool

    Public Class AppCommonClass

        Private Shared mAppName As String = "priroRoArrangementTool"

        ''' <summary>
        ''' Two databases are set up, named from mAppName with ".db" and "Info.db". Each path first
        ''' comes from GetIniFilePathForOpen and is then replaced by IniFilePathForSave, so the
        ''' TreeDBClass opens the save path.
        ''' </summary>
        Public Shared Sub SetIniFile(aIni As AppIniFileClass,
                                     ByRef aConfig As TreeDBClass, ByRef aConfigInfo As TreeDBClass)

            Dim lIniFilePathClass As New IniFilePathClass
            With lIniFilePathClass
                .CompanyName = "BelvoRo"
                .ApplicationName = mAppName
                .IniFileName = mAppName + ".db"
                aIni.ProcIniFileName = .GetIniFilePathForOpen(False)
            End With

            aIni.ProcIniFileName = lIniFilePathClass.IniFilePathForSave
            aConfig = New TreeDBClass(aIni.ProcIniFileName, 256)

            With lIniFilePathClass
                .IniFileName = mAppName + "Info.db"
                aIni.InfoIniFileName = .GetIniFilePathForOpen(False)
            End With

            aIni.InfoIniFileName = lIniFilePathClass.IniFilePathForSave
            aConfigInfo = New TreeDBClass(aIni.InfoIniFileName, 256)

        End Sub

        Public Shared Sub DeleteFileInFolder(ByVal aFolderPath As String, ByVal aFileName As String)
            Dim lFileSystemClass As New FileSystemClass
            Dim lDataClass As DataClass = lFileSystemClass.GetFiles(aFolderPath, aFileName)
            ' Each entry's ファイルパス value is passed to FileSystemClass.DeleteFile; an empty match
            ' list deletes nothing.
            For Each lKey As String In lDataClass.Key
                FileSystemClass.DeleteFile(lDataClass(lKey).DataValue([Declare].[データ項目].ファイルパス), 5)
            Next
        End Sub

        Private Shared Function GetTempFolderPath(ByVal aFolderName As TempFolderName, ByVal aIniFilePath As String) As String

            Dim lProcess As Process = Process.GetCurrentProcess()

            Dim lSubFolder As String = ""
            ' All names except schedule, docuworks_class and cancel_state get the process id
            ' appended. Each running process therefore has its own copy of those folders, while
            ' the three are shared.
            If Not (aFolderName = TempFolderName.schedule OrElse aFolderName = TempFolderName.docuworks_class OrElse aFolderName = TempFolderName.cancel_state) Then
                lSubFolder = "_" + lProcess.Id.ToString
            End If

            ' For example, settings at D:\work\app.db with filelist and process 1234 give
            ' D:\work\temp\filelist_1234.
            Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(aIniFilePath) + "\temp\", aFolderName.ToString & lSubFolder)

        End Function

        Public Shared Function CreateTempFolderInAllusers(ByVal aFolderName As TempFolderName, ByVal aPath As String) As String
            ' CreateDirectory also creates the temp folder if it is missing, and an existing
            ' folder is reused as it is.
            Dim lPath As String = GetTempFolderPath(aFolderName, aPath)
            If Not System.IO.Directory.Exists(lPath) Then
                System.IO.Directory.CreateDirectory(lPath)
            End If
            Return lPath
        End Function

        ''' <summary>
        ''' Member names become folder names through ToString, so renaming a member changes the
        ''' folder used on disk.
        ''' </summary>
        Public Enum TempFolderName
            cancel_state
            filelist
            tiff_split
            marge_xdw
            convert_xdw_group
            docuworks_class
            bmp
            pdf
            schedule
        End Enum

    End Class

End Namespace
