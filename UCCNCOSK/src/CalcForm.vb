' Implements an on-screen keyboard and calculator window for a UCCNC plugin. Buttons paste
' characters into tbInput, and every text change runs hivkif and then hiv. These evaluate the text
' with cEval, show the result or the parse error in tbStatus and set HasResult and Result. When
' the form is shown, the UCCNC variables are copied into the evaluator and named functions are
' registered that read live machine values through UC. Closing takes two passes: FormClosing first
' cancels and starts Closeform on a thread, then the second close saves the position and memory to
' Settings. Set mode turns buttons 1, 2, 3 and ; into setting toggles.
Imports System.Windows.Forms
Imports System.Drawing
Imports Plugininterface
Imports System.Threading
Imports System.Runtime.InteropServices
Partial Class CalcForm

#Region "Variables"
    ''' <summary>
    ''' Taken from the calling plugin in the constructor; every machine read, window query and
    ''' variable lookup in this form goes through it.
    ''' </summary>
    Private UC As Entry       'Interface with UCCNC
    Friend PluginMain As UCCNCplugin
    ''' <summary>
    ''' Stays False until Closeform sets it; while False, FormClosing cancels the close and starts
    ''' the shutdown thread instead.
    ''' </summary>
    Private MustClose As Boolean = False
    ''' <summary>
    ''' 1.0 means no scaling. It is chosen once in Load from the screen height, and SwitchSetMode
    ''' reuses it so swapped button fonts match the scaled form.
    ''' </summary>
    Friend ResizeMultiplier As Double = 1.0
    ''' <summary>
    ''' Keeps ResizeForm from being applied a second time, which would multiply sizes again.
    ''' </summary>
    Private Resized As Boolean = False
    Friend CapsLock As Boolean = False
    Friend Transparent As Boolean = False
    Friend UltraLarge As Boolean = False

    Private MyMemory() As Double
    ''' <summary>
    ''' Filled from UC.Getvar in the Shown handler (indices 0 to GetMaxVar, inclusive) and handed to
    ''' MyEval.Reset.
    ''' </summary>
    Private UCMemory() As Double
    Private MyEval As New cEval(MyMemory)
    ''' <summary>
    ''' True only after the last evaluation succeeded with a non-Nothing result; SaveAndClose and
    ''' btnEqu depend on it.
    ''' </summary>
    Public HasResult As Boolean = False
    Public Result As Double
    Private MyFunctions As Functions
    ''' <summary>
    ''' Written by the Functions dialog through its MainForm reference; cleared before the dialog
    ''' opens and pasted into the input if it is non-empty afterwards.
    ''' </summary>
    Public FnString As String = ""
    ''' <summary>
    ''' Holds expression text, not a number. It is loaded from Settings.Memory on Shown and written
    ''' back on the final close; an empty string disables MC and MR.
    ''' </summary>
    Private MemoryStr As String = ""
    Private SetMode As Boolean = False
    ''' <summary>
    ''' Set only by SaveAndClose when a result exists, and exposed to callers through FormResult.
    ''' </summary>
    Private FinishedOK As Boolean = False

    'For handling whole-form moves
    Public MoveForm As Boolean
    ''' <summary>
    ''' Mouse position inside the form at the moment the left button went down, used as the drag
    ''' anchor.
    ''' </summary>
    Public MoveForm_MousePosition As Point


