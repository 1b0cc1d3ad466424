Public Class AddWebAlbum
    Public SelectedAlbum As String
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Text that is not an absolute address makes this constructor throw before any ping.
            Dim uri As New System.Uri(TextBox1.Text)
            ' Only a host that answers sets OK and SelectedAlbum; otherwise, and for an address
            ' that is not absolute or a host that is not known, the dialog closes as Cancel with
            ' SelectedAlbum left Nothing.
            If My.Computer.Network.Ping(uri) Then
                DialogResult = Windows.Forms.DialogResult.OK
                SelectedAlbum = TextBox1.Text
            End If
        Catch ex As Exception
        End Try
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
