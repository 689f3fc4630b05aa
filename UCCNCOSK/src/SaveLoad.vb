''' <summary>
''' A ten-slot dialog that clears, loads or saves calculator expressions kept in Settings, choosing
''' the action from FuncForm.SLCMode. FuncForm and MainForm must be set before the form is shown,
''' because Load reads both of them at once. Each memory button calls PluginMain.ButtonClick and
''' then passes its slot number, 1 to 10, to ExpresssionClick. A load or a save closes both this
''' dialog and FuncForm, while a clear leaves the dialog open. The window position is kept in
''' Settings.SaveLoadWindowPos as an offset from the main window, restored on Load and stored on
''' closing.
''' </summary>
Friend Class SaveLoad
    Public FuncForm As Functions
    Public MainForm As CalcForm
    ''' <summary>
    ''' Makes ResizeForm scaling run at most once for this instance, so the multiplier is not
    ''' applied twice if Load fires again.
    ''' </summary>
    Private Resized As Boolean = False
    Private Sub SaveLoad_Load(sender As Object, e As EventArgs) Handles Me.Load
        Select Case FuncForm.SLCMode
            Case Functions.eSLC.Clear
                Me.Text = "Select expression to clear"
            Case Functions.eSLC.Load
                Me.Text = "Select expression to load"
            Case Functions.eSLC.Save
                Me.Text = "Select location to save expression"
        End Select

        Dim ScreenRect As Rectangle = MainForm.GetCurrentScreenBounds()

        Dim MainPos As Point
        Dim MainSize As Size
        MainForm.PluginMain.UC.Getmainwindowproperties(MainPos, MainSize)

        ' The saved offset is added to the main window origin: with the main window at (100,50)
        ' and an offset of (20,30), the dialog goes to (120,80).
        Dim WindowPositionInMainWindow As New Point(MainPos.X + Settings.SaveLoadWindowPos.X, MainPos.Y + Settings.SaveLoadWindowPos.Y)

        ' Only the top-left corner is tested, and only against the current screen bounds; if it
        ' falls outside, the form keeps its default location.
        If (ScreenRect.Contains(WindowPositionInMainWindow)) Then
            Me.Location = WindowPositionInMainWindow
        End If

        UpdateButtonTexts()

        If (Resized = False) Then
            ' A multiplier of 1 or less leaves the designer size unchanged.
            If (MainForm.ResizeMultiplier > 1) Then
                MainForm.ResizeForm(Me, MainForm.ResizeMultiplier)
            End If
            Resized = True
        End If
    End Sub

    Private Sub SaveLoad_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim ScreenRect As Rectangle = MainForm.GetCurrentScreenBounds()

        Dim MainPos As Point
        Dim MainSize As Size
        MainForm.PluginMain.UC.Getmainwindowproperties(MainPos, MainSize)

        ' The offset is stored only while the top-left corner is on the current screen, so an
        ' off-screen close keeps the previous value; for example, the form at (120,80) with the
        ' main window at (100,50) stores (20,30).
        If (ScreenRect.Contains(Me.Location)) Then
            Settings.SaveLoadWindowPos = New Point(Me.Location.X - MainPos.X, Me.Location.Y - MainPos.Y)
        End If
    End Sub

    Private Sub UpdateButtonTexts()
        btnM01.Text = GetButtonText(1)
        btnM02.Text = GetButtonText(2)
        btnM03.Text = GetButtonText(3)
        btnM04.Text = GetButtonText(4)
        btnM05.Text = GetButtonText(5)
        btnM06.Text = GetButtonText(6)
        btnM07.Text = GetButtonText(7)
        btnM08.Text = GetButtonText(8)
        btnM09.Text = GetButtonText(9)
        btnM10.Text = GetButtonText(10)
    End Sub

    ''' <summary>
    ''' Slot 3 holding "2*pi" gives "3: 2*pi", and an empty slot gives just "3".
    ''' </summary>
    Private Function GetButtonText(ByVal sorsz As Integer) As String
        Dim ButtonText As String = sorsz.ToString()
        Dim SavedText = Settings.GetExpression(sorsz)

        If SavedText <> "" Then
            ButtonText += ": " + SavedText
        End If

        Return ButtonText
    End Function

    ''' <summary>
    ''' An empty string marks a free slot. Clear acts only on a filled slot after a Yes, then
    ''' refreshes the labels. Load ignores empty slots. Save writes an empty slot without asking but
    ''' asks before overwriting; answering No leaves the dialog open.
    ''' </summary>
    Private Sub ExpresssionClick(ByVal sorsz As Integer)
        Dim SavedText = Settings.GetExpression(sorsz)

        Select Case FuncForm.SLCMode
            Case Functions.eSLC.Clear
                If SavedText <> "" Then
                    If MessageBox.Show("Clear expression" & vbCrLf & vbCrLf & SavedText & vbCrLf & vbCrLf & "from memory " + sorsz.ToString() + "?", "Clear expression", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        Settings.SetExpression(sorsz, "")
                        UpdateButtonTexts()
                    End If
                End If
            Case Functions.eSLC.Load
                If SavedText <> "" Then
                    MainForm.InputText = SavedText
                    ' FuncForm is closed first, so the whole function menu goes away together with
                    ' this dialog.
                    FuncForm.Close()
                    Me.Close()
                End If
            Case Functions.eSLC.Save
                If SavedText = "" Then
                    Settings.SetExpression(sorsz, MainForm.InputText)
                    FuncForm.Close()
                    Me.Close()
                Else
                    If MessageBox.Show("Overwrite expression" & vbCrLf & vbCrLf & SavedText & vbCrLf & vbCrLf & "with" & vbCrLf & vbCrLf & MainForm.InputText & vbCrLf & vbCrLf & "in memory " + sorsz.ToString() + "?", "Overwrite memory", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        Settings.SetExpression(sorsz, MainForm.InputText)
                        FuncForm.Close()
                        Me.Close()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Escape closes only this dialog and leaves FuncForm open.
    ''' </summary>
    Private Sub btnESC_Click(sender As Object, e As EventArgs) Handles btnESC.Click
        MainForm.PluginMain.ButtonClick()
        Me.Close()
    End Sub

    Private Sub btnM01_Click(sender As Object, e As EventArgs) Handles btnM01.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(1)
    End Sub

    Private Sub btnM02_Click(sender As Object, e As EventArgs) Handles btnM02.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(2)
    End Sub

    Private Sub btnM03_Click(sender As Object, e As EventArgs) Handles btnM03.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(3)
    End Sub

    Private Sub btnM04_Click(sender As Object, e As EventArgs) Handles btnM04.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(4)
    End Sub

    Private Sub btnM05_Click(sender As Object, e As EventArgs) Handles btnM05.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(5)
    End Sub

    Private Sub btnM06_Click(sender As Object, e As EventArgs) Handles btnM06.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(6)
    End Sub

    Private Sub btnM07_Click(sender As Object, e As EventArgs) Handles btnM07.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(7)
    End Sub

    Private Sub btnM08_Click(sender As Object, e As EventArgs) Handles btnM08.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(8)
    End Sub

    Private Sub btnM09_Click(sender As Object, e As EventArgs) Handles btnM09.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(9)
    End Sub

    Private Sub btnM10_Click(sender As Object, e As EventArgs) Handles btnM10.Click
        MainForm.PluginMain.ButtonClick()
        ExpresssionClick(10)
    End Sub
End Class
