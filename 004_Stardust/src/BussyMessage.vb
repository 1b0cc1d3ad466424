''' <summary>
''' UpdateMessage lets any thread change the message text by queuing _updatemessage on the control's
''' dispatcher at Send priority.
''' </summary>
Public Class BussyMessage
    Delegate Sub MessageUpdater(ByVal Message As String)

    Public Sub UpdateMessage(ByVal Message As String)
        Me.Dispatcher.BeginInvoke(New MessageUpdater(AddressOf _updatemessage), Windows.Threading.DispatcherPriority.Send, Message)
    End Sub
    Private Sub _updatemessage(ByVal Message As String)
        _message.Text = Message
    End Sub
End Class