#End Region

    ''' <summary>
    ''' The setter selects all text so the first key pressed replaces it; the assignment also raises
    ''' TextChanged, which re-evaluates.
    ''' </summary>
    Public Property InputText As String
        Get
            Return tbInput.Text
        End Get
        Set(value As String)
            tbInput.Text = value
            tbInput.SelectAll()
        End Set
    End Property

    Public ReadOnly Property FormResult As Boolean
        Get
            Return FinishedOK
        End Get
    End Property

    Public Sub New(ByVal CallerPluginMain As UCCNCplugin)

        ' UC and PluginMain are stored before InitializeComponent so that later event handlers can
        ' rely on them.
        UC = CallerPluginMain.UC
        PluginMain = CallerPluginMain

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub PluginForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "On-Screen Keyboard / Calculator" & " - v" & PluginMain._verstr


        Dim pos As Point
        Dim scrbounds As Rectangle = GetCurrentScreenBounds()

        'MainWindow (as well as other UCCNC windows) position is relative to the screen from the UCCNC point of view
        'To avoid misplacements, all calculations must done to UCCNC-coordinates, then converted to Winfroms ones.
        Dim uccncpos As Point
        Dim uccncsize As Size

        ' The saved position is an offset from the UCCNC main window. With the window at (100,50)
        ' and a saved offset of (20,30), the form goes to (120,80), but only if that point lies on
        ' the screen holding UCCNC; otherwise the designer location stays.
        UC.Getmainwindowproperties(uccncpos, uccncsize)
        pos = New Point(uccncpos.X + Settings.MainWindowPos.X, uccncpos.Y + Settings.MainWindowPos.Y)

        If scrbounds.Contains(pos) Then Me.Location = pos
        ' These flags are read from Settings here, so an UltraLarge toggle made in set mode
        ' affects the size only on the next load.
        CapsLock = Settings.CapsLock
        UltraLarge = Settings.Ultralarge
        Transparent = Settings.Transparent


        If Not Resized Then
            Dim scrsize As Integer = scrbounds.Height()

            ' Example with a form height of 400: on a 1080-high screen 800 fits, so the multiplier
            ' is 1.5 (2.0 if UltraLarge). On a 700-high screen only 600 fits, giving 1.25 (1.5).
            ' On a 500-high screen neither fits and the form stays at 1.0.
            If (Me.Height * 2) <= scrsize Then
                ResizeMultiplier = IIf(UltraLarge, 2.0, 1.5)
            ElseIf (Me.Height * 1.5) <= scrsize Then
                ResizeMultiplier = IIf(UltraLarge, 1.5, 1.25)
            End If

            ' ResizeForm is skipped at 1.0, since scaling by one would only rebuild fonts.
            If ResizeMultiplier > 1.0 Then ResizeForm(Me, ResizeMultiplier)
            Resized = True
        End If

        If Transparent Then
            Me.Opacity = 0.75
        Else
            Me.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' The first close request from any source, the ESC or Enter buttons included, is cancelled so
    ''' the plugin loop can be stopped off the UI thread. Only after Closeform sets MustClose does
    ''' the close go through and state get saved.
    ''' </summary>
    Private Sub PluginForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        If Not MustClose Then
            e.Cancel = True
            'Immediately initiate a thread to run CloseForm. With that, CloseForm will immediately return to here, and will be able to Close() the form.

            Dim closeThread As New System.Threading.Thread(AddressOf Closeform)
            'Culture settings are not inherited to a new thread (Ref: https://msdn.microsoft.com/en-us/library/bz9tc508.aspx)
            closeThread.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            ' The thread is started and this handler returns at once, so the UI thread is free to
            ' process the BeginInvoke that Closeform posts.
            closeThread.Start()
            Exit Sub
        End If

        'Save current position of the form

        Dim scrbounds As Rectangle = GetCurrentScreenBounds()

        Dim uccncpos As Point
        Dim uccncsize As Size

        UC.Getmainwindowproperties(uccncpos, uccncsize)

        ' Reverse of the Load calculation: a location of (120,80) with UCCNC at (100,50) stores
        ' (20,30). A form left off that screen keeps the old saved offset.
        If scrbounds.Contains(Me.Location) Then
            Settings.MainWindowPos = New Point(Me.Location.X - uccncpos.X, Me.Location.Y - uccncpos.Y)
        End If

        ' Memory is saved on every real close, whether the form ended with Enter or ESC.
        Settings.Memory = MemoryStr
    End Sub

#Region "Custom Subs and functions"
    ''' <summary>
    ''' Runs on a worker thread. It asks the plugin loop to stop, then polls LoopWorking every 10 ms
    ''' until it reports idle, and only then marks the form as closable.
    ''' </summary>
    Public Sub Closeform()


        PluginMain.LoopStop = True
        Do While PluginMain.LoopWorking
            Thread.Sleep(10)
        Loop

        MustClose = True
        ' Close must run on the UI thread, so it is marshalled with BeginInvoke when a window
        ' handle exists.
        If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close)) Else Me.Close()

    End Sub

    ''' <summary>
    ''' Called from outside the form to enable or disable the Set button.
    ''' </summary>
    Public Sub EnableSet(value As Boolean)
        'This sub is used because the Set Button might/must be disabled when the plugin runs on a system different
        'from Windows 7/8/8.x/10
        btnSet.Enabled = value
    End Sub

    ''' <summary>
    ''' Without a valid result the form still closes, but FormResult stays False.
    ''' </summary>
    Private Sub SaveAndClose()
        If HasResult Then FinishedOK = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' MC and MR need stored text, while MS needs a valid current result. MS stores the input text,
    ''' not the number.
    ''' </summary>
    Private Sub Memories()
        btnMC.Enabled = MemoryStr <> ""
        btnMR.Enabled = MemoryStr <> ""
        btnMS.Enabled = HasResult
    End Sub

#End Region

#Region "User definable functions"


#End Region

#Region "Standard functions"

    ''' <summary>
    ''' On success the status box is rebuilt from the evaluator's Result and ErrorText, and the
    ''' input turns green. When the evaluator's ParseText is empty, Result is forced to 0.0. On
    ''' failure the parse text and error position are shown, HasResult is cleared and the input
    ''' turns red.
    ''' </summary>
    Private Sub hiv(ByVal parstr As String)
        If MyEval.Evaluate(parstr) Then
            tbStatus.Clear()
            If MyEval.Result IsNot Nothing Then tbStatus.AppendText("Result: " & MyEval.Result.ToString & vbNewLine)
            If MyEval.ErrorText <> "" Then tbStatus.AppendText("Error: '" & MyEval.ErrorText & "'" & vbNewLine)
            HasResult = (MyEval.Result IsNot Nothing)
            If MyEval.ParseText = "" Then
                Result = 0.0
            Else
                Result = MyEval.Result
            End If
            tbInput.BackColor = Color.LightGreen
        Else
            tbStatus.Clear()
            tbStatus.AppendText("Parse: " & MyEval.ParseText & vbNewLine)
            tbStatus.AppendText("  Pos: " & MyEval.ParseError & vbNewLine)
            tbStatus.AppendText(MyEval.ErrorText)
            HasResult = False
            tbInput.BackColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Any text containing "=" is refused without evaluating. The message is appended without
    ''' clearing the status box, and HasResult and Result keep the values from the previous
    ''' evaluation.
    ''' </summary>
    Private Sub hivkif(ByVal parstr As String)

        If InStr(parstr, "=") = 0 Then
            hiv(parstr)
        Else
            tbStatus.AppendText("Only expression allowed" & vbNewLine)
        End If
    End Sub

    ''' <summary>
    ''' Runs after Load, once the window is visible. It snapshots the UCCNC variables, so values
    ''' changed in UCCNC later are not seen until the form is shown again.
    ''' </summary>
    Private Sub PluginForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        tbInput.Focus()
        tbInput.SelectAll()

        Dim MaxVar As Integer
        Dim i As Integer

        MaxVar = UC.GetMaxVar()
        ' ReDim with MaxVar gives MaxVar+1 slots, matching the inclusive loop that follows.
        ReDim UCMemory(MaxVar)
        For i = 0 To MaxVar
            UCMemory(i) = UC.Getvar(i)
        Next

        MyEval.Reset(UCMemory)

        ' X serves as the marker: if it is already defined, the whole set is treated as registered
        ' and nothing is added again. The last argument is 0 for the functions that ignore Params
        ' and 1 for FIELD, JOGFIELD and LED, which read Params(1).
        If MyEval.GetFunctionType("X") = cEval.eFNType.UnDef Then
            MyEval.AddFunction("X", New cEval.UserFunction(AddressOf UF_X), 0)
            MyEval.AddFunction("Y", New cEval.UserFunction(AddressOf UF_Y), 0)
            MyEval.AddFunction("Z", New cEval.UserFunction(AddressOf UF_Z), 0)
            MyEval.AddFunction("A", New cEval.UserFunction(AddressOf UF_A), 0)
            MyEval.AddFunction("B", New cEval.UserFunction(AddressOf UF_B), 0)
            MyEval.AddFunction("C", New cEval.UserFunction(AddressOf UF_C), 0)
            MyEval.AddFunction("MY", New cEval.UserFunction(AddressOf UF_MY), 0)
            MyEval.AddFunction("MX", New cEval.UserFunction(AddressOf UF_MX), 0)
            MyEval.AddFunction("MZ", New cEval.UserFunction(AddressOf UF_MZ), 0)
            MyEval.AddFunction("MA", New cEval.UserFunction(AddressOf UF_MA), 0)
            MyEval.AddFunction("MB", New cEval.UserFunction(AddressOf UF_MB), 0)
            MyEval.AddFunction("MC", New cEval.UserFunction(AddressOf UF_MC), 0)
            MyEval.AddFunction("PX", New cEval.UserFunction(AddressOf UF_PX), 0)
            MyEval.AddFunction("PY", New cEval.UserFunction(AddressOf UF_PY), 0)
            MyEval.AddFunction("PZ", New cEval.UserFunction(AddressOf UF_PZ), 0)
            MyEval.AddFunction("PA", New cEval.UserFunction(AddressOf UF_PA), 0)
            MyEval.AddFunction("PB", New cEval.UserFunction(AddressOf UF_PB), 0)
            MyEval.AddFunction("PC", New cEval.UserFunction(AddressOf UF_PC), 0)
            MyEval.AddFunction("FRO", New cEval.UserFunction(AddressOf UF_FRO), 0)
            MyEval.AddFunction("SRO", New cEval.UserFunction(AddressOf UF_SRO), 0)
            MyEval.AddFunction("JRO", New cEval.UserFunction(AddressOf UF_JRO), 0)
            MyEval.AddFunction("SX", New cEval.UserFunction(AddressOf UF_SX), 0)
            MyEval.AddFunction("SY", New cEval.UserFunction(AddressOf UF_SY), 0)
            MyEval.AddFunction("SZ", New cEval.UserFunction(AddressOf UF_SZ), 0)
            MyEval.AddFunction("SA", New cEval.UserFunction(AddressOf UF_SA), 0)
            MyEval.AddFunction("SB", New cEval.UserFunction(AddressOf UF_SB), 0)
            MyEval.AddFunction("SC", New cEval.UserFunction(AddressOf UF_SC), 0)
            MyEval.AddFunction("RX", New cEval.UserFunction(AddressOf UF_RX), 0)
            MyEval.AddFunction("RY", New cEval.UserFunction(AddressOf UF_RY), 0)
            MyEval.AddFunction("RA", New cEval.UserFunction(AddressOf UF_RA), 0)
            MyEval.AddFunction("FIELD", New cEval.UserFunction(AddressOf UF_FIELD), 1)
            MyEval.AddFunction("JOGFIELD", New cEval.UserFunction(AddressOf UF_JOGFIELD), 1)
            MyEval.AddFunction("LED", New cEval.UserFunction(AddressOf UF_LED), 1)

        End If

        ' Loaded before Memories is called so the MC and MR buttons reflect the stored text
        ' immediately.
        MemoryStr = Settings.Memory

        ' The caller's text is evaluated again now that the functions and the memory are known.
        hivkif(tbInput.Text)
        Memories()

    End Sub


