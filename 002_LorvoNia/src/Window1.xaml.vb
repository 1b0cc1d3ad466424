Imports System.IO
Imports PelveNor
Imports System.Windows.Forms
''' <summary>
''' Interaction logic for Window1.xaml
''' </summary>
Partial Public Class Window1
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Script As Script
    Private Context As New ScriptContext
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Dim Dialog As New OpenFileDialog()
        If Dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Cancelling keeps the previous script.
            Script = New Script(New FileInfo(Dialog.FileName))
            TextBox1.Text = Script.Code
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        ' Does nothing until a script is opened; each run appends, so earlier results remain.
        If Script Is Nothing Then Return
        Context.MainFunction = TextBox2.Text
        ListBox1.Items.Add(Script.Execute(Context))
    End Sub
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button3.Click
        ' Adding a name already present throws; names are case-sensitive and stay for every
        ' later run.
        Context.Vars.Add(TextBox2.Text, TextBox3.Text)
    End Sub
End Class
