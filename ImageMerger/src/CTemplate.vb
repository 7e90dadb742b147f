Imports System.Xml

''' <summary>
''' MainWindow's template store, read from and written to a templates file: the preset tree, the
''' templates' names and their settings XML.
''' </summary>
Public Class CTemplate

    ''' <summary>Preset tree: type, of Hashtables of sub-type, of Hashtables of a third level (empty where there is none).</summary>
    Public PresetTree As New Hashtable
    ''' <summary>A template's name, its levels joined by n.bn(532305725), to its ID.</summary>
    Public TemplateIDs As New Hashtable
    ''' <summary>A template's ID to its settings XML.</summary>
    Public TemplateXML As New Hashtable
    ''' <summary>A template's ID to its levels (type, sub-type, third level).</summary>
    Private levels As New Hashtable

    ''' <summary>
    ''' Reads a templates file: one entry element a template, with its levels as attributes and its
    ''' settings XML as text.
    ''' </summary>
    Public Sub LoadFromFile(ByVal sPath As String)
        PresetTree.Clear()
        TemplateIDs.Clear()
        TemplateXML.Clear()
        levels.Clear()
        Dim doc As New XmlDocument
        doc.Load(sPath)
        For Each entry As XmlElement In doc.SelectNodes("/templates/entry")
            Add(entry.GetAttribute("id"), entry.InnerText, entry.GetAttribute("type"), entry.GetAttribute("subtype"), entry.GetAttribute("subtype2"))
        Next
    End Sub

    ''' <summary>
    ''' Adds or replaces a template of the given type; its category is its sub-type and its name
    ''' the third level.
    ''' </summary>
    Public Sub AddTemplate(ByVal sID As String, ByVal sXML As String, ByVal sType As String)
        Dim doc As New XmlDocument
        doc.LoadXml(sXML)
        Dim category As XmlNode = doc.SelectSingleNode("/template/category")
        Dim name As XmlNode = doc.SelectSingleNode("/template/meta/Name")
        Add(sID, sXML, sType, If(category Is Nothing, String.Empty, category.InnerText), If(name Is Nothing, String.Empty, name.InnerText))
    End Sub

    ''' <summary>Writes the store to a file that LoadFromFile reads back.</summary>
    Public Sub SaveToFile(ByVal sPath As String)
        Using w As XmlWriter = XmlWriter.Create(sPath, New XmlWriterSettings With {.Indent = True})
            w.WriteStartElement("templates")
            For Each sID As String In TemplateXML.Keys
                Dim lv As String() = CType(levels(sID), String())
                w.WriteStartElement("entry")
                w.WriteAttributeString("id", sID)
                w.WriteAttributeString("type", lv(0))
                w.WriteAttributeString("subtype", lv(1))
                w.WriteAttributeString("subtype2", lv(2))
                w.WriteCData(CStr(TemplateXML(sID)))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Using
    End Sub

    Private Sub Add(ByVal sID As String, ByVal sXML As String, ByVal sType As String, ByVal sSubType As String, ByVal sSubType2 As String)
        Remove(sID)
        If Not PresetTree.ContainsKey(sType) Then PresetTree(sType) = New Hashtable
        Dim subTypes As Hashtable = CType(PresetTree(sType), Hashtable)
        If Not subTypes.ContainsKey(sSubType) Then subTypes(sSubType) = New Hashtable
        If sSubType2 <> String.Empty Then CType(subTypes(sSubType), Hashtable)(sSubType2) = sID
        TemplateIDs(TemplateName(sType, sSubType, sSubType2)) = sID
        TemplateXML(sID) = sXML
        levels(sID) = New String() {sType, sSubType, sSubType2}
    End Sub

    ''' <summary>The combo levels joined by n.bn(532305725), as MainWindow builds them.</summary>
    Private Function TemplateName(ByVal sType As String, ByVal sSubType As String, ByVal sSubType2 As String) As String
        Dim sName As String = sType + n.bn(532305725) + sSubType
        If sSubType2 <> String.Empty Then sName += n.bn(532305725) + sSubType2
        Return sName
    End Function

    Private Sub Remove(ByVal sID As String)
        If Not levels.ContainsKey(sID) Then Exit Sub
        Dim lv As String() = CType(levels(sID), String())
        Dim subTypes As Hashtable = CType(PresetTree(lv(0)), Hashtable)
        Dim thirdLevel As Hashtable = CType(subTypes(lv(1)), Hashtable)
        If lv(2) <> String.Empty Then thirdLevel.Remove(lv(2))
        If thirdLevel.Count = 0 Then subTypes.Remove(lv(1))
        If subTypes.Count = 0 Then PresetTree.Remove(lv(0))
        TemplateIDs.Remove(TemplateName(lv(0), lv(1), lv(2)))
        TemplateXML.Remove(sID)
        levels.Remove(sID)
    End Sub

End Class
