Imports System.IO
Imports System.Windows.Forms
Imports Stardust
Imports Xunit

Public Class StardustTests

    ''' <summary>
    ''' Shows the dialog; once it is on screen, Fill types into it and OK is pressed.
    ''' </summary>
    Private Shared Function Accepting(Dialog As Form, Fill As Action, Optional Show As Func(Of DialogResult) = Nothing) As DialogResult
        ' Fill runs from Shown, so the controls exist and the dialog is already modal when text is
        ' typed and the accept button is pressed.
        AddHandler Dialog.Shown, Sub()
                                     Fill()
                                     Dialog.AcceptButton.PerformClick()
                                 End Sub
        ' Show lets a test open the dialog through another ShowDialog overload; by default the
        ' plain ShowDialog is used.
        Return If(Show, AddressOf Dialog.ShowDialog)()
    End Function

    Private Shared Function Field(Dialog As Form, Name As String) As Control
        ' Searches nested controls too and takes the first match, so a name that is not found
        ' throws.
        Return Dialog.Controls.Find(Name, True)(0)
    End Function

    <Fact>
    Public Sub AlbumSelectorListsLocalAlbumsAndReturnsChosenOne()
        ' StardustDir is shared module state; pointing it at a fresh temp folder keeps real albums
        ' out of the list.
        General.StardustDir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Directory.CreateDirectory(General.StardustDir & "\Albums")
        For Each Title In {"Trips", "Family"}
            Call New Welmero.Web.FeedList With {.Title = Title}.SaveList(General.StardustDir & "\Albums\" & Title & ".xml")
        Next
        ' A web album is registered first, to check that loading the selector neither lists it nor
        ' removes it.
        General.Albums("http://localhost/web") = New General.AlbumType With {.AlbumName = "http://localhost/web", .IsLocalOrWeb = General.AlbumType.LocalOrWeb.Web}
        Dim Selector As New AlbumSelector
        Dim Listed As New List(Of String)
        Assert.Equal(DialogResult.OK, Accepting(Selector, Sub()
                                                               Dim Albums = CType(Field(Selector, "ComboBox1"), ComboBox)
                                                               Listed.AddRange(Albums.Items.Cast(Of String))
                                                               ' OK before an album is chosen keeps the dialog open.
                                                               Selector.AcceptButton.PerformClick()
                                                               Albums.Text = "Trips"
                                                           End Sub))
        ' Only the two local titles are listed, and sorting them makes the check independent of
        ' file order.
        Assert.Equal({"Family", "Trips"}, Listed.OrderBy(Function(t) t))
        Assert.Equal("Trips", Selector.SelectedAlbum.AlbumName)
        Assert.Equal(General.AlbumType.LocalOrWeb.Local, Selector.SelectedAlbum.IsLocalOrWeb)
        Assert.True(General.Albums.ContainsKey("http://localhost/web"))
    End Sub

    <Fact>
    Public Sub NewAlbumGivesTypedTitleAndPath()
        Dim Dialog As New New_album
        Assert.Equal(DialogResult.OK, Accepting(Dialog, Sub()
                                                            Field(Dialog, "TextBox1").Text = "/tmp/Albums/trip.xml"
                                                            Field(Dialog, "TextBox3").Text = "Trip"
                                                        End Sub))
        Assert.Equal("/tmp/Albums/trip.xml", Dialog.SelectedAlbum)
        ' The title box keeps its text, but the dialog hands back only the path.
        Assert.Equal("Trip", Field(Dialog, "TextBox3").Text)
    End Sub

    <Fact>
    Public Sub AddWebAlbumTakesAddressWhoseHostAnswers()
        Dim Dialog As New AddWebAlbum
        Assert.Equal(DialogResult.OK, Accepting(Dialog, Sub() Field(Dialog, "TextBox1").Text = "http://localhost/"))
        Assert.Equal("http://localhost/", Dialog.SelectedAlbum)
        Dim Relative As New AddWebAlbum
        ' An address with no scheme ends the dialog with Cancel although OK was pressed, and
        ' SelectedAlbum stays Nothing.
        Assert.Equal(DialogResult.Cancel, Accepting(Relative, Sub() Field(Relative, "TextBox1").Text = "localhost"))
        Assert.Null(Relative.SelectedAlbum)
    End Sub

    <Fact>
    Public Sub InputDialogReturnsTypedText()
        Dim Dialog As New InputDialog
        ' The test sets InputText directly instead of typing, and the first argument becomes the
        ' dialog's Title, as the last assertion checks.
        Assert.Equal(DialogResult.OK, Accepting(Dialog, Sub() Dialog.InputText = "Trips", Function() Dialog.ShowDialog("Create bookmark section", "Title", "")))
        Assert.Equal("Trips", Dialog.InputText)
        Assert.Equal("Create bookmark section", Dialog.Title)
    End Sub

    <Fact>
    Public Sub ImageListGivesLocalPathOfFileAddressesOnly()
        Dim Images As New Stardust.ImageList
        Images.Add(New ImageObject(New Uri("file:///tmp/a.png")))
        Images.Add(New ImageObject(New Uri("http://localhost/b.png")))
        Assert.Equal("/tmp/a.png", Images.GetUriString(0))
        ' Only the file: address yields its local path; the http address gives Nothing.
        Assert.Null(Images.GetUriString(1))
    End Sub

End Class
