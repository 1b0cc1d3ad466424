' Zips a file with its sibling ".storage" folder into a package, and extracts a package back while
' requiring it to hold at least one ".cf" entry. Unpackage checks each entry's resolved path
' against the output directory before extracting it, and an empty output directory means the
' current directory.
Imports Ionic.Zip

Namespace PelveNor.Packaging
Public Module Extensions
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub CreatePackage(File As System.IO.FileInfo, OutputFile As String)
        Using MyZip As New ZipFile
            MyZip.AddFile(File.FullName, "//")
            ' The folder named after the file plus ".storage" keeps that same name inside the
            ' archive.
            MyZip.AddDirectory(File.FullName & ".storage", File.Name & ".storage")
            MyZip.Save(OutputFile)
        End Using
    End Sub
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub Unpackage(File As System.IO.FileInfo, OutputDir As String)
        Dim FileLoad As String = File.FullName
        Dim EntryFile As System.IO.FileInfo
        Console.WriteLine("Extracting file {0} to {1}", FileLoad, OutputDir)
        Dim CfScript As String = ""
        Dim BaseDir As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(OutputDir), ".", OutputDir))
        ' The trailing separator keeps a sibling such as "C:\out2" from passing the prefix test
        ' meant for "C:\out".
        If Not BaseDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then BaseDir &= System.IO.Path.DirectorySeparatorChar
        Using Zip As ZipFile = ZipFile.Read(FileLoad)
            Dim e As ZipEntry
            For Each e In Zip
                ' Leading slashes are stripped so Path.Combine does not treat the entry name as
                ' rooted and discard BaseDir.
                Dim Target As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(BaseDir, e.FileName.TrimStart("/"c, "\"c)))
                ' Example: BaseDir "C:\out\" with entry "../x.cf" resolves to "C:\x.cf", fails
                ' this test and stops extraction before any later entry is written.
                If Not Target.StartsWith(BaseDir, StringComparison.OrdinalIgnoreCase) Then
                    Throw New System.IO.IOException(String.Format("Entry {0} lies outside {1}", e.FileName, BaseDir))
                End If
                e.Extract(OutputDir, ExtractExistingFileAction.OverwriteSilently)
                EntryFile = New IO.FileInfo(e.FileName)
                ' If several ".cf" entries exist, the last one seen is kept.
                If (EntryFile.Extension = ".cf") Then CfScript = String.Format("{0}\{1}", OutputDir, EntryFile.Name)
            Next
            If CfScript = "" Then Throw New Exceptions.NoScriptFileFound(File.Name)
        End Using
    End Sub
End Module
End Namespace
