' Runs the plugin's probing cycles. StartProbeThread captures the current modal state and feed,
' reads the form fields, checks machine state and parameters, dispatches on ProbeMode to one
' routine per cycle, and finally restores the captured modes. Each cycle routine chains find calls
' and stops at the first step that returns False. Tool length probing has three variants chosen by
' ToolProbeMode: touch (1), mobile (2) and fixed (3). The mobile and fixed variants depend on a
' saved probe position and on a workpiece reference that stores an offset between probe and
' workpiece readings. Button handlers save, show and move to these positions, and ToolProbeThread
' is a reduced entry that probes axis 1 alone and stores the outcome in ToolProbeResult.
Partial Public Class UCCNCplugin

    'start probe thread
    Private Sub StartProbeThread()
        ' The feed is captured before anything runs, so the restore at RestoreModals can put back
        ' the operator's F word after the cycle has changed feeds.
        Dim startfeed As Double = UC.getcurrentfeedrate()
        Dim Modals As Modals
        Dim axstr As String = ""

        ' The Modals snapshot is taken before VarsFromFields and before any CodeSync. It records
        ' the motion, distance and feed modes in force when start was pressed, and RestoreModals
        ' replays them.
        Modals = New Modals(Me)
        VarsFromFields()
        ' The parameter dump is logged before the checks, so a refused run still shows what was
        ' requested.
        DebugInfo(DebugParams())

        '''Check probe modes, start
        If Not CheckSystemState(Modals) Then Exit Sub
        ' CheckSystemState has left G0 active, so a later refusal restores the captured modes too.
        If Not CheckParameters() Then GoTo RestoreModals
        ' G90 G94 makes probe targets absolute and feeds per minute for every cycle. The original
        ' modes come back at RestoreModals.
        If Not CodeSync("G90 G94") Then GoTo RestoreModals
        ' Tool-length probing also refuses to start unless CheckAllReferenced passes. The other
        ' modes only get the warning below about unhomed selected axes.
        If ProbeMode = PMode.Tool AndAlso Not CheckAllReferenced() Then GoTo RestoreModals

        '''Check probe modes, end

        If Not CheckRef(pAxis1) Then axstr = AxisName(pAxis1)
        ' And binds tighter than AndAlso, so the group and axis>0 tests are evaluated first, and
        ' CheckRef is called only for a selected axis. IIf inserts ", " only between names, e.g.
        ' "X" then "X, Y".
        If IsGroupEnabled("Axis2") And pAxis2 > 0 AndAlso Not CheckRef(pAxis2) Then axstr &= IIf(axstr = "", "", ", ") & AxisName(pAxis2)
        If IsGroupEnabled("AxisC") And pAxisC > 0 AndAlso Not CheckRef(pAxisC) Then axstr &= IIf(axstr = "", "", ", ") & AxisName(pAxisC)
        ' Unhomed axes only produce a status warning; probing still continues.
        If axstr <> "" Then DebugInfoStat("Warning! " & axstr & " not homed!")

        UC.Switchbutton(True, True, StartProbeBtn)

        ' Results are cleared before the cycle so values from a previous run are not mixed into
        ' this one.
        Results.Clear()

        ' Each case maps one PMode to its routine. CheckParameters has already refused any mode
        ' outside these eleven, so no Case Else is needed here.
        Select Case ProbeMode
            Case PMode.Tool
                ProbeTool()
            Case PMode.Simple
                ProbeSimple()
            Case PMode.Angle
                ProbeAngle()
            Case PMode.Pocket
                ProbePocket()
            Case PMode.Outer
                ProbeOuter()
            Case PMode.InnerCorner
                ProbeInnerCorner()
            Case PMode.OuterCorner
                ProbeOuterCorner()
            Case PMode.RectInner
                ProbeRectInner()
            Case PMode.CircleInner
                ProbeCircleInner()
            Case PMode.RectOuter
                ProbeRectOuter()
            Case PMode.CircleOuter
                ProbeCircleOuter()
        End Select

