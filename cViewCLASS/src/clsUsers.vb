Namespace cViewCLASS
Public Class clsUsers
    Inherits clsCViewDoc

    Public RemoteUser As String
    Public RemotePC As String
    Public RemoteLicense As String
    Public RemoteLicenseName As String
    Public RemoteFirst As Date
    Public RemoteRecent As Date
    Public RemoteStatus As String
    Public RemoteCount As Integer
    Public Encryption As String = ""

    ''' <summary>
    ''' Refreshed by GetUserNodes at the start of Count and UserExists, so it includes nodes added
    ''' since the last call.
    ''' </summary>
    Private xmlUserNodes As Xml.XmlNodeList

#Region " Access Functions"

    Public Sub GetUserNodes()
        xmlUserNodes = xmlDoc.GetElementsByTagName("UserNode")
    End Sub

    Public Function Count() As Integer
        GetUserNodes()
        If xmlUserNodes Is Nothing Then Return 0
        Return xmlUserNodes.Count
    End Function

    ''' <summary>
    ''' Resets the identity fields and the count only; both dates and RemoteStatus keep their
    ''' previous values.
    ''' </summary>
    Public Sub ClearUser()
        RemoteUser = ""
        RemotePC = ""
        RemoteLicense = ""
        RemoteLicenseName = ""
        RemoteCount = 0
    End Sub

#End Region

#Region " XML Reading / Writing "

    ''' <summary>
    ''' Reads one UserNode. RemoteLicenseName is the only field decrypted, and child names not
    ''' listed here are ignored.
    ''' </summary>
    Public Sub ParseXML(ByVal xUser As Xml.XmlNode)
        If xUser Is Nothing Then Exit Sub

        Dim xN As Xml.XmlNode
        Dim xName As String

        For Each xN In xUser.ChildNodes
            xName = xN.Name

            'remote control license
            If xName = "RemoteUser" Then
                RemoteUser = xN.InnerText

            ElseIf xName = "RemotePC" Then
                RemotePC = xN.InnerText

            ElseIf xName = "RemoteLicense" Then
                RemoteLicense = xN.InnerText

            ElseIf xName = "RemoteLicenseName" Then
                RemoteLicenseName = Elletra.Decrypt(xN.InnerText, Encryption)

            ElseIf xName = "RemoteFirst" Then
                ' Text that IsDate rejects leaves the previous date in place instead of raising an
                ' error.
                If IsDate(xN.InnerText) Then RemoteFirst = CDate(xN.InnerText)

            ElseIf xName = "RemoteRecent" Then
                If IsDate(xN.InnerText) Then RemoteRecent = CDate(xN.InnerText)

            ElseIf xName = "RemoteCount" Then
                ' CInt raises an exception when the text is not numeric.
                RemoteCount = CInt(xN.InnerText)

            End If
        Next
    End Sub

