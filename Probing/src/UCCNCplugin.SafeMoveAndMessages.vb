' Builds and runs G-code that moves the machine to a target position by a safe path, along with
' the helpers the probing routines use: blower control, pause and confirm prompts, homing checks,
' axis-name mapping, a text message dispatcher and info-window launchers. SafeMoveTo turns the
' current machine position and the target into a command list and passes it to CodeListSync. Its
' result is also stored in the shared SMTresult field, so CallSafeMoveTo can run the move on a
' worker thread and still return the outcome. Pause and Confirm block the calling thread, polling
' the Paused flag until it turns False or the macro stops. The info windows run on their own STA
' threads and share the InfoShown flag so that only one dialog is open at a time.
Imports System.Threading
Imports System.Windows.Forms

Partial Public Class UCCNCplugin

#Region "Move across the table"

    ''' <summary>
    ''' The axis perpendicular to the active plane is axis 3 - plane. For example, plane 0 gives
    ''' axis 3 (Z), plane 1 gives axis 2 (Y) and plane 2 gives axis 1 (X). In-plane motion is issued
    ''' only after that axis is on the safe side of pSafeXYZ, and the perpendicular axis moves to
    ''' its target value last.
    ''' </summary>
    Private Function SafeMoveTo(ByVal moveto As AllAxes) As Boolean
        Dim clist As New List(Of String), line As String = "", m As New Modals(Me)

        Dim ThisP As New AllAxes(Me), plane As Integer = m.Plane

        ' Ordered so that index plane matches axis 3 - plane: index 0 is Z, 1 is Y and 2 is X.
        Dim pSafeXYZPositive() As Boolean = {SafeZPositive, SafeYPositive, SafeXPositive}

        ' The machine position is captured once here. Each target coordinate is compared with this
        ' snapshot, so axes that are already in place are left out of the move.
        ThisP.SaveCurrentMach()

        DebugInfo("Start from " & ThisP.ToString)
        DebugInfo("   Move to " & moveto.ToString)

        ' Log safe position 
        DebugInfo("Safe " & AxisName(3 - plane) & " is " & pSafeXYZ.ToString("F6") + IIf(pSafeXYZPositive(plane), " positive", " negative"))

        ' Default is absolute move
        With ThisP
            Dim moveto0 As AllAxes = moveto

            clist.Clear()

            ' make sure we are back in "safe zone" mode when leaving
            If UC.GetLED(_SafeProbeModeLED) = False Then clist.Add("M213")

            '----------------
            ' step 1
            ' move perhendicularly to the probe plane

            ' XY moves
            For a As Integer = 1 To 6
                ' Collects every enabled, flagged and changed axis other than the perpendicular
                ' one into one word list. For example, X and Y targets of 10 and -5.5 give "
                ' X10.000000 Y-5.500000".
                If a <> 3 - plane Then
                    If MSettings(a) And moveto.Move(a) Then
                        If moveto(a) <> ThisP(a) Then
                            line = line & " " & AxisName(a) & moveto(a).ToString("F6")
                        End If
                    End If
                End If
            Next

            ' The perpendicular retract is added only when some in-plane motion exists. Example:
            ' safe Z is positive, pSafeXYZ is 50 and Z is at 10, so a move to Z50 is added; with Z
            ' at 60 nothing is added.
            If line <> "" Then

                If pSafeXYZPositive(plane) Then  ' safe Z high
                    If ThisP(3 - plane) < pSafeXYZ Then   ' and we are low
                        ' G00 Z(high)
                        clist.Add(G00G53str(3 - plane, pSafeXYZ))
                    End If
                Else ' safe Z low
                    If ThisP(3 - plane) > pSafeXYZ Then   ' and we are high
                        ' G00 Z(low)
                        clist.Add(G00G53str(3 - plane, pSafeXYZ))
                    End If
                End If

                ' In emulator mode each axis gets its own traverse line instead of the single
                ' combined G0 line.
                If _emulator Then
                    For a As Integer = 1 To 6
                        If a <> 3 - plane Then
                            If MSettings(a) And moveto.Move(a) Then
                                If moveto(a) <> ThisP(a) Then
                                    clist.Add(G00G53str(a, moveto(a)))
                                End If
                            End If
                        End If
                    Next
                Else
                    ' G00 X(move) Y(move)
                    '1.3.4.0
                    If LimitTraverseSpeed Then
                        ' With the speed limit on, the combined in-plane move becomes a G1 feed
                        ' move at TraverseSpeedLimit, matching what Traverse does for single-axis
                        ' moves.
                        clist.Add("G1 G53" & line & " F" & TraverseSpeedLimit.ToString("F4"))
                    Else
                        clist.Add("G0 G53" & line)
                    End If
                End If
            End If

            ' Z move (last)
            clist.Add(G00G53str(3 - plane, moveto(3 - plane)))

            ' Uses the same LED test as the opening M213 line, but the LED is read again after the
            ' moves have been queued. The list always contains the final perpendicular move to the
            ' target's value for that axis, whether or not that axis has its Move flag set.
            If UC.GetLED(_SafeProbeModeLED) = False Then clist.Add("M214")

            ' The result goes into the shared SMTresult field as well as being returned, because
            ' CallSafeMoveTo reads it from there after its worker thread ends.
            SMTresult = CodeListSync(clist)
        End With

        Return SMTresult
    End Function


    ''' <summary>
    ''' The G00str overloads give work-coordinate traverses, and the G00G53str overloads add G53 so
    ''' the coordinate is taken in machine coordinates.
    ''' </summary>
    Private Function G00str(ByVal Axis As Integer, ByVal coord As Double) As String
        Return Traverse(Axis, coord, False)
    End Function

    Private Function G00str(ByVal sAxis As String, ByVal coord As Double) As String
        Return Traverse(sAxis, coord, False)
    End Function

    Private Function G00G53str(ByVal Axis As Integer, ByVal coord As Double) As String
        Return Traverse(Axis, coord, True)
    End Function

    Private Function G00G53str(ByVal sAxis As String, ByVal coord As Double) As String
        Return Traverse(sAxis, coord, True)
    End Function

    ''' <summary>
    ''' An axis number outside 1..6 maps to an empty name, which gives a command with no axis
    ''' letter.
    ''' </summary>
    Private Function Traverse(ByVal Axis As Integer, ByVal coord As Double, ByVal isG53 As Boolean) As String
        Return Traverse(AxisName(Axis), coord, isG53)
    End Function

    ''' <summary>
    ''' Example: axis "Z", coordinate 12.5 and G53 give "G00 G53 Z12.500000". With
    ''' LimitTraverseSpeed on and a limit of 500, the result is "G01 G53 Z12.500000 F500.0000".
    ''' Numbers are formatted with the current thread's culture.
    ''' </summary>
    Private Function Traverse(ByVal sAxis As String, ByVal coord As Double, ByVal isG53 As Boolean) As String
        Dim s As String = ""

        If LimitTraverseSpeed Then  ' changed 1.3.4.0
            s = "G01 "
            If isG53 Then s = s & "G53 "

            s = s & sAxis & coord.ToString("F6") & " F" & TraverseSpeedLimit.ToString("F4")

        Else
            s = "G00 "
            If isG53 Then s = s & "G53 "

            s = s & sAxis & coord.ToString("F6")
        End If


        Return s
    End Function

#End Region

#Region "Probe condition checks"

    ''' <summary>
    ''' While the probe input is already active, this polls every 100 ms until it clears or the
    ''' macro stops. The caller cannot tell which of the two ended the wait.
    ''' </summary>
    Private Sub CheckProbe()
        If UC.GetLED(_ProbeLED) Then
            DebugInfoStat("Probe input is active, cannot probe!")

            While UC.GetLED(_ProbeLED) And Not IsMacroStopped() : Thread.Sleep(100) : End While
        End If

    End Sub

    ''' <summary>
    ''' Returns True at once when PauseBeforeProbe is off. Otherwise it returns Pause's result,
    ''' which is False when the macro was stopped during the wait.
    ''' </summary>
    Private Function CheckPause() As Boolean
        If PauseBeforeProbe Then
            DebugInfoStat("")
            DebugInfoStat("Press START PROBING to confirm or CYCLE STOP to cancel")
            DebugInfoStat(PauseStatusText)

            Return Pause(PauseStatusText)
        Else
            Return True
        End If
    End Function

#End Region

#Region "Blow with m8 during probe"

    ''' <summary>
    ''' Does nothing if the blower button is already on or reset is active. It sets IsToolProbe so
    ''' that Blower treats this call as a tool probe even when BlowType is ToolProbes.
    ''' </summary>
    Private Sub StartBlower()
        If UC.Getbuttonstate(BlowerBtn) Then Exit Sub
        If IsResetActive() Then Exit Sub

        IsToolProbe = True

        Blower()
    End Sub

    ''' <summary>
    ''' Blower tests BlowMode &gt; NoBlow, so the numeric order matters: any value above 1 counts as
    ''' a blowing mode.
    ''' </summary>
    Friend Enum BlowModes
        NoBlow = 1
        BlowWithM7 = 2
        BlowWithM8 = 3
        BlowWithOutput = 4
    End Enum

    Friend Enum BlowTypes
        ToolProbes = 1
        AllProbes = 2
    End Enum

    Friend Enum PMode
        General = 0
        Tool = 1
        Simple = 2
        Angle = 3
        Pocket = 4
        Outer = 5
        InnerCorner = 6
        OuterCorner = 7
        RectInner = 8
        CircleInner = 9
        RectOuter = 10
        CircleOuter = 11
    End Enum


    Private Function Blower() As Boolean
        Dim clist As New List(Of String)

        ' Example: BlowMode is BlowWithM8 and BlowType is ToolProbes. If IsToolProbe is False,
        ' there is no blow; with AllProbes, every probe blows.
        Dim BlowFlood As Boolean = (BlowMode > BlowModes.NoBlow) And (IsToolProbe Or BlowType = BlowTypes.AllProbes)
        ' Starts as True so that the no-blow path reports success.
        Blower = True

        Dim Probingtype As PMode = ProbeMode

        Dim blowmode1 As BlowModes = BlowMode
        Dim blowtype1 As BlowTypes = BlowType

        If BlowFlood Then
            Dim m7Active As Boolean = MSettings.FloodMistEnabled  ' should we use it?
            Dim m7Delay As Double = MSettings.FloodM7OnDelay
            Dim m8Delay As Double = MSettings.MistM8OnDelay
            Dim BlowerTime As Double = 0

            BlowerTime = BlowTime

            clist.Clear()

#If TURBO = False Then
            ' UC100
            UC.Switchbutton(True, True, BlowerBtn)
#End If

            ' The M7 and M8 branches subtract the configured on-delay from BlowTime, so the dwell
            ' covers only the remainder. Example: BlowTime 3 and an M8 delay of 1 give G04
            ' P2.0000. If the delay is at least BlowTime, no dwell is added and M09 follows the
            ' on-command directly.
            Select Case BlowMode

                Case BlowModes.BlowWithM7
                    BlowerTime -= m7Delay

                    clist.Add("M07")

                    If BlowerTime > 0 Then clist.Add("G04 P" & BlowerTime.ToString("F4"))
                    clist.Add("M09")
                    Blower = CodeListSync(clist)

                Case BlowModes.BlowWithM8
                    BlowerTime -= m8Delay

                    clist.Add("M08")
                    If BlowerTime > 0 Then clist.Add("G04 P" & BlowerTime.ToString("F4"))
                    clist.Add("M09")
                    Blower = CodeListSync(clist)

                ' Output mode switches the pin directly. The dwell list runs only for a positive
                ' time, and the pin is switched off in both cases.
                Case BlowModes.BlowWithOutput
                    SetBlowerOutput(True)
                    If BlowerTime > 0 Then
                        clist.Add("G04 P" & BlowerTime.ToString("F4"))
                        Blower = CodeListSync(clist)
                    End If

                    SetBlowerOutput(False)

            End Select

#If TURBO = False Then
            ' UC100
            UC.Switchbutton(True, False, BlowerBtn)
#End If

        End If

        ' IsToolProbe is cleared here, so the next call falls back to the BlowType rule unless
        ' StartBlower sets it again.
        DebugInfo("Blower finished " + IIf(Blower, "successfully", "with errors"))
        IsToolProbe = False
    End Function

    ''' <summary>
    ''' BlowActiveLow inverts the pin sense: with it set, "on" clears the pin and "off" sets it.
    ''' </summary>
    Private Sub SetBlowerOutput(ByVal isOn As Boolean)
        If isOn Then
            If BlowActiveLow Then UC.Clroutpin(BlowPort, BlowPin) Else UC.Setoutpin(BlowPort, BlowPin)
        Else
            If BlowActiveLow Then UC.Setoutpin(BlowPort, BlowPin) Else UC.Clroutpin(BlowPort, BlowPin)
        End If
    End Sub


