''' <summary>
''' Shows what the signals caused (reset, stop or warning), the signals that caused it and the
''' live list of all active signals. Closes on OK or when the host's button 782 asks for it.
''' </summary>
Friend Class MessageWindow
    Inherits Form

    Private S As Signals
    Private UCP As UCCNCplugin
    Friend WithEvents lblAction As New Label
    Friend WithEvents lblSignals As New Label
    Friend WithEvents lblAll As New Label
    Friend WithEvents btnOK As New Button
    Friend WithEvents tmrUpdate As New Timer

    ''' <summary>
    ''' The action and cause labels are filled once here; only the list of active signals is
    ''' refreshed afterwards.
    ''' </summary>
    Public Sub New(ByVal S As Signals, ByVal UCP As UCCNCplugin)
        Me.S = S
        Me.UCP = UCP
        Text = UCP._pluginname
        TopMost = True
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(400, 150)
        lblAction.Name = "lblAction"
        lblAction.SetBounds(12, 12, 376, 24)
        lblAction.Font = New Font(Font.FontFamily, 14, FontStyle.Bold)
        lblAction.ForeColor = Color.Red
        lblAction.Text = S.ActionStr
        lblSignals.Name = "lblSignals"
        lblSignals.SetBounds(12, 44, 376, 20)
        lblSignals.Text = "Caused by: " & S.ActionSignalsStr
        lblAll.Name = "lblAll"
        lblAll.SetBounds(12, 70, 376, 40)
        btnOK.Name = "btnOK"
        btnOK.Text = "OK"
        btnOK.SetBounds(313, 118, 75, 23)
        ' OK closes the window through its DialogResult.
        btnOK.DialogResult = DialogResult.OK
        AcceptButton = btnOK
        Controls.AddRange(New Control() {lblAction, lblSignals, lblAll, btnOK})
        ' Every 100 ms the timer checks whether closing was requested and refreshes the active
        ' list. A Windows Forms timer ticks on the UI thread, so Close can be called directly.
        tmrUpdate.Interval = 100
        tmrUpdate.Enabled = True
        ' Fills the list at once, so it is not blank until the first tick.
        ShowAll()
    End Sub

    Private Sub ShowAll()
        lblAll.Text = "Active now: " & S.AllSignalsStr
    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrUpdate.Tick
        If S.CloseMessage Then
            ' The timer is stopped before Close, so no further tick runs.
            tmrUpdate.Enabled = False
            Close()
            Return
        End If
        ShowAll()
    End Sub
End Class
