' Stand-in for the Crystal Reports engine and viewer (CrystalDecisions.*), a renderer that can't be
' had here: only the members the program calls. Load reads a plain XML report of its own, e.g.
' <Report><Table Server="srv" Database="sales" User="sa"/><Subreport Name="Lines"><Table .../></Subreport></Report>,
' and the viewer draws, as text, the report's file and each table's logon.
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.Shared
Public Enum ReportObjectKind
    SubreportObject
End Enum

Public Class ConnectionInfo
    Public ServerName, DatabaseName, UserID, Password As String

    Friend Function Copy() As ConnectionInfo
        Return CType(MemberwiseClone(), ConnectionInfo)
    End Function
End Class

Public Class TableLogOnInfo
    Public ConnectionInfo As New ConnectionInfo

    Friend Function Copy() As TableLogOnInfo
        Return New TableLogOnInfo With {.ConnectionInfo = ConnectionInfo.Copy()}
    End Function
End Class
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine
Public Class Table
    Private mLogOn As New TableLogOnInfo

    ''' <summary>A copy: a change reaches the table only through ApplyLogOnInfo.</summary>
    Public ReadOnly Property LogOnInfo As TableLogOnInfo
        Get
            Return mLogOn.Copy()
        End Get
    End Property

    Public Sub ApplyLogOnInfo(ByVal info As TableLogOnInfo)
        mLogOn = info.Copy()
    End Sub
End Class

Public Class Database
    Public ReadOnly Tables As New List(Of Table)
End Class

Public Class ReportObject
    Public Kind As ReportObjectKind
End Class

Public Class SubreportObject
    Inherits ReportObject
    Public SubreportName As String
    Friend Report As New ReportDocument
End Class

Public Class ReportDefinition
    Public ReadOnly ReportObjects As New List(Of ReportObject)
End Class

Public Class ReportDocument
    Inherits System.ComponentModel.Component
    Public ReadOnly Database As New Database
    Public ReadOnly ReportDefinition As New ReportDefinition
    Public FileName As String = ""

    Public Sub Load(ByVal filename As String)
        Dim xDoc As New Xml.XmlDocument
        xDoc.Load(filename)
        Me.FileName = filename
        Read(xDoc.DocumentElement)
    End Sub

    Private Sub Read(ByVal xReport As Xml.XmlElement)
        For Each x As Xml.XmlElement In xReport.SelectNodes("Table")
            Dim t As New Table
            Dim info As TableLogOnInfo = t.LogOnInfo
            info.ConnectionInfo.ServerName = x.GetAttribute("Server")
            info.ConnectionInfo.DatabaseName = x.GetAttribute("Database")
            info.ConnectionInfo.UserID = x.GetAttribute("User")
            t.ApplyLogOnInfo(info)
            Database.Tables.Add(t)
        Next
        For Each x As Xml.XmlElement In xReport.SelectNodes("Subreport")
            Dim subreport As New SubreportObject With {.Kind = ReportObjectKind.SubreportObject, .SubreportName = x.GetAttribute("Name")}
            subreport.Report.Read(x)
            ReportDefinition.ReportObjects.Add(subreport)
        Next
    End Sub

    Public Function OpenSubreport(ByVal subreportName As String) As ReportDocument
        For Each o As SubreportObject In ReportDefinition.ReportObjects.OfType(Of SubreportObject)()
            If o.SubreportName = subreportName Then Return o.Report
        Next
        Throw New ArgumentException("No subreport " & subreportName)
    End Function

    ''' <summary>What the viewer draws: the file, then each table's logon, subreports indented.</summary>
    Friend Function Describe(ByVal sIndent As String) As String
        Dim s As String = ""
        For Each t As Table In Database.Tables
            With t.LogOnInfo.ConnectionInfo
                s &= sIndent & "Table: server " & .ServerName & ", database " & .DatabaseName & ", user " & .UserID & _
                    If(.Password = "", ", no password", ", password applied") & vbCrLf
            End With
        Next
        For Each o As SubreportObject In ReportDefinition.ReportObjects.OfType(Of SubreportObject)()
            s &= sIndent & "Subreport " & o.SubreportName & vbCrLf & o.Report.Describe(sIndent & "    ")
        Next
        Return s
    End Function
End Class
End Namespace

Namespace CrystalDecisions.Windows.Forms
Public Class CrystalReportViewer
    Inherits Control
    ''' <summary>
    ''' These fields are only stored here and nothing in this stub reads them, while the Crystal
    ''' viewer uses them to pick the shown view and the toolbar logo.
    ''' </summary>
    Public ActiveViewIndex As Integer
    Public ShowLogo As Boolean = True
    Private mSource As Object

    Public Property ReportSource As Object
        Get
            Return mSource
        End Get
        Set(ByVal value As Object)
            mSource = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Only repaints, unlike the Crystal viewer, which moves to the report's first page.
    ''' </summary>
    Public Sub ShowFirstPage()
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim rpt As CrystalReports.Engine.ReportDocument = TryCast(mSource, CrystalReports.Engine.ReportDocument)
        If rpt Is Nothing Then Exit Sub
        e.Graphics.DrawString("Report: " & rpt.FileName & vbCrLf & rpt.Describe(""), Font, Brushes.Black, 8, 8)
    End Sub
End Class
End Namespace
