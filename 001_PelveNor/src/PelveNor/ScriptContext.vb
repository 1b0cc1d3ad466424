' Carries the variables that Script.Execute copies into the scope, and the name of the scope
' variable that Execute returns as its result.
Namespace PelveNor
Public Class ScriptContext
    Private _vars As New Dictionary(Of String, Object)
    Private _MainFunction As String
    Public Sub New()

    End Sub
    Public ReadOnly Property Vars() As Dictionary(Of String, Object)
        Get
            Return _vars
        End Get
    End Property
    Public Property MainFunction() As String
        Get
            Return _MainFunction
        End Get
        Set(ByVal value As String)
            _MainFunction = value
        End Set
    End Property
End Class
End Namespace
