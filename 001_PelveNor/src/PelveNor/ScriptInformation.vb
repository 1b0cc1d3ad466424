' Reads optional author, licence and link metadata from the ScriptInformation element of a script
' XML file. Each value is parsed once in the constructor, and the setters only replace what was
' read.
Imports System.IO

Namespace PelveNor
Public Class ScriptInformation
    Private _author As String
    Private _licence As String
    Private _HelpUri As Uri
    Private _homepage As Uri
    Private _imageUri As Uri
    Private _baseFile As System.IO.FileInfo
    Public Property Author() As String
        Get
            Return _author
        End Get
        Set(ByVal value As String)
            _author = value
        End Set
    End Property
    Public Property Licence() As String
        Get
            Return _licence
        End Get
        Set(ByVal value As String)
            _licence = value
        End Set
    End Property
    ''' <summary>Lee el ScriptInfo de un script</summary>
    ''' <param name="ScriptFile">Archivo de script</param>
    Public Sub New(ScriptFile As String)
        ' _baseFile is set first because the ImageUri step needs its directory.
        _baseFile = New FileInfo(ScriptFile)
        With XDocument.Load(ScriptFile)
            ' Each element is read in its own Try, so a missing or malformed one leaves only that
            ' field unset and the rest are still read.
            Try
                _author = .<Script>.<ScriptInformation>.<Author>.Value
            Catch ex As Exception
                _author = ""
            End Try
            Try
                _licence = .<Script>.<ScriptInformation>.<Licence>.Value
            Catch ex As Exception
                _licence = ""
            End Try
            Try
                ' An absent or unparsable value leaves the field Nothing, because the exception is
                ' swallowed.
                _HelpUri = New Uri(.<Script>.<ScriptInformation>.<HelpUri>.Value, UriKind.RelativeOrAbsolute)
            Catch ex As Exception

            End Try
            Try
                _homepage = New Uri(.<Script>.<ScriptInformation>.<HomePage>.Value, UriKind.RelativeOrAbsolute)
            Catch ex As Exception

            End Try
            Try
                Dim img As String = .<Script>.<ScriptInformation>.<ImageUri>.Value
                ' A leading backslash marks a path relative to the script's folder: "C:\scripts"
                ' plus "\icon.png" gives "C:\scripts\icon.png".
                If img.StartsWith("\") Then img = String.Format("{0}{1}", _baseFile.Directory, img)
                _imageUri = New Uri(img, UriKind.RelativeOrAbsolute)
            Catch ex As Exception

            End Try
        End With
    End Sub
    Public Property HelpUri() As Uri
        Get
            Return _HelpUri
        End Get
        Set(ByVal value As Uri)
            _HelpUri = value
        End Set
    End Property
    Public Property HomePage() As Uri
        Get
            Return _homepage
        End Get
        Set(ByVal value As Uri)
            _homepage = value
        End Set
    End Property
    Public Property ImageUri() As Uri
        Get
            Return _imageUri
        End Get
        Set(ByVal value As Uri)
            _imageUri = value
        End Set
    End Property
End Class
End Namespace