' This label is reached both after a cycle and by GoTo when a check after CheckSystemState
' refuses. The restore rebuilds one block from the captured modal strings, e.g. a startfeed of
' 1200 gives "... F1200.0000".
RestoreModals:
        CodeSync(Modals.MotionMode & " " & Modals.DistMode & " " & Modals.FeedModeStr & " F" & startfeed.ToString("F4"))
    End Sub

    ''' <summary>
    ''' Validation runs in two passes. The first checks that the axes the mode needs are selected
    ''' and distinct; the second checks that their distances P1, P2 and C are usable. Each failure
    ''' posts a status message and returns False at the first problem found.
    ''' </summary>
    Private Function CheckParameters() As Boolean
        Select Case ProbeMode
            Case PMode.Tool, PMode.Simple, PMode.Pocket
                If ProbeMode = PMode.Tool And ToolProbeMode = 0 Then
                    DebugInfoStat("Tool probe mode not selected!")
                    Return False
                End If
                If pAxis1 = 0 Then
                    DebugInfoStat("Axis1 not selected!")
                    Return False
                End If
            ' Angle and Outer use Axis1 plus the clearance axis C, and the two must not be the
            ' same axis.
            Case PMode.Angle, PMode.Outer
                If pAxis1 = 0 Or pAxisC = 0 Then
                    DebugInfoStat("Axis1 or Clearance axis not selected!")
                    Return False
                ElseIf pAxis1 = pAxisC Then
                    DebugInfoStat("Axis1 and Clearance axis must be the different!")
                    Return False
                End If
            ' Corner and inner-shape modes need two distinct axes. A corner selection of 0 means
            ' no corner was chosen.
            Case PMode.InnerCorner, PMode.OuterCorner, PMode.RectInner, PMode.CircleInner
                If ProbeMode = PMode.InnerCorner And InnerCornerSelect = 0 Then
                    DebugInfoStat("Corner not selected!")
                    Return False
                End If
                If ProbeMode = PMode.OuterCorner And OuterCornerSelect = 0 Then
                    DebugInfoStat("Corner not selected!")
                    Return False
                End If
                If pAxis1 = 0 Or pAxis2 = 0 Then
                    DebugInfoStat("Axis1 or Axis2 not selected!")
                    Return False
                ElseIf pAxis1 = pAxis2 Then
                    DebugInfoStat("Axis1 and Axis2 must be the different!")
                    Return False
                End If
            ' Outer shapes need three distinct axes, so the ElseIf compares all three pairs.
            Case PMode.RectOuter, PMode.CircleOuter
                If pAxis1 = 0 Or pAxis2 = 0 Or pAxisC = 0 Then
                    DebugInfoStat("Axis1, Axis2 or Clearance axis not selected!")
                    Return False
                ElseIf pAxis1 = pAxisC Or pAxis2 = pAxisC Or pAxis1 = pAxis2 Then
                    DebugInfoStat("Axis1, Axis2 and Clearance axis must be the different!")
                    Return False
                End If
            Case Else
                DebugInfoStat("Probe mode not selected!")
                Return False
        End Select

        Select Case ProbeMode
            Case PMode.Tool, PMode.Simple, PMode.Pocket
                If pAxis1P = 0 Then
                    DebugInfoStat("P1 must not be zero!")
                    Return False
                End If
            Case PMode.Angle, PMode.Outer
                If pAxis1P = 0 Or pAxisCC = 0 Then
                    DebugInfoStat("P1 and C must not be zero!")
                    Return False
                End If
            ' Corners require strictly positive distances, so P1 = -5 is refused here although
            ' RectInner would accept it. The other modes reject only exactly zero, so a negative
            ' value passes for them.
            Case PMode.InnerCorner, PMode.OuterCorner
                If pAxis1P <= 0 Or pAxis2P <= 0 Then
                    DebugInfoStat("P1 and P2 must be positive!")
                    Return False
                End If
            Case PMode.RectInner, PMode.CircleInner
                If pAxis1P = 0 Or pAxis2P = 0 Then
                    DebugInfoStat("P1 and P2 must not be zero!")
                    Return False
                End If
            Case PMode.RectOuter, PMode.CircleOuter
                If pAxis1P = 0 Or pAxis2P = 0 Or pAxisCC = 0 Then
                    DebugInfoStat("P1, P2 and C must not be zero!")
                    Return False
                End If
        End Select

        Return True
    End Function

    'chech system state before start probe
    Private Function CheckSystemState(CurrentModals As Modals) As Boolean
        Dim Errors As Boolean = False

        If IsResetActive() Then Return False
        ' An empty CodeSync with True as its second argument, and then a one-line G0 list, must
        ' both start; otherwise the check aborts. These failures go to the debug window only, not
        ' to the status line.
        If Not CodeSync("", True) Then DebugInfo("CodeSync cannot start") : Return False

        Dim CodeList As New List(Of String)
        CodeList.Add("G0")
        If Not CodeListSync(CodeList) Then DebugInfo("CodeListSync cannot start") : Return False


        If UC.GetLED(_DemoModeLED) Then : DebugInfoStat("Cannot probe in DEMO mode!") : Return False : End If
        If (CurrentModals.CRComp <> 0) Then : DebugInfoStat("Warning! Radius compensation is active!") : Errors = True : End If
        If (CurrentModals.Scale <> 0) Then : DebugInfoStat("Warning! Scale is active!") : Errors = True : End If
        ' The fixture must match the active one and lie within 1..MaxFixtureNo; e.g. a FixtureNo
        ' of 0 always fails the range check.
        If (FixtureNo <> CurrentModals.Fixture) Then : DebugInfoStat("Fixture number problem! FixtureNo: " & FixtureNo.ToString() & ", CurrentModals.Fixture: " & CurrentModals.Fixture.ToString()) : Errors = True : End If
        If (FixtureNo < 1 Or FixtureNo > MaxFixtureNo) Then : DebugInfoStat("Invalid fixture number: " & FixtureNo.ToString()) : Errors = True : End If
        If (CurrentModals.Rotate <> 0) Then : DebugInfoStat("Warning! Rotate is active!") : Errors = True : End If
        If Errors Then DebugInfoStat("Cannot run probe!") : Return False

        ' The tool length offset state only produces a warning and does not block probing. Only
        ' TLOffset values 1 and 2 lead to the tool-number comparison.
        If (CurrentModals.TLOffset = 1 Or CurrentModals.TLOffset = 2) AndAlso LastTool <> CurrentModals.TLOToolNum Then
            DebugInfoStat("Warning! Tool length offset is set, but not to the current tool!")
        End If

        Return True
    End Function

    'write varible state to debug window
    Private Function DebugParams() As String
        Dim Result As String = ""
        Dim PlainStr As String = ""
        Dim OptStr As String = ""
        Dim FlagStr As String = ""
        Dim LimitStr As String = ""
        Dim MultiPointStr As String = ""
        Dim Pm As PMode

        'row 1
        Pm = CType(ProbeMode, PMode)
        Result = Result & "ProbeMode is " & Pm.ToString()
        Select Case ProbeMode
            Case PMode.Tool
                Result = Result & ", ToolProbeMode is " & ToolProbeMode.ToString
            Case PMode.InnerCorner
                Result = Result & ", Corner is " & InnerCornerSelect.ToString
            Case PMode.OuterCorner
                Result = Result & ", Corner is " & OuterCornerSelect.ToString
        End Select
        Result = Result & vbNewLine

        'Info line
        Result = Result & UC.getfield(True, StatusFld) & vbNewLine

        'row 2        
        PlainStr = "P1: " & AxisName(pAxis1) & pAxis1P.ToString("F6")
        If IsGroupEnabled("Axis2") Then PlainStr = PlainStr & ", P2: " & AxisName(pAxis2) & pAxis2P.ToString("F6")
        If IsGroupEnabled("AxisC") Then PlainStr = PlainStr & ", C: " & AxisName(pAxisC) & pAxisCC.ToString("F6")
        Result = Result & PlainStr & vbNewLine

        'row 3
        If Axis1CountGage Or Axis2CountGage Then OptStr &= ", Gage: " & pGageHeight.ToString("F6")
        ' IIf appends " OVR" when OverrideProbeDia is set.
        If Axis1CountDia Or Axis2CountDia Then OptStr &= ", Dia: " & pProbeDiameter.ToString("F6") & IIf(OverrideProbeDia, " OVR", "")
        OptStr &= ", FD: " & pFineDistance.ToString("F6")
        If EnableRetract Then OptStr &= ", R: " & pRetract.ToString("F6")
        OptStr &= ", Safe: " & pSafeXYZ.ToString("F6")
        OptStr &= ", Fast: " & pFastFeed.ToString("F6")
        OptStr &= ", Fine: " & pFineFeed.ToString("F6")
        ' Every option is appended with a leading ", ", and Mid from position 3 drops those first
        ' two characters, e.g. ", FD: 0.500000, Safe: ..." becomes "FD: 0.500000, Safe: ...".
        ' OptStr always contains FD, so it needs no emptiness test. FlagStr and LimitStr below can
        ' be empty and then add no line at all.
        OptStr = Mid(OptStr, 3) & vbNewLine
        Result &= OptStr

        'row 4
        If ZeroProbedAxis Then FlagStr &= ", ZPA"
        If ZeroOnAllOffsets Then FlagStr &= ", ZOAO"
        If SingleProbeMode Then FlagStr &= ", SPM"
        If EnableRetract Then FlagStr &= ", ER"
        If PauseBeforeProbe Then FlagStr &= ", PBP"
        If ManualProbeMode Then FlagStr &= ", MPM"

        If Axis1CountGage Then FlagStr &= ", A1CG"
        If Axis1CountDia Then FlagStr &= ", A1CD"
        If Axis2CountGage Then FlagStr &= ", A2CG"
        If Axis2CountDia Then FlagStr &= ", A2CD"
        If FlagStr <> "" Then FlagStr = Mid(FlagStr, 3) & vbNewLine
        Result &= FlagStr

        'row 5
        If LimitTraverseSpeed Then LimitStr &= ", Tr. speed limit: " & TraverseSpeedLimit.ToString("F6")
        If LimitStr <> "" Then LimitStr = Mid(LimitStr, 3) & vbNewLine
        Result &= LimitStr

        'row 6
        MultiPointStr &= "Starting from: " & AxisName(pAxis1) & GetWorkCoord(pAxis1).ToString("F6")
        If IsGroupEnabled("Axis2") Then MultiPointStr &= ", " & AxisName(pAxis2) & GetWorkCoord(pAxis2).ToString("F6")
        If IsGroupEnabled("AxisC") Then MultiPointStr &= ", " & AxisName(pAxisC) & GetWorkCoord(pAxisC).ToString("F6")
        MultiPointStr &= vbNewLine
        Result &= MultiPointStr

        Return Result
    End Function

    'probe tool length
    Private Sub ProbeTool()
        Dim lResult As Boolean = False

        ' Case 1 forces diameter counting off on axis 1 for the touch probe, then restores both
        ' the flag and its button whether or not the probe succeeded. Any other ToolProbeMode
        ' value leaves lResult False and returns without a message.
        Select Case ToolProbeMode
            Case 1
                Dim saveAxis1CountDia As Boolean = Axis1CountDia
                Axis1CountDia = False
                UC.Switchbutton(True, Axis1CountDia, Axis1CountDiaBtn)
                lResult = TouchProbeTool()
                Axis1CountDia = saveAxis1CountDia
                UC.Switchbutton(True, Axis1CountDia, Axis1CountDiaBtn)
            Case 2
                lResult = MobileProbeTool()
            Case 3
                lResult = FixedProbeTool()
        End Select

        If Not lResult Then Exit Sub
        DebugInfoStat("Tool probed successfully.")
    End Sub

    'find X,Y,Z, no C
    Private Sub ProbeSimple()
        If Not FindSimple() Then Exit Sub
        DebugInfoStat("Probed successfully.")
    End Sub

    'find X,Y,Z and C
    Private Sub ProbeAngle()
        If Not FindAngle() Then Exit Sub
        DebugInfoStat("Angle probed successfully.")
    End Sub

    'find pocket
    Private Sub ProbePocket()
        If Not NormalFindPocket(1) Then Exit Sub
        DebugInfoStat("Pocket probed successfully.")
    End Sub

    'find outer border
    Private Sub ProbeOuter()
        If Not NormalFindOuter(1) Then Exit Sub
        DebugInfoStat("Outer probed successfully.")
    End Sub

    'find inner corner
    Private Sub ProbeInnerCorner()
        ' The four corners call FindInnerCorner with an axis order and two flags. Corners 1 and 3
        ' start on axis 1, corners 2 and 4 on axis 2. The success line follows only when the
        ' chosen call returned True.
        Select Case InnerCornerSelect
            Case 1
                If Not FindInnerCorner(1, False, 2, False) Then Exit Sub
            Case 2
                If Not FindInnerCorner(2, False, 1, True) Then Exit Sub
            Case 3
                If Not FindInnerCorner(1, True, 2, True) Then Exit Sub
            Case 4
                If Not FindInnerCorner(2, True, 1, False) Then Exit Sub
        End Select
        DebugInfoStat("Inner corner probed successfully.")
    End Sub

    'find outer corner
    Private Sub ProbeOuterCorner()
        ' Outer corner n passes the same arguments as inner corner n+2, wrapping around; e.g.
        ' outer 1 matches inner 3 with (1, True, 2, True).
        Select Case OuterCornerSelect
            Case 1
                If Not FindOuterCorner(1, True, 2, True) Then Exit Sub
            Case 2
                If Not FindOuterCorner(2, True, 1, False) Then Exit Sub
            Case 3
                If Not FindOuterCorner(1, False, 2, False) Then Exit Sub
            Case 4
                If Not FindOuterCorner(2, False, 1, True) Then Exit Sub
        End Select
        DebugInfoStat("Outer corner probed successfully.")
    End Sub

    'find inner rectangle
    Private Sub ProbeRectInner()
        ' Axis 1 is probed before axis 2, and a failure on axis 1 skips axis 2.
        If Not NormalFindPocket(1) Then Exit Sub
        If Not NormalFindPocket(2) Then Exit Sub
        DebugInfoStat("Rectangle probed successfully.")
    End Sub

    'find inner circle
    Private Sub ProbeCircleInner()
        ' The circle cycle adds a FastFindPocket on axis 2 before the two normal passes, so it
        ' runs three find steps on axes 2, 1, 2. The outer circle cycle below uses the same order
        ' with the outer finders.
        If Not FastFindPocket(2) Then Exit Sub
        If Not NormalFindPocket(1) Then Exit Sub
        If Not NormalFindPocket(2) Then Exit Sub
        DebugInfoStat("Circle probed successfully.")
    End Sub

    'find outer rectangle
    Private Sub ProbeRectOuter()
        If Not NormalFindOuter(1) Then Exit Sub
        If Not NormalFindOuter(2) Then Exit Sub
        DebugInfoStat("Rectangle outer probed successfully.")
    End Sub

    'find outer circle
    Private Sub ProbeCircleOuter()
        If Not FastFindOuter(2) Then Exit Sub
        If Not NormalFindOuter(1) Then Exit Sub
        If Not NormalFindOuter(2) Then Exit Sub
        DebugInfoStat("Circle outer probed successfully.")
    End Sub

#Region "Touch probe tool"

    'probe tool by touch prove
    Private Function TouchProbeTool() As Boolean
        ' Touch probing remembers the machine position, optionally moves to the saved workpiece
        ' probe spot, probes axis 1, and returns to the remembered position before zeroing.
        Dim lMachCoord As New AllAxes(Me)

        lMachCoord.SaveCurrentMach()

        ' The saved spot is used only when it is both saved and enabled through ProbeInWpProbePos;
        ' otherwise probing starts where the machine stands.
        If TouchProbeWpCoords.IsSaved And ProbeInWpProbePos Then
            If Not SafeMoveTo(TouchProbeWpCoords) Then Return False
        End If

        ' The flag is set before NormalProbe runs, and this method does not clear it.
        IsToolProbe = True
        If Not NormalProbe(1, 1, True) Then Return False

        If Not SafeMoveTo(lMachCoord) Then Return False

        ' LastProbeMachCorr, left by the probe, is the value passed to ZeroAxis for axis 1.
        If ZeroProbedAxis Then ZeroAxis(pAxis1, LastProbeMachCorr)

        Return True
    End Function

    'touch probe tool buttons
    Private Sub TouchProbeButtons(ByVal Buttonnumber As Integer)
        ' All three buttons in this handler act only in touch probe mode.
        If ToolProbeMode <> 1 Then Exit Sub

        Dim lEna As Boolean

        Select Case Buttonnumber
            Case SetAsWpProbePosBtn
                If ProbeMode <> PMode.Tool Then Exit Sub
                If IsResetActive() Then Exit Sub
                If Confirm("Save current as workpiece probe position?") Then
                    TouchProbeWpCoords.SaveCurrentMach()
                    DebugInfoStat("Workpiece probe position saved")
                End If
            Case ProbeInWpProbePosBtn
                ' The toggle's new state is the inverse of the button's current state. Enabling is
                ' refused while no workpiece probe position is saved, and the button then shows
                ' off.
                lEna = Not UC.Getbuttonstate(Buttonnumber)
                If lEna And Not TouchProbeWpCoords.IsSaved Then
                    lEna = False
                    DebugInfoStat("Workpiece probe position is not set!")
                End If
                ProbeInWpProbePos = lEna
                UC.Switchbutton(True, lEna, Buttonnumber)
            Case GotoWpProbePosBtn
                If ProbeMode <> PMode.Tool Then Exit Sub
                If IsResetActive() Then Exit Sub
                If TouchProbeWpCoords.IsSaved Then
                    ' The button stays lit while the move runs and is switched off afterwards.
                    UC.Switchbutton(True, True, GotoWpProbePosBtn)
                    SafeMoveTo(TouchProbeWpCoords)
                    UC.Switchbutton(True, False, GotoWpProbePosBtn)
                Else
                    DebugInfoStat("Workpiece probe position is not set!")
                End If
        End Select
    End Sub

#End Region

#Region "Mobile probing"

    'mobile probe tool
    Private Function MobileProbeTool() As Boolean

        ' The plane is read from LastModals at call time. The saved mobile position must carry the
        ' same plane value.
        Dim lPlane As Integer = LastModals.Plane
        Dim lSettingsStr() As String
        Dim lRes As Double
        Dim lMachCoord As AllAxes
        Dim lOffset As AllAxes
        Dim lNum As Integer
        Dim lTotal As Integer

        ' Three preconditions are checked in order: a saved position, a matching plane and a
        ' referenced workpiece. Each refusal posts its own message.
        If Not MobileProbeCoords.IsSaved Then
            DebugInfoStat("Mobile probe position is not set!")
            Return False
        ElseIf MobileProbeCoords.Plane <> lPlane Then
            DebugInfoStat("Mobile probe position is invalid on this plane!")
            Return False
        ElseIf Not MobileWpReferenced Then
            DebugInfoStat("Workpiece not referenced to mobile probe!")
            Return False
        End If

        lMachCoord = New AllAxes(Me)
        lMachCoord.SaveCurrentMach()

        lSettingsStr = New String() {}
        lNum = 0

        lOffset = New AllAxes(Me)

        DebugInfo("Current tool: " & LastTool.ToString())

        ' An optional per-tool record is keyed by tool number; e.g. tool 5 reads
        ' "MobileToolOffset5" with six values. When it exists, the values are loaded as per-axis
        ' offsets and each is added to the mobile probe coordinate, so this tool probes at a
        ' shifted point with the mobile position's Move flags. Without the record, the plain
        ' mobile position is used.
        If ProbeRWS.Read(lSettingsStr, "MobileToolOffset" & LastTool.ToString(), 6) Then
            lNum = 0

            For lTotal = 1 To 6
                ProbeRWS.TryParse(lSettingsStr(PostInc(lNum)), lRes, 0)
                lOffset.SetAxis(lNum, lRes, MobileProbeCoords.Move(lNum))
            Next

            DebugInfo("Offset for tool " & LastTool.ToString() & ": " & lOffset.ToString(True))

            For lTotal = 1 To 6
                lOffset.SetAxis(lTotal, MobileProbeCoords.Coord(lTotal) + lOffset.Coord(lTotal), MobileProbeCoords.Move(lTotal))
            Next

            DebugInfo("Offset for tool " & LastTool.ToString() & ": " & lOffset.ToString(True))

            lOffset.IsSaved = True

            If Not SafeMoveTo(lOffset) Then Return False
        Else
            If Not SafeMoveTo(MobileProbeCoords) Then Return False
        End If

        If Not ToolProbe(False) Then Return False
        If Not SafeMoveTo(lMachCoord) Then Return False

        ' Zeroes the axis numbered 3 minus the plane value (plane 1 gives axis 2) at the probe
        ' reading plus MobileWpOffset. For example, with MobileRefBase -80 and a workpiece
        ' referenced at -50, MobileWpOffset is 30, so a tool touching at -75 sets the zero at -45.
        If ZeroProbedAxis Then ZeroAxis(3 - lPlane, LastProbeMachCorr + MobileWpOffset)

        Return True
    End Function

#End Region

#Region "Fixed probing"

    'fixed probe tool
    Private Function FixedProbeTool() As Boolean

        Dim lMachCoord As AllAxes
        Dim lPlane As Integer = LastModals.Plane

        If Not FixedProbeCoords.IsSaved Then
            DebugInfoStat("Fixed probe position is not set!")
            Return False
        ElseIf FixedProbeCoords.Plane <> lPlane Then
            DebugInfoStat("Fixed probe position is invalid on this plane!")
            Return False
        ElseIf Not FixedWpReferenced Then
            DebugInfoStat("Workpiece not referenced to fixed probe!")
            Return False
        End If

        lMachCoord = New AllAxes(Me)
        lMachCoord.SaveCurrentMach()

        ' Unlike the mobile variant, there is no per-tool shift: every tool probes at the same
        ' fixed position.
        If Not SafeMoveTo(FixedProbeCoords) Then Return False
        If Not ToolProbe(False) Then Return False
        If Not SafeMoveTo(lMachCoord) Then Return False

        ' FixedWpOffset is the workpiece reading minus FixedRefBase, the probe reading stored when
        ' the fixed position was saved. Adding it to this tool's probe reading gives the zero
        ' value, as in the mobile case.
        If ZeroProbedAxis Then ZeroAxis(3 - lPlane, LastProbeMachCorr + FixedWpOffset)

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Dispatches the mobile and fixed probe buttons. The Set and Goto actions require tool mode
    ''' plus the matching ToolProbeMode (2 for mobile, 3 for fixed). Each longer action lights its
    ''' button while it runs and switches it off afterwards.
    ''' </summary>
    Private Sub MobileAndFixedProbeButtons(ByVal Buttonnumber As Integer)
        Dim lEna As Boolean

        Select Case Buttonnumber
            Case SetAsMobileProbePosBtn
                ' Or evaluates both sides, so either a non-tool mode or a different ToolProbeMode
                ' exits.
                If ProbeMode <> PMode.Tool Or ToolProbeMode <> 2 Then Exit Sub
                If IsResetActive() Then Exit Sub
                UC.Switchbutton(True, True, SetAsMobileProbePosBtn)
                SetAsMobileProbePos()
                UC.Switchbutton(True, False, SetAsMobileProbePosBtn)
            Case SetAsFixedProbePosBtn
                If ProbeMode <> PMode.Tool Or ToolProbeMode <> 3 Then Exit Sub
                If IsResetActive() Then Exit Sub
                UC.Switchbutton(True, True, SetAsFixedProbePosBtn)
                SetAsFixedProbePos()
                UC.Switchbutton(True, False, SetAsFixedProbePosBtn)
            Case GotoProbePosBtn
                If ProbeMode <> PMode.Tool Then Exit Sub
                If ToolProbeMode = 2 Then
                    If IsResetActive() Then Exit Sub
                    If Not CheckAllReferenced() Then Exit Sub
                    If MobileProbeCoords.IsSaved Then
                        UC.Switchbutton(True, True, GotoProbePosBtn)
                        SafeMoveTo(MobileProbeCoords)
                        UC.Switchbutton(True, False, GotoProbePosBtn)
                    Else
                        DebugInfoStat("Mobile probe position is not set!")
                    End If
                ElseIf ToolProbeMode = 3 Then
                    If IsResetActive() Then Exit Sub
                    If Not CheckAllReferenced() Then Exit Sub
                    If FixedProbeCoords.IsSaved Then
                        UC.Switchbutton(True, True, GotoProbePosBtn)
                        SafeMoveTo(FixedProbeCoords)
                        UC.Switchbutton(True, False, GotoProbePosBtn)
                    Else
                        DebugInfoStat("Fixed probe position is not set!")
                    End If
                End If
            Case RefCurrentAsWpBtn
                If ProbeMode <> PMode.Tool Then Exit Sub
                UC.Switchbutton(True, True, RefCurrentAsWpBtn)
                ReferenceAsWorkpiece(True)
                UC.Switchbutton(True, False, RefCurrentAsWpBtn)
            Case RefProbeAsWpBtn
                If ProbeMode <> PMode.Tool Then Exit Sub
                UC.Switchbutton(True, True, RefProbeAsWpBtn)
                ReferenceAsWorkpiece(False)
                UC.Switchbutton(True, False, RefProbeAsWpBtn)
            Case MobileProbePosAEnaBtn, MobileProbePosBEnaBtn, MobileProbePosCEnaBtn, _
                 FixedProbePosAEnaBtn, FixedProbePosBEnaBtn, FixedProbePosCEnaBtn
                ' The six toggles enable moves of axes 4 to 6 for the mobile or fixed position.
                ' Enabling is refused when MSettings for that axis is False, e.g. a False
                ' MSettings(5) keeps axis 5 off. Both displays are refreshed afterwards.
                lEna = Not UC.Getbuttonstate(Buttonnumber)
                Select Case Buttonnumber
                    Case MobileProbePosAEnaBtn
                        If lEna And Not MSettings(4) Then lEna = False
                        MobileProbeCoords.Move(4) = lEna
                    Case MobileProbePosBEnaBtn
                        If lEna And Not MSettings(5) Then lEna = False
                        MobileProbeCoords.Move(5) = lEna
                    Case MobileProbePosCEnaBtn
                        If lEna And Not MSettings(6) Then lEna = False
                        MobileProbeCoords.Move(6) = lEna
                    Case FixedProbePosAEnaBtn
                        If lEna And Not MSettings(4) Then lEna = False
                        FixedProbeCoords.Move(4) = lEna
                    Case FixedProbePosBEnaBtn
                        If lEna And Not MSettings(5) Then lEna = False
                        FixedProbeCoords.Move(5) = lEna
                    Case FixedProbePosCEnaBtn
                        If lEna And Not MSettings(6) Then lEna = False
                        FixedProbeCoords.Move(6) = lEna
                End Select
                ShowMobileProbePos()
                ShowFixedProbePos()
        End Select
    End Sub

