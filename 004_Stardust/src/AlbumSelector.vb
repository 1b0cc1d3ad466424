Public Class AlbumSelector
    Public SelectedAlbum As General.AlbumType = Nothing
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The combo text is the key into General.Albums, so each listed entry must match a key
        ' exactly; text that matches none keeps the dialog open.
        If Not General.Albums.ContainsKey(ComboBox1.Text) Then Return
        SelectedAlbum = General.Albums.Item(ComboBox1.Text)
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub AlbumSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        General.LoadAlbums()
        For Each album As General.AlbumType In General.Albums.Values
            ' Only local albums are offered here; web albums never appear in the list.
            If album.IsLocalOrWeb = General.AlbumType.LocalOrWeb.Local Then
                ComboBox1.Items.Add(album.AlbumName)
            End If
        Next
    End Sub
End Class
