' Creates an empty album file. It makes sure an Albums folder exists under General.StardustDir and
' shows the New_album dialog. On OK, it writes a FeedList XML root holding the entered title, the
' current user as author and a fixed thumbnail path.
Imports System.IO
Imports System.Xml

Public Class AlbumManager

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Dim NewAlbum As New New_album
        Dim DirInfo As New DirectoryInfo(General.StardustDir + "\Albums")
        If Not DirInfo.Exists Then
            DirInfo.Create()
        End If

        If NewAlbum.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                Dim fi As New FileInfo(NewAlbum.SelectedAlbum)
                ' Only a file placed directly in the Albums folder is written; other paths are
                ' skipped without any message.
                If fi.Directory.FullName = DirInfo.FullName Then
                    If Not DirInfo.Exists Then
                        DirInfo.Create()
                    End If

                    Dim doc As XDocument = <?xml version="1.0" encoding="utf-8"?>
                                           <FeedList Title=<%= NewAlbum.TextBox3.Text %> Author=<%= My.User.Name %> Thumbnail="\Resources\albumthumb.png"></FeedList>
                    Dim sw As New System.IO.StreamWriter(fi.FullName)
                    sw.Write(doc.ToString)
                    sw.Close()
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End If
    End Sub
End Class