#End Region

    Public Function UserExists(ByVal ThisUser As String) As Boolean
        GetUserNodes()
        If xmlUserNodes Is Nothing Then Return False

        Dim xN As Xml.XmlNode
        Dim xName As System.Xml.XmlNode
        Dim xRecent As Xml.XmlNode

        ' The first UserNode whose RemoteUser text equals ThisUser wins; its RemoteRecent is set
        ' to now and the whole document is written before True is returned.
        For Each xN In xmlUserNodes
            For Each xName In xN
                If xName.Name = "RemoteUser" AndAlso xName.InnerText = ThisUser Then
                    'found user
                    For Each xRecent In xN
                        If xRecent.Name = "RemoteRecent" Then
                            xRecent.InnerText = Elletra.DateTimeFormat(Now)
                            SaveFile(xmlFile)
                        End If
                    Next
                    Return True
                End If
            Next
        Next

        Return False
    End Function

    Public Function LicenseCount() As Integer
        'run through the users to see how many licenses are used (multi)
        Dim xNode As Xml.XmlNodeList = xmlDoc.GetElementsByTagName("RemoteCount")
        Dim xUser As Xml.XmlNode
        Dim mCount As Integer = 0

        If xNode Is Nothing Then
            Return 0
        Else
            For Each xUser In xNode
                mCount += CInt(xUser.InnerText)
            Next
        End If
        Return mCount
    End Function

    Public Sub AddUser(ByVal User As String, ByVal PC As String, ByVal License As String, ByVal LicName As String)
        Dim xUsers As Xml.XmlNode = xmlDoc.SelectSingleNode("UserDoc")
        If User = "" Then Exit Sub
        If xUsers Is Nothing Then Exit Sub

        Dim xUser As Xml.XmlNode = AddXMLElement(xmlDoc, xUsers, "UserNode", "")
        AddXMLElement(xmlDoc, xUser, "RemoteUser", User)
        AddXMLElement(xmlDoc, xUser, "RemotePC", PC)

        AddXMLElement(xmlDoc, xUser, "RemoteLicense", License)
        AddXMLElement(xmlDoc, xUser, "RemoteLicenseName", Elletra.Encrypt(LicName, Encryption))

        AddXMLElement(xmlDoc, xUser, "RemoteFirst", Elletra.DateTimeFormat(Now))
        AddXMLElement(xmlDoc, xUser, "RemoteRecent", Elletra.DateTimeFormat(Now))
        AddXMLElement(xmlDoc, xUser, "RemoteCount", CalcCount(LicName, License).ToString)
        ' May overwrite the count just written, and this call is what writes the file to disk.
        RebuildCount()
    End Sub

    Public Sub RebuildCount()
        Dim sLic As String
        Dim sT As String
        Dim sCode As String = ""
        Dim sName As String

        Dim xNames As Xml.XmlNodeList = xmlDoc.GetElementsByTagName("RemoteLicenseName")
        Dim xNode As Xml.XmlNode
        Dim xTag As Xml.XmlNode

        If xNames Is Nothing Then Exit Sub

        ' sCode collects each license code seen, joined with bars. The first node with a code gets
        ' CalcCount's value and later nodes with that code get 0, so two users on code S1X with no
        ' parenthesis in the name get 2 and 0.
        For Each xNode In xNames
            'this should be an encrypted name - determine X or U by the code
            sName = Elletra.Decrypt(xNode.InnerText, Encryption)
            sLic = Elletra.SearchForTag(xNode.ParentNode, "RemoteLicense")
            If sCode.IndexOf(sLic) >= 0 Then
                'rebuilding
                xTag = Elletra.SearchForNode(xNode.ParentNode, "RemoteCount")
                xTag.InnerText = "0"
            Else
                'new req - calculate n write out
                sCode = sCode & "|" & sLic
                sT = CalcCount(sName, sLic)
                xTag = Elletra.SearchForNode(xNode.ParentNode, "RemoteCount")
                xTag.InnerText = sT
            End If
            ' Every user's RemoteRecent is restamped on each rebuild, not only the new user's.
            xTag = Elletra.SearchForNode(xNode.ParentNode, "RemoteRecent")
            xTag.InnerText = Elletra.DateTimeFormat(Now)
        Next

        SaveFile(xmlFile)
    End Sub
    Private Function CalcCount(ByVal sName As String, ByVal sCode As String) As String
        '1. if the license name contains site - 99999
        '2. if the license name contains (U... return the U value)
        '3. var. code starts with S1 - 2 
        '4 else - 1

        Try
            'get the U code to decide
            Dim ix As Integer = sName.IndexOf("(")
            If ix = -1 Then 'doesn't contain a code
                ' With no parenthesis in the name the license code decides: an S1 prefix gives 2,
                ' anything else 1.
                If sCode.StartsWith("S1") Then Return "2" Else Return "1"
            End If

            Dim ixx As Integer = sName.Substring(ix).IndexOf(" ")
            If ixx = -1 Then Return "1" 'not a simple maintenance agreement - 1 user only

            ' Takes the token between the parenthesis and the first space after it, and this token
            ' replaces the passed code for the checks below. For "Acme (5 users)", ix is 5, ixx is
            ' 2 and the token "5" is returned as the count.
            sCode = sName.Substring(ix + 1, ixx - 1)
            If sCode = "Site" Then 'only a site number for maintenance agreement
                Return "99999"
            ElseIf IsNumeric(sCode) Then
                Return sCode
            ElseIf sCode.StartsWith("S1") Then
                Return "2"
            Else
                Return "1"
            End If
        Catch ex As Exception
            ' Any exception, such as a name that is Nothing, gives one seat.
            Return "1"
        End Try
    End Function

End Class
End Namespace