#End Region
    ''' <summary>
    ''' Every edit re-evaluates, including programmatic ones from InputText, btnCLRRST, btnEqu and
    ''' the button pastes.
    ''' </summary>
    Private Sub tbInput_TextChanged(sender As Object, e As EventArgs) Handles tbInput.TextChanged
        hivkif(tbInput.Text)
        Memories()
    End Sub
#Region "User functions"
    'These functions can be used from the on-screen calculator

    Friend Function UF_X(ByRef Params() As Double) As Double
        ' Each axis has a family of zero-argument functions: the bare letter returns work
        ' position, M machine position, P a UCCNC variable at a fixed index and S the axis scale.
        ' Params is ignored by all of them.
        Return UC.GetXpos()
    End Function

    Friend Function UF_MX(ByRef Params() As Double) As Double
        Return UC.GetXmachpos()
    End Function
    Friend Function UF_PX(ByRef Params() As Double) As Double
        ' The P functions read variables 5061 to 5066 live from UC, not from the UCMemory
        ' snapshot.
        Return UC.Getvar(5061)
    End Function
    Friend Function UF_SX(ByRef Params() As Double) As Double
        Return UC.GetXscale()
    End Function

    Friend Function UF_Y(ByRef Params() As Double) As Double
        Return UC.GetYpos()
    End Function

    Friend Function UF_MY(ByRef Params() As Double) As Double
        Return UC.GetYmachpos()
    End Function
    Friend Function UF_PY(ByRef Params() As Double) As Double
        Return UC.Getvar(5062)
    End Function
    Friend Function UF_SY(ByRef Params() As Double) As Double
        Return UC.GetYscale()
    End Function
    Friend Function UF_Z(ByRef Params() As Double) As Double
        Return UC.GetZpos()
    End Function

    Friend Function UF_MZ(ByRef Params() As Double) As Double
        Return UC.GetZmachpos()
    End Function
    Friend Function UF_PZ(ByRef Params() As Double) As Double
        Return UC.Getvar(5063)
    End Function
    Friend Function UF_SZ(ByRef Params() As Double) As Double
        Return UC.GetZscale()
    End Function
    Friend Function UF_A(ByRef Params() As Double) As Double
        Return UC.GetApos()
    End Function

    Friend Function UF_MA(ByRef Params() As Double) As Double
        Return UC.GetAmachpos()
    End Function
    Friend Function UF_PA(ByRef Params() As Double) As Double
        Return UC.Getvar(5064)
    End Function
    Friend Function UF_SA(ByRef Params() As Double) As Double
        Return UC.GetAscale()
    End Function
    Friend Function UF_B(ByRef Params() As Double) As Double
        Return UC.GetBpos()
    End Function

    Friend Function UF_MB(ByRef Params() As Double) As Double
        Return UC.GetBmachpos()
    End Function
    Friend Function UF_PB(ByRef Params() As Double) As Double
        Return UC.Getvar(5065)
    End Function
    Friend Function UF_SB(ByRef Params() As Double) As Double
        Return UC.GetBscale()
    End Function
    Friend Function UF_C(ByRef Params() As Double) As Double
        Return UC.GetCpos()
    End Function

    Friend Function UF_MC(ByRef Params() As Double) As Double
        Return UC.GetCmachpos()
    End Function
    Friend Function UF_PC(ByRef Params() As Double) As Double
        Return UC.Getvar(5066)
    End Function
    Friend Function UF_SC(ByRef Params() As Double) As Double
        Return UC.GetCscale()
    End Function
    Friend Function UF_FRO(ByRef Params() As Double) As Double   'Feed Rate Override
        ' Reads the field as text, strips "%" and converts it to an integer. Text that is still
        ' not an integer makes Convert.ToInt32 throw, and that is not caught here.
        Return Convert.ToInt32(UC.Getfield(True, 232).Replace("%", ""))
    End Function
    Friend Function UF_SRO(ByRef Params() As Double) As Double   'Spindle Rate Override
        Return Convert.ToInt32(UC.Getfield(True, 233).Replace("%", ""))
    End Function

    Friend Function UF_JRO(ByRef Params() As Double) As Double   'Jog Rate Override
        ' Unlike FRO and SRO, this reads an integer field directly, with False as the first
        ' argument.
        Return UC.Getfieldint(False, 913)
    End Function

    Friend Function UF_RX(ByRef Params() As Double) As Double   'gets the actual rotation of the X axis, good for rotated work areas
        Dim XRotate As Double
        Dim YRotate As Double
        Dim Angle As Double
        ' GetRotate fills all three ByRef outputs; RX, RY and RA each make the same call and
        ' return one of them.
        UC.GetRotate(XRotate, YRotate, Angle)
        Return XRotate

    End Function

    Friend Function UF_RY(ByRef Params() As Double) As Double   'gets the actual rotation of the Y axis, good for rotated work areas
        Dim XRotate As Double
        Dim YRotate As Double
        Dim Angle As Double
        UC.GetRotate(XRotate, YRotate, Angle)
        Return YRotate
    End Function

    Friend Function UF_RA(ByRef Params() As Double) As Double   'gets the actual rotation of the Angle, good for rotated work areas
        Dim XRotate As Double
        Dim YRotate As Double
        Dim Angle As Double
        UC.GetRotate(XRotate, YRotate, Angle)
        Return Angle
    End Function


    Friend Function UF_FIELD(ByRef Params() As Double) As Double
        ' actually the best way is to get the field as a single Double
        Try
            ' CType to Integer rounds to the nearest integer and sends halves to even, so a
            ' parameter of 3.7 reads field 4 and 2.5 reads field 2. Any exception yields 0.0.
            UF_FIELD = UC.Getfielddouble(True, CType(Params(1), Integer))
        Catch ex As Exception
            'there is no need to handle the exception, just catch it so that the program wont crash because of it
            UF_FIELD = 0.0
        End Try

    End Function

    Friend Function UF_JOGFIELD(ByRef Params() As Double) As Double

        Try
            ' Same as FIELD but with False as the first argument to Getfielddouble.
            UF_JOGFIELD = UC.Getfielddouble(False, CType(Params(1), Integer))
        Catch ex As Exception
            'there is no need to handle the exception, just catch it so that the program wont crash because of it
            UF_JOGFIELD = 0.0
        End Try

    End Function

    Friend Function UF_LED(ByRef Params() As Double) As Double

        'Reading Output (number 1. among parameters received is pin number.)


        Try
            ' Maps the LED state to 1.0 or 0.0. If an exception is thrown, Nothing converts to 0.0
            ' for this Double function.
            Return IIf((UC.GetLED(Params(1))), 1.0, 0.0)
        Catch ex As Exception
            'there is no need to handle the exception, just catch it so that the program wont crash because of it
            Return Nothing
        End Try

    End Function