#Region "Mobile probing"

    'probe mobile probe position
    Private Sub SetAsMobileProbePos()
        If Not CheckAllReferenced() Then Exit Sub

        ' Saving a new mobile position clears MobileWpReferenced, so the previously measured
        ' MobileWpOffset cannot be used with it. The plane is recorded later, when the workpiece
        ' is referenced.
        If Confirm("Save current as mobile probe position?") Then
            MobileProbeCoords.SaveCurrentMach()
            MobileWpReferenced = False
            ShowMobileProbePos()
            DebugInfoStat("Mobile probe position saved")
        End If
    End Sub

#End Region

#Region "Fixed probing"

    'probe fixed probe position
    Private Sub SetAsFixedProbePos()
        If Not CheckAllReferenced() Then Exit Sub

        ' Saving the fixed position also probes it at once. IsSaved is forced False first, so if
        ' the system check or ToolProbe fails, FixedProbeTool and the goto button still treat the
        ' position as unset. FixedRefBase and IsSaved = True are stored only after a successful
        ' probe.
        If Confirm("Save current as fixed probe position and start probing?") Then
            FixedProbeCoords.SaveCurrentMach()
            FixedProbeCoords.Plane = LastModals.Plane
            FixedProbeCoords.IsSaved = False
            FixedWpReferenced = False
            ShowFixedProbePos()

            If Not CheckSystemState(New Modals(Me)) Then Exit Sub
            If Not ToolProbe(False) Then Exit Sub

            FixedRefBase = LastProbeMachCorr
            FixedProbeCoords.IsSaved = True

            DebugInfoStat("Fixed probe position saved")
            DebugInfo("FixedRefBase=" & FixedRefBase.ToString("F6"))
        End If
    End Sub

