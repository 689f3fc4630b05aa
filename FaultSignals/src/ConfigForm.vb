''' <summary>
''' The settings dialog: one row per signal with every setting of TheSignals and the live state
''' of its pin; OK saves them to the profile.
''' </summary>
Friend Class ConfigForm
    Inherits Form

    Private UCP As UCCNCplugin
    ''' <summary>
    ''' Lines is the highest row index, not a count: the arrays are sized with ReDim(lines) and
    ''' every loop runs 0 To Lines, so 14 gives 15 rows.
    ''' </summary>
    Private Lines As Integer
    Private cbEnable(), cbActiveLow(), cbInvert() As CheckBox
    Private nudPort(), nudPin(), nudStartDelay(), nudActionDelay(), nudLED() As NumericUpDown
    Private tbDescription() As TextBox
    Private cmbAction() As ComboBox
    Private pnlState() As Panel
    Friend WithEvents cbMsgBoxOnWarning As New CheckBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New(ByVal UCP As UCCNCplugin, ByVal lines As Integer)
        Me.UCP = UCP
        Me.Lines = lines
        Text = UCP._pluginname & " v" & UCP._verstr & " - Settings"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' ReDim(lines) makes indices 0..lines, matching the row loops below.
        ReDim cbEnable(lines), cbActiveLow(lines), cbInvert(lines), nudPort(lines), nudPin(lines)
        ReDim nudStartDelay(lines), nudActionDelay(lines), nudLED(lines), tbDescription(lines), cmbAction(lines), pnlState(lines)

        Dim headers() As String = {"On", "Port", "Pin", "Low", "Description", "Action", "Start ms", "Action ms", "LED", "Inv", ""}
        ' Left edge of each column, in the same order as headers; the same positions are used for
        ' the header labels and for every row, and the last, unnamed column holds the state panel.
        Dim x() As Integer = {12, 40, 90, 140, 170, 330, 430, 500, 570, 630, 660}
        For c As Integer = 0 To headers.Length - 1
            Controls.Add(New Label With {.Text = headers(c), .Location = New Point(x(c), 8), .AutoSize = True})
        Next
        Dim S As Signals = UCP.TheSignals
        For i As Integer = 0 To lines
            ' Row 0 starts at y 30 and each row is 26 pixels lower; row 14 sits at 30 + 14 * 26 =
            ' 394.
            Dim y As Integer = 30 + i * 26
            cbEnable(i) = New CheckBox With {.Name = "Enable" & i, .Location = New Point(x(0), y), .Size = New Size(20, 20), .Checked = S.Enable(i)}
            nudPort(i) = Number("Port" & i, x(1), y, 45, 5, S.Port(i))
            nudPin(i) = Number("Pin" & i, x(2), y, 45, 17, S.Pin(i))
            cbActiveLow(i) = New CheckBox With {.Name = "ActiveLow" & i, .Location = New Point(x(3), y), .Size = New Size(20, 20), .Checked = S.ActiveLow(i)}
            tbDescription(i) = New TextBox With {.Name = "Description" & i, .Location = New Point(x(4), y), .Size = New Size(150, 20), .Text = S.Description(i)}
            cmbAction(i) = New ComboBox With {.Name = "Action" & i, .Location = New Point(x(5), y), .Size = New Size(90, 20), .DropDownStyle = ComboBoxStyle.DropDownList}
            cmbAction(i).Items.AddRange(New Object() {"Warning", "Stop", "Reset", "SetLED"})
            ' The stored Action value is used directly as the list index, and OK casts the index
            ' back to Signals.Actions, so the item order must follow the enum order.
            cmbAction(i).SelectedIndex = S.Action(i)
            nudStartDelay(i) = Number("StartDelay" & i, x(6), y, 65, 600000, S.StartDelay(i))
            nudActionDelay(i) = Number("ActionDelay" & i, x(7), y, 65, 600000, S.ActionDelay(i))
            nudLED(i) = Number("LED" & i, x(8), y, 55, 100000, S.LED(i))
            cbInvert(i) = New CheckBox With {.Name = "Invert" & i, .Location = New Point(x(9), y), .Size = New Size(20, 20), .Checked = S.Invert(i)}
            ' Stays gray until UpdateStatus runs.
            pnlState(i) = New Panel With {.Name = "State" & i, .Location = New Point(x(10), y + 2), .Size = New Size(16, 16), .BackColor = Color.Gray}
            Controls.AddRange(New Control() {cbEnable(i), nudPort(i), nudPin(i), cbActiveLow(i), tbDescription(i), cmbAction(i), nudStartDelay(i), nudActionDelay(i), nudLED(i), cbInvert(i), pnlState(i)})
        Next
        Dim bottom As Integer = 30 + (lines + 1) * 26 + 8
        cbMsgBoxOnWarning.Name = "MsgBoxOnWarning"
        cbMsgBoxOnWarning.Text = "Message window on warnings"
        cbMsgBoxOnWarning.SetBounds(12, bottom, 250, 20)
        cbMsgBoxOnWarning.Checked = S.MsgBoxOnWarning
        btnOK.Name = "btnOK"
        btnOK.Text = "OK"
        btnOK.SetBounds(530, bottom, 70, 23)
        btnCancel.Name = "btnCancel"
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(610, bottom, 70, 23)
        btnCancel.DialogResult = DialogResult.Cancel
        CancelButton = btnCancel
        Controls.AddRange(New Control() {cbMsgBoxOnWarning, btnOK, btnCancel})
        ClientSize = New Size(692, bottom + 33)
    End Sub

    Private Function Number(ByVal name As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal max As Integer, ByVal value As Integer) As NumericUpDown
        ' Maximum is set before Value, because the default Maximum of 100 would make a larger
        ' value such as a 5000 ms delay throw. The value is also clamped into 0..max, so an
        ' out-of-range stored setting cannot throw either.
        Return New NumericUpDown With {.Name = name, .Location = New Point(x, y), .Size = New Size(w, 20), .Maximum = max, .Value = Math.Max(0, Math.Min(max, value))}
    End Function

    ''' <summary>
    ''' The live state of every enabled signal's pin; called from the plug-in's loop thread.
    ''' </summary>
    Public Sub UpdateStatus()
        ' BeginInvoke needs a window handle, so calls that arrive before the handle exists or
        ' after disposal are dropped.
        If IsDisposed Or Not IsHandleCreated Then Exit Sub
        If InvokeRequired Then
            ' Re-posts the call to the UI thread and returns without waiting, so the loop thread
            ' is not held up by the form.
            BeginInvoke(New MethodInvoker(AddressOf UpdateStatus))
            Exit Sub
        End If
        For i As Integer = 0 To Lines
            ' Port and pin come from the controls, not from TheSignals, so unsaved edits show at
            ' once. An LED number of 0 is shown as gray.
            Dim led As Integer = UCP.MyDevice.PinInfo(CInt(nudPort(i).Value), CInt(nudPin(i).Value)).LED
            ' The Low checkbox inverts the raw LED state: an LED that is on with Low checked
            ' counts as inactive and turns the panel lime.
            Dim active As Boolean = UCP.UC.GetLED(led) Xor cbActiveLow(i).Checked
            pnlState(i).BackColor = If(led = 0, Color.Gray, If(active, Color.Red, Color.Lime))
        Next
    End Sub

    Private Sub ConfigForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' The handle exists once Shown fires, so the loop may start calling UpdateStatus from here
        ' on.
        UCP.CallUpdateStatus = True
    End Sub

    Private Sub ConfigForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Stops the loop from calling UpdateStatus after the form has closed.
        UCP.CallUpdateStatus = False
    End Sub

    ''' <summary>
    ''' Copies every row back into TheSignals and saves it before setting DialogResult, which closes
    ''' the form.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim S As Signals = UCP.TheSignals
        For i As Integer = 0 To Lines
            S.Enable(i) = cbEnable(i).Checked
            S.Port(i) = CInt(nudPort(i).Value)
            S.Pin(i) = CInt(nudPin(i).Value)
            S.ActiveLow(i) = cbActiveLow(i).Checked
            S.Description(i) = tbDescription(i).Text
            S.Action(i) = CType(cmbAction(i).SelectedIndex, Signals.Actions)
            S.StartDelay(i) = CInt(nudStartDelay(i).Value)
            S.ActionDelay(i) = CInt(nudActionDelay(i).Value)
            S.LED(i) = CInt(nudLED(i).Value)
            S.Invert(i) = cbInvert(i).Checked
        Next
        S.MsgBoxOnWarning = cbMsgBoxOnWarning.Checked
        S.Save()
        DialogResult = DialogResult.OK
    End Sub
End Class
