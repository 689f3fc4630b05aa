' Moves probe settings between the plugin's variables and the UC screen fields and toggle buttons,
' keeps separate parameter and axis values for each probe mode, builds a status line that
' describes the probe sequence, and runs probing on background threads. A mode change saves the
' screen into the variables, stores them into the PSet slot for the old mode, switches mode, loads
' the new mode's slot and writes it back to the screen. The shared variables (pGageHeight,
' ProbeMode, pAxis1 and the rest) are the hand-off point between screen, PSet storage and probe
' code. StartProbe returns at once, while ToolProbe blocks until its worker thread ends and then
' returns ToolProbeResult.
Imports System.IO.Ports

Partial Public Class UCCNCplugin

    ''' <summary>
    ''' Writes the current variables to the screen. The per-mode block puts each mode's own
    ''' parameters into three shared fields and writes 0.0 to any field that mode does not use. For
    ''' example, in Angle mode Axis1PFld shows AngleP, Axis2PFld shows 0 and Axis3CFld shows AngleC.
    ''' </summary>
    Private Sub VarsToFields()
        ' measure settings
        UC.Setfield(True, pGageHeight, GageHeightFld)
        UC.Setfield(True, pProbeDiameter, ProbeDiameterFld)
        UC.Setfield(True, pFineDistance, FineDistanceFld)
        UC.Setfield(True, pRetract, RetractFld)
        UC.Setfield(True, pFastFeed, FastFeedFld)
        UC.Setfield(True, pFineFeed, FineFeedFld)

        UC.Switchbutton(True, ZeroProbedAxis, ZeroProbedAxisBtn)
        UC.Switchbutton(True, ZeroOnAllOffsets, ZeroOnAllOffsetsBtn)
        UC.Switchbutton(True, SingleProbeMode, SingleProbeModeBtn)
        UC.Switchbutton(True, EnableRetract, EnableRetractBtn)
        UC.Switchbutton(True, PauseBeforeProbe, PauseBeforeProbeBtn)
        UC.Switchbutton(True, ManualProbeMode, ManualProbeModeBtn)
        UC.Switchbutton(True, Axis1CountGage, Axis1CountGageBtn)
        UC.Switchbutton(True, Axis1CountDia, Axis1CountDiaBtn)
        UC.Switchbutton(True, Axis2CountGage, Axis2CountGageBtn)
        UC.Switchbutton(True, Axis2CountDia, Axis2CountDiaBtn)

        ' safe z
        UC.Setfield(True, pSafeX, SafeXFld)
        UC.Setfield(True, pSafeY, SafeYFld)
        UC.Setfield(True, pSafeZ, SafeZFld)
        UC.Switchbutton(True, SafeXPositive, SafeXPositiveBtn)
        UC.Switchbutton(True, SafeYPositive, SafeYPositiveBtn)
        UC.Switchbutton(True, SafeZPositive, SafeZPositiveBtn)

        ' other probe settings
        UC.Switchbutton(True, SaveMobileProbePos, SaveMobileProbePosBtn)
        UC.Switchbutton(True, SaveWpReferences, SaveWpReferencesBtn)

        ' probe diameter override
        UC.Switchbutton(True, OverrideProbeDia, OverrideProbeDiaBtn)
        UC.Setfield(True, ProbeDiameterOvr, OverrideProbeDiaFld)

        ' traverse speed limit
        UC.Switchbutton(True, LimitTraverseSpeed, LimitTraverseSpeedBtn)
        UC.Setfield(True, TraverseSpeedLimit, TraverseSpeedLimitFld)

        ' blow
        UC.Setfield(True, BlowPort, BlowPortFld)
        UC.Setfield(True, BlowPin, BlowPinFld)
        UC.Switchbutton(True, BlowActiveLow, BlowActiveLowBtn)
        UC.Setfield(True, BlowTime, BlowTimeFld)

        ' settings per mode
        UC.Switchbutton(True, SeparateSettingsPerMode, SeparateSettingsPerModeBtn)

        ' ProbeMode decides which stored values fill Axis1PFld, Axis2PFld and Axis3CFld. An
        ' unknown mode takes Case Else and clears all three fields.
        Select Case ProbeMode
            Case PMode.Tool
                UC.Setfield(True, ToolP, Axis1PFld)
                UC.Setfield(True, 0.0, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
            Case PMode.Simple
                UC.Setfield(True, SimpleP, Axis1PFld)
                UC.Setfield(True, 0.0, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
            Case PMode.Angle
                UC.Setfield(True, AngleP, Axis1PFld)
                UC.Setfield(True, 0.0, Axis2PFld)
                UC.Setfield(True, AngleC, Axis3CFld)
            Case PMode.Pocket
                UC.Setfield(True, PocketP, Axis1PFld)
                UC.Setfield(True, 0.0, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
            Case PMode.Outer
                UC.Setfield(True, OuterP, Axis1PFld)
                UC.Setfield(True, 0.0, Axis2PFld)
                UC.Setfield(True, OuterC, Axis3CFld)
            Case PMode.InnerCorner
                UC.Setfield(True, InnerCornerP1, Axis1PFld)
                UC.Setfield(True, InnerCornerP2, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
            Case PMode.OuterCorner
                UC.Setfield(True, OuterCornerP1, Axis1PFld)
                UC.Setfield(True, OuterCornerP2, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
            Case PMode.RectInner
                UC.Setfield(True, RectInnerP1, Axis1PFld)
                UC.Setfield(True, RectInnerP2, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
            Case PMode.CircleInner
                UC.Setfield(True, CircleInnerP1, Axis1PFld)
                UC.Setfield(True, CircleInnerP2, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
            Case PMode.RectOuter
                UC.Setfield(True, RectOuterP1, Axis1PFld)
                UC.Setfield(True, RectOuterP2, Axis2PFld)
                UC.Setfield(True, RectOuterC, Axis3CFld)
            Case PMode.CircleOuter
                UC.Setfield(True, CircleOuterP1, Axis1PFld)
                UC.Setfield(True, CircleOuterP2, Axis2PFld)
                UC.Setfield(True, CircleOuterC, Axis3CFld)
            Case Else
                UC.Setfield(True, 0.0, Axis1PFld)
                UC.Setfield(True, 0.0, Axis2PFld)
                UC.Setfield(True, 0.0, Axis3CFld)
        End Select

        ' The cached axis choices are read back from the key groups, so pAxis1, pAxis2 and pAxisC
        ' match what the groups show after SetProbeMode has set them.
        pAxis1 = GetSelected("Axis1")
        pAxis2 = GetSelected("Axis2")
        pAxisC = GetSelected("AxisC")
    End Sub


    ''' <summary>
    ''' Reverse of VarsToFields: reads every field and button back into the variables. It must run
    ''' before SettingsToClass, or edits still on the screen would not be stored.
    ''' </summary>
    Private Sub VarsFromFields()
        ' measure settings
        pGageHeight = UC.Getfielddouble(True, GageHeightFld)
        pProbeDiameter = UC.Getfielddouble(True, ProbeDiameterFld)
        pFineDistance = UC.Getfielddouble(True, FineDistanceFld)
        pRetract = UC.Getfielddouble(True, RetractFld)
        pFastFeed = UC.Getfielddouble(True, FastFeedFld)
        pFineFeed = UC.Getfielddouble(True, FineFeedFld)

        ZeroProbedAxis = UC.Getbuttonstate(ZeroProbedAxisBtn)
        ZeroOnAllOffsets = UC.Getbuttonstate(ZeroOnAllOffsetsBtn)
        SingleProbeMode = UC.Getbuttonstate(SingleProbeModeBtn)
        EnableRetract = UC.Getbuttonstate(EnableRetractBtn)
        PauseBeforeProbe = UC.Getbuttonstate(PauseBeforeProbeBtn)
        ManualProbeMode = UC.Getbuttonstate(ManualProbeModeBtn)
        Axis1CountGage = UC.Getbuttonstate(Axis1CountGageBtn)
        Axis1CountDia = UC.Getbuttonstate(Axis1CountDiaBtn)
        Axis2CountGage = UC.Getbuttonstate(Axis2CountGageBtn)
        Axis2CountDia = UC.Getbuttonstate(Axis2CountDiaBtn)

        ' safe z
        pSafeX = UC.Getfielddouble(True, SafeXFld)
        pSafeY = UC.Getfielddouble(True, SafeYFld)
        pSafeZ = UC.Getfielddouble(True, SafeZFld)
        SafeXPositive = UC.Getbuttonstate(SafeXPositiveBtn)
        SafeYPositive = UC.Getbuttonstate(SafeYPositiveBtn)
        SafeZPositive = UC.Getbuttonstate(SafeZPositiveBtn)

        ' other probe settings
        SaveMobileProbePos = UC.Getbuttonstate(SaveMobileProbePosBtn)
        SaveWpReferences = UC.Getbuttonstate(SaveWpReferencesBtn)

        ' probe diameter override
        OverrideProbeDia = UC.Getbuttonstate(OverrideProbeDiaBtn)
        ProbeDiameterOvr = UC.Getfielddouble(True, OverrideProbeDiaFld)

        ' traverse speed limit
        LimitTraverseSpeed = UC.Getbuttonstate(LimitTraverseSpeedBtn)
        TraverseSpeedLimit = UC.Getfielddouble(True, TraverseSpeedLimitFld)

        ' blow
        BlowPort = UC.Getfieldint(True, BlowPortFld)
        BlowPin = UC.Getfieldint(True, BlowPinFld)
        BlowActiveLow = UC.Getbuttonstate(BlowActiveLowBtn)
        BlowTime = UC.Getfielddouble(True, BlowTimeFld)

        ' settings per mode
        SeparateSettingsPerMode = UC.Getbuttonstate(SeparateSettingsPerModeBtn)

        ' The three shared fields are read first and then copied only into the current mode's own
        ' variables. Values a mode does not use, such as the zeros VarsToFields wrote to its
        ' unused fields, are dropped. There is no Case Else, so for an unknown mode nothing is
        ' stored.
        pAxis1P = UC.Getfielddouble(True, Axis1PFld)
        pAxis2P = UC.Getfielddouble(True, Axis2PFld)
        pAxisCC = UC.Getfielddouble(True, Axis3CFld)
        Select Case ProbeMode
            Case PMode.Tool
                ToolP = pAxis1P
            Case PMode.Simple
                SimpleP = pAxis1P
            Case PMode.Angle
                AngleP = pAxis1P
                AngleC = pAxisCC
            Case PMode.Pocket
                PocketP = pAxis1P
            Case PMode.Outer
                OuterP = pAxis1P
                OuterC = pAxisCC
            Case PMode.InnerCorner
                InnerCornerP1 = pAxis1P
                InnerCornerP2 = pAxis2P
            Case PMode.OuterCorner
                OuterCornerP1 = pAxis1P
                OuterCornerP2 = pAxis2P
            Case PMode.RectInner
                RectInnerP1 = pAxis1P
                RectInnerP2 = pAxis2P
            Case PMode.CircleInner
                CircleInnerP1 = pAxis1P
                CircleInnerP2 = pAxis2P
            Case PMode.RectOuter
                RectOuterP1 = pAxis1P
                RectOuterP2 = pAxis2P
                RectOuterC = pAxisCC
            Case PMode.CircleOuter
                CircleOuterP1 = pAxis1P
                CircleOuterP2 = pAxis2P
                CircleOuterC = pAxisCC
        End Select

        pAxis1 = GetSelected("Axis1")
        pAxis2 = GetSelected("Axis2")
        pAxisC = GetSelected("AxisC")
    End Sub


    ''' <summary>
    ''' Handles a selection change in any key group by dispatching on the group's Name. Every path
    ''' ends in ShowSettings, so the status line always reflects the new choice.
    ''' </summary>
    Private Sub SelectedChanged(ByVal keygroup As cKeyGroup)
        With keygroup
            Select Case .Name
                ' The order matters. VarsFromFields and SettingsToClass save the screen into the
                ' outgoing mode's slot while ProbeMode still holds the old mode. SetProbeMode then
                ' switches, and SettingsFromClass and VarsToFields load and show the new mode's
                ' values. Calling SetProbeMode first would write the old mode's edits into the new
                ' mode's slot.
                Case "MODE"
                    VarsFromFields()
                    SettingsToClass()
                    SetProbeMode(.Selected)
                    SettingsFromClass()
                    VarsToFields()
                ' The choice goes both to pAxis1 and to the current mode's own axis variable, so
                ' SetProbeMode can restore it when that mode is chosen again. In Tool mode,
                ' ToolAxis is recomputed by SetProbeMode, so the stored choice does not survive a
                ' mode change.
                Case "AXIS1"
                    pAxis1 = .Selected
                    Select Case ProbeMode
                        Case PMode.Tool
                            ToolAxis = .Selected
                        Case PMode.Simple
                            SimpleAxis = .Selected
                        Case PMode.Angle
                            AnglePAxis = .Selected
                        Case PMode.Pocket
                            PocketAxis = .Selected
                        Case PMode.Outer
                            OuterPAxis = .Selected
                        Case PMode.InnerCorner
                            InnerCornerAxis1 = .Selected
                        Case PMode.OuterCorner
                            OuterCornerAxis1 = .Selected
                        Case PMode.RectInner
                            RectInnerAxis1 = .Selected
                        Case PMode.CircleInner
                            CircleInnerAxis1 = .Selected
                        Case PMode.RectOuter
                            RectOuterAxis1 = .Selected
                        Case PMode.CircleOuter
                            CircleOuterAxis1 = .Selected
                    End Select
                ' Only the two-axis modes keep their own copy of Axis2. In other modes only pAxis2
                ' changes.
                Case "AXIS2"
                    pAxis2 = .Selected
                    Select Case ProbeMode
                        Case PMode.InnerCorner
                            InnerCornerAxis2 = .Selected
                        Case PMode.OuterCorner
                            OuterCornerAxis2 = .Selected
                        Case PMode.RectInner
                            RectInnerAxis2 = .Selected
                        Case PMode.CircleInner
                            CircleInnerAxis2 = .Selected
                        Case PMode.RectOuter
                            RectOuterAxis2 = .Selected
                        Case PMode.CircleOuter
                            CircleOuterAxis2 = .Selected
                    End Select
                ' Only Angle, Outer, RectOuter and CircleOuter keep their own C-axis choice. In
                ' other modes only pAxisC changes.
                Case "AXISC"
                    pAxisC = .Selected
                    Select Case ProbeMode
                        Case PMode.Angle
                            AngleCAxis = .Selected
                        Case PMode.Outer
                            OuterCAxis = .Selected
                        Case PMode.RectOuter
                            RectOuterAxisC = .Selected
                        Case PMode.CircleOuter
                            CircleOuterAxisC = .Selected
                    End Select
                Case "TOOLPROBEMODE"
                    ToolProbeMode = .Selected
                Case "INNERCORNER"
                    InnerCornerSelect = .Selected
                Case "OUTERCORNER"
                    OuterCornerSelect = .Selected
                Case "BLOWMODE"
                    If .Selected = BlowModes.BlowWithOutput Then
                        ' BlowWithOutput is accepted only if BlowPort and BlowPin form a valid output.
                        ' These are the stored variables, which are refreshed from their fields
                        ' only by VarsFromFields.
                        If UC.IsValidPortPin(BlowPort, BlowPin, True) Then
                            BlowMode = .Selected
                            ' reset output
                            SetBlowerOutput(False)
                        Else
                            ' The port and pin failed the check, so the selection is rolled back
                            ' to OldSelected and BlowMode keeps its previous value.
                            SetSelected(.OldSelected)
                        End If
                    Else
                        BlowMode = .Selected
                    End If
                Case "BLOWTYPE"
                    BlowType = .Selected
            End Select
        End With

        ShowSettings()
    End Sub

    ''' <summary>
    ''' Works in two passes. The first enables or disables the Axis1, Axis2 and AxisC groups
    ''' according to how many axes the new mode uses. The second restores that mode's stored axis
    ''' choices and selects 0 in the groups it does not use. pAxis1, pAxis2 and pAxisC are not
    ''' updated here; VarsToFields reads them later through GetSelected.
    ''' </summary>
    Private Sub SetProbeMode(ByVal newprobemode As Integer)
        ProbeMode = newprobemode

        ' Unknown modes fall to Case Else and disable all three groups, the same as Tool mode.
        Select Case ProbeMode
            Case PMode.Tool
                DisableGroup("Axis1")
                DisableGroup("Axis2")
                DisableGroup("AxisC")
            Case PMode.Simple, PMode.Pocket ' or 4
                EnableGroup("Axis1")
                DisableGroup("Axis2")
                DisableGroup("AxisC")
            Case PMode.Angle, PMode.Outer   ' or 5
                EnableGroup("Axis1")
                DisableGroup("Axis2")
                EnableGroup("AxisC")
            Case PMode.InnerCorner, PMode.OuterCorner, PMode.RectInner, PMode.CircleInner   ' 6,7,8,9
                EnableGroup("Axis1")
                EnableGroup("Axis2")
                DisableGroup("AxisC")
            Case PMode.RectOuter, PMode.CircleOuter ' or 10, 11
                EnableGroup("Axis1")
                EnableGroup("Axis2")
                EnableGroup("AxisC")
            Case Else
                DisableGroup("Axis1")
                DisableGroup("Axis2")
                DisableGroup("AxisC")
        End Select

        Select Case ProbeMode
            Case PMode.Tool
                ' The tool axis comes from LastModals.Plane and not from a stored choice. For
                ' example, Plane 1 gives ToolAxis 2, and Plane 0 gives 3.
                ToolAxis = 3 - LastModals.Plane
                SetSelected("Axis1", ToolAxis)
                SetSelected("Axis2", 0)
                SetSelected("AxisC", 0)
            Case PMode.Simple
                SetSelected("Axis1", SimpleAxis)
                SetSelected("Axis2", 0)
                SetSelected("AxisC", 0)
            Case PMode.Angle
                SetSelected("Axis1", AnglePAxis)
                SetSelected("Axis2", 0)
                SetSelected("AxisC", AngleCAxis)
            Case PMode.Pocket
                SetSelected("Axis1", PocketAxis)
                SetSelected("Axis2", 0)
                SetSelected("AxisC", 0)
            Case PMode.Outer
                SetSelected("Axis1", OuterPAxis)
                SetSelected("Axis2", 0)
                SetSelected("AxisC", OuterCAxis)
            Case PMode.InnerCorner
                SetSelected("Axis1", InnerCornerAxis1)
                SetSelected("Axis2", InnerCornerAxis2)
                SetSelected("AxisC", 0)
            Case PMode.OuterCorner
                SetSelected("Axis1", OuterCornerAxis1)
                SetSelected("Axis2", OuterCornerAxis2)
                SetSelected("AxisC", 0)
            Case PMode.RectInner
                SetSelected("Axis1", RectInnerAxis1)
                SetSelected("Axis2", RectInnerAxis2)
                SetSelected("AxisC", 0)
            Case PMode.CircleInner
                SetSelected("Axis1", CircleInnerAxis1)
                SetSelected("Axis2", CircleInnerAxis2)
                SetSelected("AxisC", 0)
            Case PMode.RectOuter
                SetSelected("Axis1", RectOuterAxis1)
                SetSelected("Axis2", RectOuterAxis2)
                SetSelected("AxisC", RectOuterAxisC)
            Case PMode.CircleOuter
                SetSelected("Axis1", CircleOuterAxis1)
                SetSelected("Axis2", CircleOuterAxis2)
                SetSelected("AxisC", CircleOuterAxisC)
            Case Else
                SetSelected("Axis1", 0)
                SetSelected("Axis2", 0)
                SetSelected("AxisC", 0)
        End Select

    End Sub


    ''' <summary>
    ''' Stores the measure settings into one PSet slot. The slot index is ProbeMode when
    ''' SeparateSettingsPerMode is on, and PMode.General otherwise, so with the switch off every
    ''' mode shares one slot. IIf returns Object, hence the CInt. Only this group of values is kept
    ''' per slot; probe diameter, safe positions, override, speed limit and blow settings stay in
    ''' the shared variables.
    ''' </summary>
    Private Sub SettingsToClass()
        Dim tmpmode As Integer = CInt(IIf(SeparateSettingsPerMode, ProbeMode, PMode.General))
        Dim ps As ProbeSettings = PSet(tmpmode)
        ps.GageHeight = pGageHeight
        ps.FineDistance = pFineDistance
        ps.Retract = pRetract
        ps.FastFeed = pFastFeed
        ps.FineFeed = pFineFeed
        ps.ZeroProbedAxis = ZeroProbedAxis
        ps.ZeroOnAllOffsets = ZeroOnAllOffsets
        ps.SingleProbeMode = SingleProbeMode
        ps.EnableRetract = EnableRetract
        ps.PauseBeforeProbe = PauseBeforeProbe
        ps.ManualProbeMode = ManualProbeMode
        ps.Axis1CountGage = Axis1CountGage
        ps.Axis1CountDia = Axis1CountDia
        ps.Axis2CountGage = Axis2CountGage
        ps.Axis2CountDia = Axis2CountDia
        ' Clearing ps only drops this local reference; the values just written are left in the
        ' PSet entry the method filled.
        ps = Nothing
    End Sub

    ''' <summary>
    ''' Mirror of SettingsToClass. It picks the slot with the same rule, but uses ProbeMode as it is
    ''' now, which on a mode change is the new mode, so that mode's saved values are loaded.
    ''' </summary>
    Private Sub SettingsFromClass()
        Dim tmpmode As Integer = CInt(IIf(SeparateSettingsPerMode, ProbeMode, PMode.General))
        Dim ps As ProbeSettings = PSet(tmpmode)
        pGageHeight = ps.GageHeight
        pFineDistance = ps.FineDistance
        pRetract = ps.Retract
        pFastFeed = ps.FastFeed
        pFineFeed = ps.FineFeed
        ZeroProbedAxis = ps.ZeroProbedAxis
        ZeroOnAllOffsets = ps.ZeroOnAllOffsets
        SingleProbeMode = ps.SingleProbeMode
        EnableRetract = ps.EnableRetract
        PauseBeforeProbe = ps.PauseBeforeProbe
        ManualProbeMode = ps.ManualProbeMode
        Axis1CountGage = ps.Axis1CountGage
        Axis1CountDia = ps.Axis1CountDia
        Axis2CountGage = ps.Axis2CountGage
        Axis2CountDia = ps.Axis2CountDia
        ps = Nothing
    End Sub


    ''' <summary>
    ''' Builds a one-line description of the probe sequence for the current mode from the axis names
    ''' of pAxis1, pAxis2 and pAxisC. A leading "! " marks a conflicting setup: the probed axis
    ''' equal to the C axis in Angle and Outer modes, or Axis1 equal to Axis2 in the two-axis modes.
    ''' For a sub-selection outside its handled values, or an unknown mode, txt stays empty and the
    ''' status field is cleared.
    ''' </summary>
    Private Sub ShowSettings()
        Dim name1, name2, nameC As String
        Dim txt As String = ""

        name1 = AxisName(pAxis1)
        name2 = AxisName(pAxis2)
        nameC = AxisName(pAxisC)

        Select Case ProbeMode
            Case PMode.Tool
                ' Only values 1 to 3 produce text; any other ToolProbeMode leaves the status
                ' empty, and Tool mode adds no "! " check.
                Select Case ToolProbeMode
                    Case 1
                        txt = "Probe tool in " & name1 & " using touch probe, move back"
                    Case 2
                        txt = "Reference workpiece or probe tool in " & name1 & " using mobile probe, move back"
                    Case 3
                        txt = "Reference workpiece in " & name1 & ", move back"
                End Select
            Case PMode.Simple
                txt = "Probe " & name1 & ", move back"
            Case PMode.Angle
                txt = "Probe " & name1 & ", move back, move C in " & nameC & ", probe " & name1 & ", move back"
                ' If the probed axis is the same as the C axis
                If pAxis1 = pAxisC Then
                    txt = "! " & txt    ' WARNING
                End If
            Case PMode.Pocket
                txt = "Find center in " & name1
            Case PMode.Outer
                txt = "Find outer center in " & name1
                ' If the probed axis is the same as the C axis
                If pAxis1 = pAxisC Then
                    txt = "! " & txt    ' WARNING
                End If

            Case PMode.InnerCorner
                ' Each corner number 1 to 4 fixes the probe directions. For example, corner 1 with
                ' name1 A and name2 B gives "Probe -A, move back, probe -B, move back".
                Select Case InnerCornerSelect
                    Case 1
                        txt = "Probe -" & name1 & ", move back, probe -" & name2 & ", move back"
                    Case 2
                        txt = "Probe -" & name2 & ", move back, probe +" & name1 & ", move back"
                    Case 3
                        txt = "Probe +" & name1 & ", move back, probe +" & name2 & ", move back"
                    Case 4
                        txt = "Probe +" & name2 & ", move back, probe -" & name1 & ", move back"
                End Select
                ' If the probed axis is the same as the corner axis
                If pAxis1 = pAxis2 Then
                    txt = "! " & txt    ' WARNING
                End If
            Case PMode.OuterCorner
                ' The outer corner text also names the moves to P1 and P2 before each probe, with
                ' signs that depend on the corner number.
                Select Case OuterCornerSelect
                    Case 1
                        txt = "Move P1 in " & name1 & ", probe +" & name2 & " move back, move P2 in " & name2 & ", probe +" & name1 & ", move back"
                    Case 2
                        txt = "Move P2 in " & name2 & ", probe -" & name1 & " move back, move -P1 in " & name1 & ", probe +" & name2 & ", move back"
                    Case 3
                        txt = "Move -P1 in " & name1 & ", probe -" & name2 & " move back, move -P2 in " & name2 & ", probe -" & name1 & ", move back"
                    Case 4
                        txt = "Move -P2 in " & name2 & ", probe +" & name1 & " move back, move P1 in " & name1 & ", probe -" & name2 & ", move back"
                End Select
                ' If the probed axis is the same as the corner axis
                If pAxis1 = pAxis2 Then
                    txt = "! " & txt    ' WARNING
                End If

            Case PMode.RectInner
                txt = "Find center in " & name1 & ", find center in " & name2
                ' If the probed axis is the same as the corner axis
                If pAxis1 = pAxis2 Then
                    txt = "! " & txt    ' WARNING
                End If
            Case PMode.CircleInner
                ' The circle modes start with a quick pass on Axis2 before centring Axis1 and then
                ' Axis2 again.
                txt = "Quick find center in " & name2 & ", find center in " & name1 & ", find center in " & name2
                ' If the probed axis is the same as the corner axis
                If pAxis1 = pAxis2 Then
                    txt = "! " & txt    ' WARNING
                End If

            Case PMode.RectOuter
                txt = "Find outer center in " & name1 & ", find outer center in " & name2
                ' If the probed axis is the same as the corner axis
                If pAxis1 = pAxis2 Then
                    txt = "! " & txt    ' WARNING
                End If
            Case PMode.CircleOuter
                txt = "Quick find outer center in " & name2 & ", find outer center in " & name1 & ", find outer center in " & name2
                ' If the probed axis is the same as the corner axis
                If pAxis1 = pAxis2 Then
                    txt = "! " & txt    ' WARNING
                End If
        End Select

        ' The status field is rewritten on every call, including with an empty string.
        UC.Setfieldtext(True, txt, StatusFld)
    End Sub

#Region "ToolProbe"
    ''' <summary>
    ''' Starts StartProbeThreadFrame on a new thread and returns at once; the thread is neither kept
    ''' nor joined. Copying the caller's culture keeps number formatting and parsing on the worker
    ''' the same as on the calling thread.
    ''' </summary>
    Private Sub StartProbe()
        Dim probethread As New Threading.Thread(Sub() StartProbeThreadFrame())
        ' Keep the current culture
        probethread.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' Start background worker without parameters
        probethread.Start()
    End Sub

    ''' <summary>
    ''' Brackets a probe run. It records the safe-probe-mode LED and the radius-compensation state,
    ''' locks jogging, the GUI, probe radius and the plugin's keys, runs StartProbeThread, and then
    ''' undoes those steps in reverse. IsProbeRunning is set first and cleared only after the UI has
    ''' been restored.
    ''' </summary>
    Private Sub StartProbeThreadFrame()
        ' Set IsProbeRunning flag
        SetIsProbeRunning(True)
        DebugInfo("")
        DebugInfo("======== Probe thread started ========")

        Dim radiuscompensation As Boolean
        Dim safeprobemode As Boolean = UC.GetLED(_SafeProbeModeLED)
        ' radiuscompensation is the inverse of LED 262. Only when it is True does the end of the
        ' run turn probe radius back on, so a state that was off at the start stays off.
        radiuscompensation = Not UC.GetLED(262)
        DebugInfo("SafeProbeMode is " + IIf(safeprobemode, "ON", "OFF"))
        DebugInfo("ProbeRadiusComp is " + IIf(radiuscompensation, "ON", "OFF"))
        DebugInfo("ManualProbeMode is " + IIf(ManualProbeMode, "ON", "OFF"))

        ' Lock jogging
        UC.Disablejog(True)

        ' Disable GUI
        UC.DisableGUI(True)

        ' Disable probe radius compensation
        UC.Disableproberadius(True)

        ' Disable interactive keys
        KeysEnabled = False

        ' Only the probe call is inside Try, so an exception is logged through DebugTry and the
        ' unlock steps below still run. A message box is shown only when _debug is set.
        Try
            ' Probe
            StartProbeThread()
        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
            If _debug Then MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try

        ' Enable interactive keys
        KeysEnabled = True

        ' Radius compensation is disabled unconditionally at the start but restored only if it was
        ' active then.
        If radiuscompensation Then UC.Disableproberadius(False)
        If radiuscompensation Then DebugInfo("ProbeRadiusComp -> ON")

        ' Unlock jogging
        UC.Disablejog(False)

        ' Enable GUI
        UC.DisableGUI(False)

        ' Update our interface
        If safeprobemode Then
            UC.Callbutton(_SafeProbeModeOnButton)
            DebugInfo("SafeProbeMode -> ON")
        Else
            UC.Callbutton(_SafeProbeModeOffButton)
            DebugInfo("SafeProbeMode -> OFF")
        End If
        DebugInfo("======== Probe thread finished ========")
        DebugInfo("")

        ' Stop blinking "Start probe"
        UC.Switchbutton(True, False, StartProbeBtn)

        ' Reset IsProbeRunning flag
        SetIsProbeRunning(False)

        ' Refreshes the status line after the run, since the probe code may have changed the
        ' variables it reads.
        ShowSettings()
    End Sub

    ''' <summary>
    ''' Synchronous wrapper. It runs ToolProbeThreadFrame on a worker thread and blocks the calling
    ''' thread, polling IsAlive every 50 ms until the worker ends. ToolProbeResult is reset to False
    ''' before the start, so the call returns False unless the thread code sets it. An exception
    ''' caught in the frame leaves it at whatever value it held when the exception was thrown.
    ''' </summary>
    Private Function ToolProbe(ByVal EnableGage As Boolean) As Boolean
        ' Setup background probe thread
        Dim probethread As New Threading.Thread(Sub() ToolProbeThreadFrame(EnableGage))
        ' Keep the current culture
        probethread.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' Return value defaults to fail
        ToolProbeResult = False
        ' Start background worker without parameters
        probethread.Start()
        ' Wait for background thread to end
        Do While probethread.IsAlive
            ' Sleep the GUI loop so the background worker
            ' thread will run at full speed
            Threading.Thread.Sleep(50)
        Loop

        ' The result is read only after the worker has ended, so no value from an unfinished run
        ' is returned.
        Return ToolProbeResult
    End Function

    ''' <summary>
    ''' Same lock, run and restore sequence as StartProbeThreadFrame, with EnableGage passed on to
    ''' ToolProbeThread. Unlike that frame, it leaves StartProbeBtn untouched, so a tool probe
    ''' started from inside another run does not switch that button off.
    ''' </summary>
    Private Sub ToolProbeThreadFrame(ByVal EnableGage As Boolean)
        ' Set IsProbeRunning flag
        SetIsProbeRunning(True)
        DebugInfo("")
        DebugInfo("======== Tool probe thread started ========")

        Dim radiuscompensation As Boolean
        Dim safeprobemode As Boolean = UC.GetLED(_SafeProbeModeLED)
        radiuscompensation = Not UC.GetLED(262)
        DebugInfo("SafeProbeMode is " + IIf(safeprobemode, "ON", "OFF"))
        DebugInfo("ProbeRadiusComp is " + IIf(radiuscompensation, "ON", "OFF"))
        DebugInfo("ManualProbeMode is " + IIf(ManualProbeMode, "ON", "OFF"))

        ' Lock jogging
        UC.Disablejog(True)

        ' Disable GUI
        UC.DisableGUI(True)

        ' Disable probe radius compensation
        UC.Disableproberadius(True)

        ' Disable interactive keys
        KeysEnabled = False

        ' Any exception from ToolProbeThread is logged and swallowed here, so ToolProbe sees only
        ' the thread ending and returns the current ToolProbeResult.
        Try
            ' Probe
            ToolProbeThread(EnableGage)
        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
            If _debug Then MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try

        ' Enable interactive keys
        KeysEnabled = True

        ' As in the start-probe frame, probe radius is turned back on only if it was active when
        ' this thread began.
        If radiuscompensation Then UC.Disableproberadius(False)
        If radiuscompensation Then DebugInfo("ProbeRadiusComp -> ON")

        ' Unlock jogging
        UC.Disablejog(False)

        ' Enable GUI
        UC.DisableGUI(False)


        ' Update our interface
        If safeprobemode Then
            UC.Callbutton(_SafeProbeModeOnButton)
            DebugInfo("SafeProbeMode -> ON")
        Else
            UC.Callbutton(_SafeProbeModeOffButton)
            DebugInfo("SafeProbeMode -> OFF")
        End If
        DebugInfo("======== Tool probe thread finished ========")
        DebugInfo("")

        ' Reset IsProbeRunning flag
        SetIsProbeRunning(False)

        ' Refreshes the status text after the tool probe, as the start-probe frame does.
        ShowSettings()
    End Sub
#End Region


End Class
