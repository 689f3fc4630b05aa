' Sets up, resets, loads and saves the probing plugin's settings. InitAndLoad checks the host
' version, builds the helper objects, the 12 ProbeSettings in PSet and the named button groups,
' then hands over to ResetProbingPlugin. ResetProbingPlugin pauses the background loop, applies
' SetParametersToDefault and then LoadParameters, limits axis moves by machine settings and
' refreshes the selections and probe positions. LoadParameters and SaveSettings mirror each other:
' each stored key holds comma-separated fields in a fixed order, so a field added to one must be
' added at the same position in the other.
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms

Partial Public Class UCCNCplugin


    'Interface variables


    Private Sub InitAndLoad()
        ' Stays 0 if the version text does not parse, which makes the MinimumVersion check below
        ' fail.
        Dim ver As Double
        Dim tmp As String

        ' Sets LoopStop and then polls LoopWorking every 10 ms, so LoopWorking has to be cleared
        ' by another thread or this call never returns.
        LoopStop = True
        While LoopWorking : Thread.Sleep(10) : End While '=> block the thread

        ' A failure while reading or parsing the host version ends initialisation here, as a
        ' too-old version does. ResetProbingPlugin then never runs, so LoopStop stays True and
        ' nothing below is built.
        Try

            tmp = UC.Getfield(True, _SoftwareVersion)
            ' Skips the first 18 characters of the trimmed field, so only the text from position
            ' 19 on is parsed as the number.
            tmp = Mid(Trim(tmp), 19)
            ' When parsing fails, ver stays 0 and the version check below rejects the host. The
            ' version is written with a '.' whatever the culture.
            Double.TryParse(tmp, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, ver)

            '------------------------------Require specific version------------------------------'
            If ver < MinimumVersion Then
                ' Both lines go out through DebugInfoStat in this order, and the sub returns
                ' before any interface IDs, settings objects or button groups are set up.
                DebugInfoStat("*** requires UCCNC " & MinimumVersion.ToString & " or later")
                DebugInfoStat("*** This version of probing plugin")
                Exit Sub
            End If

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
            ' Logs the message and stack trace before showing the dialog, so the details stay
            ' available after the dialog is closed.
            MsgBox("Probe (InitAndLoad): " & ex.Message)
            Exit Sub
        End Try

        ' SetIsProbeRunning(True) stays in effect through the rest of setup. ResetProbingPlugin
        ' clears it as its last step.
        SetInterfaceIDs()
        SetIsProbeRunning(True)

        ' The empty string is the default when the key is missing.
        ScreensetName = UC.Readkey("Screensetsettings", "mainscreenfilename", "")
        InfoFile = Application.StartupPath & "\Documentation\Probe_help.mht"

        'Load external settings
        MSettings = New MachineSettings(Me)
        ' MSettings has to be built first because Results takes its decimal count from it.
        ' ResetProbingPlugin also reads MSettings(4) to MSettings(6) later.
        Results.Decimals = MSettings.DisplayDecimals
        Results.Clear()

        LastModals = New Modals(Me)
        ' FixtureNo is copied from LastModals before Parse("") runs on it.
        FixtureNo = LastModals.Fixture
        LastModals.Parse("")

        Inform = New InfoForm(Me)
        ' Uses the help file path built from the application startup folder a few lines above.
        Inform.SetInfo(InfoFile)

        ProbeRWS = New ReadWriteSettings(Me)
        ' The section is set before PSet is filled and before ResetProbingPlugin calls
        ' LoadParameters, so all reads and writes in this file go through ProbeRWS with the
        ' "Probing" section already chosen.
        ProbeRWS.SetSection("Probing")

        ' PSet must already hold at least 12 slots, one per PMode value 0 to 11. This count
        ' matches General plus the 11-button "Mode" group and the 0 To 11 loops in the default,
        ' load and save code.
        For n As Integer = 0 To 11
            ' Each slot gets the PMode value equal to its index, so PSet(0) holds mode 0 and
            ' PSet(11) holds mode 11.
            PSet(n) = New ProbeSettings(Me, CType(n, PMode))
        Next

        ' Each coordinate set is paired with its saved-state LED before ResetProbingPlugin shows
        ' the probe positions.
        TouchProbeWpCoords.LED = TouchProbeWpCoordsSavedLED
        MobileProbeCoords.LED = MobileProbeCoordsSavedLED
        FixedProbeCoords.LED = FixedProbeCoordsSavedLED

        'Define interface button groups to simplify the processing
        AddGroup("Mode", ModeBtnBase, 11)
        ' SetSelected and SetGroupDisableLED find groups by these exact names, so renaming a group
        ' here also means changing every call that names it. The three axis groups get disable
        ' LEDs and are not passed to SetSelected in ResetProbingPlugin.
        AddGroup("ToolProbeMode", ToolProbeModeBtnBase, 3)
        AddGroup("InnerCorner", InnerCornerSelectBtnBase, 4)
        AddGroup("OuterCorner", OuterCornerSelectBtnBase, 4)
        AddGroup("Axis1", Axis1BtnBase, 6)
        AddGroup("Axis2", Axis2BtnBase, 6)
        AddGroup("AxisC", AxisCBtnBase, 6)
        AddGroup("BlowMode", BlowModeBtnBase, 4)
        AddGroup("BlowType", BlowTypeBtnBase, 2)

        SetGroupDisableLED("Axis1", Axis1DisableLED)
        SetGroupDisableLED("Axis2", Axis2DisableLED)
        SetGroupDisableLED("AxisC", AxisCDisableLED)

        MaxFixtureNo = 6

        ' Runs last, because it needs PSet, ProbeRWS, MSettings and all the groups above to exist.
        ResetProbingPlugin()
    End Sub

    ''' <summary>
    ''' Also usable after startup to bring everything back to the stored settings. It clears
    ''' PluginEnabled and sets LoopStop while it works, and re-enables both only at the end.
    ''' </summary>
    Private Sub ResetProbingPlugin()

        SetIsProbeRunning(True)
        LoopStop = True
        While LoopWorking : Thread.Sleep(10) : End While '=> block the thread

        PluginEnabled = False

        ' Defaults come first, so a key that LoadParameters cannot find keeps its default value.
        SetParametersToDefault()
        LoadParameters()

        'Use MSettings values
        For n As Integer = 4 To 6
            ' For axes 4 to 6 a move flag stays True only if the loaded flag and MSettings(n) are
            ' both True. For example, Move(5) = True with MSettings(5) = False gives False. Axes 1
            ' to 3 keep their loaded flags.
            TouchProbeWpCoords.Move(n) = TouchProbeWpCoords.Move(n) And MSettings(n)
            MobileProbeCoords.Move(n) = MobileProbeCoords.Move(n) And MSettings(n)
            FixedProbeCoords.Move(n) = FixedProbeCoords.Move(n) And MSettings(n)
        Next

        ' Runs after loading and the axis trim, and before the groups are selected, so the
        ' interface shows the final values.
        VarsToFields()

        ' Blower mode 4 needs a valid port and pin. If the pair is valid, the output is switched
        ' off. If not, the mode drops back to 1, the default, before BlowMode is selected below.
        If BlowMode = 4 Then
            If UC.IsValidPortPin(BlowPort, BlowPin, True) Then
                SetBlowerOutput(False)
            Else
                BlowMode = 1
            End If
        End If

        SetSelected("Mode", ProbeMode)
        SetSelected("ToolProbeMode", ToolProbeMode)
        SetSelected("InnerCorner", InnerCornerSelect)
        SetSelected("OuterCorner", OuterCornerSelect)
        SetSelected("BlowMode", BlowMode)
        SetSelected("BlowType", BlowType)

        ShowMobileProbePos()
        ShowFixedProbePos()

        ' PluginEnabled and LoopStop are only released after every step above has finished.
        PluginEnabled = True
        LoopStop = False
        SetIsProbeRunning(False)

    End Sub

    ''' <summary>
    ''' Selector-style values (ProbeMode, ToolProbeMode, the corner selects, BlowMode, BlowType)
    ''' reset to 1 and the safe-direction flags reset to True. All other numbers reset to 0 and all
    ''' other flags to False. LoadParameters also calls this when reading fails.
    ''' </summary>
    Private Sub SetParametersToDefault()
        ProbeMode = 1

        ToolProbeMode = 1
        ToolAxis = 0
        ToolP = 0

        SimpleAxis = 0
        SimpleP = 0

        AnglePAxis = 0
        AngleP = 0

        AngleCAxis = 0
        AngleC = 0

        PocketAxis = 0
        PocketP = 0

        OuterPAxis = 0
        OuterP = 0
        OuterCAxis = 0
        OuterC = 0

        InnerCornerSelect = 1
        InnerCornerAxis1 = 0
        InnerCornerP1 = 0
        InnerCornerAxis2 = 0
        InnerCornerP2 = 0

        OuterCornerSelect = 1
        OuterCornerAxis1 = 0
        OuterCornerP1 = 0
        OuterCornerAxis2 = 0
        OuterCornerP2 = 0

        RectInnerAxis1 = 0
        RectInnerP1 = 0
        RectInnerAxis2 = 0
        RectInnerP2 = 0

        CircleInnerAxis1 = 0
        CircleInnerP1 = 0
        CircleInnerAxis2 = 0
        CircleInnerP2 = 0

        RectOuterAxis1 = 0
        RectOuterP1 = 0
        RectOuterAxis2 = 0
        RectOuterP2 = 0
        RectOuterAxisC = 0
        RectOuterC = 0

        CircleOuterAxis1 = 0
        CircleOuterP1 = 0
        CircleOuterAxis2 = 0
        CircleOuterP2 = 0
        CircleOuterAxisC = 0
        CircleOuterC = 0

        pGageHeight = 0
        pProbeDiameter = 0
        pFineDistance = 0
        pRetract = 0
        pFastFeed = 0
        pFineFeed = 0

        ZeroProbedAxis = False
        ZeroOnAllOffsets = False
        SingleProbeMode = False
        EnableRetract = False
        PauseBeforeProbe = False
        ManualProbeMode = False

        Axis1CountGage = False
        Axis1CountDia = False
        Axis2CountGage = False
        Axis2CountDia = False


        ' PSet(0) to PSet(11) must already exist. InitAndLoad creates them before it first calls
        ' ResetProbingPlugin.
        For n As Integer = 0 To 11
            PSet(n).SetDefaults()
        Next

        pSafeX = 0
        pSafeY = 0
        pSafeZ = 0

        SafeXPositive = True
        SafeYPositive = True
        SafeZPositive = True

        SaveMobileProbePos = False
        SaveWpReferences = False

        OverrideProbeDia = False
        ProbeDiameterOvr = 0

        LimitTraverseSpeed = False
        TraverseSpeedLimit = 0

        BlowMode = 1
        BlowPort = 0
        BlowPin = 0
        BlowActiveLow = False
        BlowTime = 0
        BlowType = 1

        SeparateSettingsPerMode = False

        ' Both probe positions are invalidated and their reference data cleared, so a position
        ' only counts as saved once LoadParameters finds it in storage.
        MobileProbeCoords.Invalidate()
        MobileRefBase = 0
        MobileWpReferenced = False
        MobileWpOffset = 0

        FixedProbeCoords.Invalidate()
        FixedRefBase = 0
        FixedWpReferenced = False
        FixedWpOffset = 0

    End Sub

    ''' <summary>
    ''' The count passed with each multi-field key equals the number of values SaveSettings joins
    ''' for it, and the fields are read by advancing ptr from 0 in that same order. Axis fields go
    ''' through AxisFromName, which reverses AxisName used when saving.
    ''' </summary>
    Private Sub LoadParameters()
        Dim par() As String = {}
        Dim ptr As Integer = 0
        Dim blnTemp As Boolean
        ' Holds each coordinate briefly so it can be passed to SetAxis together with its move
        ' flag.
        Dim sngTemp As Double
        Try
            ' The last argument of each Read or TryParse is the value used when the key or field
            ' cannot be read.
            ProbeRWS.Read("Mode", ProbeMode, 1)
            If ProbeRWS.Read(par, "Tool", 3) Then
                ptr = 0
                ProbeRWS.TryParse(par(PostInc(ptr)), ToolProbeMode, 1)
                ToolAxis = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), ToolP, 0)
            End If
            If ProbeRWS.Read(par, "Simple", 2) Then
                ptr = 0
                SimpleAxis = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), SimpleP, 0)
            End If
            If ProbeRWS.Read(par, "Angle", 4) Then
                ptr = 0
                AnglePAxis = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), AngleP, 0)
                AngleCAxis = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), AngleC, 0)
            End If
            If ProbeRWS.Read(par, "Pocket", 2) Then
                ptr = 0
                PocketAxis = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), PocketP, 0)
            End If
            If ProbeRWS.Read(par, "Outer", 4) Then
                ptr = 0
                OuterPAxis = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), OuterP, 0)
                OuterCAxis = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), OuterC, 0)
            End If
            If ProbeRWS.Read(par, "InnerCorner", 5) Then
                ptr = 0
                ProbeRWS.TryParse(par(PostInc(ptr)), InnerCornerSelect, 1)
                InnerCornerAxis1 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), InnerCornerP1, 0)
                InnerCornerAxis2 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), InnerCornerP2, 0)
            End If
            If ProbeRWS.Read(par, "OuterCorner", 5) Then
                ptr = 0
                ProbeRWS.TryParse(par(PostInc(ptr)), OuterCornerSelect, 1)
                OuterCornerAxis1 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), OuterCornerP1, 0)
                OuterCornerAxis2 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), OuterCornerP2, 0)
            End If
            If ProbeRWS.Read(par, "RectInner", 4) Then
                ptr = 0
                RectInnerAxis1 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), RectInnerP1, 0)
                RectInnerAxis2 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), RectInnerP2, 0)
            End If
            If ProbeRWS.Read(par, "CircleInner", 4) Then
                ptr = 0
                CircleInnerAxis1 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), CircleInnerP1, 0)
                CircleInnerAxis2 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), CircleInnerP2, 0)
            End If
            If ProbeRWS.Read(par, "RectOuter", 6) Then
                ptr = 0
                RectOuterAxis1 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), RectOuterP1, 0)
                RectOuterAxis2 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), RectOuterP2, 0)
                RectOuterAxisC = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), RectOuterC, 0)
            End If
            If ProbeRWS.Read(par, "CircleOuter", 6) Then
                ptr = 0
                CircleOuterAxis1 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), CircleOuterP1, 0)
                CircleOuterAxis2 = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), CircleOuterP2, 0)
                CircleOuterAxisC = AxisFromName(par(PostInc(ptr)))
                ProbeRWS.TryParse(par(PostInc(ptr)), CircleOuterC, 0)
            End If

            ' Each ProbeSettings loads its own values after the shared per-operation fields are
            ' read.
            For X As Integer = 0 To 11
                PSet(X).Load()
            Next

            ProbeRWS.Read("SafeX", pSafeX, 0)
            ProbeRWS.Read("SafeY", pSafeY, 0)
            ProbeRWS.Read("SafeZ", pSafeZ, 0)
            ProbeRWS.Read("SafeXPositive", SafeXPositive, True)
            ProbeRWS.Read("SafeYPositive", SafeYPositive, True)
            ProbeRWS.Read("SafeZPositive", SafeZPositive, True)

            ProbeRWS.Read("SaveMobileProbePos", SaveMobileProbePos, False)
            ProbeRWS.Read("SaveWpReferences", SaveWpReferences, False)

            ProbeRWS.Read("OverrideProbeDia", OverrideProbeDia, False)
            ProbeRWS.Read("ProbeDiameterOvr", ProbeDiameterOvr, 0)

            ProbeRWS.Read("LimitTraverseSpeed", LimitTraverseSpeed, False)
            ProbeRWS.Read("TraverseSpeedLimit", TraverseSpeedLimit, 0)

            ' Mode, time and type share one key in that order. Port, pin and active-low each have
            ' their own key.
            If ProbeRWS.Read(par, "Blower", 3) Then
                ptr = 0
                ProbeRWS.TryParse(par(PostInc(ptr)), BlowMode, 1)
                ProbeRWS.TryParse(par(PostInc(ptr)), BlowTime, 0)
                ProbeRWS.TryParse(par(PostInc(ptr)), BlowType, 1)
            End If
            ProbeRWS.Read("BlowerPort", BlowPort, 0)
            ProbeRWS.Read("BlowerPin", BlowPin, 0)
            ProbeRWS.Read("BlowerActiveLow", BlowActiveLow, False)

            ProbeRWS.Read("SeparateSettingsPerMode", SeparateSettingsPerMode, False)

            ' 17 fields: IsSaved, Plane, a move flag and coordinate for each of 6 axes (12), then
            ' RefBase, WpReferenced and WpOffset, giving 2 + 12 + 3.
            If ProbeRWS.Read(par, "MobileProbePos", 17) Then
                ptr = 0
                ProbeRWS.TryParse(par(PostInc(ptr)), MobileProbeCoords.IsSaved, False)
                ' A stored True is ignored unless SaveMobileProbePos is also set. When IsSaved
                ' ends up False, the remaining fields are skipped and the coordinates stay as
                ' SetParametersToDefault left them.
                MobileProbeCoords.IsSaved = MobileProbeCoords.IsSaved And SaveMobileProbePos
                If MobileProbeCoords.IsSaved Then
                    ProbeRWS.TryParse(par(PostInc(ptr)), MobileProbeCoords.Plane, 0)
                    For x As Integer = 1 To 6
                        ' For each axis the move flag comes before the coordinate, matching the
                        ' Move(x), Coord(x) order in SaveSettings.
                        ProbeRWS.TryParse(par(PostInc(ptr)), blnTemp, False)
                        ProbeRWS.TryParse(par(PostInc(ptr)), sngTemp, 0)
                        MobileProbeCoords.SetAxis(x, sngTemp, blnTemp)
                    Next
                    ProbeRWS.TryParse(par(PostInc(ptr)), MobileRefBase, 0)
                    ProbeRWS.TryParse(par(PostInc(ptr)), MobileWpReferenced, False)
                    ' The workpiece-referenced flag survives only when SaveWpReferences is also
                    ' on, just as the fixed probe flag does below.
                    MobileWpReferenced = MobileWpReferenced And SaveWpReferences
                    ProbeRWS.TryParse(par(PostInc(ptr)), MobileWpOffset, 0)
                End If
            End If
            If ProbeRWS.Read(par, "FixedProbePos", 17) Then
                ptr = 0
                ' Unlike the mobile probe, IsSaved here is not gated by SaveMobileProbePos.
                ProbeRWS.TryParse(par(PostInc(ptr)), FixedProbeCoords.IsSaved, False)
                If FixedProbeCoords.IsSaved Then
                    ProbeRWS.TryParse(par(PostInc(ptr)), FixedProbeCoords.Plane, 0)
                    For y As Integer = 1 To 6
                        ProbeRWS.TryParse(par(PostInc(ptr)), blnTemp, False)
                        ProbeRWS.TryParse(par(PostInc(ptr)), sngTemp, 0)
                        FixedProbeCoords.SetAxis(y, sngTemp, blnTemp)
                    Next
                    ProbeRWS.TryParse(par(PostInc(ptr)), FixedRefBase, 0)
                    ProbeRWS.TryParse(par(PostInc(ptr)), FixedWpReferenced, False)
                    FixedWpReferenced = FixedWpReferenced And SaveWpReferences
                    ProbeRWS.TryParse(par(PostInc(ptr)), FixedWpOffset, 0)
                End If
            End If
            ' Called only after every key has been read, so it sees the complete loaded set.
            SettingsFromClass()
        Catch ex As Exception
            ' Any exception while reading resets every setting to its default, including those
            ' already loaded, and shows no message.
            SetParametersToDefault()
        End Try

    End Sub

    ''' <summary>
    ''' Field values are first pulled into the variables and the ProbeSettings objects so that the
    ''' current interface state is what gets written.
    ''' </summary>
    Private Sub SaveSettings()
        Dim temp As String
        Try
            VarsFromFields()
            SettingsToClass()

            ProbeRWS.Write("Mode", ProbeMode)
            ' Decimals use the invariant culture so they are written with a '.' and never add
            ' commas inside the comma-separated list, which LoadParameters splits by field.
            ProbeRWS.Write("Tool", ToolProbeMode.ToString & "," & AxisName(ToolAxis) & "," & ToolP.ToString(CultureInfo.InvariantCulture))
            ProbeRWS.Write("Simple", AxisName(SimpleAxis) & "," & SimpleP.ToString(CultureInfo.InvariantCulture))
            ProbeRWS.Write("Angle", AxisName(AnglePAxis) & "," & AngleP.ToString(CultureInfo.InvariantCulture) & "," & AxisName(AngleCAxis) & "," & AngleC.ToString(CultureInfo.InvariantCulture))
            ProbeRWS.Write("Pocket", AxisName(PocketAxis) & "," & PocketP.ToString(CultureInfo.InvariantCulture))
            ProbeRWS.Write("Outer", AxisName(OuterPAxis) & "," & OuterP.ToString(CultureInfo.InvariantCulture) & "," & AxisName(OuterCAxis) & "," & OuterC.ToString(CultureInfo.InvariantCulture))

            ProbeRWS.Write("InnerCorner", InnerCornerSelect.ToString & "," & AxisName(InnerCornerAxis1) & "," & InnerCornerP1.ToString(CultureInfo.InvariantCulture) & "," & AxisName(InnerCornerAxis2) & "," & InnerCornerP2.ToString(CultureInfo.InvariantCulture))
            ProbeRWS.Write("OuterCorner", OuterCornerSelect.ToString & "," & AxisName(OuterCornerAxis1) & "," & OuterCornerP1.ToString(CultureInfo.InvariantCulture) & "," & AxisName(OuterCornerAxis2) & "," & OuterCornerP2.ToString(CultureInfo.InvariantCulture))

            ProbeRWS.Write("RectInner", AxisName(RectInnerAxis1) & "," & RectInnerP1.ToString(CultureInfo.InvariantCulture) & "," & AxisName(RectInnerAxis2) & "," & RectInnerP2.ToString(CultureInfo.InvariantCulture))
            ProbeRWS.Write("CircleInner", AxisName(CircleInnerAxis1) & "," & CircleInnerP1.ToString(CultureInfo.InvariantCulture) & "," & AxisName(CircleInnerAxis2) & "," & CircleInnerP2.ToString(CultureInfo.InvariantCulture))

            ProbeRWS.Write("RectOuter", AxisName(RectOuterAxis1) & "," & RectOuterP1.ToString(CultureInfo.InvariantCulture) & "," & AxisName(RectOuterAxis2) & "," & RectOuterP2.ToString(CultureInfo.InvariantCulture) & "," & AxisName(RectOuterAxisC) & "," & RectOuterC.ToString(CultureInfo.InvariantCulture))
            ProbeRWS.Write("CircleOuter", AxisName(CircleOuterAxis1) & "," & CircleOuterP1.ToString(CultureInfo.InvariantCulture) & "," & AxisName(CircleOuterAxis2) & "," & CircleOuterP2.ToString(CultureInfo.InvariantCulture) & "," & AxisName(CircleOuterAxisC) & "," & CircleOuterC.ToString(CultureInfo.InvariantCulture))

            For X As Integer = 0 To 11
                ' Each ProbeSettings writes its own values.
                PSet(X).Save()
            Next

            ProbeRWS.Write("SafeX", pSafeX)
            ProbeRWS.Write("SafeY", pSafeY)
            ProbeRWS.Write("SafeZ", pSafeZ)
            ProbeRWS.Write("SafeXPositive", SafeXPositive)
            ProbeRWS.Write("SafeYPositive", SafeYPositive)
            ProbeRWS.Write("SafeZPositive", SafeZPositive)

            ProbeRWS.Write("SaveMobileProbePos", SaveMobileProbePos)
            ProbeRWS.Write("SaveWpReferences", SaveWpReferences)

            ProbeRWS.Write("OverrideProbeDia", OverrideProbeDia)
            ProbeRWS.Write("ProbeDiameterOvr", ProbeDiameterOvr)

            ProbeRWS.Write("LimitTraverseSpeed", LimitTraverseSpeed)
            ProbeRWS.Write("TraverseSpeedLimit", TraverseSpeedLimit)

            ' Three fields in the order LoadParameters reads them: mode, time, type.
            ProbeRWS.Write("Blower", BlowMode.ToString & "," & BlowTime.ToString(CultureInfo.InvariantCulture) & "," & BlowType.ToString)
            ProbeRWS.Write("BlowerPort", BlowPort)
            ProbeRWS.Write("BlowerPin", BlowPin)
            ProbeRWS.Write("BlowerActiveLow", BlowActiveLow)

            ProbeRWS.Write("SeparateSettingsPerMode", SeparateSettingsPerMode)

            ' Builds the same 17-field layout that LoadParameters expects: IsSaved, Plane, then
            ' Move(x) and Coord(x) for x = 1 to 6, then RefBase, WpReferenced and WpOffset.
            temp = MobileProbeCoords.IsSaved.ToString & "," & MobileProbeCoords.Plane.ToString
            For x As Integer = 1 To 6
                temp = temp & "," & MobileProbeCoords.Move(x).ToString & "," & MobileProbeCoords.Coord(x).ToString(CultureInfo.InvariantCulture)
            Next
            temp = temp & "," & MobileRefBase.ToString(CultureInfo.InvariantCulture) & "," & MobileWpReferenced.ToString & "," & MobileWpOffset.ToString(CultureInfo.InvariantCulture)
            ' The mobile position is only written when SaveMobileProbePos is on. Otherwise no
            ' MobileProbePos write happens at all.
            If SaveMobileProbePos Then ProbeRWS.Write("MobileProbePos", temp)

            temp = FixedProbeCoords.IsSaved.ToString & "," & FixedProbeCoords.Plane.ToString
            For x As Integer = 1 To 6
                temp = temp & "," & FixedProbeCoords.Move(x).ToString & "," & FixedProbeCoords.Coord(x).ToString(CultureInfo.InvariantCulture)
            Next
            temp = temp & "," & FixedRefBase.ToString(CultureInfo.InvariantCulture) & "," & FixedWpReferenced.ToString & "," & FixedWpOffset.ToString(CultureInfo.InvariantCulture)
            ' The fixed position is written every time, whatever SaveMobileProbePos is set to.
            ProbeRWS.Write("FixedProbePos", temp)
        Catch ex As Exception
            ' Writes run one after another, so keys written before the failing one have already
            ' been passed to ProbeRWS when the message appears.
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
            MsgBox("Probe (SaveSettings): " & ex.Message)
        End Try
    End Sub


End Class
