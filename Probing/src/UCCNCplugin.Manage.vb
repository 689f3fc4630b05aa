' Runs the probing plugin's polling and button handling. ManageLoop polls the host in a fixed
' order: tab layers, LEDs, offsets, then edited fields. It compares each value read through UC
' with a cached Last* copy and acts only on a change. ManageButtons sends button presses to
' handlers and toggles, or to radio-style key groups. The key groups live in KeyGroups and are
' kept by the AddGroup/SetSelected family. KeysEnabled is shared state: the group code clears it
' while it switches buttons itself, which also decides whether presses are treated as user input.
' SplitLines and AppendToInternalLog feed _internal_log with timestamped, sequence-tagged entries.
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Globalization
Imports Plugininterface

Partial Public Class UCCNCplugin

#Region "Internal log"

    ''' <summary>
    ''' Logs each line of a multi-line message as its own entry, with header prefixed. Returns the
    ''' same lines joined, with the CRLF breaks kept. For example, "a" &amp; vbCrLf &amp; "b" with
    ''' header "&gt; " logs "&gt; a" and "&gt; b" and returns "&gt; a" &amp; vbCrLf &amp; "&gt; b".
    ''' </summary>
    Private Function SplitLines(header As String, str As String) As String
        ' A single trailing CRLF is removed first so it does not produce an empty last entry.
        If str.Length > 1 Then
            If Right(str, 2) = vbCrLf Then
                str = Left(str, str.Length - 2)
            End If
        End If
        Dim fp As Integer
        Dim retStr As String = ""
        fp = InStr(str, vbCrLf)
        While fp > 0
            AppendToInternalLog(header & Left(str, fp - 1))
            ' Left(str, fp + 1) includes the CRLF, so the returned text keeps its line breaks
            ' while the log entries do not.
            retStr &= header & Left(str, fp + 1)
            str = Mid(str, fp + 2)
            fp = InStr(str, vbCrLf)
        End While
        AppendToInternalLog(header & str)
        retStr &= header & str
        Return retStr
    End Function
    ''' <summary>
    ''' Stamps each entry to 1/10,000,000 s and adds a two-hex-digit counter for entries sharing a
    ''' stamp. Three entries within one tick get 00, 01, 02, which keeps their order readable.
    ''' </summary>
    Private Sub AppendToInternalLog(str As String)
        Dim dtstr = DateTime.Now.ToString("yyyyMMddHHmmssfffffff ")
        ' The counter restarts at 0 whenever the stamp differs from the previous entry's.
        ' atilLastDTStr must be updated after every add for this to work.
        If dtstr = atilLastDTStr Then
            atilCnt += 1
        Else
            atilCnt = 0
        End If
        ' X2 pads to at least two digits; a counter past 255 simply prints more digits.
        _internal_log.Add(dtstr & atilCnt.ToString("X2") & " " & str)
        atilLastDTStr = dtstr
    End Sub

#End Region

#Region "Main stuff"

    ''' <summary>
    ''' Gives every button, LED and field an ID from three separate counters, starting at BtnBase,
    ''' LEDBase and FldBase. The order of the statements fixes each ID, so inserting or reordering
    ''' an item shifts every ID after it.
    ''' </summary>
    Private Sub SetInterfaceIDs()
        Dim m = BtnBase
        Dim L = LEDBase
        Dim f = FldBase

        QuickJumpBtn = PostInc(m)
        ' Each *Base reserves a block instead of a single ID: 12 mode buttons and 4 inner-corner
        ' and 4 outer-corner selectors.
        ModeBtnBase = m : m += 12 : InnerCornerSelectBtnBase = m : m += 4 : OuterCornerSelectBtnBase = m : m += 4

        StartProbeBtn = PostInc(m)
        ' Axis1, Axis2 and AxisC reserve 6 button IDs each, and tool probe mode reserves 3.
        Axis1BtnBase = m : m += 6 : Axis2BtnBase = m : m += 6 : AxisCBtnBase = m : m += 6 : ToolProbeModeBtnBase = m : m += 3

        SetAsWpProbePosBtn = PostInc(m) : ProbeInWpProbePosBtn = PostInc(m) : GotoWpProbePosBtn = PostInc(m) : SetAsMobileProbePosBtn = PostInc(m) : SetAsFixedProbePosBtn = PostInc(m)
        GotoProbePosBtn = PostInc(m) : RefCurrentAsWpBtn = PostInc(m) : RefProbeAsWpBtn = PostInc(m) : ZeroProbedAxisBtn = PostInc(m) : ZeroOnAllOffsetsBtn = PostInc(m) : SingleProbeModeBtn = PostInc(m)
        EnableRetractBtn = PostInc(m) : PauseBeforeProbeBtn = PostInc(m) : ManualProbeModeBtn = PostInc(m) : InfoBtn = PostInc(m) : GotoRefBtn = PostInc(m) : Axis1CountGageBtn = PostInc(m) : Axis1CountDiaBtn = PostInc(m)
        Axis2CountGageBtn = PostInc(m) : Axis2CountDiaBtn = PostInc(m) : MobileProbePosAEnaBtn = PostInc(m) : MobileProbePosBEnaBtn = PostInc(m) : MobileProbePosCEnaBtn = PostInc(m)
        FixedProbePosAEnaBtn = PostInc(m) : FixedProbePosBEnaBtn = PostInc(m) : FixedProbePosCEnaBtn = PostInc(m) : SafeXPositiveBtn = PostInc(m) : SafeYPositiveBtn = PostInc(m) : SafeZPositiveBtn = PostInc(m)
        SaveMobileProbePosBtn = PostInc(m) : SaveWpReferencesBtn = PostInc(m) : OverrideProbeDiaBtn = PostInc(m) : LimitTraverseSpeedBtn = PostInc(m) : SeparateSettingsPerModeBtn = PostInc(m)

        ' BlowModeBtnBase and BlowTypeBtnBase record where the blow button runs start, so those
        ' runs can be addressed as groups.
        BlowModeBtnBase = m
        BlowOffBtn = PostInc(m) : BlowM7Btn = PostInc(m) : BlowM8Btn = PostInc(m) : BlowPortPinBtn = PostInc(m) : BlowActiveLowBtn = PostInc(m)
        BlowTypeBtnBase = m
        BlowToolProbesBtn = PostInc(m) : BlowAllProbesBtn = PostInc(m)

        BlowerBtn = PostInc(m) : SaveProbeSettingsBtn = PostInc(m)
        ' LastBtn is one below the counter after the final assignment, i.e. the highest button ID
        ' handed out.
        LastBtn = m - 1

        ProbeErrorLED = PostInc(L) : ProbePausedLED = PostInc(L) : Axis1DisableLED = PostInc(L) : Axis2DisableLED = PostInc(L) : AxisCDisableLED = PostInc(L) : TouchProbeWpCoordsSavedLED = PostInc(L) : MobileProbeCoordsSavedLED = PostInc(L)
        FixedProbeCoordsSavedLED = PostInc(L) : MobileWpReferencedLED = PostInc(L) : FixedWpReferencedLED = PostInc(L) : ProbeInProgressLED = PostInc(L)
        LastLED = L - 1

        StatusFld = PostInc(f) : Axis1PFld = PostInc(f) : Axis2PFld = PostInc(f) : Axis3CFld = PostInc(f) : GageHeightFld = PostInc(f) : ProbeDiameterFld = PostInc(f)
        FineDistanceFld = PostInc(f) : RetractFld = PostInc(f) : SafeXYZFld = PostInc(f) : FastFeedFld = PostInc(f) : FineFeedFld = PostInc(f) : ResultsPos1PFld = PostInc(f) : ResultsPos1NFld = PostInc(f)
        ResultsSize1Fld = PostInc(f) : ResultsCenter1Fld = PostInc(f) : ResultsAngleFld = PostInc(f) : ResultsPos2PFld = PostInc(f) : ResultsPos2NFld = PostInc(f) : ResultsSize2Fld = PostInc(f) : ResultsCenter2Fld = PostInc(f)
        ' The mobile and fixed probe position fields take 6 consecutive IDs each.
        MobileProbePosFldBase = f : f += 6 : FixedProbePosFldBase = f : f += 6
        SafeXFld = PostInc(f) : SafeYFld = PostInc(f) : SafeZFld = PostInc(f) : SafeXYZLabelFld = PostInc(f) : OverrideProbeDiaFld = PostInc(f) : TraverseSpeedLimitFld = PostInc(f)
        BlowPortFld = PostInc(f) : BlowPinFld = PostInc(f) : BlowTimeFld = PostInc(f)
        LastFld = f - 1
    End Sub
