Partial Public Class BookmarkManager : Inherits System.Windows.Window
End Class