#End Region

#Region "Mobile and fixed probe"

    ''' <summary>
    ''' The fields for axes 1..6 are consecutive from MobileProbePosFldBase, e.g. axis 4 goes to
    ''' base + 3. The toggle buttons and the LED mirror the Move flags and MobileWpReferenced.
    ''' </summary>
    Private Sub ShowMobileProbePos()
        Dim lInd As Integer

        For lInd = 1 To 6
            UC.Setfieldtext(True, Results.FD(MobileProbeCoords.Coord(lInd)), MobileProbePosFldBase + lInd - 1)
        Next

        UC.Switchbutton(True, MobileProbeCoords.Move(4), MobileProbePosAEnaBtn)
        UC.Switchbutton(True, MobileProbeCoords.Move(5), MobileProbePosBEnaBtn)
        UC.Switchbutton(True, MobileProbeCoords.Move(6), MobileProbePosCEnaBtn)
        UC.SetLED(MobileWpReferenced, MobileWpReferencedLED)
    End Sub

    ''' <summary>
    ''' Uses the same layout for the fixed position, starting at FixedProbePosFldBase.
    ''' </summary>
    Private Sub ShowFixedProbePos()
        Dim lInd As Integer

        For lInd = 1 To 6
            UC.Setfieldtext(True, Results.FD(FixedProbeCoords.Coord(lInd)), FixedProbePosFldBase + lInd - 1)
        Next

        UC.Switchbutton(True, FixedProbeCoords.Move(4), FixedProbePosAEnaBtn)
        UC.Switchbutton(True, FixedProbeCoords.Move(5), FixedProbePosBEnaBtn)
        UC.Switchbutton(True, FixedProbeCoords.Move(6), FixedProbePosCEnaBtn)
        UC.SetLED(FixedWpReferenced, FixedWpReferencedLED)
    End Sub

    ''' <summary>
    ''' Links the workpiece to the mobile or fixed probe by storing a workpiece offset. With current
    ''' = True, the workpiece level is the present machine coordinate of the plane's axis; with
    ''' False, it is probed with ToolProbe(True). In touch mode neither branch runs.
    ''' </summary>
    Private Sub ReferenceAsWorkpiece(ByVal current As Boolean)
        Dim lPlane As Integer = LastModals.Plane
        Dim lMachCoord As AllAxes

        lMachCoord = New AllAxes(Me)
        lMachCoord.SaveCurrentMach()

        DebugInfo("Start from " & lMachCoord.ToString())
        DebugInfo("Reference " & IIf(current, "current", "probe"))

        'reference workpiece to mobile probe 
        If ToolProbeMode = 2 Then
            If IsResetActive() Then Exit Sub
            If Not CheckAllReferenced() Then Exit Sub
            If Not MobileProbeCoords.IsSaved Then : DebugInfoStat("Mobile probe position is not set!") : Exit Sub : End If

            Dim lCurrentMachCoord As AllAxes
            Dim probeOffset As Double

            lCurrentMachCoord = New AllAxes(Me)
            lCurrentMachCoord.SaveCurrentMach()

            ' The reference is cleared before measuring, so a failure at any later step leaves the
            ' mobile probe unreferenced.
            MobileWpReferenced = False
            ShowMobileProbePos()

            If Not CheckSystemState(New Modals(Me)) Then Exit Sub

            If current Then
                probeOffset = lCurrentMachCoord.Coord(3 - lPlane)
            Else
                If Not ToolProbe(True) Then Exit Sub
                probeOffset = LastProbeMachCorr
            End If

            ' Order matters: the workpiece level is measured first, then the machine travels to
            ' the mobile probe and probes it, then it returns to lCurrentMachCoord.
            If Not Confirm("The machine will probe in mobile probe position to reference the workpiece") Then Exit Sub

            If Not SafeMoveTo(MobileProbeCoords) Then Exit Sub
            If Not ToolProbe(False) Then Exit Sub
            If Not SafeMoveTo(lCurrentMachCoord) Then Exit Sub

            ' The plane is stored only here, and MobileProbeTool compares it with the active
            ' plane.
            MobileProbeCoords.Plane = lPlane
            ' MobileRefBase is the probe reading with the current tool. MobileWpOffset is the
            ' workpiece level minus that reading, e.g. -50 - (-80) = 30.
            MobileRefBase = LastProbeMachCorr
            MobileWpOffset = probeOffset - MobileRefBase
            MobileWpReferenced = True

            DebugInfo("MobileRefBase=" & MobileRefBase.ToString("F6"))

            ' The axis is zeroed at the workpiece level itself, since the current tool is the one
            ' that measured it.
            If ZeroProbedAxis Then ZeroAxis(3 - lPlane, probeOffset)

            ShowMobileProbePos()

            DebugInfo("MobileWpOffset=" & MobileWpOffset.ToString("F6"))

        ElseIf ToolProbeMode = 3 Then

            If IsResetActive() Then Exit Sub
            If Not CheckAllReferenced() Then Exit Sub
            If Not FixedProbeCoords.IsSaved Then : DebugInfoStat("Fixed probe position is not set!") : Exit Sub : End If
            ' Fixed mode requires the plane recorded when the position was saved. No probing at
            ' the fixed station is needed here because FixedRefBase already holds its reading.
            If FixedProbeCoords.Plane <> lPlane Then : DebugInfoStat("Fixed probe position is invalid on this plane!") : Exit Sub : End If

            If current Then
                ' The offset comes straight from the current machine coordinate, e.g. -50 with a
                ' FixedRefBase of -80 gives 30.
                FixedWpOffset = GetMachCoord(3 - lPlane) - FixedRefBase
                FixedWpReferenced = True
            Else
                FixedWpReferenced = False
                ShowFixedProbePos()
                ' FixedWpReferenced takes ToolProbe's result directly, so a failed probe leaves it
                ' False and FixedWpOffset unchanged.
                FixedWpReferenced = ToolProbe(True)
                If FixedWpReferenced Then FixedWpOffset = LastProbeMachCorr - FixedRefBase
            End If

            ShowFixedProbePos()

            DebugInfo("FixedWpOffset=" & FixedWpOffset.ToString("F6"))

        End If

        ' Only a reference that was made is reported; the touch probe mode makes none.
        If (ToolProbeMode = 2 AndAlso MobileWpReferenced) OrElse (ToolProbeMode = 3 AndAlso FixedWpReferenced) Then DebugInfoStat("Workpiece referenced successfully.")
    End Sub

