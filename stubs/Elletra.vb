' Stand-in for the maker's utility module (Elletra.StaticElletra, also known to some callers as
' Chelsea.StaticChelsea), which can't be had: only the members this program calls, written from
' their callers. CalcCheckDigits is a licence stand-in: it refuses every code.
Namespace Elletra
Public Module StaticElletra

    ''' <summary>AES keyed by sKey, as Base64 so the result is safe in XML. No key leaves the text as it is.</summary>
    Public Function Encrypt(ByVal sText As String, ByVal sKey As String) As String
        If sKey = "" OrElse sText = "" Then Return sText
        Dim b() As Byte = Text.Encoding.UTF8.GetBytes(sText)
        Return Convert.ToBase64String(Cipher(sKey).CreateEncryptor().TransformFinalBlock(b, 0, b.Length))
    End Function

    Public Function Decrypt(ByVal sText As String, ByVal sKey As String) As String
        If sKey = "" OrElse sText = "" Then Return sText
        Dim b() As Byte = Convert.FromBase64String(sText)
        Return Text.Encoding.UTF8.GetString(Cipher(sKey).CreateDecryptor().TransformFinalBlock(b, 0, b.Length))
    End Function

    Private Function Cipher(ByVal sKey As String) As Security.Cryptography.Aes
        Dim aes As Security.Cryptography.Aes = Security.Cryptography.Aes.Create()
        Dim hash() As Byte = Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(sKey))
        aes.Key = hash
        aes.IV = hash.Take(16).ToArray()
        Return aes
    End Function

    Public Function SearchForNode(ByVal xNode As Xml.XmlNode, ByVal sName As String) As Xml.XmlNode
        Return xNode(sName)
    End Function

    Public Function SearchForTag(ByVal xNode As Xml.XmlNode, ByVal sName As String) As String
        Dim xChild As Xml.XmlNode = xNode(sName)
        If xChild Is Nothing Then Return ""
        Return xChild.InnerText
    End Function

    Public Function DateTimeFormat(ByVal dDate As Date) As String
        Return dDate.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>Licence stand-in: the real check digits can't be had, so every code is refused (never 0).</summary>
    Public Function CalcCheckDigits(ByVal sCode As String, ByVal iLength As Integer) As Integer
        Return 1
    End Function

    Public Sub SaveAppKey(ByVal sName As String, ByVal sValue As String)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Elletra Technologies", sName, sValue)
    End Sub

    Public Function IsVista() As Boolean
        Return Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6
    End Function

    Public Function PublicDataFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    End Function

    Public Sub WriteLogMessage(ByVal sFile As String, ByVal sMessage As String, ByVal sSource As String, ByVal bAppend As Boolean)
        Using w As New IO.StreamWriter(sFile, bAppend)
            w.WriteLine(sMessage)
        End Using
    End Sub

End Module
End Namespace
