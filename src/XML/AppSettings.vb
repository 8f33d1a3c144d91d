Imports System.Xml

Namespace XML
    ''' <summary>
    ''' Reads and writes the &lt;add key="..." value="..."/&gt; entries of one section (for
    ''' example appSettings under configuration) of an XML config file.
    ''' </summary>
    Public Class AppSettings
        Implements IEnumerable(Of AppSetting), IDisposable

        Private ReadOnly fileName As String
        Private ReadOnly document As New XmlDocument
        Private ReadOnly sectionPath As String
        Private ReadOnly create As Boolean
        Private changed As Boolean
        ''' <summary>
        ''' True writes each change to the file at once; else Dispose writes them.
        ''' </summary>
        Public AutoSave As Boolean

        Public Sub New(ByVal fileName As String, ByVal sectionName As String)
            Me.New(fileName, False, "", sectionName)
        End Sub

        ''' <summary>
        ''' create: a missing file or section is made on the first change.
        ''' rootName: the root element, "configuration" when empty.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal create As Boolean, ByVal rootName As String, ByVal sectionName As String)
            Me.fileName = fileName
            Me.create = create
            If rootName = "" Then rootName = "configuration"
            Me.sectionPath = "/" & rootName & "/" & sectionName
            document.PreserveWhitespace = True
            If System.IO.File.Exists(fileName) Then
                document.Load(fileName)
            Else
                document.AppendChild(document.CreateXmlDeclaration("1.0", "utf-8", Nothing))
                document.AppendChild(document.CreateElement(rootName))
            End If
        End Sub

        Private Function Section(ByVal make As Boolean) As XmlElement
            Dim node As XmlElement = CType(document.SelectSingleNode(sectionPath), XmlElement)
            If node Is Nothing AndAlso make Then
                If Not create Then Throw New InvalidOperationException(sectionPath & " not found in " & fileName)
                node = document.DocumentElement
                For Each name As String In sectionPath.Split("/"c).Skip(2)
                    node = CType(node.AppendChild(document.CreateElement(name)), XmlElement)
                Next
            End If
            Return node
        End Function

        Private Function Entry(ByVal key As String) As XmlElement
            Dim node As XmlElement = Section(False)
            If node Is Nothing Then Return Nothing
            For Each item As XmlElement In node.SelectNodes("add")
                If item.GetAttribute("key") = key Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The value of key, Nothing when the key is absent.
        ''' </summary>
        Public Function GetValue(ByVal key As String) As String
            Dim item As XmlElement = Entry(key)
            If item Is Nothing Then Return Nothing
            Return item.GetAttribute("value")
        End Function

        ''' <summary>
        ''' Adds the entry; a key that exists takes the new value.
        ''' </summary>
        Public Sub Add(ByVal setting As AppSetting)
            Dim item As XmlElement = Entry(setting.Key)
            If item Is Nothing Then
                item = document.CreateElement("add")
                item.SetAttribute("key", setting.Key)
                ' On its own line before the section's closing tag, as AppConfigForm's comment
                ' search needs white space before each <add.
                Dim node As XmlElement = Section(True)
                Dim tail As XmlNode = node.LastChild
                If tail Is Nothing OrElse tail.NodeType <> XmlNodeType.Whitespace Then tail = node.AppendChild(document.CreateWhitespace(Environment.NewLine & "  "))
                node.InsertBefore(document.CreateWhitespace(Environment.NewLine & "    "), tail)
                node.InsertBefore(item, tail)
            End If
            item.SetAttribute("value", setting.Value)
            Changes()
        End Sub

        Public Sub Add(ByVal key As String, ByVal value As String, ByVal reserved1 As String, ByVal reserved2 As String)
            Add(New AppSetting(key, value, reserved1, reserved2))
        End Sub

        Public Sub Update(ByVal setting As AppSetting)
            Add(setting)
        End Sub

        Private Sub Changes()
            changed = True
            If AutoSave Then Save()
        End Sub

        Private Sub Save()
            document.Save(fileName)
            changed = False
        End Sub

        ''' <summary>
        ''' Writes the changes that are not saved yet.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If changed Then Save()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of AppSetting) Implements IEnumerable(Of AppSetting).GetEnumerator
            Dim items As New List(Of AppSetting)
            Dim node As XmlElement = Section(False)
            If node IsNot Nothing Then
                For Each item As XmlElement In node.SelectNodes("add")
                    items.Add(New AppSetting(item.GetAttribute("key"), item.GetAttribute("value"), "", ""))
                Next
            End If
            Return items.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
