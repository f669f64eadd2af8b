' Collects a name and activation code, validates the code, and writes a license file for the
' product. OK_Click builds the path under CVMain.DataDir and passes it with both text boxes to
' ActivateProduct, which shows the result. ActivateProduct reads the month, year, unit count and
' prefix from fixed positions in the code. A "PM" prefix goes to BuildMaintLicense; other accepted
' prefixes write the full license. The bExitForm field tells OK_Click whether to end the
' application after the message.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.IO
Imports Elletra
Imports cViewCLASS
Partial Public Class frmActivate
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Set True only after a full license is saved, so a failed or maintenance activation leaves
	''' the form open for another try.
	''' </summary>
	Private bExitForm As Boolean

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click

        Dim sFileName As String
        Dim sMsg As String

        'get filename
        sFileName = CVMain.DataDir & "\License.xml"

        'Check name
        sMsg = ActivateProduct(sFileName, UsernameTextBox.Text, PasswordTextBox.Text)
        MsgBox(sMsg, , "Product Activation")

        ' Checked after MsgBox so the user sees the result before the application closes.
        If bExitForm Then
            Application.Exit()
        End If

    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click

        ' Close form
        MsgBox("License File NOT created", , "Product Activation")
        Application.Exit()

    End Sub

    ''' <summary>
    ''' Returns the message to display; every rejection exits early without touching the file
    ''' system.
    ''' </summary>
    Private Function ActivateProduct(ByVal sFile As String, ByVal sName As String, ByVal sCode As String) As String
        Dim sLicence As String
        Dim eDate As Date
        Dim intUnits As Integer
        Dim intYear As Integer
        Dim intMonth As Integer
        Dim sPrefix As String
        Dim sUnits As String

        bExitForm = False

        ' Check All entries
        If sName = "" Then
            ActivateProduct = "You must enter a name for the license file"
            Exit Function
        ElseIf sName.Length < 3 Then
            ActivateProduct = "License name too short"
            Exit Function
        ElseIf sCode.Length < 10 Then
            ActivateProduct = "Invalid Activation Code"
            Exit Function
        ElseIf StaticElletra.CalcCheckDigits(sCode, sCode.Length) <> 0 Then
            ActivateProduct = "Invalid Activation Code"
            Exit Function
        End If

        ' Mid is 1-based, so characters 14-15 hold the month and 16-17 the two-digit year;
        ' non-numeric text becomes 0 and fails the range check below.
        If IsNumeric(Mid(sCode, 14, 2)) Then
            intMonth = CInt(Mid(sCode, 14, 2))
        Else
            intMonth = 0
        End If

        If IsNumeric(Mid(sCode, 16, 2)) Then
            intYear = CInt(Mid(sCode, 16, 2))
        Else
            intYear = 0
        End If

        If intYear < 5 Or intMonth < 1 Or intMonth > 12 Then
            ActivateProduct = "Invalid Activation code"
            Exit Function
        End If

        ' Check Expiry 
        eDate = DateSerial(intYear, intMonth, 1).AddMonths(3)

        ' For example, month 03 gives an expiry of the first of June, so codes expire three months
        ' after their encoded month begins.
        If Now > eDate Then
            ActivateProduct = "Expired Activation code"
            Exit Function
        End If

        ' Extract Units + Set User details 
        sUnits = ""
        ' Substring is 0-based, so this reads characters 18-20: "005" gives " (5 Users)", "001"
        ' adds no suffix, and 900 or more means a site license.
        If IsNumeric(sCode.Substring(17, 3)) Then
            intUnits = CInt(sCode.Substring(17, 3))
            If intUnits < 900 Then
                sLicence = intUnits.ToString & " user license"
                If intUnits > 1 Then sUnits = " (" & intUnits.ToString & " Users)"
            Else
                sLicence = "Site license"
                sUnits = " (Site License)"
            End If
        Else
            ActivateProduct = "Invalid Activation code"
            Exit Function
        End If

        sPrefix = sCode.Substring(0, 2)

        Select Case sPrefix

            ' Update License
            Case "PM"
                ' The name drops DataDir and the extension and adds a three-digit year offset,
                ' e.g. "License.025" in 2025; with no folder, the path resolves against the
                ' current directory.
                Return BuildMaintLicense(Path.GetFileNameWithoutExtension(sFile) & "." & (Today.Year - 2000).ToString("000"), sName, sUnits, sCode)

            ' Base Licence codes
            Case "R1", "S1", "PM", "V1"

                ' Build Full license
                If sCode.Substring(11, 2) = "WM" Then
                    eDate = Today.AddYears(1)
                Else
                    eDate = Today()
                End If

                If File.Exists(sFile) Then
                    If MsgBox("Warning: License File already exists.  Overwrite?", MsgBoxStyle.YesNo, "Create Server License") <> MsgBoxResult.Yes Then
                        Return "License File Not Created"
                    End If
                End If

                Dim license As New clsLicense
                license.Clear(sFile, "LicenseDoc")

                With license
                    .LicenseFormat = "XML"
                    .Encryption = "2008 CTL"

                    .LicenseName = sName & sUnits
                    .DisplayName = sName & sUnits
                    ' Only the first ten characters are stored as the code, while Registration
                    ' keeps the full string.
                    .LicenseCode = sCode.Substring(0, 10)
                    .LicenseDate = eDate
                    .Registration = sCode
                    .MachineName = System.Net.Dns.GetHostName

                    .Instructions = "Place this license file in your application folder to unlock the demo"

                    .SaveXML(sFile)
                End With
                bExitForm = True
                Return "License File Created"

            Case Else
                'Error
                Return "Invalid Activation code"
        End Select
    End Function

    ''' <summary>
    ''' Same steps as the full license but with no LicenseCode, today's date, and bExitForm left
    ''' False.
    ''' </summary>
    Private Function BuildMaintLicense(ByVal MaintFile As String, ByVal sName As String, ByVal sUser As String, ByVal sCode As String) As String

        If File.Exists(MaintFile) Then
            If MsgBox("Warning: Maintenance License File already exists.  Overwrite?", MsgBoxStyle.YesNo, "Create Server Maintenance License") <> MsgBoxResult.Yes Then
                Return "License File Not Created"
            End If
        End If

        Dim license As New clsLicense
        license.Clear(MaintFile, "LicenseDoc")

        With license
            .LicenseFormat = "XML"
            .Encryption = "2008 CTL"

            .LicenseName = sName & sUser
            .DisplayName = sName & sUser
            .LicenseDate = Today()
            .Registration = sCode
            .MachineName = System.Net.Dns.GetHostName

            .Instructions = "Place this license file in your application folder to unlock the demo"

            .SaveXML(MaintFile)
        End With
        Return "Maintenance License Created"
    End Function

End Class
