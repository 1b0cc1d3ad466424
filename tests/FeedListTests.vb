Imports System.IO
Imports System.Net
Imports Welmero.Web
Imports Xunit

Public Class FeedListTests

    ''' <summary>
    ''' Feed b comes before feed a, only b has the optional elements, and a's text holds escaped
    ''' markup, so loading must sort the entries, decode the text and tolerate missing elements.
    ''' </summary>
    Private Const Document As String =
        "<FeedList Title=""Trips"" Author=""Ana"" Thumbnail=""t.png"">" &
        "<Feed Name=""b""><Header>B</Header><Text>second</Text><Image>b.png</Image><Author>Luis</Author>" &
        "<RedirectTo>r</RedirectTo><AdditionalInfo>i</AdditionalInfo></Feed>" &
        "<Feed Name=""a""><Header>A</Header><Text>first &lt;b&gt;</Text></Feed>" &
        "</FeedList>"

    Private Shared Sub AssertTrips(List As FeedList)
        Assert.Equal("Trips", List.Title)
        Assert.Equal("Ana", List.Author)
        Assert.Equal("t.png", List.Thumbnail)
        ' Index 0 is feed a although the document lists b first, so entries come back ordered by
        ' Name.
        Assert.Equal({"a", "b"}, List.Select(Function(f) f.Name))
        Assert.Equal("first <b>", List(0).Text)
        Assert.Equal("B", List(1).Header)
        Assert.Equal("b.png", List(1).Image)
    End Sub

    <Fact>
    Public Sub LoadsFileSortedByNameAndSavesIt()
        Dim File = Path.GetTempFileName()
        IO.File.WriteAllText(File, Document)
        Dim List As New FeedList(File)
        AssertTrips(List)
        Assert.Equal("Luis", List(1).Author)
        ' Saving over the source file and reloading must keep every field, including those that
        ' only feed b carries.
        List.SaveList(File)
        Dim Saved As New FeedList(File)
        AssertTrips(Saved)
        Assert.Equal({"Luis", "r", "i"}, {Saved(1).Author, Saved(1).RedirectTo, Saved(1).AdditionalInfo})
    End Sub

    <Fact>
    Public Sub LoadsFromHttpAddress()
        Dim Port = New Random().Next(20000, 40000)
        Dim Address = $"http://localhost:{Port}/"
        Using Listener As New HttpListener
            Listener.Prefixes.Add(Address)
            Listener.Start()
            Dim Serve = Threading.Tasks.Task.Run(
                Sub()
                    Dim Context = Listener.GetContext()
                    ' A UTF-8 byte order mark is sent ahead of the document, so the loader must
                    ' accept one when it reads from the network.
                    Dim Bytes = Text.Encoding.UTF8.GetPreamble().Concat(Text.Encoding.UTF8.GetBytes(Document)).ToArray()
                    Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                    Context.Response.Close()
                End Sub)
            AssertTrips(New FeedList(Address & "trips.xml"))
            ' Waiting lets any exception thrown while serving the single request reach the test.
            Serve.Wait()
        End Using
        ' By now the listener is disposed, so an https request to the same port fails with
        ' WebException.
        Assert.Throws(Of WebException)(Function() New FeedList("https://localhost:" & Port & "/trips.xml"))
    End Sub

End Class
