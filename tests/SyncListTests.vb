Imports System.IO
Imports System.Windows.Forms
Imports Welmero.Collections
Imports Xunit

Public Class SyncListTests

    ''' <summary>
    ''' Presses OK on each message box that opens until Done holds, and returns how many there were.
    ''' </summary>
    Private Shared Function PressingOk(Done As Func(Of Boolean)) As Integer
        Dim Pressed As New HashSet(Of Form)
        Dim Deadline = Now.AddSeconds(30)
        While Not Done() AndAlso Now < Deadline
            Try
                ' A box that is not ready yet ignores the click, so it is pressed again until it closes.
                For Each Box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.IsHandleCreated).ToArray()
                    Pressed.Add(Box)
                    Box.BeginInvoke(New MethodInvoker(AddressOf Box.AcceptButton.PerformClick))
                Next
            Catch ex As InvalidOperationException
            End Try
            Threading.Thread.Sleep(100)
        End While
        Return Pressed.Count
    End Function

    <Fact>
    Public Sub ChangedFileIsReloadedAndReported()
        Dim Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim ListFile = Path.Combine(Folder, "list.xml"), OtherFile = Path.Combine(Folder, "other.xml")
        File.WriteAllText(ListFile, "<List>old</List>")
        File.WriteAllText(OtherFile, "<List>old</List>")
        Dim List As New SyncList(Folder, ListFile)
        Dim Reported As XDocument = Nothing
        AddHandler List.ListFileChanged, Sub(sender, e) Reported = e
        ' One write of the same length, so the watcher sees one change and one box opens at a time.
        Dim Rewrite = Sub(Name As String, Content As String)
                          Using Writer As New FileStream(Name, FileMode.Open)
                              Writer.Write(Text.Encoding.UTF8.GetBytes(Content), 0, 16)
                          End Using
                      End Sub
        ' Another file of the folder changes first; its box is closed before the list file is written.
        Rewrite(OtherFile, "<List>oth</List>")
        Dim Seen = False
        PressingOk(Function()
                       Seen = Seen OrElse Application.OpenForms.Count > 0
                       Return Seen AndAlso Application.OpenForms.Count = 0
                   End Function)
        Rewrite(ListFile, "<List>new</List>")
        Assert.True(PressingOk(Function() Reported IsNot Nothing) >= 2)
        Assert.Equal("new", Reported.Root.Value)
    End Sub

    <Fact>
    Public Sub MissingFolderShowsMessageAndHoldsNoDocument()
        Dim Missing = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim Making = Threading.Tasks.Task.Run(Function() New SyncList(Missing, Path.Combine(Missing, "list.xml")))
        Assert.Equal(1, PressingOk(Function() Making.IsCompleted))
        Dim Data = GetType(SyncList).GetField("data", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Assert.Null(Data.GetValue(Making.Result))
    End Sub

End Class
