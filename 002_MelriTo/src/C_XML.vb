Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The program's INI file, kept as XML: keys in the section "Settings", ribbon keys in the section
''' "Ribbon", each as &lt;Key Name="..."&gt;value&lt;/Key&gt;.
''' </summary>
Public Class C_XML
    Private Const RootName As String = "Config"
    Private Const SettingsSection As String = "Settings"
    Private Const RibbonSection As String = "Ribbon"

    ''' <summary>
    ''' Creates the file with its two empty sections when it does not exist yet.
    ''' </summary>
    Public Shared Sub IniXmlConfigOpen(strPath As String)
        If File.Exists(strPath) Then Return
        Dim doc As New XDocument(New XElement(RootName, New XElement(SettingsSection), New XElement(RibbonSection)))
        doc.Save(strPath)
    End Sub

    ''' <summary>
    ''' Writes the default only when the key is missing; returns the value the file holds.
    ''' </summary>
    Public Shared Function IniXmlConfigKey(strKey As String, strDefault As String, strPath As String) As String
        Return KeyValue(SettingsSection, strKey, strDefault, strPath)
    End Function

    Public Shared Function IniXmlConfigKey(strKey As String, strPath As String) As String
        Return KeyValue(SettingsSection, strKey, Nothing, strPath)
    End Function

    Public Shared Function IniXmlConfigRibbonKey(strKey As String, strDefault As String, strPath As String) As String
        Return KeyValue(RibbonSection, strKey, strDefault, strPath)
    End Function

    Public Shared Function IniXmlConfigRibbonKey(strKey As String, strPath As String) As String
        Return KeyValue(RibbonSection, strKey, Nothing, strPath)
    End Function

    ''' <summary>
    ''' Reads a key; with a default (not Nothing) a missing key is added with it and the file saved.
    ''' A missing key without a default reads as "".
    ''' </summary>
    Private Shared Function KeyValue(strSection As String, strKey As String, strDefault As String, strPath As String) As String
        IniXmlConfigOpen(strPath)
        Dim doc As XDocument = XDocument.Load(strPath)
        Dim section As XElement = doc.Root.Element(strSection)
        If section Is Nothing Then
            section = New XElement(strSection)
            doc.Root.Add(section)
        End If
        Dim key As XElement = section.Elements("Key").FirstOrDefault(Function(k) CStr(k.Attribute("Name")) = strKey)
        If key IsNot Nothing Then Return key.Value
        If strDefault Is Nothing Then Return ""
        section.Add(New XElement("Key", New XAttribute("Name", strKey), strDefault))
        doc.Save(strPath)
        Return strDefault
    End Function
End Class
