Public Class frmCViewMAIN

    Public Sub LoadStatus(ByVal sLicenseName As String)
        StatusLabel.Text = sLicenseName
        LoadHistory()
    End Sub

    ''' <summary>Opens the report in its own window and records it in the history.</summary>
    Public Sub ProcessFile(ByVal sFile As String, ByVal bAutoClose As Boolean)
        Dim fReport As New frmCrystal
        fReport.AutoClose = bAutoClose
        fReport.Process(sFile)
        fReport.Show()
        CVMain.xmlHistory.Add(sFile)
        LoadHistory()
    End Sub

    Private Sub LoadHistory()
        HistoryList.Items.Clear()
        For i As Integer = 0 To CVMain.xmlHistory.Count - 1
            CVMain.xmlHistory.ScanHistoryNode(i)
            HistoryList.Items.Add(CVMain.xmlHistory.HistoryEntry).SubItems.Add(CVMain.xmlHistory.HistoryEntryDate.ToString("g"))
        Next
    End Sub

    Private Sub HistoryList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HistoryList.DoubleClick
        If HistoryList.SelectedItems.Count > 0 Then ProcessFile(HistoryList.SelectedItems(0).Text, False)
    End Sub

    ' Main runs the message loop with no form, so closing this window must end it.
    Private Sub frmCViewMAIN_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Application.Exit()
    End Sub

End Class
