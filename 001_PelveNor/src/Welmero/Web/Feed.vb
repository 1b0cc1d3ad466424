Namespace Welmero.Web
''' <summary>
''' One entry of a FeedList.
''' </summary>
Public Class Feed
    Property Name As String
    Property Header As String
    Property Text As String
    Property Image As String
    Property Author As String
    Property RedirectTo As String
    Property AdditionalInfo As String
End Class
End Namespace