#End Region
#Region "Buttons"
    'Numeric and operative buttons

    Private Sub InsertString(ByVal str As String)
        ' Paste replaces the current selection at the caret, so after a SelectAll the first key
        ' replaces the whole text. It also raises TextChanged.
        tbInput.Paste(str)
    End Sub

    Private Sub btnNEnt_Click(sender As Object, e As EventArgs) Handles btnNEnt.Click
        PluginMain.ButtonClick()
        ' Closing here still passes through the two-phase FormClosing shutdown.
        SaveAndClose()
    End Sub

    Private Sub btnNPt_Click(sender As Object, e As EventArgs) Handles btnNPt.Click
        PluginMain.ButtonClick()
        InsertString(".")
        tbInput.Focus()
    End Sub

    Private Sub btnN0_Click(sender As Object, e As EventArgs) Handles btnN0.Click
        PluginMain.ButtonClick()
        InsertString("0")
        tbInput.Focus()
    End Sub

    Private Sub btnN1_Click(sender As Object, e As EventArgs) Handles btnN1.Click
        PluginMain.ButtonClick()
        ' In set mode, buttons 1, 2, 3 and ; toggle a setting, persist it to Settings, leave set
        ' mode and restore the digit labels.
        If SetMode Then
            CapsLock = Not CapsLock
            Settings.CapsLock = CapsLock
            SetMode = False
            SwitchSetMode()
        Else
            InsertString("1")
            tbInput.Focus()
        End If
    End Sub

    Private Sub btnN2_Click(sender As Object, e As EventArgs) Handles btnN2.Click
        PluginMain.ButtonClick()

        If SetMode Then
            Transparent = Not Transparent
            Settings.Transparent = Transparent
            ' Opacity applies at once, unlike UltraLarge, which waits for the next load.
            If Transparent Then
                Me.Opacity = 0.75
            Else
                Me.Opacity = 1
            End If
            SetMode = False
            SwitchSetMode()
        Else
            InsertString("2")
            tbInput.Focus()
        End If
    End Sub

    Private Sub btnN3_Click(sender As Object, e As EventArgs) Handles btnN3.Click
        PluginMain.ButtonClick()
        If SetMode Then
            UltraLarge = Not UltraLarge
            Settings.Ultralarge = UltraLarge
            SetMode = False
            SwitchSetMode()
        Else
            InsertString("3")
            tbInput.Focus()
        End If
    End Sub

    Private Sub btnN4_Click(sender As Object, e As EventArgs) Handles btnN4.Click
        PluginMain.ButtonClick()
        InsertString("4")
        tbInput.Focus()
    End Sub

    Private Sub btnN5_Click(sender As Object, e As EventArgs) Handles btnN5.Click
        PluginMain.ButtonClick()
        InsertString("5")
        tbInput.Focus()
    End Sub

    Private Sub btnN6_Click(sender As Object, e As EventArgs) Handles btnN6.Click
        PluginMain.ButtonClick()
        InsertString("6")
        tbInput.Focus()
    End Sub

    Private Sub btnN7_Click(sender As Object, e As EventArgs) Handles btnN7.Click
        PluginMain.ButtonClick()
        InsertString("7")
        tbInput.Focus()
    End Sub

    Private Sub btnN8_Click(sender As Object, e As EventArgs) Handles btnN8.Click
        PluginMain.ButtonClick()
        InsertString("8")
        tbInput.Focus()
    End Sub

    Private Sub btnN9_Click(sender As Object, e As EventArgs) Handles btnN9.Click
        PluginMain.ButtonClick()
        InsertString("9")
        tbInput.Focus()
    End Sub

    Private Sub btnESC_Click(sender As Object, e As EventArgs) Handles btnESC.Click
        PluginMain.ButtonClick()
        ' Closes without setting FinishedOK, so FormResult stays False.
        Me.Close()
    End Sub

    Private Sub btnDiv_Click(sender As Object, e As EventArgs) Handles btnDiv.Click
        PluginMain.ButtonClick()
        InsertString("/")
        tbInput.Focus()
    End Sub

    Private Sub btnMul_Click(sender As Object, e As EventArgs) Handles btnMul.Click
        PluginMain.ButtonClick()
        InsertString("*")
        tbInput.Focus()
    End Sub

    Private Sub btnMin_Click(sender As Object, e As EventArgs) Handles btnMin.Click
        PluginMain.ButtonClick()
        InsertString("-")
        tbInput.Focus()
    End Sub

    Private Sub btnPlus_Click(sender As Object, e As EventArgs) Handles btnPlus.Click
        PluginMain.ButtonClick()
        InsertString("+")
        tbInput.Focus()
    End Sub

    Private Sub btnFn_Click(sender As Object, e As EventArgs) Handles btnFn.Click

        PluginMain.ButtonClick()
        'Show the Functions Form

        If MyFunctions Is Nothing Then
            MyFunctions = New Functions
            MyFunctions.MainForm = Me
        End If

        If MyFunctions.IsDisposed Then
            MyFunctions = New Functions
            MyFunctions.MainForm = Me
        End If

        FnString = ""

        MyFunctions.ShowDialog()
        tbInput.Focus()
        If FnString <> "" Then
            InsertString(FnString)
        End If

    End Sub

    Private Sub btnErs_Click(sender As Object, e As EventArgs) Handles btnErs.Click

        PluginMain.ButtonClick()
        tbInput.Focus()
        ' Focus must be on tbInput before SendKeys, otherwise the backspace would go to the
        ' button. It deletes the selection or the character before the caret.
        SendKeys.Send("{BACKSPACE}")

    End Sub

    Private Sub btnPrntBgn_Click(sender As Object, e As EventArgs) Handles btnPrntBgn.Click
        PluginMain.ButtonClick()
        InsertString("[")
        tbInput.Focus()
    End Sub

    Private Sub btnPrntEnd_Click(sender As Object, e As EventArgs) Handles btnPrntEnd.Click
        PluginMain.ButtonClick()

        InsertString("]")
        tbInput.Focus()
    End Sub

    Private Sub BtnFscln_Click(sender As Object, e As EventArgs) Handles btnFscln.Click
        PluginMain.ButtonClick()
        If SetMode Then
            Settings.Click = Not Settings.Click
            ' Called again after the toggle, so this second call runs under the new Settings.Click
            ' value.
            PluginMain.ButtonClick()

            SetMode = False
            SwitchSetMode()
        Else
            InsertString(";")
            tbInput.Focus()
        End If

    End Sub

    Private Sub btnFhash_Click(sender As Object, e As EventArgs) Handles btnFhash.Click
        PluginMain.ButtonClick()

        InsertString("#")
        tbInput.Focus()
    End Sub

    Private Sub btnCLRRST_Click(sender As Object, e As EventArgs) Handles btnCLRRST.Click
        PluginMain.ButtonClick()

        ' Acts as a two-step toggle: the first press shows "0", and pressing again while the text
        ' is exactly "0" restores PluginMain.CurrentText.
        If tbInput.Text = "0" Then
            tbInput.Text = PluginMain.CurrentText
        Else
            tbInput.Text = "0"
        End If
        tbInput.SelectAll()
        tbInput.Focus()
    End Sub

    Private Sub btnMC_Click(sender As Object, e As EventArgs) Handles btnMC.Click
        PluginMain.ButtonClick()
        MemoryStr = ""
        Memories()
        tbInput.Focus()

    End Sub

    Private Sub btnMR_Click(sender As Object, e As EventArgs) Handles btnMR.Click
        PluginMain.ButtonClick()
        InsertString(MemoryStr)
        tbInput.Focus()
    End Sub

    Private Sub btnMS_Click(sender As Object, e As EventArgs) Handles btnMS.Click
        PluginMain.ButtonClick()
        ' Stores the expression text rather than the value, so a stored "X+1" recalled with MR is
        ' re-evaluated against the current X.
        MemoryStr = tbInput.Text
        Memories()
        tbInput.Focus()
    End Sub

    Private Sub btnEqu_Click(sender As Object, e As EventArgs) Handles btnEqu.Click
        PluginMain.ButtonClick()
        If HasResult Then
            ' Replaces the expression with its numeric value, formatted by Double.ToString in the
            ' current culture.
            tbInput.Text = Result.ToString
            tbInput.SelectAll()
        End If
        tbInput.Focus()
    End Sub

    Private Sub btnSet_Click(sender As Object, e As EventArgs) Handles btnSet.Click
        PluginMain.ButtonClick()
        ' Pressing Set again leaves set mode without changing any setting.
        SetMode = Not SetMode
        SwitchSetMode()
        tbInput.Focus()
    End Sub

    Private Sub SwitchSetMode()
        ' Only top-level controls tagged "NotSet" are switched; controls without that tag stay
        ' enabled during set mode.
        For Each ctrl As Control In Me.Controls
            If ctrl.Tag = "NotSet" Then ctrl.Enabled = Not SetMode
        Next
        If (SetMode) Then
            'disable all buttons except the SET button
            'Then change function of the buttons
            ResizeCtrlFont(btnN1, 12.0, ResizeMultiplier)
            ResizeCtrlFont(btnN2, 9.75, ResizeMultiplier)
            ResizeCtrlFont(btnN3, 9.75, ResizeMultiplier)
            ResizeCtrlFont(btnFscln, 9.75, ResizeMultiplier)
            ' Checked shows each setting's current state while in set mode and is cleared on exit.
            btnN1.Checked = CapsLock
            btnN2.Checked = Transparent
            btnN3.Checked = UltraLarge
            btnFscln.Checked = Settings.Click

            btnN1.Text = "CAPS LOCK"
            btnN2.Text = "Transprnt"
            btnN3.Text = "Ultra Large"
            btnFscln.Text = "Click"
        Else
            ResizeCtrlFont(btnN1, 14.25, ResizeMultiplier)
            ResizeCtrlFont(btnN2, 14.25, ResizeMultiplier)
            ResizeCtrlFont(btnN3, 14.25, ResizeMultiplier)
            ResizeCtrlFont(btnFscln, 14.25, ResizeMultiplier)
            btnN1.Checked = False
            btnN2.Checked = False
            btnN3.Checked = False
            btnFscln.Checked = False

            btnN1.Text = "1"
            btnN2.Text = "2"
            btnN3.Text = "3"
            btnFscln.Text = ";"

        End If
        btnSet.Checked = SetMode
        tbInput.Focus()
    End Sub

    ''' <summary>
    ''' The size is computed from a fixed base, not from the current font, so repeated toggles do
    ''' not compound. For example, 14.25 × 1.5 gives 21.375.
    ''' </summary>
    Private Sub ResizeCtrlFont(ByRef ctrl As Control, ByVal NewSize As Single, ByVal multi As Double)
        ctrl.Font = New Font(ctrl.Font.Name, NewSize * multi, ctrl.Font.Style, ctrl.Font.Unit)
    End Sub

