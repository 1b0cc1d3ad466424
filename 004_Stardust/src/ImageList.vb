''' <summary>
''' List of ImageObject whose Add and Item only forward to the base list.
''' </summary>
Public Class ImageList : Inherits List(Of ImageObject)


  Public Overloads Sub Add(Item As ImageObject)
    MyBase.Add(Item)

  End Sub

  Overloads Function Item(Index As Integer) As ImageObject
    Return MyBase.Item(Index)
  End Function

  Public Function GetUriString(index As Integer) As String
    Dim ImageUri = MyBase.Item(index).OriginalUri

    ' URIs that are not files fall through and return Nothing.
    If ImageUri.IsFile Then
      Return ImageUri.LocalPath

    End If
  End Function

End Class
