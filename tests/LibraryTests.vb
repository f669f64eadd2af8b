' The library's classes as a caller uses them, on files in a temp folder.
Public Class LibraryTests
    Inherits TempFolder

    ''' <summary>
    ''' FindPassword matches "SRV"/"Sales" to the stored "srv"/"sales" entry even with a different
    ''' user. An unknown database gives "" and a blank entry, which the reload and Count of 2 show
    ''' was written to the file.
    ''' </summary>
    <Test> Public Sub ConnectStoresEncryptedPasswordsAndAddsABlankEntryForAnUnknownConnection()
        Dim sFile As String = Path.Combine(Dir, "Connect.xml")
        Dim conn As New clsConnect
        conn.LoadFile(sFile, "ConnectionDoc")
        conn.Initialise()
        conn.Add("", "srv", "sales", "sa", "secret")
        StringAssert.DoesNotContain("secret", File.ReadAllText(sFile))

        ' The second instance is given conn's Encryption so it can decode the password that Add
        ' stored encrypted.
        Dim again As New clsConnect With {.Encryption = conn.Encryption}
        again.LoadFile(sFile, "ConnectionDoc")
        Assert.AreEqual("secret", again.FindPassword("", "SRV", "Sales", "other"))
        Assert.AreEqual("", again.FindPassword("", "srv", "stock", "sa"))
        again.LoadFile(sFile, "ConnectionDoc")
        again.GetConnectList()
        Assert.AreEqual(2, again.Count())
        again.ScanConnectNode(1)
        Assert.AreEqual({"srv", "stock", "sa", ""}, {again.ConnectServer, again.ConnectDB, again.ConnectUser, again.ConnectPassword})

        ' Index 0 is the Connection_Settings element, so the first Connect entry is child 1.
        again.ConnectPassword = "changed"
        again.SaveConnectNode(1)
        Assert.AreEqual("changed", again.FindPassword("", "srv", "stock", "sa"))
        ' Two removals are made with differently cased database names, yet the count afterwards
        ' drops only from 2 to 1.
        again.RemoveNode(1, "srv", "Sales")
        again.RemoveNode(1, "srv", "sales")
        again.GetConnectList()
        Assert.AreEqual(1, again.Count())
    End Sub

    ''' <summary>
    ''' FindExe finds "B" when asked for "b", and gives "" for an unknown name. The reload shows Add
    ''' saved each entry, and GetServerFeatures puts "|" before each Name=exe pair, in the order
    ''' added.
    ''' </summary>
    <Test> Public Sub ServerFindsProgramsIgnoringCaseAndListsFeatures()
        Dim srv As New clsServer
        srv.LoadFile(Path.Combine(Dir, "Server.xml"), "ServerDoc")
        srv.Add("A", "a.exe")
        srv.Add("B", "b.exe")
        srv.LoadFile(srv.xmlFile, "ServerDoc")
        Assert.AreEqual("b.exe", srv.FindExe("b"))
        Assert.AreEqual("", srv.FindExe("c"))
        Assert.AreEqual("|A=a.exe|B=b.exe", srv.GetServerFeatures())
    End Sub

    ''' <summary>
    ''' The first entry is stored with MapType "Partial" because MapType becomes "Full" only
    ''' afterwards. CheckID matches whole ids: "15" is in "12,15" but "1" is not. The Full entry
    ''' with no ids accepts any id, such as "99".
    ''' </summary>
    <Test> Public Sub TableMapStoresMapsChecksIdsAndDeletesTheFileWhenNoneRemain()
        Dim sFile As String = Path.Combine(Dir, "TableMap.xml")
        Dim map As New clsTableMap
        map.LoadFile(sFile, "TableMappingDoc")
        map.Add("12,15", "Orders", "Orders2024")
        map.MapType = "Full"
        map.Add("", "Lines", "Lines2024")

        Dim again As New clsTableMap
        again.LoadFile(sFile, "TableMappingDoc")
        again.ScanNode(0)
        Assert.AreEqual({"12,15", "Orders", "Orders2024", "Partial"}, {again.ReportMapID, again.Find, again.Replace, again.MapType})
        Assert.IsTrue(again.CheckID("15"))
        Assert.IsFalse(again.CheckID("1"))
        again.Replace = "Orders2025"
        ' third reads "Orders2025" after a fresh load, so SaveMapNode wrote the change to the
        ' file. Removing the last remaining entry deletes the file.
        again.SaveMapNode(0)
        again.ScanNode(1)
        Assert.AreEqual("Full", again.MapType)
        Assert.IsTrue(again.CheckID("99"))

        Dim third As New clsTableMap
        third.LoadFile(sFile, "TableMappingDoc")
        third.RemoveNode(1)
        Assert.IsTrue(File.Exists(sFile))
        third.ScanNode(0)
        Assert.AreEqual("Orders2025", third.Replace)
        third.RemoveNode(0)
        Assert.IsFalse(File.Exists(sFile))
    End Sub

    <Test> Public Sub HistoryRefreshesTheDateOfAReopenedFileInItsPlace()
        Dim sFile As String = Path.Combine(Dir, "History.xml")
        Dim hist As New clsHistory
        hist.LoadFile(sFile, "ViewerHistoryDoc")
        hist.Add("a.rpt")
        hist.Add("b.rpt")
        ' Today's timestamps are rewritten to a fixed 2020 one, so a date refreshed by the second
        ' Add can be told apart from an untouched one.
        File.WriteAllText(sFile, File.ReadAllText(sFile).Replace(Now.ToString("dd-MMMM-yyyy HH:mm"), "01-January-2020 10:00"))

        hist.LoadFile(sFile, "ViewerHistoryDoc")
        hist.Add("a.rpt")
        hist.LoadFile(sFile, "ViewerHistoryDoc")
        ' Adding "a.rpt" again adds no entry, so there are still 2. a.rpt stays at index 0 with
        ' today's date, and b.rpt keeps the 2020 timestamp.
        Assert.AreEqual(2, hist.Count())
        hist.ScanHistoryNode(0)
        Assert.AreEqual("a.rpt", hist.HistoryEntry)
        Assert.AreEqual(Today, hist.HistoryEntryDate.Date)
        hist.ScanHistoryNode(1)
        Assert.AreEqual(New Date(2020, 1, 1, 10, 0, 0), hist.HistoryEntryDate)
    End Sub

    ''' <summary>
    ''' lLeft 3210 and sOption "Folder" were never set, so they come from Initialise. Calling
    ''' Initialise after LoadFile gives InstanceFolder the loaded file's folder plus "\Instance".
    ''' ParseTags then lays the saved values over those defaults.
    ''' </summary>
    <Test> Public Sub ViewerSettingsReadBackWhatWasSaved()
        Dim sFile As String = Path.Combine(Dir, "Viewer.xml")
        Dim view As New clsViewer
        view.Initialise()
        view.lTop = 100
        view.lCol0 = 250
        view.lColRun = 7
        view.sState = "Maximized"
        view.SortCol = "Date"
        view.SaveXML(sFile)

        Dim again As New clsViewer
        again.LoadFile(sFile, "ViewerSettingsDoc")
        again.Initialise()
        Assert.AreEqual(Dir & "\Instance", again.InstanceFolder)
        again.ParseTags()
        Assert.AreEqual({100L, 3210L, 250L, 7L}, {again.lTop, again.lLeft, again.lCol0, again.lColRun})
        Assert.AreEqual({"Maximized", "Folder", "Date"}, {again.sState, again.sOption, again.SortCol})
    End Sub

    ''' <summary>
    ''' The name is stored encrypted with "key", so reading it back needs the same Encryption.
    ''' ResellerSite was not set before saving, yet reads back as the asserted site.
    ''' </summary>
    <Test> Public Sub ResellerIsStoredEncryptedAndReadBackWithTheSameKey()
        Dim sFile As String = Path.Combine(Dir, "Reseller.xml")
        Dim res As New clsReseller With {.ResellerName = "Acme Resale", .Encryption = "key"}
        res.SaveXML(sFile)
        StringAssert.DoesNotContain("Acme", File.ReadAllText(sFile))

        Dim again As New clsReseller With {.Encryption = "key"}
        again.LoadFile(sFile, "ResellerDoc")
        again.ParseXML()
        Assert.AreEqual({"Acme Resale", "www.reseller.example"}, {again.ResellerName, again.ResellerSite})
    End Sub

    ''' <summary>
    ''' Four AddUser calls give a Count of 3. LicenseCount counts LIC1 once as a site licence
    ''' (99999) and LIC2 as 5, so two seats on LIC1 add nothing. UserExists is case-sensitive, and
    ''' the second UserNode reads back as amy with RemoteCount 0 and today's date.
    ''' </summary>
    <Test> Public Sub UsersCountSeatsOncePerLicense()
        Dim sFile As String = Path.Combine(Dir, "Users.xml")
        Dim users As New clsUsers With {.Encryption = "key"}
        users.LoadFile(sFile, "UserDoc")
        users.AddUser("bob", "PC1", "LIC1", "Acme (Site License)")
        users.AddUser("amy", "PC2", "LIC1", "Acme (Site License)")
        users.AddUser("tom", "PC3", "LIC2", "Beta (5 Users)")
        users.AddUser("", "PC4", "LIC3", "Gamma")

        Dim again As New clsUsers With {.Encryption = "key"}
        again.LoadFile(sFile, "UserDoc")
        Assert.AreEqual(3, again.Count())
        Assert.AreEqual(99999 + 5, again.LicenseCount())
        Assert.IsTrue(again.UserExists("amy"))
        Assert.IsFalse(again.UserExists("Amy"))
        again.ParseXML(again.xmlDoc.SelectNodes("//UserNode")(1))
        Assert.AreEqual({"amy", "PC2", "LIC1", "Acme (Site License)"}, {again.RemoteUser, again.RemotePC, again.RemoteLicense, again.RemoteLicenseName})
        Assert.AreEqual(0, again.RemoteCount)
        Assert.AreEqual(Today, again.RemoteRecent.Date)
    End Sub

    ''' <summary>
    ''' The private watcher and ActionNumber fields are read through reflection. SetTrigger watches
    ''' TriggerFilepath's folder with its file name as the filter. Watcher events arrive on another
    ''' thread, so the loop polls up to 50 times 100 ms for the one action to run.
    ''' </summary>
    <Test> Public Sub TriggerWatchesForTheFileUntilStopped()
        Dim trig As New clsTrigger With {.TriggerFilepath = Path.Combine(Dir, "go.txt")}
        trig.SetTrigger()
        Dim watch As FileSystemWatcher = CType(GetType(clsTrigger).GetField("_TriggerWatch", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(trig), FileSystemWatcher)
        Assert.AreEqual({Dir, "go.txt"}, {watch.Path, watch.Filter})
        Assert.IsTrue(watch.EnableRaisingEvents)
        trig.TriggerActionCount = 1
        trig.TriggerActionType = {"Write Event"}
        File.WriteAllText(trig.TriggerFilepath, "")
        Dim fired As Reflection.FieldInfo = GetType(clsTrigger).GetField("ActionNumber", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For i As Integer = 1 To 50
            If CInt(fired.GetValue(trig)) = 1 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.AreEqual(1, fired.GetValue(trig), "the trigger ran through its actions when the file was created")
        trig.StopTrigger()
        Assert.IsFalse(watch.EnableRaisingEvents Or trig.TriggerEnabled)
    End Sub

    ''' <summary>
    ''' ShowReport maximises the form and hands the same ReportDocument instance to the control
    ''' named CRViewer.
    ''' </summary>
    <Test> Public Sub ReportViewerShowsTheReportMaximised()
        Dim sFile As String = Path.Combine(Dir, "r.rpt")
        File.WriteAllText(sFile, "<Report><Table Server=""srv"" Database=""sales"" User=""sa""/></Report>")
        Dim rpt As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        rpt.Load(sFile)
        Using f As New frmCRViewer
            f.ShowReport(rpt)
            Assert.AreEqual(FormWindowState.Maximized, f.WindowState)
            Assert.AreSame(rpt, CType(f.Controls("CRViewer"), CrystalDecisions.Windows.Forms.CrystalReportViewer).ReportSource)
        End Using
    End Sub

    ''' <summary>
    ''' Case is ignored: an ordinal descending sort would give "b", "a", "C", while this comparer
    ''' gives "C", "b", "a".
    ''' </summary>
    <Test> Public Sub ReverserSortsDescendingIgnoringCase()
        Dim names() As String = {"b", "C", "a"}
        Array.Sort(names, New myReverserClass)
        Assert.AreEqual({"C", "b", "a"}, names)
    End Sub
End Class
