Namespace cViewCLASS
''' <summary>
''' Holds the licence fields that GetStatus reads from a LicenseDoc document and SaveXML writes
''' back, with the name, display name, code and registration stored through Encrypt and Decrypt
''' keyed by the Encryption field.
''' </summary>
Public Class clsLicense
    Inherits clsCViewDoc

    Public LicenseStatus As String = ""
    Public LicenseName As String = ""
    Public LicenseFormat As String = ""
    Public Encryption As String = ""
    Public DisplayName As String = ""
    Public LicenseCode As String = ""
    Public LicenseDate As Date
    Public Registration As String = ""
    Public MachineName As String = ""
    Public Instructions As String = ""

    ''' <summary>
    ''' "Expired" when no licence is loaded, "Invalid" when its Registration fails the check digits,
    ''' otherwise "Valid".
    ''' </summary>
    Public Sub GetStatus(ByVal sProduct As String, ByVal sVersion As String)
        Dim xRoot As Xml.XmlNode = Nothing
        ' xmlDoc stays Nothing until LoadFile or Clear runs, so a fresh instance with nothing
        ' loaded ends as "Expired".
        If xmlDoc IsNot Nothing Then xRoot = xmlDoc.SelectSingleNode("LicenseDoc")
        LicenseStatus = "Expired"
        ' A missing License.xml still loads as an empty LicenseDoc root, and that root without
        ' children also ends here as "Expired".
        If xRoot Is Nothing OrElse Not xRoot.HasChildNodes Then Exit Sub

        ' Elements are read in file order. An encrypted element that comes before Encryption is
        ' decoded with the key the field held before the loop. Unknown names are ignored, and a
        ' repeated name keeps its last value.
        For Each xN As Xml.XmlNode In xRoot.ChildNodes
            Select Case xN.Name
                Case "LicenseFormat" : LicenseFormat = xN.InnerText
                Case "Encryption" : Encryption = xN.InnerText
                Case "LicenseName" : LicenseName = Elletra.Decrypt(xN.InnerText, Encryption)
                Case "DisplayName" : DisplayName = Elletra.Decrypt(xN.InnerText, Encryption)
                Case "LicenseCode" : LicenseCode = Elletra.Decrypt(xN.InnerText, Encryption)
                ' A date that IsDate rejects leaves LicenseDate as it was, which is the zero Date
                ' on a new instance.
                Case "LicenseDate" : If IsDate(xN.InnerText) Then LicenseDate = CDate(xN.InnerText)
                Case "Registration" : Registration = Elletra.Decrypt(xN.InnerText, Encryption)
                Case "MachineName" : MachineName = xN.InnerText
                Case "Instructions" : Instructions = xN.InnerText
            End Select
        Next

        ' Registration is still "" when the element is absent, so the check is then made on a
        ' zero-length code.
        If Elletra.CalcCheckDigits(Registration, Registration.Length) <> 0 Then
            LicenseStatus = "Invalid"
        Else
            LicenseStatus = "Valid"
        End If
    End Sub

    ''' <summary>Encryption is written first, so GetStatus holds the key before the encrypted values.</summary>
    Public Sub SaveXML(ByVal sFile As String)
        ' Clear sets xmlFile and starts a new document, so whatever was loaded is dropped and the
        ' file is rebuilt only from the fields.
        Clear(sFile, "LicenseDoc")
        Dim xRoot As Xml.XmlNode = xmlDoc.SelectSingleNode("LicenseDoc")

        AddXMLElement(xmlDoc, xRoot, "LicenseFormat", LicenseFormat)
        AddXMLElement(xmlDoc, xRoot, "Encryption", Encryption)
        AddXMLElement(xmlDoc, xRoot, "LicenseName", Elletra.Encrypt(LicenseName, Encryption))
        AddXMLElement(xmlDoc, xRoot, "DisplayName", Elletra.Encrypt(DisplayName, Encryption))
        AddXMLElement(xmlDoc, xRoot, "LicenseCode", Elletra.Encrypt(LicenseCode, Encryption))
        ' The date is written through DateTimeFormat, and GetStatus reads it back only if IsDate
        ' accepts that text.
        AddXMLElement(xmlDoc, xRoot, "LicenseDate", Elletra.DateTimeFormat(LicenseDate))
        AddXMLElement(xmlDoc, xRoot, "Registration", Elletra.Encrypt(Registration, Encryption))
        AddXMLElement(xmlDoc, xRoot, "MachineName", MachineName)
        AddXMLElement(xmlDoc, xRoot, "Instructions", Instructions)
        SaveFile(sFile)
    End Sub

End Class
End Namespace
