''' <summary>
''' A modal picker that shows earlier entries in lbPrevList and closes, leaving the outcome in
''' ReturnString and EnterSelected for the caller to read once the dialog has returned. ESC clears
''' the result. OK, Enter and double-click all take the selected item, and only Enter sets
''' EnterSelected. MainForm must be assigned before the form is shown, because the click handlers
''' and the Load handler use it to play the click sound, scale the dialog and centre it over that
''' form.
''' </summary>
Public Class SelectPrev
    Private Resized As Boolean = False
    Friend MainForm As AlphaForm
    Friend ReturnString As String = ""
    ''' <summary>
    ''' Only btnEnter sets this to True; OK and double-click return the same item with False, and
    ''' ESC also leaves it False.
    ''' </summary>
    Friend EnterSelected As Boolean = False
    Private Sub btnESC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnESC.Click
        MainForm.PluginMain.ButtonClick()
        Me.ReturnString = ""
        Me.EnterSelected = False
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        MainForm.PluginMain.ButtonClick()
        Me.ReturnString = CStr(Me.lbPrevList.SelectedItem)
        Me.EnterSelected = False
        Me.Close()
    End Sub

    Private Sub btnEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnter.Click
        MainForm.PluginMain.ButtonClick()
        Me.ReturnString = CStr(Me.lbPrevList.SelectedItem)
        Me.EnterSelected = True
        Me.Close()
    End Sub
    Private Sub lbPrevList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbPrevList.MouseDoubleClick
        ' Double-click works like OK but does not call ButtonClick, so it makes no click sound.
        Me.ReturnString = CStr(Me.lbPrevList.SelectedItem)
        Me.EnterSelected = False
        Me.Close()
    End Sub

    Private Sub SelectPrev_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The Resized flag keeps the scaling and centring from running a second time on the same
        ' instance.
        If Me.Resized = False Then
            If Me.MainForm.ResizeMultiplier > 1 Then
                Me.MainForm.ResizeForm(Me, Me.MainForm.ResizeMultiplier)
            End If
            ' Centres the dialog over MainForm. For example, MainForm at X=100 with Width 800 and
            ' this form at Width 400 gives X = 100 + (800-400)/2 = 300, and Y is worked out the
            ' same way.
            Me.Location = New Point(CInt(Me.MainForm.Location.X + ((Me.MainForm.Width - Me.Width) / 2)), CInt(Me.MainForm.Location.Y + ((Me.MainForm.Height - Me.Height) / 2)))
            Me.Resized = True
        End If
    End Sub
End Class
