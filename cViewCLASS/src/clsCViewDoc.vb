Namespace cViewCLASS
''' <summary>
''' The XML document behind each settings class: its file and folder, load, clear, save and add element.
''' </summary>
Public Class clsCViewDoc
    Public xmlDoc As Xml.XmlDocument
    Public xmlFile As String = ""
    Public xmlDir As String = ""

    ''' <summary>
    ''' A missing file gives an empty document whose root is sDocName, written only when something saves.
    ''' </summary>
    Public Sub LoadFile(ByVal sFile As String, ByVal sDocName As String)
        Clear(sFile, sDocName)
        xmlDir = IO.Path.GetDirectoryName(sFile)
        If IO.File.Exists(sFile) Then xmlDoc.Load(sFile)
    End Sub

    Public Sub Clear(ByVal sFile As String, ByVal sDocName As String)
        xmlFile = sFile
        ClearXML(sDocName)
    End Sub

    Public Sub ClearXML(ByVal sDocName As String)
        xmlDoc = New Xml.XmlDocument()
        xmlDoc.AppendChild(xmlDoc.CreateElement(sDocName))
    End Sub

    Public Sub SaveFile(ByVal sFile As String)
        xmlDoc.Save(sFile)
    End Sub

    Public Function AddXMLElement(ByRef xDoc As Xml.XmlDocument, ByRef xParent As Xml.XmlNode, ByVal sName As String, ByVal sValue As String) As Xml.XmlNode
        Dim xElem As Xml.XmlElement = xDoc.CreateElement(sName)
        xElem.InnerText = sValue
        Return xParent.AppendChild(xElem)
    End Function
End Class
End Namespace
