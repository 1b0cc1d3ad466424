' Wraps console output and input with "cf >" and "cf?>" prompts, and raises an event carrying each
' written object or each line read.
Namespace PelveNor
Public Class WelmeroConsole
    Public Event WrittenConsole(ByVal e As Object)
    Public Event TakenConsole(ByVal Text As String)
    Public Sub Write(ByVal Ob As Object)
        System.Console.Write("cf >")
        System.Console.WriteLine(Ob)
        RaiseEvent WrittenConsole(Ob)
    End Sub
    Public Function Read() As String
        System.Console.WriteLine("cf?>")
        Dim MyText As String = System.Console.ReadLine()
        RaiseEvent TakenConsole(MyText)
        Return MyText
    End Function
End Class
End Namespace
