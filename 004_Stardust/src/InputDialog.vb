''' <summary>
''' Windows Forms dialog that asks for one line of text. Its properties map straight onto the form
''' caption, Label1 and TextBox1. The ShowDialog overload fills these before showing the form
''' modally, so callers read InputText after an OK result.
''' </summary>
Public Class InputDialog
  Property Title As String
    Get
      Return Me.Text
    End Get
    Set(ByVal value As String)
      Me.Text = value
    End Set
  End Property

  Property Description As String
    Get
      Return Me.Label1.Text
    End Get
    Set(ByVal value As String)
      Me.Label1.Text = value
    End Set
  End Property

  Property InputText As String
    Get
      Return Me.TextBox1.Text
    End Get
    Set(ByVal value As String)
      Me.TextBox1.Text = value
    End Set
  End Property

  Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
    Me.DialogResult = Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  ''' <summary>
  ''' DefaultText goes straight into TextBox1, so any earlier entry is replaced each time the dialog
  ''' is shown.
  ''' </summary>
  Public Overloads Function ShowDialog(Title As String, Description As String, Optional DefaultText As String = "") As System.Windows.Forms.DialogResult
    Me.Title = Title
    Me.Description = Description
    Me.TextBox1.Text = DefaultText
    Return Me.ShowDialog()
  End Function
End Class
