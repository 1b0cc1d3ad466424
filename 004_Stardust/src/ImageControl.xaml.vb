' Shows a small preview of an image in Image1, and shows Rectangle1 while the mouse is over the
' grid. Each constructor chooses a source for the preview. A file path is decoded later by the
' dispatcher at Background priority. A stream is first copied into the file named by the image
' object's Container and then loaded from that file. A URI is shown at once and is also downloaded
' into General.StardustDir. Both ConvertImage overloads build the BitmapImage that the other paths
' fall back to, and ReadWriteStream does the copying for the stream path.
Imports System.ComponentModel
Imports PelveNor
Imports Stardust.My
Imports System.Windows
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls.Image
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Net

Public Class ImageControl

#Region "Procedures"
    ''' <summary>
    ''' Builds a BitmapImage between BeginInit and EndInit. A height or width of zero or less leaves
    ''' that decode size unset. Callers pass 50 and 50, so the picture is decoded to exactly 50 by
    ''' 50 pixels whatever its aspect ratio. New Uri(src) is given no UriKind, so src must be an
    ''' absolute path or URI; a relative one throws.
    ''' </summary>
    Private Function ConvertImage(ByVal src As String, ByVal PixelHeight As Integer, ByVal PixelWidth As Integer) As BitmapImage
        ConvertImage = New BitmapImage
        ConvertImage.BeginInit()
        ConvertImage.UriSource = New Uri(src)
        If PixelHeight > 0 Then
            ConvertImage.DecodePixelHeight = PixelHeight
        End If
        If PixelWidth > 0 Then
            ConvertImage.DecodePixelWidth = PixelWidth
        End If
        ConvertImage.EndInit()
    End Function
    ''' <summary>
    ''' Decodes from an already open stream instead of a path, with the same rule for non-positive
    ''' sizes; this method does not close the stream.
    ''' </summary>
    Private Function ConvertImage(ByVal src As Stream, ByVal PixelHeight As Integer, ByVal PixelWidth As Integer) As BitmapImage
        ConvertImage = New BitmapImage
        ConvertImage.BeginInit()
        ConvertImage.StreamSource = src
        If PixelHeight > 0 Then
            ConvertImage.DecodePixelHeight = PixelHeight
        End If
        If PixelWidth > 0 Then
            ConvertImage.DecodePixelWidth = PixelWidth
        End If
        ConvertImage.EndInit()
    End Function
    Public Sub WriteImage(ByVal ipStream As Stream, ByVal opFile As String)

    End Sub
