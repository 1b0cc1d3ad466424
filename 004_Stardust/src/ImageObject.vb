''' <summary>
''' An image by its address. Container is the file that a stream of the image is written to: its
''' name in StardustDir.
''' </summary>
Public Class ImageObject
    Public OriginalUri As Uri
    Public Container As String

    Public Sub New(ByVal Uri As Uri)
        OriginalUri = Uri
        Container = General.StardustDir & "\" & IO.Path.GetFileName(Uri.LocalPath)
    End Sub
End Class
