Imports System.IO
Imports IronPython.Hosting

Namespace PelveNor
''' <summary>
''' Loads a script from its XML file and runs its code in a DLR engine against one scope reused
''' across runs.
''' </summary>
Public Class Script
    Private _References As New Dictionary(Of String, String)
    Private _Code As String = ""
    Private _BaseFile As IO.FileInfo
    Private _Language As Languages
    Private _OldCode As String
    ''' <summary>Colección de referencias</summary>
    Public ReadOnly Property References() As Dictionary(Of String, String)
        Get
            Return _References
        End Get
    End Property
    ''' <summary>Código del script</summary>
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            _Code = value
        End Set
    End Property
    ''' <summary>Lenguaje del Script</summary>
    Public ReadOnly Property Language() As Languages
        Get
            Return _Language
        End Get
    End Property
    Private _ScriptInfo As ScriptInformation
    ''' <summary>Información del Script</summary>
    Public ReadOnly Property ScriptInformation() As ScriptInformation
        Get
            Return _ScriptInfo
        End Get
    End Property
    Public ScriptEngine As Microsoft.Scripting.Hosting.ScriptEngine
    Public Scope As Microsoft.Scripting.Hosting.ScriptScope
    ''' <summary>Ejecuta el Script</summary>
    ''' <param name="Context">Contexto del Script</param>
    Public Function Execute(Context As ScriptContext) As Object
        Dim ScriptSource As Microsoft.Scripting.Hosting.ScriptSource
        Try
            ' Context variables go in first, so a reference with the same name replaces them;
            ' values from earlier runs stay in the scope.
            For Each v In Context.Vars
                Scope.SetVariable(v.Key, v.Value)
            Next
            For Each v In _References
                Scope.SetVariable(v.Key, v.Value)
            Next
            ScriptSource = ScriptEngine.CreateScriptSourceFromString(Code, Microsoft.Scripting.SourceCodeKind.Statements)
            ScriptSource.Execute(Scope)
        Catch ex As Exception
            Return ex.Message
        End Try
        ' The result is whatever the script left in the variable named by MainFunction.
        If Not Scope.ContainsVariable(Context.MainFunction) Then Return "Variable removed"
        Return Scope.GetVariable(Context.MainFunction)
    End Function
    ''' <summary>Enumeración de los Scripts Permitidos</summary>
    Public Enum Languages
        ''' <summary>Ironpython</summary>
        IronPython
        ''' <summary>IronRuby</summary>
        IronRuby
        ''' <summary>Lenguaje Nativo de PelveNor</summary>
        WelmeroScript
    End Enum
    ''' <summary>Crea una nueva instancia de un Script</summary>
    ''' <param name="File">Fichero del script</param>
    Public Sub New(File As FileInfo)
        _BaseFile = File
        _ScriptInfo = New ScriptInformation(File.FullName)
        With XDocument.Load(File.FullName)
            Dim References = _
                From item In ...<References>.<Reference> _
                    Select item.Value, Name = item.@Name
            Dim Lang As String = .<Script>.@Language
            ' Enum.Parse is case-sensitive; an absent or unknown Language attribute throws here.
            _Language = [Enum].Parse(GetType(Languages), Lang)
            ' Only IronPython gets an engine in this constructor; for the other languages the caller
            ' assigns ScriptEngine and Scope before Execute.
            Select Case _Language
                Case Languages.IronPython
                    ScriptEngine = IronPython.Hosting.Python.CreateEngine
            End Select
            If ScriptEngine IsNot Nothing Then Scope = ScriptEngine.CreateScope()
            For Each i In References
                Dim ReferencePath As String = i.Value
                ' A leading backslash means relative to the script folder, so "\lib\a.dll" beside
                ' C:\s\x.cf becomes C:\s\lib\a.dll.
                If ReferencePath.StartsWith("\") Then ReferencePath = String.Format("{0}{1}", _BaseFile.Directory, i.Value)
                ' A repeated or missing Name attribute throws here and aborts construction.
                _References.Add(i.Name, ReferencePath)
            Next
            ' Nothing if the Code element is absent.
            _Code = .<Script>.<Code>.Value
        End With
    End Sub
    ''' <summary>Crea una nueva Instancia de un Script</summary>
    ''' <param name="File">Archivo de Script</param>
    ''' <param name="ScriptEngine">Motor del Script. Puede ser Ironpython.Hosting.Python, IronRuby.Hosting.Ruby, etc</param>
    ''' <remarks>Debido al rendimiento, Ironpython y IronRuby son utilizados. Para Welmero o un lenguaje de script propio, 
    ''' reemplaza la clase Script</remarks>
    Public Sub New(File As FileInfo, ScriptEngine As Object)
        _BaseFile = File
        Try
            ScriptEngine = ScriptEngine.Hosting.CreateEngine
        Catch ex As Exception

        End Try
        Me.ScriptEngine = TryCast(ScriptEngine, Microsoft.Scripting.Hosting.ScriptEngine)
        Me.Scope = ScriptEngine.CreateScope()
        With XDocument.Load(File.FullName)
            Dim References = _
                From item In ...<References>.<Reference> _
                    Select item.Value, Name = item.@Name
            For Each i In References
                Dim ReferencePath As String = i.Value
                If ReferencePath.StartsWith("\") Then ReferencePath = String.Format("{0}{1}", _BaseFile.Directory, i.Value)
                _References.Add(i.Name, ReferencePath)
            Next
            _Code = .<Script>.<Code>.Value
        End With
    End Sub
    ''' <summary>
    ''' Leaves every field unset; ScriptEngine and Scope must be assigned before Execute.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
End Namespace