#End Region

#Region "Message and wait"

    ''' <summary>
    ''' Waits for queued code to finish first and returns False if that fails. Jogging, the GUI and
    ''' the plugin's keys stay locked for the whole wait and are restored afterwards, and
    ''' ShowSettings then refreshes the display.
    ''' </summary>
    Private Function Confirm(ByVal msg As String) As Boolean
        Dim retval As Boolean = False

        If Not CodeSync("", True) Then Return False

        DebugInfoStat("")
        DebugInfoStat("Press START PROBING to confirm or CYCLE STOP to cancel")
        DebugInfoStat(msg)

        ' disable jogging
        UC.Disablejog(True)
        UC.DisableGUI(True)
        KeysEnabled = False

        retval = Pause(msg)

        KeysEnabled = True
        UC.Disablejog(False)
        UC.DisableGUI(False)

        ShowSettings()

        Return retval
    End Function

    ''' <summary>
    ''' Saves the status field, shows the message and lights the paused LED, then polls every 20 ms.
    ''' It restores the field and LED afterwards. It returns True only if Paused was cleared while
    ''' the macro was still running.
    ''' </summary>
    Private Function Pause(ByVal pausemsg As String) As Boolean
        PauseText = pausemsg

        Dim laststatustext = UC.Getfield(True, StatusFld)
        UC.Setfieldtext(True, PauseText, StatusFld)

        PauseTextFlashCnt = 0

        UC.SetLED(True, ProbePausedLED)
        Paused = True

        While Paused And Not IsMacroStopped() : Thread.Sleep(20) : End While

        Paused = False

        UC.SetLED(False, ProbePausedLED)
        UC.Setfieldtext(True, laststatustext, StatusFld)

        Return Not IsMacroStopped()
    End Function

