Imports System.IO
Imports PelveNor
Imports PelveNor.Packaging
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PelveNorTests

    ''' <summary>
    ''' Each call makes a new, randomly named temp folder, so tests never share script, package or
    ''' settings files.
    ''' </summary>
    Private Shared Function NewFolder() As DirectoryInfo
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    End Function

    ''' <summary>
    ''' Writes test.cf with one reference named lib with a backslash-rooted path, and script
    ''' information whose image path is also backslash-rooted; the tests expect both paths resolved
    ''' against this folder.
    ''' </summary>
    Private Shared Function WriteScript(Folder As DirectoryInfo, Code As String, Optional Language As String = "IronPython") As FileInfo
        Dim File = Path.Combine(Folder.FullName, "test.cf")
        Dim Doc = <Script Language=<%= Language %>>
                      <References><Reference Name="lib">\lib\a.dll</Reference></References>
                      <Code><%= Code %></Code>
                      <ScriptInformation>
                          <Author>Ana</Author>
                          <Licence>MIT</Licence>
                          <HomePage>http://localhost/home</HomePage>
                          <ImageUri>\img.png</ImageUri>
                      </ScriptInformation>
                  </Script>
        Doc.Save(File)
        Return New FileInfo(File)
    End Function

    ''' <summary>
    ''' Puts greeting = "hello" into the context and returns what Execute yields for MainFunction,
    ''' which the tests use as the name of the variable to read back.
    ''' </summary>
    Private Shared Function Run(Script As Script, MainFunction As String) As Object
        Dim Context As New ScriptContext With {.MainFunction = MainFunction}
        Context.Vars.Add("greeting", "hello")
        Return Script.Execute(Context)
    End Function

    <Fact>
    Public Sub ScriptReturnsMainFunctionFromContextAndReference()
        Dim Folder = NewFolder()
        Dim Script As New Script(WriteScript(Folder, "result = greeting + ' ' + lib"))
        Assert.Equal(Script.Languages.IronPython, Script.Language)
        ' The reference becomes a variable named lib whose value is the folder plus \lib\a.dll, so
        ' the result is hello, a space and that full path.
        Assert.Equal("hello " & Folder.FullName & "\lib\a.dll", Run(Script, "result"))
        Dim Native As New Script(WriteScript(Folder, "x = 1", "WelmeroScript"))
        Assert.Equal(Script.Languages.WelmeroScript, Native.Language)
        ' The WelmeroScript file is not run here; its Code text is only read back unchanged.
        Assert.Equal("x = 1", Native.Code)
    End Sub

    <Fact>
    Public Sub ScriptReportsDeletedVariableAndError()
        Dim Folder = NewFolder()
        ' Neither case throws: deleting the variable that is read gives the text Variable removed,
        ' and a Python error gives its message.
        Assert.Equal("Variable removed", Run(New Script(WriteScript(Folder, "del greeting")), "greeting"))
        Assert.Equal("bad value", Run(New Script(WriteScript(Folder, "raise ValueError('bad value')")), "greeting"))
    End Sub

    <Fact>
    Public Sub ScriptRunsOnCallersEngine()
        Dim Engine = IronPython.Hosting.Python.CreateEngine()
        Dim Script As New Script(WriteScript(NewFolder(), "result = greeting.upper()"), Engine)
        ' The script keeps the engine passed in rather than creating its own.
        Assert.Same(Engine, Script.ScriptEngine)
        Assert.Equal("HELLO", Run(Script, "result"))
    End Sub

    <Fact>
    Public Sub ScriptInformationResolvesImageAgainstScriptFolder()
        Dim Folder = NewFolder()
        Dim Info = New Script(WriteScript(Folder, "")).ScriptInformation
        Assert.Equal("Ana", Info.Author)
        Assert.Equal("MIT", Info.Licence)
        Assert.Equal("http://localhost/home", Info.HomePage.OriginalString)
        ' No HelpUri element was written, so it stays Nothing.
        Assert.Null(Info.HelpUri)
        ' The image path is appended to the folder's full name, giving the folder followed by
        ' \img.png.
        Assert.Equal(Folder.FullName & "\img.png", Info.ImageUri.OriginalString)
    End Sub

    <Fact>
    Public Sub SettingsSaveWhatItemsChange()
        Dim File = Path.Combine(NewFolder().FullName, "settings.xml")
        Call <Settings><Setting Key="b">2</Setting><Setting Key="a">1</Setting></Settings>.Save(File)
        Dim Loaded As New Settings(New FileInfo(File))
        Loaded.Items("a") = "one"
        Loaded.Items.Add("c", "3")
        Loaded.Save()
        Dim Again As New Settings(New FileInfo(File))
        ' The file listed b before a, yet the reloaded keys run a, b, c, so keys come back in
        ' sorted order.
        Assert.Equal({"a", "b", "c"}, Again.Items.Keys)
        Assert.Equal({"one", "2", "3"}, Again.Items.Values)
        ' Settings prints as the XML document held in Data.
        Assert.Equal(Again.ToString, CType(Again.Data, XDocument).ToString)
    End Sub

    <Fact>
    Public Sub ConsoleWritesAndReadsWithEvents()
        Dim Output As New StringWriter
        ' Console is process-wide, so both streams are swapped here and restored in Finally, while
        ' the assembly attribute keeps other tests from running in parallel.
        Dim OldOut = Console.Out, OldIn = Console.In
        Console.SetOut(Output)
        Console.SetIn(New StringReader("typed" & vbLf))
        Try
            Dim Cf As New WelmeroConsole
            Dim Written As Object = Nothing, Taken As String = Nothing
            AddHandler Cf.WrittenConsole, Sub(e) Written = e
            AddHandler Cf.TakenConsole, Sub(Text) Taken = Text
            Cf.Write(42)
            Assert.Equal("typed", Cf.Read())
            Assert.Equal(42, Written)
            Assert.Equal("typed", Taken)
            ' Write prints the value after the prompt cf >, and Read writes the prompt cf?>
            ' followed by a line break; the typed text itself is not echoed to the output.
            Assert.Equal("cf >42" & Environment.NewLine & "cf?>" & Environment.NewLine, Output.ToString)
        Finally
            Console.SetOut(OldOut)
            Console.SetIn(OldIn)
        End Try
    End Sub

    <Fact>
    Public Sub PackageHoldsScriptAndStorage()
        Dim Folder = NewFolder()
        Dim Script = WriteScript(Folder, "x = 1")
        ' A folder named after the script file plus .storage is packed along with the script and
        ' restored beside it.
        Directory.CreateDirectory(Script.FullName & ".storage")
        File.WriteAllText(Path.Combine(Script.FullName & ".storage", "data.txt"), "stored")
        Dim Package = Path.Combine(Folder.FullName, "test.zip")
        Script.CreatePackage(Package)
        Dim Output = Path.Combine(Folder.FullName, "out")
        Call New FileInfo(Package).Unpackage(Output)
        Assert.Equal(File.ReadAllText(Script.FullName), File.ReadAllText(Path.Combine(Output, "test.cf")))
        Assert.Equal("stored", File.ReadAllText(Path.Combine(Output, "test.cf.storage", "data.txt")))
    End Sub

    Private Shared Function ZipOf(Folder As DirectoryInfo, EntryName As String) As FileInfo
        Dim Package = Path.Combine(Folder.FullName, Path.GetRandomFileName())
        Using Zip = IO.Compression.ZipFile.Open(Package, IO.Compression.ZipArchiveMode.Create)
            Using Writer As New StreamWriter(Zip.CreateEntry(EntryName).Open())
                Writer.Write("x = 1")
            End Using
        End Using
        Return New FileInfo(Package)
    End Function

    <Fact>
    Public Sub UnpackageRefusesPackageWithoutScriptOrOutsideEntry()
        Dim Folder = NewFolder()
        Dim Output = Path.Combine(Folder.FullName, "out")
        ' Each zip holds one entry: one has no .cf script, and the other has a name that climbs
        ' out of the output folder.
        Dim NoScript = ZipOf(Folder, "notes.txt"), Outside = ZipOf(Folder, "../evil.cf")
        Assert.Throws(Of Exceptions.NoScriptFileFound)(Sub() NoScript.Unpackage(Output))
        Assert.Throws(Of IOException)(Sub() Outside.Unpackage(Output))
        ' The climbing entry must not have been written to the folder above out.
        Assert.False(File.Exists(Path.Combine(Folder.FullName, "evil.cf")))
    End Sub

End Class
