' The program's licence check, activation, main window and report viewing, through its own classes; MsgBox paths are left to a person at the screen.
Public Class ProgramTests
    Inherits TempFolder

    ''' <summary>
    ''' A licence that is never loaded reports "Expired".
    ''' </summary>
    <Test> Public Sub LicenseIsExpiredWhenMissingAndInvalidWhenItsCodeFailsTheCheck()
        Dim sFile As String = Path.Combine(Dir, "License.xml")
        Dim lic As New clsLicense
        lic.GetStatus("cView", "V1")
        Assert.AreEqual("Expired", lic.LicenseStatus)

        ' Registration is written encrypted, as the check on the file text shows. GetStatus
        ' reports "Invalid" because CalcCheckDigits gives non-zero for this code.
        lic = New clsLicense With {.Encryption = "2008 CTL", .LicenseName = "Acme (5 Users)", .Registration = "V1234567890123456789"}
        lic.SaveXML(sFile)
        StringAssert.DoesNotContain("V1234567890", File.ReadAllText(sFile))
        ' again has no Encryption of its own: it takes the key from the file's Encryption element,
        ' which SaveXML writes before the encrypted values.
        Dim again As New clsLicense
        again.LoadFile(sFile, "LicenseDoc")
        again.GetStatus("cView", "V1")
        Assert.AreEqual({"Invalid", "Acme (5 Users)", "V1234567890123456789"}, {again.LicenseStatus, again.LicenseName, again.Registration})
    End Sub

    ''' <summary>
    ''' ActivateProduct is private, so it is invoked through reflection and returns its refusal
    ''' text. An empty name, a two-letter name, a short code and a code that fails the check are
    ''' each refused, and no licence file is written.
    ''' </summary>
    <Test> Public Sub ActivationRefusesBadNamesAndCodes()
        Dim sFile As String = Path.Combine(Dir, "License.xml")
        Dim activate As Reflection.MethodInfo = GetType(frmActivate).GetMethod("ActivateProduct", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Using f As New frmActivate
            Assert.AreEqual("You must enter a name for the license file", activate.Invoke(f, {sFile, "", "V1234567890123456789"}))
            Assert.AreEqual("License name too short", activate.Invoke(f, {sFile, "Ac", "V1234567890123456789"}))
            Assert.AreEqual("Invalid Activation Code", activate.Invoke(f, {sFile, "Acme", "V12345"}))
            Assert.AreEqual("Invalid Activation Code", activate.Invoke(f, {sFile, "Acme", "V1234567890123456789"}))
        End Using
        Assert.IsFalse(File.Exists(sFile))
    End Sub

    ''' <summary>
    ''' The srv/sales table and the subreport's SRV/Sales table get the stored "secret", case aside.
    ''' The stock table gets no password, and a blank entry for it is added to Connect.xml, so Count
    ''' becomes 2.
    ''' </summary>
    <Test> Public Sub MainWindowOpensAReportWithStoredPasswordsAndRecordsItInTheHistory()
        CVMain.DataDir = Dir
        Dim conn As New clsConnect
        conn.LoadFile(Path.Combine(Dir, "Connect.xml"), "ConnectionDoc")
        conn.Add("", "srv", "sales", "sa", "secret")
        CVMain.xmlHistory = New clsHistory
        CVMain.xmlHistory.LoadFile(Path.Combine(Dir, "History.xml"), "ViewerHistoryDoc")
        Dim sReport As String = Path.Combine(Dir, "Sales.rpt")
        File.WriteAllText(sReport, "<Report><Table Server=""srv"" Database=""sales"" User=""sa""/><Table Server=""srv"" Database=""stock"" User=""sa""/>" &
                          "<Subreport Name=""Lines""><Table Server=""SRV"" Database=""Sales"" User=""sa""/></Subreport></Report>")

        Dim fMain As New frmCViewMAIN
        fMain.LoadStatus("Acme (5 Users)")
        Assert.AreEqual("Acme (5 Users)", fMain.StatusLabel.Text)
        fMain.ProcessFile(sReport, True)

        ' ProcessFile returns no form, so the report window is taken as the last frmCrystal among
        ' the open forms.
        Dim fReport As frmCrystal = Application.OpenForms.OfType(Of frmCrystal)().Last()
        Assert.AreEqual(sReport, fReport.Text)
        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = CType(fReport.crViewer.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Assert.AreEqual("secret", rpt.Database.Tables(0).LogOnInfo.ConnectionInfo.Password)
        Assert.IsNull(rpt.Database.Tables(1).LogOnInfo.ConnectionInfo.Password)
        Assert.AreEqual("secret", rpt.OpenSubreport("Lines").Database.Tables(0).LogOnInfo.ConnectionInfo.Password)

        ' conn is reloaded from the file to see the entry that opening the report added.
        conn.LoadFile(conn.xmlFile, "ConnectionDoc")
        Assert.AreEqual("", conn.FindPassword("", "srv", "stock", "sa"))
        conn.GetConnectList()
        Assert.AreEqual(2, conn.Count())
        Assert.AreEqual(sReport, fMain.HistoryList.Items(0).Text)
        fReport.Close()
        fMain.Dispose()
    End Sub
End Class
