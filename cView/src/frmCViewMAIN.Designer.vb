<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCViewMAIN
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents HistoryList As System.Windows.Forms.ListView
    Friend WithEvents FileColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents DateColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.HistoryList = New System.Windows.Forms.ListView
        Me.FileColumn = New System.Windows.Forms.ColumnHeader
        Me.DateColumn = New System.Windows.Forms.ColumnHeader
        Me.StatusBar = New System.Windows.Forms.StatusStrip
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'HistoryList
        '
        Me.HistoryList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FileColumn, Me.DateColumn})
        Me.HistoryList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HistoryList.FullRowSelect = True
        Me.HistoryList.MultiSelect = False
        Me.HistoryList.Name = "HistoryList"
        Me.HistoryList.TabIndex = 0
        Me.HistoryList.View = System.Windows.Forms.View.Details
        '
        'FileColumn
        '
        Me.FileColumn.Text = "Report"
        Me.FileColumn.Width = 400
        '
        'DateColumn
        '
        Me.DateColumn.Text = "Opened"
        Me.DateColumn.Width = 150
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        Me.StatusBar.Name = "StatusBar"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        '
        'frmCViewMAIN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 300)
        Me.Controls.Add(Me.HistoryList)
        Me.Controls.Add(Me.StatusBar)
        Me.Name = "frmCViewMAIN"
        Me.Text = "cView"
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
