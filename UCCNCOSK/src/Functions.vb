' A calculator popup where the user picks a function, constant or variable token and then closes
' it. Each picker button plays a click through PluginMain, stores the token in MainForm.FnString
' and closes the form. The Save, Load and Clear buttons set SLCMode and then open a reused
' SaveLoad dialog that holds references to this form and to the main form. On closing, the window
' position is saved in Settings as an offset from the main window. On loading, that offset is
' applied again, but only if the result lies on the current screen. Dragging the form body with
' the left button moves the window.
Imports System.Drawing

Friend Class Functions
    ''' <summary>
    ''' Must be set before the form is shown, because Load, FormClosing and every button handler use
    ''' it without a null check.
    ''' </summary>
    Public MainForm As CalcForm
    ''' <summary>
    ''' Created only when first needed by CallSaveLoad, and created again once the earlier instance
    ''' has been disposed.
    ''' </summary>
    Private MySaveLoad As SaveLoad
    Public Enum eSLC
        Save
        Load
        Clear
    End Enum
    ''' <summary>
    ''' Set by the Save, Load and Clear handlers just before CallSaveLoad runs. It is public, and
    ''' SaveLoad receives this form as FuncForm, so the mode is reachable from there. It defaults to
    ''' Load.
    ''' </summary>
    Public SLCMode As eSLC = eSLC.Load
    ''' <summary>
    ''' Makes ResizeForm run at most once on this instance, so the scaling is not applied twice if
    ''' Load fires again.
    ''' </summary>
    Private Resized As Boolean = False

    Private Sub Functions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The saved position is an offset from the main window. For example, with the main window
        ' at (100,200) and a stored offset of (50,-30), the form goes to (150,170). If that point
        ' is not on the current screen, the form keeps its default location.
        Dim screen As Rectangle = MainForm.GetCurrentScreenBounds()
        Dim mainpos As Point, mainsize As Size
        Dim funcpos As Point

        ' Fills mainpos and mainsize through its arguments. Only mainpos is used here.
        MainForm.PluginMain.UC.Getmainwindowproperties(mainpos, mainsize)

        funcpos.X = mainpos.X + Settings.FuncWindowPos.X
        funcpos.Y = mainpos.Y + Settings.FuncWindowPos.Y
        If screen.Contains(funcpos) Then
            Location = funcpos
        End If

        ' Save is enabled only when the main form has a result. This is checked again on each
        ' Load, not while the form is open.
        btnSave.Enabled = MainForm.HasResult

        If Not Resized Then
            ' A multiplier of 1 or less skips the scaling, but Resized is still set so the check
            ' is not repeated.
            If MainForm.ResizeMultiplier > 1 Then
                MainForm.ResizeForm(Me, MainForm.ResizeMultiplier)
            End If
            Resized = True
        End If
    End Sub

    Private Sub Functions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Runs on every close, including ESC and each picker button. Because the pickers set
        ' FnString before calling Close, their tokens are lowercased here unless CapsLock is on,
        ' so "SIN[" becomes "sin[".
        If Not MainForm.CapsLock Then
            MainForm.FnString = MainForm.FnString.ToLower
        End If

        Dim screen As Rectangle = MainForm.GetCurrentScreenBounds()
        Dim mainpos As Point, mainsize As Size
        MainForm.PluginMain.UC.Getmainwindowproperties(mainpos, mainsize)

        ' Only the top-left corner is checked. This reverses the Load calculation: a location of
        ' (150,170) with the main window at (100,200) stores the offset (50,-30). An off-screen
        ' location leaves the previous offset unchanged.
        If screen.Contains(Me.Location) Then
            Settings.FuncWindowPos = New Point(Me.Location.X - mainpos.X, Me.Location.Y - mainpos.Y)
        End If
    End Sub

    Private Sub cbtnUCase_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cbtnUCase.MouseDown
    End Sub
    Private Sub cbtnUltraLarge_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cbtnUltraLarge.MouseDown
    End Sub
    ''' <summary>
    ''' Closes without assigning FnString, so it keeps whatever value it already held. FormClosing
    ''' may still lowercase it.
    ''' </summary>
    Private Sub btnESC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnESC.Click
        MainForm.PluginMain.ButtonClick()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reuses one SaveLoad dialog and rebuilds it when it is Nothing or disposed, giving each new
    ''' instance the same two back-references. ShowDialog blocks until the dialog closes, and then
    ''' focus returns to the main input box. This form is not closed, so the user can pick another
    ''' action afterwards.
    ''' </summary>
    Private Sub CallSaveLoad()
        If MySaveLoad Is Nothing Then
            MySaveLoad = New SaveLoad
            MySaveLoad.FuncForm = Me
            MySaveLoad.MainForm = MainForm
        End If
        If MySaveLoad.IsDisposed Then
            MySaveLoad = New SaveLoad
            MySaveLoad.FuncForm = Me
            MySaveLoad.MainForm = MainForm
        End If
        MySaveLoad.ShowDialog()
        MainForm.tbInput.Focus()
    End Sub
    Private Sub btnClr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClr.Click
        MainForm.PluginMain.ButtonClick()
        ' SLCMode must be assigned before CallSaveLoad, because the dialog opens immediately and
        ' is modal.
        SLCMode = eSLC.Clear
        CallSaveLoad()
    End Sub
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        MainForm.PluginMain.ButtonClick()
        SLCMode = eSLC.Load
        CallSaveLoad()
    End Sub

    ''' <summary>
    ''' This handler can only be reached if MainForm.HasResult was true when the form last loaded.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        MainForm.PluginMain.ButtonClick()
        SLCMode = eSLC.Save
        CallSaveLoad()
    End Sub

    ''' <summary>
    ''' Every picker handler below follows the same pattern: play the click, put the token in
    ''' FnString, then close. Function tokens end with an opening bracket for their arguments, while
    ''' constant and variable tokens such as PI or X have none.
    ''' </summary>
    Private Sub BtnFabs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFabs.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "ABS["
        Me.Close()
    End Sub


    Private Sub BtnFacos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFacos.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "ACOS["
        Me.Close()
    End Sub

    Private Sub BtnFasin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFasin.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "ASIN["
        Me.Close()
    End Sub

    Private Sub BtnFatan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFatan.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "ATAN["
        Me.Close()
    End Sub

    Private Sub BtnFcosh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFcosh.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "COSH["
        Me.Close()
    End Sub

    Private Sub BtnFexp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFexp.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "EXP["
        Me.Close()
    End Sub

    Private Sub BtnFfloor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFfloor.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "FLOOR["
        Me.Close()
    End Sub

    Private Sub BtnFlog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFlog.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "LOG["
        Me.Close()
    End Sub

    Private Sub BtnFlog10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFlog10.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "LOG10["
        Me.Close()
    End Sub

    Private Sub BtnFmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFmin.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MIN["
        Me.Close()
    End Sub

    Private Sub BtnFmax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFmax.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MAX["
        Me.Close()
    End Sub

    Private Sub BtnFpow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpow.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "POW["
        Me.Close()
    End Sub

    Private Sub BtnFrnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFrnd.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "RND["
        Me.Close()
    End Sub

    Private Sub BtnFsin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsin.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SIN["
        Me.Close()
    End Sub

    Private Sub BtnFsinh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsinh.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SINH["
        Me.Close()
    End Sub

    Private Sub BtnFsqrt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsqrt.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SQRT["
        Me.Close()
    End Sub

    Private Sub BtnFtan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFtan.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "TAN["
        Me.Close()
    End Sub

    Private Sub BtnFtanh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFtanh.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "TANH["
        Me.Close()
    End Sub

    ''' <summary>
    ''' Tokens from here on carry no bracket. FnString is replaced entirely rather than appended to,
    ''' so only the last choice survives.
    ''' </summary>
    Private Sub BtnFpi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpi.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "PI"
        Me.Close()
    End Sub

    Private Sub BtnFe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFe.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "E"
        Me.Close()
    End Sub

    Private Sub BtnFx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFx.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "X"
        Me.Close()
    End Sub

    Private Sub BtnFy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFy.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "Y"
        Me.Close()
    End Sub

    Private Sub BtnFz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFz.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "Z"
        Me.Close()
    End Sub

    Private Sub BtnFa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFa.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "A"
        Me.Close()
    End Sub

    Private Sub BtnFb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFb.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "B"
        Me.Close()
    End Sub

    Private Sub BtnFc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFc.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "C"
        Me.Close()
    End Sub

    Private Sub BtnFmx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFmx.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MX"
        Me.Close()
    End Sub

    Private Sub BtnFmy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFmy.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MY"
        Me.Close()
    End Sub

    Private Sub BtnFmz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFmz.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MZ"
        Me.Close()
    End Sub

    Private Sub BtnFma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFma.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MA"
        Me.Close()
    End Sub

    Private Sub BtnFmb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFmb.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MB"
        Me.Close()
    End Sub

    Private Sub BtnFmc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFmc.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "MC"
        Me.Close()
    End Sub

    Private Sub BtnFpx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpx.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "PX"
        Me.Close()
    End Sub

    Private Sub BtnFpy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpy.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "PY"
        Me.Close()
    End Sub

    Private Sub BtnFpz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpz.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "PZ"
        Me.Close()
    End Sub

    Private Sub BtnFpa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpa.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "PA"
        Me.Close()
    End Sub

    Private Sub BtnFpb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpb.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "PB"
        Me.Close()
    End Sub

    Private Sub BtnFpc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFpc.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "PC"
        Me.Close()
    End Sub

    Private Sub BtnFsx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsx.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SX"
        Me.Close()
    End Sub

    Private Sub BtnFsy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsy.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SY"
        Me.Close()
    End Sub

    Private Sub BtnFsz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsz.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SZ"
        Me.Close()
    End Sub

    Private Sub BtnFsa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsa.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SA"
        Me.Close()
    End Sub

    ''' <summary>
    ''' The Handles clause names btnFsb with a lowercase b. Visual Basic identifiers are not
    ''' case-sensitive, so this still binds to the same control.
    ''' </summary>
    Private Sub BtnFsb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFsb.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SB"
        Me.Close()
    End Sub

    Private Sub BtnFsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFsc.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SC"
        Me.Close()
    End Sub

    Private Sub BtnFrx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFrx.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "RX"
        Me.Close()
    End Sub

    Private Sub BtnFry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFry.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "RY"
        Me.Close()
    End Sub

    Private Sub BtnFra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFra.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "RA"
        Me.Close()
    End Sub

    Private Sub BtnFFRO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFFRO.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "FRO"
        Me.Close()
    End Sub

    Private Sub BtnFSRO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFSRO.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "SRO"
        Me.Close()
    End Sub

    Private Sub BtnFJRO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFJRO.Click
        MainForm.PluginMain.ButtonClick()
        MainForm.FnString = "JRO"
        Me.Close()
    End Sub

    ''' <summary>
    ''' Drag state for moving the borderless form. MoveForm is true only between a left-button press
    ''' and its release, and MoveForm_MousePosition holds the grab point in client coordinates.
    ''' </summary>
    Public MoveForm As Boolean
    Public MoveForm_MousePosition As Point

    ''' <summary>
    ''' Only the left button starts a drag. The client-relative point is stored so the same spot
    ''' stays under the cursor while moving.
    ''' </summary>
    Public Sub MoveForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            MoveForm = True
            Me.Cursor = Cursors.NoMove2D
            MoveForm_MousePosition = e.Location
        End If
    End Sub

    Public Sub MoveForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If MoveForm Then
            ' Moves the form by the cursor's offset from the grab point. For example, if it was
            ' grabbed at (10,10) and the mouse is now at (15,12), the form shifts by (5,2).
            ' Because the form has moved, the next event's e.Location is measured from the new
            ' position, so the grab point stays valid.
            Me.Location = Me.Location + CType(e.Location - CType(MoveForm_MousePosition, Size), Size)
        End If
    End Sub

    ''' <summary>
    ''' Only a left-button release ends the drag and restores the default cursor. Releasing another
    ''' button leaves MoveForm set.
    ''' </summary>
    Public Sub MoveForm_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            MoveForm = False
            Me.Cursor = Cursors.Default
        End If
    End Sub
End Class
