Imports System.Data.SQLite

''' <summary>
''' Files the tests work on: the README's example, copied into a folder of its own.
''' </summary>
Public Module TestFiles

    Public Function NewFolder() As String
        Dim vFolder As String = Path.Combine(Path.GetTempPath(), "doctooltest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(vFolder)
        Return vFolder
    End Function

    Public Function ExampleFolder() As String
        Dim vFolder As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(vFolder, "examples"))
            vFolder = Path.GetDirectoryName(vFolder.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return Path.Combine(vFolder, "examples")
    End Function

    ''' <summary>
    ''' A new folder holding the example's priroRoArrangement.ini and its two databases (the
    ''' schedule one unless withSchedule is False), made from the example's SQL text.
    ''' </summary>
    Public Function ExampleCopy(Optional withSchedule As Boolean = True) As String
        Dim vFolder As String = NewFolder()
        File.Copy(Path.Combine(ExampleFolder(), "priroRoArrangement.ini"), Path.Combine(vFolder, "priroRoArrangement.ini"))
        RunSql(Path.Combine(vFolder, "priroRoArrangement2.db"), Path.Combine(ExampleFolder(), "priroRoArrangement2.sql"))
        If withSchedule Then
            RunSql(Path.Combine(vFolder, "priroRoArrangement2Schedule.db"), Path.Combine(ExampleFolder(), "priroRoArrangement2Schedule.sql"))
        End If
        Return vFolder
    End Function

    Public Sub RunSql(dbPath As String, sqlPath As String)
        Using vConnection As New SQLiteConnection("Data Source=" & dbPath & ";Pooling=False")
            vConnection.Open()
            For Each vStatement As String In File.ReadAllText(sqlPath).Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Using vCommand As New SQLiteCommand(vStatement, vConnection)
                    vCommand.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Lets the form's thread handle its messages until done is True (30 s at most).
    ''' </summary>
    Public Sub PumpUntil(done As Func(Of Boolean))
        Dim vLimit As Date = Now.AddSeconds(30)
        While Not done() AndAlso Now < vLimit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Public Function FindControl(form As Form, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function
End Module
