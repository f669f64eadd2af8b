' Emails scheduled server reports and resolves dynamic date parameters. SendLog renders the XML
' log into an HTML file and mails it through clsCViewMAIL using the shared SMTP fields. It then
' rolls LogNextEmailDate forward and saves it with SaveVersionSettings. SendStats regenerates the
' web status page with SaveWebStatus and mails that file the same way. GetDynParameter resolves a
' PreviousRun token with a day offset itself and hands every other token to GetDynDate.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Web.mail
Imports Chelsea.clsNT
Imports Chelsea.StaticChelsea
Imports System.Data.Odbc

Namespace cViewCLASS
Partial Public Class clsSchedule
    Inherits clsCViewDoc

    ''' <summary>
    ''' These settings are copied into each clsCViewMAIL message, and the user and password are set
    ''' only when SMTPUser is not empty.
    ''' </summary>
    Public SMTPServer As String
    Public SMTPFrom As String
    Public SMTPUser As String
    Public SMTPPassword As String

    Public ServerDebug As Integer

    ''' <summary>
    ''' Both report senders share this recipient list and schedule, and LogEmailFrequency sets both
    ''' the report period passed to SaveLogStatus and the step used to advance LogNextEmailDate.
    ''' </summary>
    Public LogEmailTo As String
    Public LogNextEmailDate As Date
    Public LogLastEmailDate As Date
    Public LogEmailFrequency As String

    Private sCurrentLists As String 'list of current lists

    Public Function SendLog() As Date
        ' With no recipient, the next check is pushed a week ahead and saved, and that date is
        ' returned without sending anything.
        If LogEmailTo = "" Then
            LogNextEmailDate = Now.AddDays(7)
            AddLog("SERVER", Now, Now, "No name to send log file to.  Will confirm this next on " + DateTimeFormat(LogNextEmailDate), 0L)
            SaveVersionSettings(True)
            Return LogNextEmailDate
        End If

        Dim config As New clsCViewMAIL
        Dim vLog As New clsLog
        Dim vFreq As String
        vLog.LoadFile(xmlDir & "\cViewLOG.xml", "cViewLogDoc")

        vLog.ReportList = NameList()
        vLog.SaveLogStatus(xmlDir & "\MyLog.html", LogEmailFrequency, False)
        vLog = Nothing
        config.ClearMsg()
        config.Server = SMTPServer
        If SMTPUser <> "" Then
            config.User = SMTPUser
            config.Password = SMTPPassword
        End If
        config.MsgFrom = SMTPFrom
        sCurrentLists = ""
        config.MsgTo = CheckListString(LogEmailTo, ";")
        config.MsgSubject = "cViewSERVER log report"
        config.MsgFormat = "HTML"
        config.MsgBody = GetFileString(xmlDir & "\MyLog.html")
        config.SendMsg()

        LogLastEmailDate = Now

        If ServerDebug > 0 Then WriteEventLog("cViewSERVER", "Log File emailed to " + LogEmailTo)
        config = Nothing

        ' The date steps forward until it is in the future, so missed periods are skipped rather
        ' than sent. For example, with the next date on Monday at 08:00, now on Wednesday at 09:00
        ' and frequency Today, the date moves to Tuesday, then Wednesday, then Thursday at 08:00.
        ' An unknown frequency steps a week.
        Do While LogNextEmailDate <= Now
            vFreq = LogEmailFrequency
            If vFreq = "Today" Then
                LogNextEmailDate = LogNextEmailDate.AddDays(1)
            ElseIf vFreq = "Yesterday" Then
                LogNextEmailDate = LogNextEmailDate.AddDays(1)
            ElseIf vFreq = "Last 7 Days" Then
                LogNextEmailDate = LogNextEmailDate.AddDays(7)
            ElseIf vFreq = "Last Month" Then
                LogNextEmailDate = LogNextEmailDate.AddMonths(1)
            Else
                LogNextEmailDate = LogNextEmailDate.AddDays(7)
            End If
        Loop
        SaveVersionSettings(True)

        AddLog("SERVER", Now, Now, "Log file sent to " + LogEmailTo, 0L)
        AddLog("SERVER", Now, Now, "Next log file will be sent on " + DateTimeFormat(LogNextEmailDate), 0L)
        Return LogNextEmailDate
    End Function

    Public Function SendStats() As Date
        If LogEmailTo = "" Then
            ' Exit Function returns the default Date value here, unlike SendLog, which returns a
            ' scheduled date.
            Exit Function
        End If

        SaveWebStatus(False, False)

        Dim config As New clsCViewMAIL
        config.ClearMsg()
        config.Server = SMTPServer
        If SMTPUser <> "" Then
            config.User = SMTPUser
            config.Password = SMTPPassword
        End If
        config.MsgFrom = SMTPFrom
        config.MsgTo = CheckListString(LogEmailTo, ";")
        config.MsgSubject = "cViewSERVER Statistics report"
        config.MsgFormat = "HTML"
        config.MsgBody = GetFileString(xmlDir & "\Web\livestat.htm")
        config.SendMsg()

        If ServerDebug > 0 Then WriteEventLog("cViewSERVER", "Status File emailed to " + LogEmailTo)
        config = Nothing
        AddLog("SERVER", Now, Now, "Statistics file sent to " + LogEmailTo, 0L)
        ' The schedule date is returned unchanged, because sending statistics does not advance it.
        Return LogNextEmailDate
    End Function
    Public Function GetDynParameter(ByVal dtToday As Date, ByVal sParm As String, ByVal dtPrevious As Date) As Date
        Dim iOffset As Integer = 0
        ' For example, PreviousRun-3 gives an offset of -3 because Mid keeps the minus sign, and
        ' PreviousRun+2 gives 2. A non-numeric suffix leaves the offset at 0.
        Dim i As Integer = InStr(sParm, "-")
        Dim sMinus As String = sParm
        Dim s As String
        If i > 0 Then
            s = Mid(sParm, i)
            If IsNumeric(s) Then
                iOffset = CInt(s)
            End If
            sMinus = Left(sParm, i - 1)
        End If
        ' The plus sign is checked after the minus, so when both appear, the plus sign's offset
        ' and prefix win.
        i = InStr(sParm, "+")
        If i > 0 Then
            s = Mid(sParm, i + 1)
            If IsNumeric(s) Then
                iOffset = CInt(s)
            End If
            sMinus = Left(sParm, i - 1)
        End If
        ' The match ignores case. Any other token goes to GetDynDate with its offset suffix still
        ' attached.
        If sMinus.ToLower = "previousrun" Then
            Return dtPrevious.AddDays(iOffset)
        Else
            Return GetDynDate(dtToday, sParm)
        End If
    End Function

End Class
End Namespace
