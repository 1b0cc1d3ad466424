''' <summary>
''' A dialog that starts its path box at the Albums folder under StardustDir and, on OK, copies
''' whatever the box then holds into SelectedAlbum before closing; Cancel closes without touching
''' SelectedAlbum.
''' </summary>
Public Class New_album
    Public SelectedAlbum As String

    Private Sub New_album_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' AlbumManager writes the album only when its file sits directly in this folder.
        TextBox1.Text = General.StardustDir & "\Albums\"
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        SelectedAlbum = TextBox1.Text
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
