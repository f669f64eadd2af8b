''' <summary>
''' Shows one Crystal Reports file in the crViewer control. Process is the entry point: it replaces
''' the report document, reloads stored passwords from Connect.xml in CVMain.DataDir and loads the
''' report. It then calls LoginDatabase to apply those passwords to the tables of the report and of
''' each subreport, and finally binds the document to the viewer. Main must have set DataDir before
''' Process runs.
''' </summary>
Public Class frmCrystal

    Private crDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
    Private xmlConnect As New cViewCLASS.clsConnect
    Public AutoClose As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Sub Process(ByVal sRpt As String)
        Dim sConnect As String
        'load connector file

        ' The previous document is released, and a new document and connection set on each call
        ' keep nothing from a previously opened report.
        crDoc.Dispose()
        crDoc = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
        xmlConnect = New cViewCLASS.clsConnect()
        sConnect = CVMain.DataDir & "\Connect.xml"
        xmlConnect.LoadFile(sConnect, "ConnectionDoc")
        Try
            ' A failure to load the report, or to log on to its main tables, lands in the Catch
            ' below and returns early, so the title and window state are not updated.
            crDoc.Load(sRpt)

            LoginDatabase()
        Catch ex As Exception
            MsgBox("Error Loading report: " & ex.Message, MsgBoxStyle.Exclamation, "Load Report")
            Exit Sub
        End Try


        Me.Text = sRpt
        Me.WindowState = FormWindowState.Maximized
        Me.crViewer.ShowLogo = False
        Me.crViewer.ReportSource = Me.crDoc
        Me.crViewer.Refresh()

    End Sub

    Sub LoginDatabase()
        Dim reportObject As CrystalDecisions.CrystalReports.Engine.ReportObject
        Dim subreportObject As CrystalDecisions.CrystalReports.Engine.SubreportObject
        Dim subreportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim LogInfo As CrystalDecisions.Shared.TableLogOnInfo
        Dim Table As CrystalDecisions.CrystalReports.Engine.Table
        Dim sPass As String

        ' A table whose server, database and user match a stored entry gets that password. An
        ' empty result from FindPassword leaves the logon saved in the report untouched.
        ' Exceptions here are not caught locally and reach the handler in Process.
        For Each Table In crDoc.Database.Tables
            LogInfo = Table.LogOnInfo
            sPass = xmlConnect.FindPassword("", LogInfo.ConnectionInfo.ServerName, LogInfo.ConnectionInfo.DatabaseName, LogInfo.ConnectionInfo.UserID)
            If sPass <> "" Then
                LogInfo.ConnectionInfo.Password = sPass

                Table.ApplyLogOnInfo(LogInfo)
            End If

        Next

        ' Subreports carry their own table lists, so each subreport object is opened by name and
        ' given the same password lookup.
        For Each reportObject In crDoc.ReportDefinition.ReportObjects
            If reportObject.Kind = CrystalDecisions.Shared.ReportObjectKind.SubreportObject Then
                ' A failure in one subreport is swallowed and leaves its tables without applied
                ' passwords. The loop then moves on to the next report object.
                Try

                    subreportObject = CType(reportObject, CrystalDecisions.CrystalReports.Engine.SubreportObject)
                    subreportDocument = crDoc.OpenSubreport(subreportObject.SubreportName)
                    For Each Table In subreportDocument.Database.Tables
                        LogInfo = Table.LogOnInfo
                        sPass = xmlConnect.FindPassword("", LogInfo.ConnectionInfo.ServerName, LogInfo.ConnectionInfo.DatabaseName, LogInfo.ConnectionInfo.UserID)
                        If sPass <> "" Then
                            LogInfo.ConnectionInfo.Password = sPass

                            Table.ApplyLogOnInfo(LogInfo)
                        End If

                    Next
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

End Class
