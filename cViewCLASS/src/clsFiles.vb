' Three classes keep settings in an XML document inherited from clsCViewDoc: database connections
' with encrypted passwords, application names with their executables, and table-name mappings for
' reports. Each class follows the same pattern. It refreshes a node list by tag name, then scans
' one node by index into public fields, clearing them first. It then writes those fields back into
' the node or appends a new element. Callers read or edit the public fields between a scan and a
' save. The index fields record which node was scanned last.
Option Strict Off
Option Explicit On
Imports Elletra.StaticElletra
Namespace cViewCLASS
Public Class clsConnect
Inherits clsCViewDoc
    ''' <summary>
    ''' Count returns 0 until GetConnectList has filled this list.
    ''' </summary>
    Private xmlConnectlist As XML.XmlNodeList
    Public ConnectDLL, ConnectServer, ConnectDB, ConnectUser, ConnectPassword As String
    Public ConnectIndex As Integer
    Public Encryption As String
    Public Sub GetConnectList()
        xmlConnectlist = xmlDoc.GetElementsByTagName("Connect")
    End Sub

    Function Count() As Integer
        If xmlConnectlist Is Nothing Then Return 0
        Return xmlConnectlist.Count
    End Function

    ''' <summary>
    ''' Fields are cleared before the lookup, so an out-of-range index (the list's indexer gives
    ''' Nothing) or a missing child leaves them empty. ConnectIndex then stays as it was. Encryption
    ''' must already hold the key that Decrypt needs.
    ''' </summary>
    Sub ScanConnectNode(ByVal cIndex As Integer)
        GetConnectList()
        Dim XmlConnect As Xml.XmlNode
        XmlConnect = xmlConnectlist(cIndex)
        Dim xChild As Xml.XmlNode
        Dim xvalue As String
        ClearConnectNode()
        If XmlConnect Is Nothing Then Exit Sub
        For Each xChild In XmlConnect.ChildNodes
            xvalue = xChild.Name
            Select Case xvalue
                Case "ConnectDLL"
                    ConnectDLL = xChild.InnerText
                Case "ConnectServer"
                    ConnectServer = xChild.InnerText
                Case "ConnectDB"
                    ConnectDB = xChild.InnerText
                Case "ConnectUser"
                    ConnectUser = xChild.InnerText
                Case "ConnectPassword"
                    ConnectPassword = Decrypt(xChild.InnerText, Encryption)
            End Select
        Next
        ConnectIndex = cIndex
    End Sub

    ''' <summary>
    ''' When there is no ConnectionDoc root, nothing is added and nothing is saved. The password is
    ''' stored through Encrypt with the current Encryption key, and the file is written at once.
    ''' </summary>
    Sub Add(ByVal DLL As String, ByVal Server As String, ByVal DB As String, ByVal User As String, ByVal Password As String)
        Dim xRoot As Xml.XmlNode
        Dim xElem As Xml.XmlNode
        xRoot = xmlDoc.SelectSingleNode("ConnectionDoc")
        If xRoot Is Nothing Then Exit Sub
        xElem = AddXMLElement(xmlDoc, xRoot, "Connect", "")
        AddXMLElement(xmlDoc, xElem, "ConnectDLL", DLL)
        AddXMLElement(xmlDoc, xElem, "ConnectServer", Server)
        AddXMLElement(xmlDoc, xElem, "ConnectDB", DB)
        AddXMLElement(xmlDoc, xElem, "ConnectUser", User)
        AddXMLElement(xmlDoc, xElem, "ConnectPassword", Encrypt(Password, Encryption))
        SaveFile(xmlFile)
    End Sub

    ''' <summary>
    ''' Matching uses only server and database, ignoring case, so "SRV1"/"Sales" finds an entry
    ''' holding "srv1"/"SALES". DLL and User are used only when adding. Each scan overwrites the
    ''' public fields, so after a hit they describe the matched entry. After a miss, a
    ''' blank-password entry is saved, so a repeat call returns "" from that entry instead of adding
    ''' another.
    ''' </summary>
    Function FindPassword(ByVal DLL As String, ByVal Server As String, ByVal DB As String, ByVal User As String) As String
        'make sure List is refreshed so that new connections can be added in
        'and then re-added to the xml doc
        GetConnectList()
        For i = 0 To xmlConnectlist.Count - 1
            ScanConnectNode(i)
            If ConnectServer.ToLower = Server.ToLower And _
                ConnectDB.ToLower = DB.ToLower Then Return ConnectPassword
        Next
        'password not found in list, add a blank one in, and rebuild the connection list
        Add(DLL, Server, DB, User, "")
        GetConnectList()
        Return ""
    End Function

    ''' <summary>
    ''' Clear must leave a ConnectionDoc root, because xRoot is used without a Nothing check.
    ''' Connection_Settings is not a Connect element, so Count stays 0 afterwards.
    ''' </summary>
    Sub Initialise()
        'initialises an empty set of connection strings
        Clear(xmlFile, "ConnectionDoc")
        Dim xRoot As XML.XmlNode
        Dim xmlNewElem As XML.XmlElement
        xRoot = xmlDoc.SelectSingleNode("ConnectionDoc")
        xmlNewElem = xmlDoc.CreateElement("Connection_Settings")
        xRoot.AppendChild(xmlNewElem)
        SaveFile(xmlFile)
        ' Encryption is set after the file is saved. Later Add, ScanConnectNode and
        ' SaveConnectNode calls use this key.
        Encryption = "ENCRYPTION_KEY_PLACEHOLDER"
    End Sub

    Sub ClearConnectNode()
        ConnectDLL = ""
        ConnectServer = ""
        ConnectDB = ""
        ConnectUser = ""
        ConnectPassword = ""
    End Sub

    ''' <summary>
    ''' RemoveAll also drops attributes. ConnectDLL is written only when non-empty, and the password
    ''' is encrypted again. Nothing is written to xmlFile here; that needs a later SaveFile call.
    ''' </summary>
    Sub SaveConnectNode(ByVal iNode As Integer)
        GetConnectList()
        Dim xmlConnect As XML.XmlNode
        xmlConnect = xmlConnectlist(iNode)
        If xmlConnect Is Nothing Then Exit Sub
        xmlConnect.RemoveAll()
        If Not ConnectDLL = "" Then AddXMLElement(xmlDoc, xmlConnect, "ConnectDLL", ConnectDLL)
        AddXMLElement(xmlDoc, xmlConnect, "ConnectServer", ConnectServer)
        AddXMLElement(xmlDoc, xmlConnect, "ConnectDB", ConnectDB)
        AddXMLElement(xmlDoc, xmlConnect, "ConnectUser", ConnectUser)
        AddXMLElement(xmlDoc, xmlConnect, "ConnectPassword", Encrypt(ConnectPassword, Encryption))
    End Sub
    ''' <summary>
    ''' iNode counts all children of the root, not just Connect elements. After Initialise and one
    ''' Add, child 0 is Connection_Settings and child 1 is the entry that ScanConnectNode calls
    ''' index 0. The server and database must match exactly, including case, and the document is not
    ''' saved.
    ''' </summary>
    Sub RemoveNode(ByVal iNode As Integer, ByVal cServer As String, ByVal cDB As String)
        Dim xParent, xMyNode As Xml.XmlNode
        Dim server, db As String
        xParent = xmlDoc.SelectSingleNode("ConnectionDoc")
        If iNode >= 0 And iNode < xParent.ChildNodes.Count Then
            xMyNode = xParent.ChildNodes(iNode)
            server = SearchForTag(xMyNode, "ConnectServer")
            db = SearchForTag(xMyNode, "ConnectDB")
            If server = cServer And db = cDB Then
                xParent.RemoveChild(xMyNode)
            End If
        End If
    End Sub
End Class

''' <summary>
''' Maps application names to the executable values stored for them under a ServerDoc root.
''' </summary>
Public Class clsServer
Inherits clsCViewDoc
    Private xmlApplist As XML.XmlNodeList
    Public ProgramName, ProgramFile As String
    Public AppIndex As Integer
    Public Sub Add(ByVal ProgName As String, ByVal ProgFile As String)
        Dim xRoot As Xml.XmlNode
        Dim xElem As Xml.XmlNode
        xRoot = xmlDoc.SelectSingleNode("ServerDoc")
        ' A document without the root is reset through ClearXML, and the root is then looked up
        ' again.
        If xRoot Is Nothing Then
            ClearXML("ServerDoc")
            xRoot = xmlDoc.SelectSingleNode("ServerDoc")
        End If
        xElem = AddXMLElement(xmlDoc, xRoot, "ApplicationEntry", "")
        AddXMLElement(xmlDoc, xElem, "ApplicationName", ProgName)
        AddXMLElement(xmlDoc, xElem, "ApplicationEXE", ProgFile)
        SaveFile(xmlFile)
    End Sub
    ''' <summary>
    ''' The first name match wins, ignoring case. The result is "" when nothing matches. Afterwards
    ''' the public fields hold the last scanned entry.
    ''' </summary>
    Function FindExe(ByVal sApp As String) As String
        Dim i As Integer
        xmlApplist = xmlDoc.GetElementsByTagName("ApplicationEntry")
        For i = 0 To xmlApplist.Count - 1
            ScanAppNode(i)
            If ProgramName.ToLower = sApp.ToLower Then Return ProgramFile
        Next
        Return ""
    End Function
    ''' <summary>
    ''' xmlApplist is not refreshed here, so FindExe or GetServerFeatures must run first to fill it.
    ''' </summary>
    Sub ScanAppNode(ByVal cIndex As Integer)
        Dim xAppNode As Xml.XmlNode
        xAppNode = xmlApplist(cIndex)
        Dim xChild As Xml.XmlNode
        Dim xValue As String
        ClearAppNode()
        If xAppNode Is Nothing Then Exit Sub
        For Each xChild In xAppNode.ChildNodes
            xValue = xChild.Name
            Select Case xValue
                Case "ApplicationName"
                    ProgramName = xChild.InnerText
                Case "ApplicationEXE"
                    ProgramFile = xChild.InnerText
            End Select
        Next
        AppIndex = cIndex
    End Sub
    Sub ClearAppNode()
        ProgramName = ""
        ProgramFile = ""
    End Sub
    ''' <summary>
    ''' Two entries give "|Calc=calc.exe|Edit=edit.exe", with each pair prefixed by "|". The result
    ''' is "" when there are none.
    ''' </summary>
    Public Function GetServerFeatures() As String
        Dim s As String = ""
        'Get a list of the application nodes
        xmlApplist = xmlDoc.GetElementsByTagName("ApplicationEntry")
        'iterate through the list getting the relevant child node values
        For i = 0 To xmlApplist.Count - 1
            ScanAppNode(i)
            s = s & "|" & ProgramName & "=" & ProgramFile
        Next
        Return s
    End Function
End Class
''' <summary>
''' Holds table substitutions (OriginalTable to NewTable) that can be limited to certain report IDs.
''' </summary>
Public Class clsTableMap
Inherits clsCViewDoc
    Private xmlMapList As XML.XmlNodeList
    Public ReportMapID, Find, Replace, MapType As String
    Public CurrentID As Integer
    ''' <summary>
    ''' "Partial" is also the value ClearMapNode restores, so a node without a MapType child reads
    ''' as Partial.
    ''' </summary>
    Sub New()
        MapType = "Partial"
    End Sub

    Sub GetList()
        xmlMapList = xmlDoc.GetElementsByTagName("TableMap")
    End Sub

    Function Count() As Integer
        If xmlMapList Is Nothing Then Return 0
        Return xmlMapList.Count
    End Function

    Sub ScanNode(ByVal cIndex As Integer)
        Dim xTabMapNode As XML.XmlNode
        GetList()
        xTabMapNode = xmlMapList(cIndex)
        Dim xChild As XML.XmlNode
        Dim xvalue As String
        ClearMapNode()
        If xTabMapNode Is Nothing Then Exit Sub
        For Each xChild In xTabMapNode.ChildNodes
            xvalue = xChild.Name
            Select Case xvalue
                Case "ReportMapID"
                    ReportMapID = xChild.InnerText
                Case "OriginalTable"
                    Find = xChild.InnerText
                Case "NewTable"
                    Replace = xChild.InnerText
                Case "MapType"
                    MapType = xChild.InnerText
            End Select
        Next
        CurrentID = cIndex
    End Sub

    Sub ClearMapNode()
        ReportMapID = ""
        Find = ""
        Replace = ""
        MapType = "Partial"
    End Sub

    ''' <summary>
    ''' CurrentID is taken before appending, so with three maps the new one gets index 3. MapType
    ''' comes from the current field, not a parameter. The Find and Replace parameters shadow the
    ''' fields, so those fields stay unchanged.
    ''' </summary>
    Sub Add(ByVal Rpt As String, ByVal Find As String, ByVal Replace As String)
        Dim xRoot As XML.XmlNode
        Dim xElem As XML.XmlNode
        xRoot = xmlDoc.SelectSingleNode("TableMappingDoc")
        If xRoot Is Nothing Then Exit Sub
        GetList()
        CurrentID = Count()
        xElem = AddXMLElement(xmlDoc, xRoot, "TableMap", "")
        AddXMLElement(xmlDoc, xElem, "ReportMapID", Rpt)
        AddXMLElement(xmlDoc, xElem, "OriginalTable", Find)
        AddXMLElement(xmlDoc, xElem, "NewTable", Replace)
        AddXMLElement(xmlDoc, xElem, "MapType", MapType)
        SaveFile(xmlFile)
    End Sub


    ''' <summary>
    ''' Unlike SaveConnectNode, this saves the file straight after rebuilding the node's children.
    ''' </summary>
    Sub SaveMapNode(ByVal iNode As Integer)
        Dim xMapNode As XML.XmlNode
        GetList()
        xMapNode = xmlMapList(iNode)
        If xMapNode Is Nothing Then Exit Sub
        xMapNode.RemoveAll()
        AddXMLElement(xmlDoc, xMapNode, "ReportMapID", ReportMapID)
        AddXMLElement(xmlDoc, xMapNode, "OriginalTable", Find)
        AddXMLElement(xmlDoc, xMapNode, "NewTable", Replace)
        AddXMLElement(xmlDoc, xMapNode, "MapType", MapType)
        SaveFile(xmlFile)
    End Sub
    ''' <summary>
    ''' The check reads ReportMapID from the last scanned node. An empty value means the map applies
    ''' to every report. IDs are split on commas without trimming, so "1, 2" does not match "2",
    ''' because the second item is " 2".
    ''' </summary>
    Function CheckID(ByVal sID As String) As Boolean
        Dim rptArr() As String
        Dim r As String
        If ReportMapID = "" Then Return True
        rptArr = Split(ReportMapID, ",")
        For Each r In rptArr
            If r = sID Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The index counts the root's children. The file is deleted when no TableMap remains and saved
    ''' otherwise.
    ''' </summary>
    Sub RemoveNode(ByVal iNode As Integer)
        Dim xParent, xMyNode As XML.XmlNode
        xParent = xmlDoc.SelectSingleNode("TableMappingDoc")
        If iNode >= 0 And iNode < xParent.ChildNodes.Count Then
            xMyNode = xParent.ChildNodes(iNode)
            xParent.RemoveChild(xMyNode)
        End If
        GetList()
        If Count() = 0 Then
            RemoveFile(xmlFile)
        Else
            SaveFile(xmlFile)
        End If
    End Sub
    ''' <summary>
    ''' Deletion happens only when the file exists, so a missing file is ignored.
    ''' </summary>
    Sub RemoveFile(ByVal sFile As String)
        If IO.File.Exists(sFile) Then
            IO.File.Delete(sFile)
        End If
    End Sub
End Class
End Namespace
