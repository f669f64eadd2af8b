' Loads and saves the reseller name and site in an XML document rooted at ResellerDoc, using the
' base document's xmlDoc, Clear and SaveFile members. Both values go through Elletra.Decrypt or
' Elletra.Encrypt with Encryption as the key, so Encryption must hold the same value at save and
' at load for the text to come back unchanged.
Namespace cViewCLASS
Public Class clsReseller
    Inherits clsCViewDoc

    Public ResellerName As String = "Sample Reseller Company"
    Public ResellerSite As String = "www.reseller.example"
    Public Encryption As String = ""

#Region " XML Reading / Writing "

    Public Sub ParseXML()
        Dim xN As Xml.XmlNode
        Dim xName As String
        Dim xRoot As Xml.XmlNode = xmlDoc.SelectSingleNode("ResellerDoc")
        If xRoot Is Nothing Then Exit Sub

        For Each xN In xRoot.ChildNodes
            xName = xN.Name

            If xName = "ResellerName" Then
                ' Decrypts with whatever Encryption holds at this point in the loop, so an
                ' Encryption element placed after the name elements only affects the elements that
                ' follow it.
                ResellerName = Elletra.Decrypt(xN.InnerText, Encryption)

            ElseIf xName = "ResellerSite" Then
                ResellerSite = Elletra.Decrypt(xN.InnerText, Encryption)

            ElseIf xName = "Encryption" Then
                Encryption = xN.InnerText

            End If
        Next
    End Sub

    Public Sub SaveXML(ByVal sFile As String)
        Clear(sFile, "ResellerDoc")
        Dim xRoot As Xml.XmlNode = xmlDoc.SelectSingleNode("ResellerDoc")

        AddXMLElement(xmlDoc, xRoot, "ResellerName", Elletra.Encrypt(ResellerName, Encryption))
        AddXMLElement(xmlDoc, xRoot, "ResellerSite", Elletra.Encrypt(ResellerSite, Encryption))
        SaveFile(sFile)
    End Sub

#End Region

End Class
End Namespace
