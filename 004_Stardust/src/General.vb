''' <summary>
''' The program's folder and the albums it knows, shared by its windows and dialogs.
''' </summary>
Public Module General

    ''' <summary>
    ''' Albums, bookmarks and downloaded images go under this folder: Stardust in My Pictures.
    ''' </summary>
    Public StardustDir As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), "Stardust")

    ''' <summary>
    ''' Keyed by album name. Local albums are read from StardustDir\Albums; web albums stay once added.
    ''' </summary>
    Public Albums As New Dictionary(Of String, AlbumType)

    Public Class AlbumType
        Public Enum LocalOrWeb
            Local
            Web
        End Enum
        Public AlbumName As String
        Public IsLocalOrWeb As LocalOrWeb
    End Class

    ''' <summary>
    ''' Puts every album file in StardustDir\Albums into Albums as a local album named by its title.
    ''' </summary>
    Public Sub LoadAlbums()
        Dim AlbumsDir As New IO.DirectoryInfo(StardustDir + "\Albums")
        If Not AlbumsDir.Exists Then Return
        For Each AlbumFile In AlbumsDir.GetFiles()
            Dim Album As New Welmero.Web.FeedList(AlbumFile.FullName)
            Albums(Album.Title) = New AlbumType With {.AlbumName = Album.Title, .IsLocalOrWeb = AlbumType.LocalOrWeb.Local}
        Next
    End Sub

End Module
