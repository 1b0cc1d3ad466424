''' <summary>
''' The main window: one button for each of the program's windows and dialogs.
''' </summary>
Partial Public Class Window1

    ''' <summary>
    ''' Closing the bookmarks window only hides it, so the one instance is shown again each time.
    ''' </summary>
    Private Bookmarks As New BookmarkManager

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button1.Click
        Dim Manager As New AlbumManager
        Manager.Show()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button2.Click
        Bookmarks.Show()
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button3.Click
        Dim Selector As New AlbumSelector
        If Selector.ShowDialog = Windows.Forms.DialogResult.OK Then Title = "Stardust - " & Selector.SelectedAlbum.AlbumName
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button4.Click
        Dim WebAlbum As New AddWebAlbum
        If WebAlbum.ShowDialog = Windows.Forms.DialogResult.OK Then
            General.Albums(WebAlbum.SelectedAlbum) = New General.AlbumType With {.AlbumName = WebAlbum.SelectedAlbum, .IsLocalOrWeb = General.AlbumType.LocalOrWeb.Web}
        End If
    End Sub

End Class
