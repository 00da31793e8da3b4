Imports DocumentToolOfeDocArrangement.BelvoRo.VB

''' <summary>
''' The rules of BelvoRo.VB that the reports rest on.
''' </summary>
Public Class LibraryTests

    <Fact>
    Public Sub DataClassKeepsOrderAndNumbersNewThreads()
        ' Keys keep the order in which they were first added. Adding "First" again replaces its
        ' value without moving it, and CreateThread on an existing key returns that same thread.
        Dim vData As New DataClass
        vData.AddData("a", "First")
        vData.CreateThread("2")
        vData.AddData("b", "Last")
        vData.AddData("a2", "First")
        Assert.Equal({"First", "2", "Last"}, vData.Key.ToArray())
        Assert.Equal("a2", vData.DataValue("First"))
        Assert.Same(vData.Thread("2"), vData.CreateThread("2"))
        ' An empty key takes the next number not in use.
        vData.CreateThread("").AddData("x", "Name")
        vData.CreateThread("")
        Assert.Equal({"First", "2", "Last", "1", "3"}, vData.Key.ToArray())
        ' DataValue gives "" both for a thread key and for an absent key. Thread gives Nothing for
        ' a value key.
        Assert.Equal("", vData.DataValue("2"))
        Assert.Equal("", vData.DataValue("Missing"))
        Assert.Null(vData.Thread("Last"))
    End Sub

    <Fact>
    Public Sub TreeDbKeepsOrderTypesAndPaths()
        Dim vPath As String = Path.Combine(NewFolder(), "tree.db")
        Dim vDb As New TreeDBClass(vPath, 1000)
        vDb.CreateThread("Home").CreateThread("HomeType").CreateThread("cbo").AddData("1000", "SelectedValue")
        vDb.Thread("Home").AddData("Node", "ThreadType")
        vDb.Thread("Home").CreateThread("\setting\").AddData("設定", "Text")
        vDb.Thread("Home").CreateThread("").AddData("auto", "Text")
        vDb.Disconnect()

        ' The db is reopened so that the checks below read what was written to the file.
        vDb = New TreeDBClass(vPath, 1000)
        Dim vHome As TreeDBClass = vDb.Thread("Home")
        ' Keys come in the order they were added, a "\" in a key doubled.
        Assert.Equal({"HomeType", "ThreadType", "\\setting\\", "1"}, vHome.Keys().ToArray())
        Assert.Equal(TreeDBClass.eDataType.Thread, vHome.DataType("HomeType"))
        Assert.Equal(TreeDBClass.eDataType.Value, vHome.DataType("ThreadType"))
        Assert.Equal("設定", vHome.Thread("\setting\").DataValue("Text"))
        Assert.Equal("1000", vDb.ThreadOfPath("\Home\HomeType\cbo\").DataValue("SelectedValue"))
        ' In a path, parts are split by a single "\" and a "\" inside a name is written as "\\".
        ' That gives "\Home\\\setting\\\" for the thread "\setting\" under Home.
        Assert.True(vDb.ExistsOfPath("\Home\\\setting\\\"))
        Assert.True(vHome.ExistsOfPath("\HomeType\cbo\"))
        Assert.False(vDb.ExistsOfPath("\Home\Other\"))
        Assert.Null(vHome.Thread("Other"))
        Assert.Null(vHome.Thread("ThreadType"))
        Assert.Equal("", vHome.DataValue("Other"))
        ' ThreadOfPath on a path that does not exist gives an empty thread, not Nothing.
        Assert.Empty(vDb.ThreadOfPath("\Home\Other\").Keys())
        ' CustomSelect runs SQL on the TreeData table and returns each row's columns in the order
        ' named. itempath is the thread's path, ending in "\".
        Dim vRows = vDb.CustomSelect("SELECT itempath, itemvalue FROM TreeData WHERE itemkey = 'SelectedValue'", New List(Of String) From {"itempath", "itemvalue"})
        Assert.Equal({"\Home\HomeType\cbo\", "1000"}, vRows.Single())
        vDb.Disconnect()
    End Sub

    <Fact>
    Public Sub SectionFileRoundTripKeepsOtherSections()
        Dim vFile As String = Path.Combine(NewFolder(), "set.ini")
        Dim vSave As New DataSaveLoadClass
        Dim vOther As New DataClass
        vOther.AddData("keep", "Value")
        vSave.Save(vOther, vFile, "Other")

        Dim vData As New DataClass
        vData.CreateThread("\setting\").AddData("表示", "Text")
        vData.CreateThread("Empty")
        vData.CreateThread("グローバルデータ").AddData("1行目" & vbCrLf & "2行目 100%", "a=b")
        ' Saving ProcSet twice replaces its section. Only two section headers remain at the end,
        ' and the Other section is left untouched.
        vSave.Save(vData, vFile, "ProcSet")
        vData.AddData("more", "Added")
        vSave.Save(vData, vFile, "ProcSet")

        Dim vLoaded As New DataClass
        vSave.Load(vLoaded, vFile, "ProcSet")
        ' Equal save strings show that the whole structure survives the round trip. That includes
        ' the CRLF and "%" in a value, "=" in a key, and an empty thread.
        Assert.Equal(vSave.GetSaveString(vData, ""), vSave.GetSaveString(vLoaded, ""))
        Assert.Equal("1行目" & vbCrLf & "2行目 100%", vLoaded.Thread("グローバルデータ").DataValue("a=b"))
        Assert.Equal("表示", vLoaded.Thread("\setting\").DataValue("Text"))
        Assert.Empty(vLoaded.Thread("Empty").Key)
        Dim vKept As New DataClass
        vSave.Load(vKept, vFile, "Other")
        Assert.Equal("keep", vKept.DataValue("Value"))
        Assert.Equal(2, File.ReadAllLines(vFile).Count(Function(l) l.StartsWith("[")))
    End Sub

    ''' <summary>
    ''' Parses the template through the tokenizer, lets the caller fill the parser's Data, then
    ''' renders Entry into a string.
    ''' </summary>
    Private Shared Function Fill(template As String, setData As Action(Of DataClass)) As String
        Dim vParse As New ParseOfHtmlTemplateClass(New StringTokenizerOfHtmlTemplateClass(template))
        setData(vParse.Data)
        Using vWriter As New StringWriter
            vParse.Entry(vWriter)
            Return vWriter.ToString()
        End Using
    End Function

    <Fact>
    Public Sub TemplateLoopsConditionsAndTrees()
        ' Values are HTML-escaped. #each visits only threads, so Skipped is ignored, and Title
        ' inside the loop falls back to the outer data. #recurse renders the same body again for
        ' the nested Tree. #values lists each key=value pair. #if None, an empty thread, and
        ' Missing both write nothing.
        Dim vText As String = Fill("{{Title}}|{{#each List}}[{{Name}}{{#if On}}+{{#else}}-{{/if}}{{#if Kind=A}}A{{/if}}{{Title}}]{{/each}}|" &
                                   "{{#each Tree}}({{Name}}{{#recurse}}){{/each}}|{{#each List}}{{#values}}{{@key}}={{@value}};{{/values}}{{/each}}|{{#if None}}x{{/if}}{{Missing}}",
            Sub(d)
                d.AddData("<T&>", "Title")
                With d.CreateThread("List")
                    With .CreateThread("")
                        .AddData("one", "Name")
                        .AddData("True", "On")
                        .AddData("A", "Kind")
                    End With
                    With .CreateThread("")
                        .AddData("two", "Name")
                        .AddData("False", "On")
                    End With
                    .AddData("not a thread", "Skipped")
                End With
                With d.CreateThread("Tree").CreateThread("")
                    .AddData("root", "Name")
                    .CreateThread("Tree").CreateThread("").AddData("leaf", "Name")
                End With
                d.CreateThread("None")
            End Sub)
        Assert.Equal("&lt;T&amp;&gt;|[one+A&lt;T&amp;&gt;][two-&lt;T&amp;&gt;]|(root(leaf))|Name=one;On=True;Kind=A;Name=two;On=False;|", vText)
    End Sub

    <Fact>
    Public Sub TemplateRefusesUnbalancedTags()
        ' The FormatException is thrown while the parser is constructed: for an unclosed #each,
        ' for a close tag of the wrong kind, and for #recurse outside any #each.
        Assert.Throws(Of FormatException)(Function() New ParseOfHtmlTemplateClass(New StringTokenizerOfHtmlTemplateClass("{{#each A}}x")))
        Assert.Throws(Of FormatException)(Function() New ParseOfHtmlTemplateClass(New StringTokenizerOfHtmlTemplateClass("{{#if A}}x{{/each}}")))
        Assert.Throws(Of FormatException)(Function() New ParseOfHtmlTemplateClass(New StringTokenizerOfHtmlTemplateClass("{{#recurse}}")))
    End Sub
End Class