#End Region

#Region "Manage"
    ''' <summary>
    ''' The order matters: modal changes and tool changes are handled in ManageFieldChanges after
    ''' the LED and offset refreshes of the same pass.
    ''' </summary>
    Private Sub ManageLoop()
        ManageTabs()
        ManageLEDs()
        ManageOffsets()
        ManageFieldChanges()
    End Sub
#Region "Manage tabs"
    ''' <summary>
    ''' Brings the probe tab forward while paused, and opens a mode-specific sub-layer when the tab
    ''' becomes active. Only the four listed screenset names are handled; any other screenset leaves
    ''' the layers alone.
    ''' </summary>
    Private Sub ManageTabs()
        Try
            Dim IsProbeTabActive As Boolean = UC.GetLED(187)
            ' While a probe is paused with the tab hidden, the tab is forced open. The flag is
            ' then set to True locally so the sub-layer logic below runs in the same pass.
            If Paused And Not IsProbeTabActive Then
                Select Case ScreensetName.ToUpper
                    Case "DEFAULTSCREENSET", "DEFAULTSCREENSETW"
                        UC.selectlayer(True, 5)
                        UC.selectlayer(True, TabBase)
                        IsProbeTabActive = True
                    Case "DEFAULT2019", "DEFAULT2019W"
                        UC.selectlayer(True, TabBase)
                        IsProbeTabActive = True
                End Select
            End If

            ' Sub-layers are chosen only on the change to active, not on every poll. This keeps
            ' the user free to switch layers while the tab stays open.
            If LastProbeTabLED <> IsProbeTabActive Then
                LastProbeTabLED = IsProbeTabActive
                If LastProbeTabLED Then
                    Select Case ScreensetName.ToUpper
                        Case "DEFAULTSCREENSET", "DEFAULTSCREENSETW"
                            ' The ProbeMode ranges differ between the two screenset families. The
                            ' older one uses three sub-layers (27, 28, 29) and the 2019 family
                            ' uses two (27, 28). Each is skipped when the LED checked beside it is
                            ' already on.
                            Select Case ProbeMode
                                Case 1, 2, 3
                                    If UC.GetLED(_MistM8OnDelayField) Then Exit Select
                                    UC.selectlayer(True, 27)
                                Case 4, 5, 6, 7
                                    If UC.GetLED(189) Then Exit Select
                                    UC.selectlayer(True, 28)
                                Case 8, 9, 10, 11
                                    If UC.GetLED(190) Then Exit Select
                                    UC.selectlayer(True, 29)
                                Case Else
                            End Select
                        Case "DEFAULT2019", "DEFAULT2019W"
                            Select Case ProbeMode
                                Case 1, 2, 3, 4, 5
                                    If UC.GetLED(_MistM8OnDelayField) Then Exit Select
                                    UC.selectlayer(True, 27)
                                Case 6, 7, 8, 9, 10, 11
                                    If Not UC.GetLED(189) Then UC.selectlayer(True, 28)
                                Case Else
                            End Select
                    End Select
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed so one failed host call does not stop the
            ' polling loop.
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "Manage LEDs"
    ''' <summary>
    ''' Acts on changes of the host's probing and machine-coordinates LEDs, and blinks the pause
    ''' text in the status field.
    ''' </summary>
    Private Sub ManageLEDs()
        Dim newprobing = UC.GetLED(_ProbingLED)
        Dim newmachinecoords = UC.GetLED(_MachineCoordsLED)
        If newmachinecoords <> LastMachLED Then
            LastMachLED = newmachinecoords
            Results.Update()
        End If
        ' On a change of the probing LED: the error LED is cleared when probing starts. When
        ' probing ends, the error LED is set from the inverse of the probed-OK LED.
        If newprobing <> LastProbing Then
            LastProbing = newprobing
            If newprobing Then
                UC.SetLED(False, ProbeErrorLED)
            Else
                UC.SetLED(Not UC.GetLED(_ProbedOKLED), ProbeErrorLED)
            End If
        End If
        ' The counter advances once per call. The text appears at 5 and is cleared at 17, then the
        ' count restarts. In each 17-call cycle the text shows for 12 calls and is blank for 5.
        ' The counter is not reset when the pause ends, so the next pause starts mid-cycle.
        If IsProbeRunning And Paused Then
            PauseTextFlashCnt += 1
            If PauseTextFlashCnt = 5 Then
                UC.Setfieldtext(True, PauseText, StatusFld)
            ElseIf PauseTextFlashCnt = 17 Then
                UC.Setfieldtext(True, "", StatusFld)
                PauseTextFlashCnt = 0
            End If
        End If
    End Sub
#End Region

#Region "Manage offsets"
    ''' <summary>
    ''' Collects 43 offset values into one snapshot and refreshes Results once if any of them
    ''' changed. LastOffsets must hold at least 43 entries.
    ''' </summary>
    Private Sub ManageOffsets()
        Dim newoffsets(42) As Double
        Dim changed = False
        ' Indices 0–35 come from the 36 consecutive work-offset fields, 36–41 from the six G92
        ' offset fields, and 42 from the tool Z offset.
        For i = 0 To 35
            newoffsets(i) = UC.Getfielddouble(True, _WorkOffsetFields + i)
        Next
        For i = 0 To 5
            newoffsets(36 + i) = UC.Getfielddouble(True, _G92OffsetFields + i)
        Next
        newoffsets(42) = UC.Getfielddouble(True, _ToolOffsetZField)
        For i = 0 To 42
            ' The comparison is exact, and LastOffsets is updated entry by entry so the next pass
            ' compares against the values just read.
            If newoffsets(i) <> LastOffsets(i) Then
                changed = True
                LastOffsets(i) = newoffsets(i)
            End If
        Next
        If changed Then
            Results.Update()
        End If
    End Sub
#End Region

#Region "Manage fields"
    ''' <summary>
    ''' Polls host and plugin fields and acts on changes of modals, active tool, safe heights,
    ''' diameter override, traverse limit, blow port/pin and blow time.
    ''' </summary>
    Private Sub ManageFieldChanges()
        Dim IsSnippetRunning As Boolean
        Dim str = UC.Getfield(True, _ActiveModalsField)
        IsSnippetRunning = UC.GetLED(_CyclestartLED)

        ' Modal changes are ignored while the cycle-start LED is on or while keys are disabled.
        ' LastModalsText is not updated then, so the change is still caught once both conditions
        ' clear.
        If Not IsSnippetRunning And KeysEnabled AndAlso str <> LastModalsText Then
            LastModalsText = str : ModalsChanged()
        End If
        Dim newtoolnumber = UC.Getfieldint(True, _ActiveToolNumber)
        If LastTool <> newtoolnumber Then
            LastTool = newtoolnumber
            ToolChanged(newtoolnumber)
        End If

        Dim changed = False
        ' Each safe field is read twice: once to compare and once to store. Any change re-runs
        ' ShowPlaneData so the combined safe field follows the current plane.
        If UC.Getfielddouble(True, SafeZFld) <> pSafeZ Then pSafeZ = UC.Getfielddouble(True, SafeZFld) : changed = True
        If UC.Getfielddouble(True, SafeYFld) <> pSafeY Then pSafeY = UC.Getfielddouble(True, SafeYFld) : changed = True
        If UC.Getfielddouble(True, SafeXFld) <> pSafeX Then pSafeX = UC.Getfielddouble(True, SafeXFld) : changed = True
        If changed Then
            ShowPlaneData(LastModals.Plane)
            DebugInfo("FieldChanged: 'SafeX, SafeY, SafeZ'")
        End If

        Dim newproboverride = UC.Getfielddouble(True, OverrideProbeDiaFld)
        ' A new override value re-runs ToolChanged, which only uses the override when
        ' OverrideProbeDia is on.
        If ProbeDiameterOvr <> newproboverride Then
            ProbeDiameterOvr = newproboverride
            ToolChanged(newtoolnumber)
        End If

        Dim newtraversespeedlimit = UC.Getfielddouble(True, TraverseSpeedLimitFld)
        If TraverseSpeedLimit <> newtraversespeedlimit Then
            TraverseSpeedLimit = newtraversespeedlimit
        End If

        Dim newport = UC.Getfieldint(True, BlowPortFld)
        Dim newpin = UC.Getfieldint(True, BlowPinFld)
        ' Editing the port or pin while blow mode 4 is active drops the mode back to 1 via its key
        ' group. Mode 4 must then be reselected to use the new port and pin.
        If newport <> BlowPort Or newpin <> BlowPin Then
            BlowPort = newport
            BlowPin = newpin
            If BlowMode = 4 Then
                BlowMode = 1
                SetSelected("BlowMode", BlowMode)
            End If
        End If

        Dim newblowtime = UC.Getfielddouble(True, BlowTimeFld)
        If newblowtime <> BlowTime Then
            BlowTime = newblowtime
        End If
    End Sub
    ''' <summary>
    ''' Builds a fresh Modals snapshot and refreshes the plane-dependent display only when the plane
    ''' differs. LastModals is replaced in every case.
    ''' </summary>
    Private Sub ModalsChanged()
        Dim newmodals As New Modals(Me)
        With newmodals
            If .Plane <> LastModals.Plane Then
                DebugInfo("Plane: " & LastModals.PlaneStr & " -> " & .PlaneStr)
                ShowPlaneData(.Plane)
            End If
        End With
        LastModals = newmodals
    End Sub
    ''' <summary>
    ''' Writes the probe diameter field. It uses the override field when OverrideProbeDia is set,
    ''' otherwise the tool table entry for tools 1–96. Tool 0 or a number above 96 writes 0.
    ''' </summary>
    Private Sub ToolChanged(newtoolnumber As Integer)
        Dim dia As Double = 0
        If OverrideProbeDia Then
            dia = UC.Getfielddouble(True, OverrideProbeDiaFld)
            DebugInfo("Tool diameter override: " & dia.ToString("F6"))
        Else
            Dim TTdata = UC.Gettooltabledata()
            If newtoolnumber > 0 And newtoolnumber <= 96 Then
                dia = TTdata(newtoolnumber).Dia
                DebugInfo("Tool changed to T" & newtoolnumber.ToString & ", diameter in table: " & dia.ToString("F6"))
            End If
        End If
        UC.Setfield(True, dia, ProbeDiameterFld)
    End Sub
    Private Sub FieldChanged(labelnumber As Integer, text As String)
    End Sub
#End Region

#Region "Misc functions"
    ''' <summary>
    ''' Shows the safe height for the active plane and selects the matching tool axis. Plane 0, 1
    ''' and 2 map through "ZYX" to Z, Y and X.
    ''' </summary>
    Private Sub ShowPlaneData(plane As Integer)
        Dim s = "ZYX"
        ' For example, plane 1 gives Mid("ZYX", 2, 1) = "Y", so the label reads "Safe Y" and the Y
        ' safe field is copied into the combined field.
        UC.Setfieldtext(True, "Safe " & Mid(s, plane + 1, 1), SafeXYZLabelFld)
        Select Case plane
            Case 0
                pSafeXYZ = UC.Getfielddouble(True, SafeZFld)
            Case 1
                pSafeXYZ = UC.Getfielddouble(True, SafeYFld)
            Case 2
                pSafeXYZ = UC.Getfielddouble(True, SafeXFld)
        End Select
        UC.Setfield(True, pSafeXYZ, SafeXYZFld)
        ' ToolAxis is 3 - plane, so plane 0 gives 3 and plane 2 gives 1. In probe mode 1 this
        ' value is used as the 1-based button index in the "Axis1" group.
        ToolAxis = 3 - plane
        If ProbeMode = 1 Then SetSelected("Axis1", ToolAxis)
    End Sub

#End Region

#End Region

#Region "Key handling"
#Region "ManageButtons"
    ''' <summary>
    ''' Handles a button press. It runs toggles and actions directly and sends every other button to
    ''' the radio-group logic in SetSelected.
    ''' </summary>
    Private Sub ManageButtons(ByVal Buttonnumber As Integer)
        ' With keys disabled, only two things get through: Start can clear a pause, and info mode
        ' can report on the pressed button. Everything else is dropped.
        If Not KeysEnabled Then
            If Buttonnumber = StartProbeBtn And Paused Then Paused = False
            If InfoMode Then GetButtonInfo(Buttonnumber) : Exit Sub
            Exit Sub
        End If
        ' No button acts while a fill dialog is shown, the GUI is disabled, or a probe is running.
        If Not IsAllowed() Then Exit Sub
        Select Case Buttonnumber
            Case 0 : If _debug Then
                    Select Case ScreensetName.ToUpper
                        Case "DEFAULTSCREENSET", "DEFAULTSCREENSETW"
                            UC.selectlayer(True, 5)
                            UC.selectlayer(True, TabBase)
                        Case "DEFAULT2019", "DEFAULT2019W"
                            UC.selectlayer(True, TabBase)
                        Case Else
                    End Select
                End If
            Case QuickJumpBtn
                SetSelected(ModeBtnBase)
                Select Case ScreensetName.ToUpper
                    Case "DEFAULTSCREENSET", "DEFAULTSCREENSETW"
                        UC.selectlayer(True, 5)
                        UC.selectlayer(True, TabBase)
                        UC.selectlayer(True, 27)
                    Case "DEFAULT2019", "DEFAULT2019W"
                        UC.selectlayer(True, TabBase)
                        UC.selectlayer(True, 27)
                    Case Else
                End Select
            Case _ApplySettingsBtn, _SaveSettingsBtn
                ' The wait runs on its own STA thread with the caller's culture, so the polling
                ' loop is not blocked and number formats stay the same.
                Dim thr As New Thread(Sub() ApplyOrSaveThread(Buttonnumber))
                thr.CurrentCulture = CultureInfo.CurrentCulture
                thr.SetApartmentState(ApartmentState.STA)
                thr.Start()
            Case SaveProbeSettingsBtn
                SaveSettings() : DebugInfoStat("Probe settings saved")
            Case BlowerBtn
                StartBlower()
            Case GotoRefBtn
                GotoRef()
            Case SetAsWpProbePosBtn, ProbeInWpProbePosBtn, GotoWpProbePosBtn
                TouchProbeButtons(Buttonnumber)
            Case SetAsMobileProbePosBtn, SetAsFixedProbePosBtn, GotoProbePosBtn, RefCurrentAsWpBtn, RefProbeAsWpBtn
                MobileAndFixedProbeButtons(Buttonnumber)

            Case ZeroProbedAxisBtn, ZeroOnAllOffsetsBtn, SingleProbeModeBtn, EnableRetractBtn, PauseBeforeProbeBtn, ManualProbeModeBtn, InfoBtn
                ' Toggle buttons invert their current host state. The plugin variable and the
                ' button are then set to that new state.
                Dim newstate = Not UC.Getbuttonstate(Buttonnumber)
                Select Case Buttonnumber
                    Case ZeroProbedAxisBtn : ZeroProbedAxis = newstate
                    Case ZeroOnAllOffsetsBtn : ZeroOnAllOffsets = newstate
                    Case SingleProbeModeBtn : SingleProbeMode = newstate
                    Case EnableRetractBtn : EnableRetract = newstate
                    Case PauseBeforeProbeBtn : PauseBeforeProbe = newstate
                    Case ManualProbeModeBtn : ManualProbeMode = newstate
                    Case InfoBtn
                        ' When the plugin's own info handling is enabled: with the reset LED on,
                        ' turning info on disables keys, so later presses go to GetButtonInfo.
                        ' With reset off, the button stays off and InfoButton runs instead.
                        If _myinfoenabled Then
                            If UC.GetLED(_ResetLED) Then
                                If newstate Then KeysEnabled = False
                            Else : newstate = False : InfoButton() : End If
                            InfoMode = newstate
                        Else : newstate = False : ShowInfo() : End If

                End Select
                UC.Switchbutton(True, newstate, Buttonnumber)

            Case Axis1CountGageBtn, Axis1CountDiaBtn, Axis2CountGageBtn, Axis2CountDiaBtn
                Dim newstate = Not UC.Getbuttonstate(Buttonnumber)
                UC.Switchbutton(True, newstate, Buttonnumber)
                Select Case Buttonnumber
                    Case Axis1CountGageBtn : Axis1CountGage = newstate
                    Case Axis1CountDiaBtn : Axis1CountDia = newstate
                    Case Axis2CountGageBtn : Axis2CountGage = newstate
                    Case Axis2CountDiaBtn : Axis2CountDia = newstate
                End Select
            Case SafeXPositiveBtn, SafeYPositiveBtn, SafeZPositiveBtn
                Dim newstate = Not UC.Getbuttonstate(Buttonnumber)
                Select Case Buttonnumber
                    Case SafeXPositiveBtn : SafeXPositive = newstate
                    Case SafeYPositiveBtn : SafeYPositive = newstate
                    Case SafeZPositiveBtn : SafeZPositive = newstate
                End Select
                UC.Switchbutton(True, newstate, Buttonnumber)
            Case SaveMobileProbePosBtn, SaveWpReferencesBtn, OverrideProbeDiaBtn, LimitTraverseSpeedBtn, SeparateSettingsPerModeBtn
                Dim newstate = Not UC.Getbuttonstate(Buttonnumber)
                Select Case Buttonnumber
                    Case SaveMobileProbePosBtn : SaveMobileProbePos = newstate
                    Case SaveWpReferencesBtn : SaveWpReferences = newstate
                    ' Re-applies the current tool so the diameter field switches at once between
                    ' the override and the tool table value.
                    Case OverrideProbeDiaBtn : OverrideProbeDia = newstate : ToolChanged(LastTool)
                    Case LimitTraverseSpeedBtn : LimitTraverseSpeed = newstate
                    Case SeparateSettingsPerModeBtn
                        ' Current field values are pulled into the settings class before the flag
                        ' flips, then reloaded under the new layout. Reversing this order would
                        ' lose unsaved edits.
                        VarsFromFields() : SettingsToClass()
                        SeparateSettingsPerMode = newstate
                        SettingsFromClass() : VarsToFields()
                End Select
                UC.Switchbutton(True, newstate, Buttonnumber)

            Case BlowActiveLowBtn
                Dim newstate = Not UC.Getbuttonstate(Buttonnumber)
                Select Case Buttonnumber
                    ' In blow mode 4 the output is driven off again so the new polarity takes
                    ' effect immediately.
                    Case BlowActiveLowBtn : BlowActiveLow = newstate : If BlowMode = 4 Then SetBlowerOutput(False)
                End Select
                UC.Switchbutton(True, newstate, Buttonnumber)

            Case MobileProbePosAEnaBtn, MobileProbePosBEnaBtn, MobileProbePosCEnaBtn, FixedProbePosAEnaBtn, FixedProbePosBEnaBtn, FixedProbePosCEnaBtn
                MobileAndFixedProbeButtons(Buttonnumber)

            Case StartProbeBtn
                StartProbe()
            Case Else
                ' Buttons not matched above are treated as members of a key group; a button in no
                ' group does nothing.
                SetSelected(Buttonnumber)
        End Select
    End Sub

    ''' <summary>
    ''' Polls every 5 ms until the host shows the button pressed and then released, and only then
    ''' reloads MSettings. This lets the host finish its own apply or save first.
    ''' </summary>
    Private Sub ApplyOrSaveThread(ByVal buttonnumber As Integer)
        While Not UC.Getbuttonstate(buttonnumber)
            Thread.Sleep(5)
        End While
        While UC.Getbuttonstate(buttonnumber)
            Thread.Sleep(5)
        End While
        MSettings.Load()
    End Sub

    Private Sub FixtureChangedEvent(fixturenumber As Integer)
        DebugInfo("Fixture changed to G" & fixturenumber.ToString)
        FixtureNo = fixturenumber - _CyclestartLED + 1
        Results.Update()
    End Sub

    Private Function IsAllowed() As Boolean
        ' True only when no fill dialog is shown, the GUI is enabled and no probe is running.
        Return Not (UC.Isfillshown Or UC.IsGUIdisabled() Or IsProbeRunning)
    End Function

#End Region

#Region "ManageFields"
    Private Sub ManageFields(ByVal labelnumber As Integer)
    End Sub
#End Region

#Region "keygroups"
    ''' <summary>
    ''' Expands a run of consecutive IDs into the comma list the other overload parses. For example,
    ''' ("Mode", 100, 3) gives "Mode,100,101,102". With count 0 there is no button entry, and
    ''' reading grpdata(1) throws; the handler logs it.
    ''' </summary>
    Private Sub AddGroup(grp As String, start As Integer, count As Integer)
        Dim s As String = grp
        For i As Integer = 1 To count
            s &= "," & (start + i - 1).ToString
        Next
        AddGroup(s)
    End Sub

    ''' <summary>
    ''' Registers a radio group from "name,btn,btn,…". The first button is selected by default. If
    ''' any listed button is already on in the host, the last such one is selected instead.
    ''' </summary>
    Private Sub AddGroup(grp As String)
        Try
            Dim grpdata() As String = grp.Split(","c)
            Dim akeygroup As New cKeyGroup
            Dim lastsel As Integer = Convert.ToInt32(grpdata(1))
            akeygroup.Buttons = New List(Of Integer)
            ' KeysEnabled is cleared while setting up so SetSelected skips its IsAllowed and
            ' disabled-group checks during construction.
            KeysEnabled = False
            For t = 0 To UBound(grpdata)
                If t = 0 Then
                    ' Names are stored trimmed and upper-cased. Every lookup below upper-cases its
                    ' argument, which makes group names case-insensitive.
                    akeygroup.Name = grpdata(t).Trim.ToUpper()
                    akeygroup.Selected = 0
                Else
                    Dim state As Integer = Convert.ToInt32(grpdata(t))
                    akeygroup.Buttons.Add(state)
                    If UC.Getbuttonstate(state) Then lastsel = state
                End If
            Next
            KeyGroups.Add(akeygroup)
            SetSelected(lastsel)
            KeysEnabled = True
        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' A DisableLED of 0 means the group has no LED; EnableGroup and DisableGroup then only change
    ''' the flag.
    ''' </summary>
    Private Sub SetGroupDisableLED(setgroup As String, LED As Integer)
        For Each grp In KeyGroups
            If grp.Name = setgroup.ToUpper() Then grp.DisableLED = LED
        Next
    End Sub

    Private Sub EnableGroup(setgroup As String)
        For Each grp In KeyGroups
            If grp.Name = setgroup.ToUpper() Then
                If grp.DisableLED <> 0 Then
                    UC.SetLED(False, grp.DisableLED)
                End If
                grp.Disabled = False
            End If
        Next
    End Sub

    Private Sub DisableGroup(setgroup As String)
        For Each grp In KeyGroups
            If grp.Name = setgroup.ToUpper() Then
                If grp.DisableLED <> 0 Then
                    UC.SetLED(True, grp.DisableLED)
                End If
                grp.Disabled = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False for a name that matches no group, the same as for a disabled group.
    ''' </summary>
    Private Function IsGroupEnabled(setgroup As String) As Boolean
        For Each grp In KeyGroups
            If grp.Name = setgroup.ToUpper() Then
                Return Not grp.Disabled
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Selects by 1-based position in the named group. For example, 2 picks the second listed
    ''' button. A value of 0 turns every button off, records the last one that was on in
    ''' OldSelected, and sets Selected to 0.
    ''' </summary>
    Private Sub SetSelected(setgroup As String, newselected As Integer)
        For Each grp In KeyGroups
            If grp.Name = setgroup.ToUpper() Then
                ' Keys are disabled around the change so the inner SetSelected bypasses the
                ' allowed and disabled checks. KeysEnabled ends up True afterward even if it was
                ' False before the call.
                KeysEnabled = False
                If newselected = 0 Then
                    grp.OldSelected = -1
                    For Each state In grp.Buttons
                        If UC.Getbuttonstate(state) Then UC.Switchbutton(True, False, state) : grp.OldSelected = state
                    Next
                    grp.Selected = 0
                Else : SetSelected(grp.Buttons(newselected - 1))
                End If
                KeysEnabled = True
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Radio behaviour for the first group containing the button. The pressed button is turned on,
    ''' every other button is turned off, Selected becomes its 1-based position, and SelectedChanged
    ''' is told.
    ''' </summary>
    Private Sub SetSelected(ByVal Buttonnumber As Integer)
        Try
            Dim foundbutton As Boolean = False
            Dim indx = 0
            For Each grp In KeyGroups
                For Each button In grp.Buttons
                    If button = Buttonnumber Then foundbutton = True : Exit For
                Next
                If foundbutton Then
                    ' These checks apply only when keys are enabled, i.e. for user presses.
                    ' Internal calls made with keys disabled still switch a disabled group.
                    If KeysEnabled AndAlso Not IsAllowed() Then Exit For
                    If KeysEnabled And grp.Disabled Then Exit For
                    ' OldSelected ends as the last other button that was on, or -1 if none. For
                    ' example, buttons {200, 201, 202} with 200 on, pressing 202: 200 is switched
                    ' off, OldSelected is 200 and Selected is 3.
                    grp.OldSelected = -1
                    For Each state In grp.Buttons
                        indx += 1
                        If state = Buttonnumber Then
                            If UC.Getbuttonstate(state) = False Then UC.Switchbutton(True, True, state)
                            grp.Selected = indx
                        ElseIf UC.Getbuttonstate(state) Then
                            UC.Switchbutton(True, False, state)
                            grp.OldSelected = state
                        End If
                    Next
                    SelectedChanged(grp)
                    Exit For
                End If
            Next
        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns -1 for an unknown group, 0 when nothing is selected, otherwise the 1-based position
    ''' of the selected button.
    ''' </summary>
    Private Function GetSelected(groupname As String) As Integer
        Dim res As Integer = -1
        For Each grp In KeyGroups
            If grp.Name = groupname.ToUpper Then
                res = grp.Selected
                Exit For
            End If
        Next
        Return res
    End Function
#End Region
#End Region

End Class