#End Region

    Public Delegate Sub ImageUpdater_String(ByVal Source As Object)
    Public Delegate Sub ImageUpdater_Stream(ByVal Source As Stream, ByVal Image As String)
    Public Delegate Sub ImageDownloader(ByVal Source As String)
    Public Delegate Sub ImageWriter(ByVal ipStream As Stream, ByVal opFile As String)

    ''' <summary>
    ''' Uses the thumbnail embedded in the first frame when the file has one, otherwise a 50 by 50
    ''' decode of the whole file. The branch follows the file extension, so a file such as a.jpeg
    ''' falls to Case Else and is decoded directly. Any exception, including a missing file, is
    ''' caught and leaves Image1 unchanged.
    ''' </summary>
    Public Sub UpdateImage_String(ByVal Source As String)
        Try
            Dim fInfo As New FileInfo(Source)
            Select Case fInfo.Extension
                Case ".jpg"
                    ' IgnoreImageCache makes the decoder read the file again rather than reuse a
                    ' cached copy. Only the first frame's thumbnail is used.
                    Dim uriSource As New Uri(Source, UriKind.RelativeOrAbsolute)
                    Dim jpegDecoder = New JpegBitmapDecoder(uriSource, _
                      BitmapCreateOptions.IgnoreImageCache, _
                      BitmapCacheOption.None)
                    Dim thumbnail As BitmapSource = jpegDecoder.Frames(0).Thumbnail
                    If thumbnail Is Nothing Then thumbnail = ConvertImage(Source, 50, 50)
                    Image1.Source = thumbnail
                    Exit Sub
                Case ".gif"
                    Dim uriSource As New Uri(Source, UriKind.RelativeOrAbsolute)
                    Dim gifDecoder = New GifBitmapDecoder(uriSource, _
                      BitmapCreateOptions.IgnoreImageCache, _
                      BitmapCacheOption.None)
                    Dim ThumbResult As BitmapSource = Nothing
                    ' A GIF with no frames goes straight to the full decode, because indexing
                    ' Frames(0) would fail.
                    If gifDecoder.Frames.Count = 0 Then
                        ThumbResult = ConvertImage(Source, 50, 50)
                    Else
                        ThumbResult = gifDecoder.Frames(0).Thumbnail
                        If ThumbResult Is Nothing Then ThumbResult = ConvertImage(Source, 50, 50)
                    End If
                    Image1.Source = ThumbResult
                    Exit Sub
                Case ".png"
                    Dim uriSource As New Uri(Source, UriKind.RelativeOrAbsolute)
                    Dim pngDecoder = New PngBitmapDecoder(uriSource, _
                      BitmapCreateOptions.IgnoreImageCache, _
                      BitmapCacheOption.None)
                    Dim thumbnail As BitmapSource = pngDecoder.Frames(0).Thumbnail
                    If thumbnail Is Nothing Then thumbnail = ConvertImage(Source, 50, 50)
                    Image1.Source = thumbnail
                    Exit Sub
                Case ".tiff"
                    Dim uriSource As New Uri(Source, UriKind.RelativeOrAbsolute)
                    Dim tiffDecoder = New TiffBitmapDecoder(uriSource, _
                      BitmapCreateOptions.IgnoreImageCache, _
                      BitmapCacheOption.None)
                    Dim thumbnail As BitmapSource = tiffDecoder.Frames(0).Thumbnail
                    If thumbnail Is Nothing Then thumbnail = ConvertImage(Source, 50, 50)
                    Image1.Source = thumbnail
                    Exit Sub
                Case Else
                    Image1.Source = ConvertImage(Source, 50, 50)
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Overwrites or creates the file named Image with the stream's bytes, then decodes that file
    ''' by path at 90 by 90. ReadWriteStream closes both streams first, so the file is complete
    ''' before it is read. No exception is caught here.
    ''' </summary>
    Private Sub UpdateImage_Stream(ByVal Source As Stream, ByVal Image As String)
        Dim imgStream As New FileStream(Image, FileMode.Create)
        ReadWriteStream(Source, imgStream)
        Image1.Source = ConvertImage(Image, 90, 90)
    End Sub
    ''' <summary>
    ''' Queues the decode at Background priority, so the constructor returns before the file is
    ''' read.
    ''' </summary>
    Public Sub New(ByVal ImageSource As String, ByVal Image As ImageObject)
        InitializeComponent()
        Me.Dispatcher.BeginInvoke(New ImageUpdater_String(AddressOf UpdateImage_String), DispatcherPriority.Background, ImageSource)
    End Sub
    ''' <summary>
    ''' Runs synchronously: the file at Image.Container is written and decoded before the
    ''' constructor returns.
    ''' </summary>
    Public Sub New(ByVal Source As Stream, ByVal Image As ImageObject)
        InitializeComponent()
        UpdateImage_Stream(Source, Image.Container)
    End Sub
    ''' <summary>
    ''' Assigned only by the constructor below, after the Uri constructor has already run.
    ''' </summary>
    Public Base As ImageObject
    ''' <summary>
    ''' Chains to the Uri constructor, so the preview is set and the download is queued before Base
    ''' is assigned.
    ''' </summary>
    Public Sub New(ByVal Image As ImageObject)
        Me.New(Image.OriginalUri)
        Base = Image
    End Sub
    ''' <summary>
    ''' The first preview comes from the remote address itself. The queued download only saves a
    ''' file and does not change Image1.
    ''' </summary>
    Public Sub New(ByVal UriSource As Uri)
        InitializeComponent()
        Image1.Source = ConvertImage(UriSource.AbsoluteUri, 50, 50)
        Me.Dispatcher.BeginInvoke(New ImageDownloader(AddressOf DownloadImage), DispatcherPriority.Background, UriSource.AbsoluteUri)
    End Sub

    ''' <summary>
    ''' Names the saved file after the last '/'-separated segment of the address. For a source
    ''' ending in /pics/a.png, the target is StardustDir &amp; "\a.png". DownloadFileAsync returns
    ''' at once, so the catch sees only errors raised while the transfer is being started.
    ''' </summary>
    Private Sub DownloadImage(ByVal Source As String)
        Try
            Dim sources() As String = Source.Split("/"c)
            Dim FileSource As String = sources(sources.Length - 1)
            Dim StreamTarget As String = General.StardustDir & "\" & FileSource
            Dim webClient As New WebClient
            webClient.DownloadFileAsync(New Uri(Source, UriKind.RelativeOrAbsolute), StreamTarget)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies in 32-byte chunks until Read returns 0, writing only bytesRead bytes each time. For a
    ''' 70-byte stream the reads return 32, 32, 6 and then 0. Both streams are closed at the end, so
    ''' callers must not use either one afterward.
    ''' </summary>
    Private Sub ReadWriteStream(ByVal readStream As Stream, ByVal writeStream As Stream)
        Dim Length As Integer = 32
        Dim buffer(Length - 1) As Byte
        Dim bytesRead As Integer = readStream.Read(buffer, 0, Length)
        While bytesRead > 0
            writeStream.Write(buffer, 0, bytesRead)
            bytesRead = readStream.Read(buffer, 0, Length)
        End While
        readStream.Close()
        writeStream.Close()
    End Sub

    Private Sub MainGrid_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Rectangle1.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Hidden keeps the rectangle's layout space, so the grid does not reflow as the mouse moves in
    ''' and out.
    ''' </summary>
    Private Sub MainGrid_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Rectangle1.Visibility = Visibility.Hidden
    End Sub

End Class
