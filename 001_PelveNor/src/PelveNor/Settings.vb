' Reads key/value pairs from an XML file of Setting elements under a Settings root into a
' dictionary, exposes that dictionary for reading and editing, and writes it back as XML to the
' same path. Only the file constructor records the path that Save writes to. ToString and Data
' rebuild the XML from the current dictionary on every call.
Imports System.IO
Imports System.Xml.Linq

Namespace PelveNor
Public Class Settings
    Private _settings As Dictionary(Of String, String)
    Private _file As String

    Public Sub New()
        _settings = New Dictionary(Of String, String)()
    End Sub

    Public Sub New(ByVal File As FileInfo)
        Dim ns As XNamespace = ""
        Dim root As XName = ns + "Settings"
        Dim xsetting As XName = ns + "Setting"
        Dim keyAttribute As XName = ns + "Key"

        _settings = New Dictionary(Of String, String)()
        _file = File.FullName
        Dim doc = XDocument.Load(File.FullName)
        ' Keys come from each Setting's Key attribute and values from its text; sorting by key
        ' fixes the dictionary's load order.
        Dim s = From item In doc.Descendants(root).Elements(xsetting) Select Key = CStr(item.Attribute(keyAttribute)), Value = item.Value Order By Key
        For Each item In s
            ' A repeated key makes Add throw, and so does a Setting with no Key attribute, since
            ' its key is Nothing.
            _settings.Add(item.Key, item.Value)
        Next
    End Sub

    Public Sub Save()
        Dim ns As XNamespace = ""
        Dim root As XName = ns + "Settings"
        Dim xsetting As XName = ns + "Setting"
        Dim keyAttribute As XName = ns + "Key"

        Dim xmldoc = New XDocument(New XDeclaration("1.0", "utf-8", Nothing))
        ' Each entry becomes one Setting element, written in dictionary order.
        xmldoc.Add(New XElement(root, From setting In _settings Select New XElement(xsetting, New XAttribute(keyAttribute, setting.Key), setting.Value)))

        Dim sw As StreamWriter = New StreamWriter(_file)
        ' XDocument.ToString leaves out the declaration, so the saved file starts at the Settings
        ' element.
        sw.Write(xmldoc.ToString())
        sw.Close()
    End Sub

    Public ReadOnly Property ToString() As String
        Get
            Dim ns As XNamespace = ""
            Dim root As XName = ns + "Settings"
            Dim xsetting As XName = ns + "Setting"
            Dim keyAttribute As XName = ns + "Key"

            Dim xmldoc = New XDocument(New XDeclaration("1.0", "utf-8", Nothing))
            xmldoc.Add(New XElement(root, From setting In _settings Select New XElement(xsetting, New XAttribute(keyAttribute, setting.Key), setting.Value)))
            ' Returns the same text that Save writes.
            Return xmldoc.ToString
        End Get
    End Property

    Public ReadOnly Property Data() As Object
        Get
            Dim ns As XNamespace = ""
            Dim root As XName = ns + "Settings"
            Dim xsetting As XName = ns + "Setting"
            Dim keyAttribute As XName = ns + "Key"

            Dim xmldoc = New XDocument(New XDeclaration("1.0", "utf-8", Nothing))
            xmldoc.Add(New XElement(root, From setting In _settings Select New XElement(xsetting, New XAttribute(keyAttribute, setting.Key), setting.Value)))
            ' A new document is built on each read, so changing it leaves the settings untouched.
            Return xmldoc
        End Get
    End Property

    Public ReadOnly Property Items As Dictionary(Of String, String)
        Get
            ' This is the live dictionary, so changes made through it are what Save writes.
            Return _settings
        End Get
    End Property
End Class
End Namespace
