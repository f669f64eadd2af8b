' Starts the viewer. It checks for printers, builds the shared connection, table-map and history
' objects, works out the data folder and loads their XML files. It then checks the license and
' either opens the main form, offers activation or quits. The module-level objects and DataDir are
' read by other forms (frmCrystal reloads Connect.xml from DataDir), so Main must set them before
' any form does work. A command-line argument, with quotes stripped, is handed to the main form as
' a file to open. Any exception during start-up is shown and written to Error.log in DataDir.
Imports cViewCLASS
Imports System.Drawing.Printing
Imports Elletra.StaticElletra
Imports System.IO
Imports System.Windows.Forms
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Module CVMain

    ''' <summary>
    ''' Created when the module is first touched, before Main's body runs; Main shows and drives
    ''' this one instance.
    ''' </summary>
    Dim fMain As frmCViewMAIN = New frmCViewMAIN()
    Public myUser, myPass As String
    Public AppDir As String
    Public DataDir As String
    Public sSavePrinter As String

    ''' <summary>
    ''' Shared with the rest of the program and filled by Main before any form is shown, so reading
    ''' them earlier finds Nothing.
    ''' </summary>
    Public xmlHistory As clsHistory
    Public xmlConnect As clsConnect
    Public xmlMap As clsTableMap

    Public Sub Main()
        Dim sArg As String

        Dim sExe As String
        Dim xmlLicense As clsLicense

        Dim fActivate As frmActivate

        Try

            If PrinterSettings.InstalledPrinters.Count = 0 Then
                MsgBox("Warning - No printers configured", MsgBoxStyle.Exclamation, "Printer Setup")

            End If

            xmlConnect = New clsConnect
            xmlMap = New clsTableMap
            xmlHistory = New clsHistory

            ' get the command line
            sArg = Command()

            sExe = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileName
            SaveAppKey("cView12.Net", sExe)

            AppDir = Path.GetDirectoryName(Application.ExecutablePath)


            ' where do we find our xml files?
            DataDir = AppDir

            ' On the IsVista branch, files live under the public data folder, or under c:\Data
            ' when that lookup returns an empty string, and the folder is created if it is absent;
            ' otherwise they sit beside the executable.
            If IsVista() Then
                Dim sBase As String = PublicDataFolder()
                If sBase = "" Then sBase = "c:\Data"
                DataDir = sBase & "\Elletra Technologies\cView12"
                If Not Directory.Exists(DataDir) Then
                    Directory.CreateDirectory(DataDir)
                End If
            Else
                DataDir = AppDir
            End If

            xmlConnect.LoadFile(DataDir & "\Connect.xml", "ConnectionDoc")
            ' If the loaded connection file names another file in xmlFile, that file is loaded
            ' next with the same root name.
            If Not xmlConnect.xmlFile = "" Then
                xmlConnect.LoadFile(xmlConnect.xmlFile, "ConnectionDoc")
            End If
            xmlMap.LoadFile(DataDir & "\TableMap.xml", "TableMappingDoc")
            xmlHistory.LoadFile(DataDir & "\History.xml", "ViewerHistoryDoc")

            ' validate license
            xmlLicense = New clsLicense()

            ' A license beside the executable wins over one in DataDir; if neither exists,
            ' GetStatus still runs on the unloaded object.
            If File.Exists(AppDir & "\License.xml") Then
                xmlLicense.LoadFile(AppDir & "\License.xml", "LicenseDoc")
            ElseIf File.Exists(DataDir & "\License.xml") Then
                xmlLicense.LoadFile(DataDir & "\License.xml", "LicenseDoc")
            End If

            xmlLicense.GetStatus("cView", "V1")

            ' A status matched by no Case takes no branch, so Main returns without starting a
            ' message loop.
            Select Case xmlLicense.LicenseStatus
                Case "Valid", "Trial", "Temporary"

                    fMain.Show()
                    fMain.LoadStatus(xmlLicense.LicenseName)
                    If Not sArg = "" Then
                        sArg = sArg.Replace(ControlChars.Quote, "")
                        fMain.ProcessFile(sArg, True)
                    End If
                    ' Run without a form keeps the message loop going after the main form closes,
                    ' until Application.Exit is called.
                    Application.Run()
                Case "Expired"
                    If MsgBox("Your license has expired" & vbCrLf & "Do you have an Activation Code?", MsgBoxStyle.YesNo, "cView License ") <> MsgBoxResult.Yes Then
                        Application.Exit()
                        Exit Sub
                    End If
                    fActivate = New frmActivate
                    fActivate.Show()
                    Application.Run()
                Case "Invalid"
                    MsgBox("Your license is invalid", MsgBoxStyle.Exclamation, "cView license")

                    Application.Exit()
            End Select

        Catch ex As Exception
            MsgBox("Error " & ex.Message, MsgBoxStyle.Critical, "Error Starting cView")
            WriteLogMessage(DataDir & "\Error.log", ex.Message & " at " & ex.StackTrace, "", True)

        End Try
    End Sub


End Module
