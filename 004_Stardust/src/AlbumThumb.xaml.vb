' Displays one album's thumbnail. The name also becomes the tooltip, the thumbnail is read and
' written straight through ThumbImage.Source, and Source only stores the album path.
Imports System.Windows.Media.Imaging

Partial Public Class AlbumThumb
    Private _AlbumSource As String
    Private _Thumb As BitmapSource
    Private _AlbumName As String

    Public Property AlbumName() As String
        Get
            Return _AlbumName
        End Get
        Set(ByVal Value As String)
            _AlbumName = Value
            Me.ToolTip = AlbumName
        End Set
    End Property

    Public Property Thumbnail() As BitmapSource
        Get
            Return ThumbImage.Source
        End Get
        Set(ByVal Value As BitmapSource)
            ThumbImage.Source = Value
        End Set
    End Property

    Public Property Source() As String
        Get
            Return _AlbumSource
        End Get
        Set(ByVal Value As String)
            _AlbumSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads an image from src, which must be an absolute URI or New Uri throws. A size of zero
    ''' leaves that dimension at full size, and setting just one keeps the aspect ratio.
    ''' </summary>
    Private Function ConvertImage(ByVal src As String, Optional ByVal PixelHeight As Integer = 0, Optional ByVal PixelWidth As Integer = 0) As BitmapImage
        Dim b As New BitmapImage
        ' UriSource and the decode sizes only take effect when set between BeginInit and EndInit.
        b.BeginInit()
        b.UriSource = New Uri(src)
        If PixelHeight > 0 Then
            b.DecodePixelHeight = PixelHeight
        End If
        If PixelWidth > 0 Then
            b.DecodePixelWidth = PixelWidth
        End If
        b.EndInit()
        Return b
    End Function

    Private Sub MainGrid_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
