' Watches one file path and, when a matching file is created while enabled, waits the configured
' delay and then steps through the configured actions by their type. Set TriggerFilepath before
' calling SetTrigger; StopTrigger silences events but keeps the watcher for reuse.
Namespace cViewCLASS
Public Class clsTrigger
    Private WithEvents TriggerWatch As IO.FileSystemWatcher
    Public TriggerType As String
    Public TriggerFilepath As String
    ''' <summary>
    ''' Passed to Thread.Sleep, so it counts milliseconds.
    ''' </summary>
    Public TriggerDelay As Integer = 10
    Public TriggerEnabled As Boolean = False
    Public TriggerActionCount As Integer
    ''' <summary>
    ''' Parallel arrays indexed from 0 to TriggerActionCount - 1.
    ''' </summary>
    Public TriggerActionName() As String
    Public TriggerActionType() As String
    Public TriggerActionVal() As String
    Public TriggerActionMessage() As String
    Private ActionNumber As Integer

    Public Sub SetTrigger()
        TriggerEnabled = True
        ' Created once and reused, so repeated calls only repoint it.
        If TriggerWatch Is Nothing Then TriggerWatch = New IO.FileSystemWatcher()
        ' Filter and Path come from splitting the full path, so C:\in\a.txt gives filter a.txt in
        ' folder C:\in.
        TriggerWatch.Filter = IO.Path.GetFileName(TriggerFilepath)
        TriggerWatch.Path = IO.Path.GetDirectoryName(TriggerFilepath)
        TriggerWatch.NotifyFilter = IO.NotifyFilters.FileName Or IO.NotifyFilters.CreationTime
        TriggerWatch.EnableRaisingEvents = True
    End Sub

    Public Sub StopTrigger()
        TriggerEnabled = False
        If TriggerWatch IsNot Nothing Then TriggerWatch.EnableRaisingEvents = False
    End Sub

    Private Sub FileCreated(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles TriggerWatch.Created
        If Me.TriggerEnabled = True Then
            'delay the actions if required
            Threading.Thread.Sleep(TriggerDelay)

            If TriggerActionCount > 0 Then
                For ActionNumber = 0 To (TriggerActionCount - 1)
                    Select Case TriggerActionType(ActionNumber)
                        Case "Write Event"
                        Case "Send Email"
                        Case "Run a schedule item"
                        Case "Move File"
                        Case "Delete File"
                    End Select
                Next
            End If

        End If
    End Sub

End Class
End Namespace
