' Holds an ordered collection of Feed entries along with a list-level title, author and thumbnail.
' It loads them from an XML document that is either downloaded over HTTP(S) or read from a local
' file, and it writes them back as XML. Apart from IsReadOnly, the list members forward to the
' single _list field, which each constructor creates before anything else uses it. Loading fills
' the three header properties from the root's attributes and appends one Feed per Feed element,
' sorted by Name. SaveList writes the same properties and the list in its current order, in the
' element layout the loader reads.
Imports System.Xml.Linq
Imports System.IO
Imports System.Text
Imports System.Net

Namespace Welmero.Web
Public Class FeedList
    Implements IList(Of Feed)

    Private _AlbumTitle As String
    Private _AlbumAuthor As String
    Private _Thumbnail As String


    Public Property Title() As String
        Get
            Return _AlbumTitle
        End Get
        Set(ByVal value As String)
            _AlbumTitle = value
        End Set
    End Property

    Public Property Author() As String
        Get
            Return _AlbumAuthor
        End Get
        Set(ByVal value As String)
            _AlbumAuthor = value
        End Set
    End Property

    Public Property Thumbnail() As String
        Get
            Return _Thumbnail
        End Get
        Set(ByVal value As String)
            _Thumbnail = value
        End Set
    End Property


#Region "IList(Of Feed) Members"


    ''' <summary>
    ''' Public and used by every list member; it is Nothing until a constructor runs, and outside
    ''' code can change or replace it directly.
    ''' </summary>
    Public _list As List(Of Feed)

    Public Sub Add(ByVal item As Feed) Implements System.Collections.Generic.ICollection(Of Feed).Add
        _list.Add(item)
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of Feed).Clear
        _list.Clear()
    End Sub

    Public Function Contains(ByVal item As Feed) As Boolean Implements System.Collections.Generic.ICollection(Of Feed).Contains
        Return _list.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As Feed, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of Feed).CopyTo
        _list.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of Feed).Count
        Get
            Return _list.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of Feed).IsReadOnly
        Get

        End Get
    End Property

    Public Function Remove(ByVal item As Feed) As Boolean Implements System.Collections.Generic.ICollection(Of Feed).Remove
        Return _list.Remove(item)
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Feed) Implements System.Collections.Generic.IEnumerable(Of Feed).GetEnumerator
        Return _list.GetEnumerator
    End Function

    Public Function IndexOf(ByVal item As Feed) As Integer Implements System.Collections.Generic.IList(Of Feed).IndexOf
        Return _list.IndexOf(item)

    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As Feed) Implements System.Collections.Generic.IList(Of Feed).Insert
        _list.Insert(index, item)
    End Sub

    ''' <summary>
    ''' The index must be 0 to Count - 1 for both get and set, or List(Of T) throws
    ''' ArgumentOutOfRangeException; set replaces an entry rather than inserting one.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As Feed Implements System.Collections.Generic.IList(Of Feed).Item
        Get
            Return _list.Item(index)
        End Get
        Set(ByVal value As Feed)
            _list.Item(index) = value
        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of Feed).RemoveAt
        _list.RemoveAt(index)
    End Sub

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _list.GetEnumerator
    End Function

#End Region


    ''' <summary>
    ''' Source is a URL or a file path; Nothing makes StartsWith throw, and download, read or parse
    ''' failures escape the constructor.
    ''' </summary>
    Sub New(ByVal Source As String)
        _list = New List(Of Feed)

        Dim XmlContent As String = ""

        ' The prefix test is case-sensitive, so an upper-case scheme falls through to the file
        ' branch.
        If Source.StartsWith("http://") OrElse Source.StartsWith("https://") Then
            Dim webClient As System.Net.WebClient = New System.Net.WebClient
            Dim Data() As Byte
            Data = webClient.DownloadData(Source)
            ' The bytes are decoded as UTF-8 whatever encoding the XML declaration names; a leading
            ' byte order mark is dropped.
            XmlContent = (New System.Text.UTF8Encoding(True)).GetString(Data).TrimStart(ChrW(&HFEFF))
        Else
            ' StreamReader picks the encoding from a byte order mark and otherwise reads UTF-8; a
            ' relative path resolves against the current directory.
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(Source)
            XmlContent = sr.ReadToEnd
            sr.Close()
        End If


        Dim xml = XDocument.Parse(XmlContent)
        ' xml...<FeedList> matches FeedList elements at any depth, taking only their direct Feed
        ' children. Each child accessor is a sequence, whose .Value later gives the first match's
        ' text, or Nothing when the element is absent. Order By uses the default string comparison
        ' on Name, so feeds named "b" then "a" in the file load as a, b.
        Dim xmlFeedList = From item In xml...<FeedList>.<Feed> _
                        Select Name = item.@Name, _
                               Header = item.<Header>, _
                               Text = item.<Text>, _
                               Image = item.<Image>, _
                               RedirectTo = item.<RedirectTo>, _
                               Author = item.<Author>, _
                               AdditionalInfo = item.<AdditionalInfo> _
                        Order By Name

        ' xml.<FeedList> looks only at the root element, so a nested FeedList supplies feeds but
        ' not these values; a missing attribute yields Nothing.
        Author = xml.<FeedList>.@Author
        Title = xml.<FeedList>.@Title
        Thumbnail = xml.<FeedList>.@Thumbnail


        For Each feedItem In xmlFeedList
            Dim Feed = New Feed()
            With Feed
                .Name = feedItem.Name
                .Header = feedItem.Header.Value
                .Text = feedItem.Text.Value
                .Image = feedItem.Image.Value
                .Author = feedItem.Author.Value
                .RedirectTo = feedItem.RedirectTo.Value
                .AdditionalInfo = feedItem.AdditionalInfo.Value
            End With
            _list.Add(Feed)
        Next
    End Sub

    ''' <summary>
    ''' Leaves the list empty and Title, Author and Thumbnail as Nothing, ready for Add calls before
    ''' SaveList.
    ''' </summary>
    Sub New()
        _list = New List(Of Feed)
    End Sub


    ''' <summary>
    ''' An embedded attribute value of Nothing leaves that attribute off FeedList. RedirectTo,
    ''' AdditionalInfo or Author set to Nothing becomes an empty element, which loads back as an
    ''' empty string rather than Nothing.
    ''' </summary>
    Public Sub SaveList(ByVal File As String)

        ' Entries are written in current list order. Header, Text and Image go in CDATA so markup
        ' in them stays text; a value that is Nothing is written empty.
        Dim xml = <?xml version="1.0" encoding="utf-8"?>
                  <!-- Generated by PelveNor -->
                  <FeedList Title=<%= Title %> Author=<%= Author %> Thumbnail=<%= Thumbnail %>>
                      <%= From item In Me Select <Feed Name=<%= item.Name %>>
                                                     <Header><%= New XCData(If(item.Header, "")) %></Header>
                                                     <Text><%= New XCData(If(item.Text, "")) %></Text>
                                                     <Image><%= New XCData(If(item.Image, "")) %></Image>
                                                     <RedirectTo><%= item.RedirectTo %></RedirectTo>
                                                     <AdditionalInfo><%= item.AdditionalInfo %></AdditionalInfo>
                                                     <Author><%= item.Author %></Author>
                                                 </Feed> %>
                  </FeedList>

        ' XDocument.ToString leaves out the XML declaration, so the file begins with the comment
        ' node; StreamWriter overwrites any existing file and writes UTF-8 without a byte order
        ' mark.
        Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(File)
        sw.Write(xml.ToString)
        sw.Close()

    End Sub

End Class

End Namespace
