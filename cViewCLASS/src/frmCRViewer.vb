' Maximises the form and shows a Crystal Reports document in its viewer, starting at page one.
Namespace cViewCLASS
Public Class frmCRViewer

#Region "    Public Methods"

    Public Sub ShowReport(ByVal rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Me.WindowState = FormWindowState.Maximized
        CRViewer.ReportSource = rpt
        CRViewer.ShowFirstPage()
    End Sub

#End Region

End Class
End Namespace