#End Region

#Region "MoveForm"
    'Needed for form-moving

    Sub MoveForm_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _
        Me.MouseDown

        ' Only the left button starts a drag. The grab point is in form client coordinates.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        MoveForm = True
        Me.Cursor = Cursors.NoMove2D
        MoveForm_MousePosition = e.Location

    End Sub

    Public Sub MoveForm_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles _
         Me.MouseMove
        If MoveForm Then
            ' The pointer's offset from the grab point is added to the form location. Grabbed at
            ' (10,10) and moved to (15,12), the form shifts by (5,2), which puts the grab point
            ' back under the pointer.
            Me.Location = Me.Location + (e.Location - MoveForm_MousePosition)
        End If
    End Sub

    Public Sub MoveForm_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles _
         Me.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        MoveForm = False
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region "Resize form*(style)"
    ''' <summary>
    ''' Scales the client area and each top-level control's location, size and font by multi. Double
    ''' results are rounded when converted to integer sizes, so 0.5-pixel remainders can shift
    ''' slightly. Child controls inside containers are not visited directly.
    ''' </summary>
    Friend Sub ResizeForm(ByRef myform As Form, multi As Double)

        myform.ClientSize = New Size(myform.ClientSize.Width * multi, myform.ClientSize.Height * multi)

        For Each c As Control In myform.Controls

            c.Location = New Size(c.Location.X * multi, c.Location.Y * multi)
            c.Size = New Size(c.Size.Width * multi, c.Size.Height * multi)

            c.Font = New Font(c.Font.Name, c.Font.Size * multi, c.Font.Style, c.Font.Unit)

        Next

    End Sub
#End Region


    Friend Function GetCurrentScreenBounds() As Rectangle
        'UCCNC Main Window's position is absolute position, linked to windows points.
        'Hence, correct positioning can be done on the screen where the whole program is located anyway.
        'To get full benefit from the advantages brought by multiscreen working, this sub returns 
        'the bounds of the screen that holds the center of the UCCNC main window.

        Dim uccncpos As Point
        Dim uccncsize As Size

        UC.Getmainwindowproperties(uccncpos, uccncsize)

        ' The "/" produces a Double that is rounded on assignment to Integer. For a window at
        ' (1920,0) sized 1280x1024, the center is (2560,512).
        Dim scrcenterx As Integer = uccncpos.X + uccncsize.Width / 2
        Dim scrcentery As Integer = uccncpos.Y + uccncsize.Height / 2

        Dim scr As Screen = Nothing

        ' Screens do not overlap, so at most one contains the center. If none does, for example
        ' when the window center is off every screen, the primary screen bounds are returned.
        For Each s As Screen In Screen.AllScreens
            If s.Bounds.Contains(scrcenterx, scrcentery) Then
                scr = s
            End If
        Next

        If scr IsNot Nothing Then
            Return scr.Bounds
        Else
            Return Screen.PrimaryScreen.Bounds
        End If

    End Function


End Class
