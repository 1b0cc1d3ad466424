' Keeps an in-memory XDocument copy of one XML file in step with the file on disk. SyncList builds
' an InteropFileSystemWatcher over a folder. That class wraps FileSystemWatcher and turns its
' change, create, delete and rename notifications into events that carry a FileInfo and a Nothing
' sender. SyncList handles only FileChanged, ignores files other than its own, then reloads the
' document and raises ListFileChanged with the fresh copy.
Imports System.IO
Imports System.IO.FileAttributes
Imports System.IO.FileMode
Imports System.IO.FileAccess
Imports System.IO.FileShare
Imports System.Text.Encoding
Imports System.Xml
Imports System.Xml.XmlNodeType
Imports System.Xml.XPath
Imports System.Xml.Linq

Public Class SyncList

    'Variables
    Private data As XDocument

    'Variable Objects
    WithEvents fsWatcher As InteropFileSystemWatcher
    Private _WatchingFile As String

    'Functions
    Public Sub New(ByVal Path As String, ByVal WatchingFile As String)
        _WatchingFile = WatchingFile
        ' The watcher is created before the load, so a bad folder path throws first and the file
        ' is never loaded; either error is only shown to the user.
        Try
            fsWatcher = New InteropFileSystemWatcher(Path)
            data = XDocument.Load(WatchingFile)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    'Events
    Public Event ListFileChanged(ByVal sender As Object, ByVal e As Xml.Linq.XDocument)

    ''' <summary>
    ''' Runs on a thread-pool thread, because the FileSystemWatcher has no SynchronizingObject; a
    ''' single save can raise several Changed events, each of which reloads the file.
    ''' </summary>
    Public Sub _listchanged(ByVal sender As Object, ByVal e As FileInfo) Handles fsWatcher.FileChanged
        ' Only a change of _WatchingFile reloads data; other files in the watched folder are passed over.
        If Not String.Equals(e.FullName, Path.GetFullPath(_WatchingFile), StringComparison.OrdinalIgnoreCase) Then Exit Sub
        data = XDocument.Load(e.FullName)
        MsgBox(e.FullName)
        RaiseEvent ListFileChanged(sender, data)
    End Sub

End Class


Class InteropFileSystemWatcher

    Private WithEvents FSW As System.IO.FileSystemWatcher

    Public Event FileChanged(ByVal sender As Object, ByVal File As FileInfo)
    Public Event FileCreated(ByVal sender As Object, ByVal File As FileInfo)
    Public Event FileDeleted(ByVal sender As Object, ByVal File As FileInfo)
    Public Event FileRenamed(ByVal sender As Object, ByVal File As FileInfo)

    ''' <summary>
    ''' An empty FolderPath falls back to the user's Pictures folder.
    ''' </summary>
    Public Sub New(Optional ByVal FolderPath As String = "")
        FSW = New System.IO.FileSystemWatcher

        Dim WatchedPath As String = ""
        If FolderPath = "" Then
            WatchedPath = My.Computer.FileSystem.SpecialDirectories.MyPictures
        Else
            WatchedPath = FolderPath
        End If
        FSW.IncludeSubdirectories = False
        ' Setting Path throws ArgumentException for a folder that does not exist, which is the
        ' error SyncList's Try reports.
        FSW.Path = WatchedPath
        FSW.EnableRaisingEvents = True
    End Sub

    Public Sub FChanged(ByVal Arg1 As Object, ByVal Arg2 As FileSystemEventArgs) Handles FSW.Changed
        Dim ActualFile As FileInfo = New FileInfo(Arg2.FullPath)

        MsgBox(Arg2.ChangeType)
        RaiseEvent FileChanged(Nothing, ActualFile)
    End Sub
    Public Sub FCreated(ByVal Arg1 As Object, ByVal Arg2 As FileSystemEventArgs) Handles FSW.Created
        Dim ActualFile As FileInfo = New FileInfo(Arg2.FullPath)

        RaiseEvent FileCreated(Nothing, ActualFile)
    End Sub
    Public Sub FDeleted(ByVal Arg1 As Object, ByVal Arg2 As FileSystemEventArgs) Handles FSW.Deleted
        Dim ActualFile As FileInfo = New FileInfo(Arg2.FullPath)

        RaiseEvent FileDeleted(Nothing, ActualFile)
    End Sub
    ''' <summary>
    ''' For a rename the runtime argument is a RenamedEventArgs, so FullPath holds the new name.
    ''' </summary>
    Public Sub FRenamed(ByVal Arg1 As Object, ByVal Arg2 As FileSystemEventArgs) Handles FSW.Renamed
        Dim ActualFile As FileInfo = New FileInfo(Arg2.FullPath)

        RaiseEvent FileRenamed(Nothing, ActualFile)
    End Sub

    Public Property WatchingPath() As String
        Get
            Return FSW.Path
        End Get
        Set(ByVal value As String)
            FSW.Path = value
        End Set
    End Property

    Public Property IncludeSubdirectories() As Boolean
        Get
            Return FSW.IncludeSubdirectories
        End Get
        Set(ByVal value As Boolean)
            FSW.IncludeSubdirectories = value
        End Set
    End Property

End Class
