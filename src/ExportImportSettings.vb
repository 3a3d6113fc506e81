Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Writes all the program's settings to a .win2pdfsettings file, and reads them back.
''' </summary>
''' <remarks>
''' Two trees under HKEY_CURRENT_USER are saved: Software\BriviRex (per printer and shared
''' settings) and Software\VB and VBA Program Settings\BriviRex (the SaveSetting store). The file
''' is XML:
''' <code>
''' &lt;Win2PDFSettings version="1"&gt;
'''   &lt;Key path="Software\BriviRex\Win2PDF"&gt;
'''     &lt;Value name="PDFAutoRenameOptions" kind="DWord"&gt;3&lt;/Value&gt;
'''     &lt;Value name="List" kind="MultiString"&gt;&lt;String&gt;a&lt;/String&gt;&lt;String&gt;b&lt;/String&gt;&lt;/Value&gt;
'''   &lt;/Key&gt;
''' &lt;/Win2PDFSettings&gt;
''' </code>
''' DWord and QWord are written in decimal, Binary in base 64, and a key's default value has the
''' name "". Importing sets every value in the file and leaves values not in it alone.
''' </remarks>
Public Class ExportImportSettings
    Private Const ROOT_ELEMENT As String = "Win2PDFSettings"
    Private Shared ReadOnly SettingsRoots As String() = {"Software\BriviRex", "Software\VB and VBA Program Settings\BriviRex"}

    Private Class SettingValue
        Public KeyPath As String
        Public Name As String
        Public Kind As RegistryValueKind
        Public Value As Object
    End Class

    ''' <summary>False when the file cannot be written; the reason goes to the event log.</summary>
    Public Shared Function ExportSettings(file As String) As Boolean
        Try
            Dim settings As New XmlWriterSettings With {.Indent = True, .Encoding = New Text.UTF8Encoding(False)}
            Using w = XmlWriter.Create(file, settings)
                w.WriteStartDocument()
                w.WriteStartElement(ROOT_ELEMENT)
                w.WriteAttributeString("version", "1")
                For Each root In SettingsRoots
                    Using key = Registry.CurrentUser.OpenSubKey(root)
                        If key IsNot Nothing Then WriteKey(w, key, root)
                    End Using
                Next
                w.WriteEndElement()
                w.WriteEndDocument()
            End Using
            Return True
        Catch ex As Exception
            WriteExceptionToEventLog("win2pdf desktop export settings exception", ex)
            Return False
        End Try
    End Function

    Private Shared Sub WriteKey(w As XmlWriter, key As RegistryKey, path As String)
        w.WriteStartElement("Key")
        w.WriteAttributeString("path", path)
        For Each name In key.GetValueNames()
            Dim kind As RegistryValueKind
            Try
                kind = key.GetValueKind(name)
            Catch ex As Exception
                Continue For
            End Try
            Dim value = key.GetValue(name, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
            If value Is Nothing Then Continue For
            Select Case kind
                Case RegistryValueKind.String, RegistryValueKind.ExpandString
                    WriteValue(w, name, kind, CStr(value))
                Case RegistryValueKind.DWord
                    WriteValue(w, name, kind, Convert.ToInt32(value).ToString(Globalization.CultureInfo.InvariantCulture))
                Case RegistryValueKind.QWord
                    WriteValue(w, name, kind, Convert.ToInt64(value).ToString(Globalization.CultureInfo.InvariantCulture))
                Case RegistryValueKind.Binary
                    WriteValue(w, name, kind, Convert.ToBase64String(DirectCast(value, Byte())))
                Case RegistryValueKind.MultiString
                    w.WriteStartElement("Value")
                    w.WriteAttributeString("name", name)
                    w.WriteAttributeString("kind", kind.ToString())
                    For Each s In DirectCast(value, String())
                        w.WriteElementString("String", s)
                    Next
                    w.WriteEndElement()
                Case Else
                    ' Kinds the program never writes are not saved.
            End Select
        Next
        w.WriteEndElement()
        For Each subName In key.GetSubKeyNames()
            Using subKey = key.OpenSubKey(subName)
                If subKey IsNot Nothing Then WriteKey(w, subKey, path & "\" & subName)
            End Using
        Next
    End Sub

    Private Shared Sub WriteValue(w As XmlWriter, name As String, kind As RegistryValueKind, text As String)
        w.WriteStartElement("Value")
        w.WriteAttributeString("name", name)
        w.WriteAttributeString("kind", kind.ToString())
        w.WriteString(text)
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' False when the file cannot be read or is not a settings file; nothing is changed then,
    ''' because the whole file is read before any value is written.
    ''' </summary>
    Public Shared Function ImportSettings(file As String) As Boolean
        Dim values As List(Of SettingValue)
        Try
            values = ReadSettings(file)
        Catch ex As Exception
            WriteExceptionToEventLog("win2pdf desktop import settings exception", ex)
            Return False
        End Try
        If values Is Nothing Then Return False
        Try
            For Each v In values
                Using key = Registry.CurrentUser.CreateSubKey(v.KeyPath)
                    If v.Name IsNot Nothing Then key.SetValue(v.Name, v.Value, v.Kind)
                End Using
            Next
            Return True
        Catch ex As Exception
            WriteExceptionToEventLog("win2pdf desktop import settings exception", ex)
            Return False
        End Try
    End Function

    ''' <summary>The keys and values in the file, or Nothing when it is not a settings file.</summary>
    Private Shared Function ReadSettings(file As String) As List(Of SettingValue)
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        Using r = XmlReader.Create(file, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
            doc.Load(r)
        End Using
        If doc.DocumentElement Is Nothing OrElse doc.DocumentElement.Name <> ROOT_ELEMENT Then Return Nothing
        Dim result As New List(Of SettingValue)
        For Each keyNode As XmlNode In doc.DocumentElement.ChildNodes
            If keyNode.NodeType <> XmlNodeType.Element Then Continue For
            If keyNode.Name <> "Key" Then Return Nothing
            Dim path = DirectCast(keyNode, XmlElement).GetAttribute("path")
            If Not IsSettingsPath(path) Then Return Nothing
            ' A key with no values is still created, as it was when exported.
            result.Add(New SettingValue With {.KeyPath = path})
            For Each valueNode As XmlNode In keyNode.ChildNodes
                If valueNode.NodeType <> XmlNodeType.Element Then Continue For
                If valueNode.Name <> "Value" Then Return Nothing
                Dim e = DirectCast(valueNode, XmlElement)
                If Not e.HasAttribute("name") Then Return Nothing
                Dim kind As RegistryValueKind
                If Not [Enum].TryParse(e.GetAttribute("kind"), False, kind) Then Return Nothing
                Dim value As Object
                Dim inv = Globalization.CultureInfo.InvariantCulture
                Select Case kind
                    Case RegistryValueKind.String, RegistryValueKind.ExpandString
                        value = e.InnerText
                    Case RegistryValueKind.DWord
                        ' Written as a signed number; an unsigned one is taken too.
                        Dim i As Integer, u As UInteger
                        If Integer.TryParse(e.InnerText, Globalization.NumberStyles.Integer, inv, i) Then
                            value = i
                        ElseIf UInteger.TryParse(e.InnerText, Globalization.NumberStyles.Integer, inv, u) Then
                            value = CInt(u - If(u > Integer.MaxValue, 4294967296UL, 0UL))
                        Else
                            Return Nothing
                        End If
                    Case RegistryValueKind.QWord
                        Dim l As Long
                        If Not Long.TryParse(e.InnerText, Globalization.NumberStyles.Integer, inv, l) Then Return Nothing
                        value = l
                    Case RegistryValueKind.Binary
                        value = Convert.FromBase64String(e.InnerText)
                    Case RegistryValueKind.MultiString
                        Dim strings As New List(Of String)
                        For Each s As XmlNode In e.ChildNodes
                            If s.NodeType = XmlNodeType.Element Then
                                If s.Name <> "String" Then Return Nothing
                                strings.Add(s.InnerText)
                            End If
                        Next
                        value = strings.ToArray()
                    Case Else
                        Return Nothing
                End Select
                result.Add(New SettingValue With {.KeyPath = path, .Name = e.GetAttribute("name"), .Kind = kind, .Value = value})
            Next
        Next
        Return result
    End Function

    ''' <summary>Only the program's own trees may be written by an import.</summary>
    Private Shared Function IsSettingsPath(path As String) As Boolean
        If String.IsNullOrEmpty(path) OrElse path.Contains("\\") OrElse path.EndsWith("\") Then Return False
        For Each part In path.Split("\"c)
            If part = "." OrElse part = ".." Then Return False
        Next
        For Each root In SettingsRoots
            If String.Equals(path, root, StringComparison.OrdinalIgnoreCase) OrElse
               path.StartsWith(root & "\", StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function
End Class
