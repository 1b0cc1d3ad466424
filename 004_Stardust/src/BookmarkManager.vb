''' <summary>
''' Keeps bookmark sections, each stored as an XML file whose ImageList root has a Title attribute
''' and Image elements holding image URIs. Show scans the bookmarks folder, maps each title to its
''' file path in bSections, and lists the titles in ListBox1. Picking a title loads that file into
''' CurSection and ListBox2. Removing an image rewrites the selected file from CurSection, and
''' creating or removing a section writes or deletes a file and raises ListUpdated with the map.
''' Closing only hides the window, so Show can reuse it.
''' </summary>
Class BookmarkManager

  Public bSections As New Dictionary(Of String, String)

  Dim CurSection As New List(Of ImageObject)
  Dim CurTitle As String

  Private Sub UpdateSection(Items As List(Of ImageObject))
    Dim Doc = <?xml version="1.0" encoding="utf-8"?>
              <ImageList Title=<%= CurTitle %>>
                <%= From it In Items Select <Image><%= it.OriginalUri %></Image> %>
              </ImageList>
    ' The path comes from the current ListBox1 selection, so this assumes that selection is still
    ' the section CurSection was loaded from.
    Dim Path = bSections(ListBox1.SelectedItem.ToString)
    Dim writer As New IO.StreamWriter(Path)
    writer.Write(Doc.ToString)
    writer.Close()
  End Sub

  Private Sub BookmarkManager_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    ' Cancelling the close keeps the window alive, and clearing the state here lets the next Show
    ' start empty.
    e.Cancel = True
    ListBox1.Items.Clear()
    ListBox2.Items.Clear()
    CurSection.Clear()
    CurTitle = ""
    Visibility = Windows.Visibility.Hidden

  End Sub

  Private Sub mnu_RemoveImage_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    ' The image leaves CurSection before the file is rewritten, so the saved list no longer holds
    ' it.
    CurSection.Remove(ListBox2.SelectedItem.Base)
    UpdateSection(CurSection)
    ListBox2.Items.Remove(ListBox2.SelectedItem)
  End Sub

  Private Sub mnu_CreateSection_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    Try
      Dim Dialog As New InputDialog
      If Dialog.ShowDialog("Create bookmark section", "Write the title of the new bookmark section", "") = Windows.Forms.DialogResult.OK Then
        ' The file is named after the typed title. A title with characters that are not allowed in
        ' a path throws, and the Catch below shows the message.
        Dim Path As String = $"{General.StardustDir}\Bookmarks\{Dialog.InputText}.sil"
        Dim f As New IO.FileInfo(Path)
        Dim [continue] As Boolean = False
        If f.Exists Then
          Dim Answer = MsgBox("If you continue creating this bookmark section another one will be lost." & vbNewLine & "Do you want no continue creating this section?", MsgBoxStyle.YesNo)

          If Answer = MsgBoxResult.Yes Then
            [continue] = True
          Else
            [continue] = False
          End If

        Else
          [continue] = True
        End If
        If [continue] Then

          Dim Doc = <?xml version="1.0" encoding="utf-8"?>
                    <ImageList Title=<%= Dialog.InputText %>></ImageList>

          Dim writer As New System.IO.StreamWriter(Path)
          writer.Write(Doc.ToString)
          writer.Close()
          ' The indexer is used rather than Add, so re-creating an existing title replaces its
          ' path instead of throwing.
          bSections(Dialog.InputText) = Path
          RaiseEvent ListUpdated(bSections)
          ' This check stops a duplicate entry when an existing section was overwritten.
          If Not ListBox1.Items.Contains(Dialog.InputText) Then ListBox1.Items.Add(Dialog.InputText)
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try

  End Sub


  Event ListUpdated(List As Dictionary(Of String, String))

  Private Sub mnu_RemoveSection_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    ListBox2.Items.Clear()
    Dim Path = bSections(ListBox1.SelectedItem.ToString)
    Dim SectionFile As New IO.FileInfo(Path)
    SectionFile.Delete()
    bSections.Remove(ListBox1.SelectedItem.ToString)
    ListBox1.Items.Remove(ListBox1.SelectedItem)
    RaiseEvent ListUpdated(bSections)
  End Sub


  Private Sub ListBox1_SelectionChanged_1(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBox1.SelectionChanged
    Try

      ' When the selection is cleared, SelectedItem is Nothing and the lookup throws; that
      ' exception is only written to the console.
      If ListBox1.Items.Count > 0 Then
        ListBox2.Items.Clear()
        CurSection.Clear()
        Dim Path As String = bSections(ListBox1.SelectedItem.ToString)
        Dim SectionDoc = Xml.Linq.XDocument.Load(Path)
        ' The title is kept so UpdateSection can write it back unchanged.
        CurTitle = SectionDoc.<ImageList>.@Title

        ' The descendant axis finds Image elements at any depth, not just under the root.
        Dim Images = SectionDoc...<Image>

        For Each it In Images
          ' Each Image element must hold an absolute URI. A bad one is skipped, and the next save
          ' leaves it out.
          Dim ImageUri As Uri = Nothing
          If Not Uri.TryCreate(it.Value, UriKind.Absolute, ImageUri) Then Continue For
          Dim CurImage As New ImageObject(ImageUri)
          CurSection.Add(CurImage)
          ListBox2.Items.Add(New ImageControl(CurImage))
        Next


      End If

    Catch ex As Exception
      Console.WriteLine(ex.Message)
    End Try

  End Sub

  Public Overloads Sub Show()

    ' The map is rebuilt from disk on each Show; Closing has already emptied ListBox1.
    bSections.Clear()
    Dim bDir As New IO.DirectoryInfo($"{General.StardustDir}\bookmarks")
    If Not bDir.Exists Then bDir.Create()
    For Each iFile In bDir.GetFiles("*.sil")
      Try

        Dim BookmarkList = Xml.Linq.XDocument.Load(iFile.FullName)
        Dim SectionTitle = BookmarkList.<ImageList>.@Title

        ' A second file with the same title makes Add throw, and the empty Catch skips it.
        ' Unreadable XML is skipped the same way.
        bSections.Add(SectionTitle, iFile.FullName)
        ListBox1.Items.Add(SectionTitle)
      Catch ex As Exception

      End Try
    Next

    Visibility = Windows.Visibility.Visible
  End Sub

End Class
