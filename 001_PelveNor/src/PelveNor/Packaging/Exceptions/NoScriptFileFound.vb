' Exception for a package with no script; the FileInfo overload names the file in its message.
Namespace PelveNor.Packaging.Exceptions
Public Class NoScriptFileFound
    Inherits System.Exception
    Sub New(Message As String)
        MyBase.New(Message)
    End Sub
    Sub New(File As System.IO.FileInfo)
        MyBase.New(String.Format("Not found script file in the {0} package", File.Name))
    End Sub
End Class
End Namespace