#End Region

#Region "Check referenced"

    Private Function CheckAllReferenced() As Boolean
        If AllReferenced() Then Return True

        DebugInfoStat("The machine was not yet homed!")

        Return False
    End Function


    ''' <summary>
    ''' ANDs the home LEDs of the axes enabled in MSettings; disabled axes are ignored. With no axis
    ''' enabled the result stays True.
    ''' </summary>
    Private Function AllReferenced() As Boolean
        AllReferenced = True

        For axis As Integer = 1 To 6
            If MSettings(axis) Then AllReferenced = AllReferenced And CheckRef(axis)
        Next axis
    End Function

    ''' <summary>
    ''' The home LEDs must be consecutive starting at _XHomedLED: axis 1..6 maps to offsets 0..5.
    ''' </summary>
    Private Function CheckRef(ByVal Axis As Integer) As Boolean
        Return UC.GetLED(_XHomedLED + Axis - 1)
    End Function


#End Region

#Region "Auxiliary Name / Axis translate"

    Friend Function AxisFromName(ByVal sAxis As String) As Integer
        ' 1-based position; 0 when the name is empty or not found.
        If sAxis = "" Then Return 0
        ' Example: "B" gives 5. Because InStr searches for a substring, "YZ" gives 2.
        AxisFromName = InStr("XYZABC", sAxis)
    End Function

    ''' <summary>
    ''' Example: 3 gives "Z", while 0 or 7 give an empty string.
    ''' </summary>
    Private Function AxisName(ByVal Axis As Integer) As String
        If Axis < 1 Or Axis > 6 Then Return ""

        Return Mid("XYZABC", Axis, 1)
    End Function

    Private Function IsResetActive() As Boolean
        Return UC.Isresetactive(True)
    End Function