#End Region

#Region "ToolProbeThread"

    ''' <summary>
    ''' A reduced entry for tool measurement that runs no CheckSystemState or CheckParameters, only
    ''' G90 G94. Gage counting on axis 1 is kept only when EnableGage is True, and diameter counting
    ''' is forced off. Both flags and their buttons are restored after ToolProbeExec, whose result
    ''' goes to ToolProbeResult.
    ''' </summary>
    Private Sub ToolProbeThread(ByVal EnableGage As Boolean)
        Dim startfeed As Double = UC.getcurrentfeedrate()
        Dim Modals As Modals

        Modals = New Modals(Me)
        VarsFromFields()
        DebugInfo(DebugParams())

        ' This path exits before any flag is changed, so nothing needs restoring on it.
        If Not CodeSync("G90 G94") Then Exit Sub

        Dim lAxis1CountDia As Boolean
        Dim lAxis1CountGage As Boolean

        lAxis1CountGage = Axis1CountGage
        lAxis1CountDia = Axis1CountDia

        Axis1CountGage = Axis1CountGage And EnableGage
        UC.Switchbutton(True, Axis1CountGage, Axis1CountGageBtn)

        Axis1CountDia = False
        UC.Switchbutton(True, Axis1CountDia, Axis1CountDiaBtn)

        Results.Clear()

        Dim lMachCoord As New AllAxes(Me)
        lMachCoord.SaveCurrentMach()
        DebugInfo("Start from " & lMachCoord.ToString())

        ToolProbeResult = ToolProbeExec()

        Axis1CountGage = lAxis1CountGage
        UC.Switchbutton(True, Axis1CountGage, Axis1CountGageBtn)

        Axis1CountDia = lAxis1CountDia
        UC.Switchbutton(True, Axis1CountDia, Axis1CountDiaBtn)

        ' Restores the modes and feed from the snapshot taken at entry, as StartProbeThread does.
        CodeSync(Modals.MotionMode & " " & Modals.DistMode & " " & Modals.FeedModeStr & " F" & startfeed.ToString("F4"))
    End Sub

    ''' <summary>
    ''' startZ is a work coordinate captured before the probe move, and after probing axis 1 a rapid
    ''' returns to it. M213 is queued before that move only while the safe probe mode LED is off. No
    ''' axis is zeroed here.
    ''' </summary>
    Private Function ToolProbeExec() As Boolean
        Dim startZ As Double = GetWorkCoord(pAxis1)
        Dim codestr As String
        Dim codelist As List(Of String) = New List(Of String)

        IsToolProbe = True
        If Not NormalProbe(1, 1, True) Then Return False

        codelist.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then codelist.Add("M213")
        codestr = G00str(pAxis1, startZ)
        codelist.Add(codestr)

        If Not CodeListSync(codelist) Then Return False

        Return True
    End Function

#End Region 'ToolProbeThread

#Region "Simple probe functions"

    ''' <summary>
    ''' Follows the same probe-and-return sequence as ToolProbeExec but does not set IsToolProbe,
    ''' and it may zero the axis afterwards.
    ''' </summary>
    Private Function FindSimple() As Boolean
        Dim startZ As Double = GetWorkCoord(pAxis1)
        Dim codestr As String
        Dim codelist As List(Of String) = New List(Of String)

        If Not NormalProbe(1, 1, True) Then Return False

        codelist.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then codelist.Add("M213")
        codestr = G00str(pAxis1, startZ)
        codelist.Add(codestr)

        If Not CodeListSync(codelist) Then Return False

        ' Zeroing happens after the return move, using the LastProbeMachCorr left by NormalProbe.
        If ZeroProbedAxis Then
            ZeroAxis(pAxis1, LastProbeMachCorr)
        End If

        Return True
    End Function

#End Region 'Simple probe functions

#Region "Pocket probe functions"

    ''' <summary>
    ''' A wrapper that passes False as FindPocket's second argument for the given axis.
    ''' </summary>
    Private Function NormalFindPocket(ByVal AxisNo As Integer) As Boolean
        Return FindPocket(AxisNo, False)
    End Function

#End Region 'Pocket probe functions
End Class