#End Region

#Region "#5060 / ProbedOKLED check"
    ''' <summary>
    ''' Reports success only when the probed-OK LED is on and #5060 is 0. In every other case it
    ''' logs both values and returns False.
    ''' </summary>
    Private Function ProbedOK() As Boolean
        Dim pok As Boolean, v5060 As Integer

        pok = UC.GetLED(_ProbedOKLED)

        v5060 = UC.Getvar(5060)

        If (pok <> (v5060 = 0)) Or v5060 <> 0 Or pok = False Then
            DebugInfo("ProbedOKLED: " & pok.ToString)
            DebugInfo("#5060: " & v5060.ToString)

            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region "Auxiliary"

    ''' <summary>
    ''' Returns the value before incrementing it. Example: with n = 4 it returns 4 and leaves n at
    ''' 5.
    ''' </summary>
    Friend Function PostInc(ByRef int As Integer) As Integer
        PostInc = int
        int += 1
    End Function

#End Region

#Region "Plugin message"

    ''' <summary>
    ''' A plain data holder with no behaviour of its own.
    ''' </summary>
    Private Class cKeyGroup
        Public Name As String
        Public Selected, OldSelected As Integer

        Public Disabled As Boolean
        Public DisableLED As Integer

        Public Buttons As List(Of Integer)
    End Class

    ''' <summary>
    ''' Keeps the IsProbeRunning flag and its LED in step.
    ''' </summary>
    Private Sub SetIsProbeRunning(ByVal state As Boolean)
        IsProbeRunning = state
        UC.SetLED(state, ProbeInProgressLED)
    End Sub

    ''' <summary>
    ''' The text before the first colon is the header and the rest is the parameter; both are
    ''' uppercased and trimmed. For example, "moveto: x10,y5" gives "MOVETO" and "X10,Y5". The value
    ''' set by SETG31POST is therefore stored in upper case. Unknown headers, ON/OFF parameters with
    ''' any other value, missing saved points, failed parsing and exceptions all return Nothing.
    ''' </summary>
    Private Function PluginMessage(ByVal msg As String) As Object
        Try
            Dim firstcolon As Integer = InStr(msg, ":")
            Dim P2() As String, Hdr, Par As String

            Hdr = ""
            Par = ""

            If firstcolon > 0 Then
                Hdr = Left(msg, firstcolon - 1).ToUpper.Trim
                Par = Mid(msg, firstcolon + 1).ToUpper.Trim

                P2 = Par.Split(","c)
            Else
                Hdr = msg.ToUpper.Trim
            End If

            Dim P21 As Integer
            P21 = -1

            Select Case Hdr
                Case "DEBUG"
                    If Par = "ON" Then
                        _debug = True
                        DebugInfo("Debug ON, version " & _verstr)
                        Return True
                    ElseIf Par = "OFF" Then
                        DebugInfo("Debug OFF")
                        _debug = False
                        Return True
                    End If

                Case "ISPLUGINENABLED"
                    Return PluginEnabled

                Case "GETVERSION"
                    Return _verstr

                Case "GETDEBUG"
                    Return _debug

                Case "GETBUGREPORT"
                    Return _internal_log

                Case "EMULATOR"

                    If Par = "ON" Then
                        _emulator = True
                        DebugInfo("Emulator ON")
                        Return True
                    ElseIf Par = "OFF" Then
                        _emulator = False
                        DebugInfo("Emulator OFF")
                        Return True
                    End If

                Case "MYINFOENABLED"
                    If Par = "ON" Then
                        _myinfoenabled = True
                        DebugInfo("MyInfoEnabled ON")
                        Return True
                    ElseIf Par = "OFF" Then
                        _myinfoenabled = False
                        DebugInfo("MyInfoEnabled OFF")
                        Return True
                    End If

                ' Has no Return, so this command also yields Nothing.
                Case "RESETPROBINGPLUGIN"
                    DebugInfo("ResetProbingPlugin")
                    ResetProbingPlugin()

                Case "ENABLEG31POST"
                    If Par = "ON" Then
                        _doG31post = True
                        DebugInfo("G31Post enabled")
                        Return True
                    ElseIf Par = "OFF" Then
                        _doG31post = False
                        DebugInfo("G31Post disabled")
                        Return True
                    End If

                Case "SETG31POST"
                    _G31post = Par
                    DebugInfo("G31Post is set to '" & Par & "'")
                    Return True

                Case "SETTCP"
                    ' All position-setting and movement commands below return False unless debug
                    ' mode is on.
                    If Not _debug Then Return False

                    Return LineSplitter.GetCoordsFromLine(Par, ToolChangeCoords)

                Case "SETMPP"
                    If Not _debug Then Return False

                    Return LineSplitter.GetCoordsFromLine(Par, MobileProbeCoords)

                Case "SETFPP"
                    If Not _debug Then Return False

                    Return LineSplitter.GetCoordsFromLine(Par, FixedProbeCoords)

                Case "MOVETOTCP"
                    If Not _debug Then Return False
                    ' Exit Select falls through to Return Nothing when no tool-change point has
                    ' been saved.
                    If Not ToolChangeCoords.IsSaved Then Exit Select

                    Return SafeMoveTo(ToolChangeCoords)

                Case "SAVECURRENTPOS"
                    If Not _debug Then Return False

                    SavedCoords.SaveCurrentMach()
                    Return True

                Case "MOVETOSAVEDPOS"
                    If Not _debug Then Return False
                    If Not SavedCoords.IsSaved Then Exit Select

                    Dim ret As Boolean = SafeMoveTo(SavedCoords)
                    ' The saved point is invalidated after one move whether or not it succeeded. A
                    ' second MOVETOSAVEDPOS therefore returns Nothing until the position is saved
                    ' again.
                    SavedCoords.Invalidate()
                    Return ret

                Case "MOVETO"
                    If Not _debug Then Return False

                    Dim move As New AllAxes(Me)

                    If LineSplitter.GetCoordsFromLine(Par, move) Then
                        ' MOVETO runs the move on a worker thread through CallSafeMoveTo, whereas
                        ' MOVETOTCP and MOVETOSAVEDPOS call SafeMoveTo directly.
                        Return CallSafeMoveTo(move)
                    End If


            End Select

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The worker thread copies the caller's culture so that the "F6" and "F4" numbers use the same
    ''' decimal separator. The caller busy-waits in 10 ms steps, then returns the SMTresult value
    ''' that SafeMoveTo wrote.
    ''' </summary>
    Private Function CallSafeMoveTo(ByVal move As AllAxes) As Boolean
        Dim t As New Thread(Sub() SafeMoveTo(move))
        t.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture

        DebugInfo("thrSafeMoveTo start")
        Thread.Sleep(50)

        t.Start()

        While t.IsAlive : Thread.Sleep(10) : End While

        DebugInfo("thrSafeMoveTo finished")
        Return SMTresult

    End Function
#End Region

#Region "Info button emulation button"

    Private Sub InfoButton()
        Try
            ' Counts are inclusive ranges. Example: buttons 100 to 119 give 20.
            Dim btncnt As Integer = LastBtn - BtnBase + 1, ledcnt As Integer = LastLED - LEDBase + 1
            Dim fldcnt As Integer = LastFld - FldBase + 1

            DebugInfoStat("Buttons: " & BtnBase.ToString & ".." & LastBtn.ToString & ", " & btncnt.ToString)
            DebugInfoStat("LEDs: " & LEDBase.ToString & ".." & LastLED.ToString & ", " & ledcnt.ToString)
            DebugInfoStat("Fields: " & FldBase.ToString & ".." & LastFld.ToString & ", " & fldcnt.ToString)

            ' After confirmation the code stops if reset is active or any enabled axis is not
            ' homed, and only then runs M1020.
            If Confirm("Move to emulation point?") Then
                If IsResetActive() Then Exit Sub
                If Not CheckAllReferenced() Then Exit Sub

                CodeSync("M1020", True)
            End If

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Dialogs are shown on a separate STA thread, which Windows Forms needs, so this returns at
    ''' once.
    ''' </summary>
    Private Sub GetButtonInfo(ByVal Buttonnumber As Integer)
        Try
            Dim thrGetButtonInfo As New Thread(Sub() GetButtonInfoThread(Buttonnumber))
            thrGetButtonInfo.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            thrGetButtonInfo.SetApartmentState(ApartmentState.STA)

            thrGetButtonInfo.Start()

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves info mode and switches the info button off before showing anything. A single Inform
    ''' instance is reused and gets a button-specific suffix on InfoFile. If the dialog is already
    ''' open, its content is only updated and a minimized window is restored.
    ''' </summary>
    Private Sub GetButtonInfoThread(ByVal Buttonnumber As Integer)
        Try
            InfoMode = False
            UC.Switchbutton(True, False, InfoBtn)
            KeysEnabled = True

            DebugInfo("Info on button: " & Buttonnumber.ToString)
            If Inform Is Nothing Then
                Inform = New InfoForm(Me)
                DebugInfo("Probing (GetButtonInfo): Inform is Nothing")
            End If

            If InfoShown AndAlso Inform.WindowState = FormWindowState.Minimized Then
                Inform.WindowState = FormWindowState.Normal
            End If

            Select Case Buttonnumber
                Case InfoBtn
                    Inform.SetInfo(InfoFile & "#192.168.1.1")
                Case StartProbeBtn
                    Inform.SetInfo(InfoFile & "#192.168.1.3")
                Case Else
                    Inform.SetInfo(InfoFile)
            End Select

            If Not InfoShown Then
                InfoShown = True

                Inform.ShowDialog()
                InfoShown = False
            End If

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub

    Private Sub ShowInfo()
        Try
            Dim t As New Thread(AddressOf ShowInfoThread)
            t.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            t.SetApartmentState(ApartmentState.STA)
            t.Start()

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new topmost form each time, but exits if an info dialog is already open. InfoShown
    ''' is the same flag that GetButtonInfoThread uses.
    ''' </summary>
    Private Sub ShowInfoThread()
        Try
            If InfoShown Then Exit Sub

            Dim InfoForm As New InfoForm(Me)

            InfoForm.SetInfo(InfoFile)

            InfoShown = True
            InfoForm.TopMost = True
            InfoForm.ShowDialog()
            InfoShown = False

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub

#End Region


End Class
