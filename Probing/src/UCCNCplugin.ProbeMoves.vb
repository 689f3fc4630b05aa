' Runs touch-probe measuring cycles on a CNC controller through the UC object: centering in a
' pocket or on a block, finding inner and outer corners, and measuring an angle from two offset
' touches. Each cycle builds G-code strings and passes them to CodeListSync or CodeSync, which
' block until motion stops and return False if the macro was stopped; every failed step returns
' False up to the caller. Single touches go through NormalProbe, FastProbe or ManualProbe. Each of
' these leaves the corrected machine position in the shared LastProbeMachCorr field and in
' Results, so the cycles must read that field right after each touch, before any other probe runs.
' Positions come from controller fields indexed by axis and by the FixtureNo field, and ZeroAxis
' writes results back as G10 L2 work offsets.
Imports System.Threading

Partial Public Class UCCNCplugin

    ''' <summary>
    ''' Selects single fast-pass touches for FindPocket.
    ''' </summary>
    Private Function FastFindPocket(ByVal AxisNo As Integer) As Boolean
        Return FindPocket(AxisNo, True)
    End Function

    ''' <summary>
    ''' Centers in a pocket along one axis. It touches the positive wall, returns to the start,
    ''' touches the negative wall, then moves to the midpoint in machine coordinates and can zero
    ''' there. Both touches start from the work position read at entry, so the probe must begin
    ''' inside the pocket.
    ''' </summary>
    Private Function FindPocket(ByVal AxisNo As Integer, ByVal DoFastProbe As Boolean) As Boolean
        ' AxisNo 1 selects the pAxis1 field and any other value selects pAxis2. IIf evaluates both
        ' choices and returns Object, which is converted to Integer here.
        Dim pAxis As Integer = IIf(AxisNo = 1, pAxis1, pAxis2)

        ' Start position in work coordinates; every move back in this method returns here.
        Dim ProbeDistance As Double = GetWorkCoord(pAxis)

        Dim Center, FirstProbePos As Double
        Dim CodeList As New List(Of String)

        'first rough probe
        Results.Clear(AxisNo)

        ' The result slots for this axis were cleared just above, so touches from an earlier cycle
        ' cannot mix with these two.
        If DoFastProbe Then
            If Not FastProbe(AxisNo, 1, True) Then
                Return False
            End If
        Else
            If Not NormalProbe(AxisNo, 1, True) Then
                Return False
            End If
        End If

        ' Must be copied before the second touch, which overwrites LastProbeMachCorr.
        FirstProbePos = LastProbeMachCorr

        CodeList.Clear()
        ' M213 is added ahead of the rapids only when the safe probe mode LED is off; every G00
        ' block in this file follows the same pattern.
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' The target is the work coordinate read at entry, so this returns to the start point
        ' rather than to a machine position.
        CodeList.Add(G00str(pAxis, ProbeDistance)) 'move back
        If Not CodeListSync(CodeList) Then Return False

        'second rough probe
        If DoFastProbe Then
            If Not FastProbe(AxisNo, 2, False) Then
                Return False
            End If
        Else
            If Not NormalProbe(AxisNo, 2, False) Then
                Return False
            End If
        End If

        ' Midpoint of the two corrected touches in machine coordinates: a first touch at 10.0 and
        ' a second at 4.0 give 4.0 + (10.0 - 4.0) / 2 = 7.0. The two touches carry probe
        ' corrections of opposite sign, so these cancel in the midpoint.
        Center = LastProbeMachCorr + (FirstProbePos - LastProbeMachCorr) / 2

        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' G53 is used because Center is a machine coordinate.
        CodeList.Add(G00G53str(pAxis, Center)) 'move to center hole
        If Not CodeListSync(CodeList) Then Return False

        ' The result of ZeroAxis is not used; True is returned once the move to center has
        ' succeeded.
        If ZeroProbedAxis Then
            'zero axis
            ZeroAxis(pAxis, Center)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Measures an inner corner. It touches a wall along the first axis and backs off to the start,
    ''' then touches a wall along the second axis and backs off again. It can then zero both axes at
    ''' the touched positions. The DoPositive flags set each touch direction, and unlike FindPocket
    ''' this method clears no result slots first.
    ''' </summary>
    Private Function FindInnerCorner(ByVal AxisNo1 As Integer, ByVal DoPositive1 As Boolean, ByVal AxisNo2 As Integer, ByVal DoPositive2 As Boolean) As Boolean
        ' These locals shadow the pAxis1 and pAxis2 fields, so the fields are reached through Me.
        Dim pAxis1 As Integer = IIf(AxisNo1 = 1, Me.pAxis1, Me.pAxis2)
        Dim pAxis2 As Integer = IIf(AxisNo2 = 1, Me.pAxis1, Me.pAxis2)

        Dim ProbeDistance1 As Double = GetWorkCoord(pAxis1)
        Dim ProbeDistance2 As Double = GetWorkCoord(pAxis2)
        Dim Ax1, Ax2, Dist1, Dist2 As Double
        Dist1 = 0
        Dist2 = 0
        Dim CodeList As New List(Of String)

        'probe outer edge of pocket
        If Not NormalProbe(AxisNo1, 1, DoPositive1) Then
            Return False
        End If

        ' Copied before the next touch overwrites LastProbeMachCorr.
        Ax1 = LastProbeMachCorr
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        CodeList.Add(G00str(pAxis1, ProbeDistance1)) 'move back
        If Not CodeListSync(CodeList) Then Return False

        'probe outer edge of pocket
        If Not NormalProbe(AxisNo2, 1, DoPositive2) Then
            Return False
        End If

        Ax2 = LastProbeMachCorr
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        CodeList.Add(G00str(pAxis2, ProbeDistance2)) 'move back
        If Not CodeListSync(CodeList) Then Return False

        ' And is used rather than AndAlso, so the second axis is zeroed even if zeroing the first
        ' fails; the result is False if either call fails.
        If ZeroProbedAxis Then
            'zero axis
            Return ZeroAxis(pAxis1, Ax1) And ZeroAxis(pAxis2, Ax2)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Measures an outer corner of a block in two touches. First the probe steps along axis 1 by
    ''' that axis's offset, toward DoPositive1, and touches along axis 2. It then returns, steps
    ''' along axis 2 by that axis's offset and touches along axis 1. Both readings are taken before
    ''' any zeroing, and at the end the probe is back at the start position on both axes.
    ''' </summary>
    Private Function FindOuterCorner(ByVal AxisNo1 As Integer, ByVal DoPositive1 As Boolean, ByVal AxisNo2 As Integer, ByVal DoPositive2 As Boolean) As Boolean
        Dim pAxis1, pAxis2 As Integer
        Dim pAxis1P, pAxis2P As Double

        ' Selecting an axis copies both its index and its step offset; the offset is a Double,
        ' unlike the index.
        If AxisNo1 = 1 Then
            pAxis1 = Me.pAxis1
            pAxis1P = Me.pAxis1P
        Else
            pAxis1 = Me.pAxis2
            pAxis1P = Me.pAxis2P
        End If

        If AxisNo2 = 1 Then
            pAxis2 = Me.pAxis1
            pAxis2P = Me.pAxis1P
        Else
            pAxis2 = Me.pAxis2
            pAxis2P = Me.pAxis2P
        End If

        Dim ProbeDistance1 As Double = GetWorkCoord(pAxis1)
        Dim ProbeDistance2 As Double = GetWorkCoord(pAxis2)
        Dim ProbeY, ProbeX, Ax1, Ax2 As Double
        ProbeX = 0
        ProbeY = 0
        Dim CodeList As New List(Of String)

        'probe outer edge of block
        ProbeY = ProbeDistance1 + IIf(DoPositive1, pAxis1P, -pAxis1P)
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' Step target: a start of 0.0 with pAxis1P 5.0 gives 5.0 when DoPositive1 is True and -5.0
        ' when it is False.
        CodeList.Add(G00str(pAxis1, ProbeY)) 'move to probe location
        If Not CodeListSync(CodeList) Then Return False

        If Not NormalProbe(AxisNo2, 1, DoPositive2) Then
            Return False
        End If
        ' Axis-2 reading, stored before the axis-1 touch overwrites LastProbeMachCorr.
        Ax2 = LastProbeMachCorr
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' Backs out along the axis just probed before moving along the other one, then steps along
        ' axis 2 for the next touch; all three moves go in one list.
        CodeList.Add(G00str(pAxis2, ProbeDistance2)) 'move back
        CodeList.Add(G00str(pAxis1, ProbeDistance1)) 'move back
        ' Same sign rule as the first step, using axis 2's offset and direction.
        ProbeX = ProbeDistance2 + IIf(DoPositive2, pAxis2P, -pAxis2P)
        CodeList.Add(G00str(pAxis2, ProbeX)) 'move to probe location
        If Not CodeListSync(CodeList) Then Return False

        'probe outer edge of block
        If Not NormalProbe(AxisNo1, 1, DoPositive1) Then
            Return False
        End If
        Ax1 = LastProbeMachCorr
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' Returns both axes to the start, the axis just probed first.
        CodeList.Add(G00str(pAxis1, ProbeDistance1)) 'move back
        CodeList.Add(G00str(pAxis2, ProbeDistance2)) 'move back
        If Not CodeListSync(CodeList) Then Return False

        ' Both ZeroAxis calls run whatever the other returns, because And evaluates both sides.
        If ZeroProbedAxis Then
            'zero axis
            Return ZeroAxis(pAxis1, Ax1) And ZeroAxis(pAxis2, Ax2)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Measures a tilt angle from two axis-1 touches in the positive direction, the second made
    ''' after stepping pAxisCC along the axis whose index is pAxisC. The difference between the two
    ''' touch positions over that step gives the angle. The angle goes into Results only; nothing is
    ''' zeroed.
    ''' </summary>
    Private Function FindAngle() As Boolean
        Dim ProbeDistance1 As Double = GetWorkCoord(pAxis1)
        Dim ProbeDistance2 As Double = GetWorkCoord(pAxisC)
        Dim Angle, Ax1, Ax2, ProbeC As Double
        Dim CodeList As New List(Of String)

        If Not NormalProbe(1, 1, True) Then
            Return False
        End If
        Ax1 = LastProbeMachCorr
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        CodeList.Add(G00str(pAxis1, ProbeDistance1)) 'move back
        ' The second touch location is pAxisCC away from the start on the pAxisC axis.
        ProbeC = ProbeDistance2 + pAxisCC
        CodeList.Add(G00str(pAxisC, ProbeC)) 'move to probe location
        If Not CodeListSync(CodeList) Then Return False

        ' ProbeNo 2 stores this reading in the second result slot for axis 1.
        If Not NormalProbe(1, 2, True) Then
            Return False
        End If
        Ax2 = LastProbeMachCorr

        ' Angle in degrees from rise over run: Ax2 - Ax1 = 0.5 with pAxisCC = 50 gives atan(0.01)
        ' * 180 / pi, about 0.573 degrees. The sign depends on which touch landed farther along
        ' axis 1.
        Angle = Math.Atan((Ax2 - Ax1) / pAxisCC) * 180 / Math.PI
        Results.SetAngle(Angle)

        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' Returns both axes to their start positions, the probed axis first.
        CodeList.Add(G00str(pAxis1, ProbeDistance1)) 'move back
        CodeList.Add(G00str(pAxisC, ProbeDistance2)) 'move back
        If Not CodeListSync(CodeList) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Selects two-pass touches (NormalProbe) for FindOuter.
    ''' </summary>
    Private Function NormalFindOuter(ByVal AxisNo As Integer) As Boolean
        Return FindOuter(AxisNo, False)
    End Function

    ''' <summary>
    ''' Selects single fast-pass touches (FastProbe) for FindOuter.
    ''' </summary>
    Private Function FastFindOuter(ByVal AxisNo As Integer) As Boolean
        Return FindOuter(AxisNo, True)
    End Function

    ''' <summary>
    ''' Centers on the outside of a block along one axis. It steps pAxisP to the positive side and
    ''' offsets the pAxisC axis by pAxisCC, then touches in the negative direction. It returns the
    ''' pAxisC axis to its start, crosses to the negative side, applies the offset again and touches
    ''' in the positive direction. Finally it returns pAxisC and moves to the midpoint in machine
    ''' coordinates.
    ''' </summary>
    Private Function FindOuter(ByVal AxisNo As Integer, ByVal DoFastProbe As Boolean) As Boolean
        Dim pAxis As Integer
        Dim pAxisP As Double

        If AxisNo = 1 Then
            pAxis = Me.pAxis1
            pAxisP = Me.pAxis1P
        Else
            pAxis = Me.pAxis2
            pAxisP = Me.pAxis2P
        End If

        Dim ProbeDistance1 As Double = GetWorkCoord(pAxis)
        Dim ProbeDistance2 As Double = GetWorkCoord(pAxisC)

        Dim Center, FirstProbePos, ProbeY, ProbeC As Double
        ProbeY = 0
        Dim CodeList As New List(Of String)

        'probe outer edge of block
        Results.Clear(AxisNo)
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' With a start of 0.0 and pAxisP 20.0, the first touch begins at +20.0 and moves negative,
        ' and the second begins at -20.0 and moves positive. For both touches to start outside the
        ' block, pAxisP must exceed half the block width.
        ProbeY = ProbeDistance1 + pAxisP
        CodeList.Add(G00str(pAxis, ProbeY)) 'move to probe location
        ProbeC = ProbeDistance2 + pAxisCC
        CodeList.Add(G00str(pAxisC, ProbeC)) 'move to probe location
        If Not CodeListSync(CodeList) Then Return False

        If DoFastProbe Then
            If Not FastProbe(AxisNo, 1, False) Then
                Return False
            End If
        Else
            If Not NormalProbe(AxisNo, 1, False) Then
                Return False
            End If
        End If

        FirstProbePos = LastProbeMachCorr
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' Order matters here: pAxisC returns to its start before the cross move along pAxis and is
        ' offset again only afterwards, so the cross move happens with pAxisC at its start
        ' position.
        ProbeC = ProbeDistance2 'move back C first
        CodeList.Add(G00str(pAxisC, ProbeC)) 'move back
        ProbeY = ProbeDistance1 - pAxisP 'then Y
        CodeList.Add(G00str(pAxis, ProbeY)) 'move back
        ProbeC = ProbeDistance2 + pAxisCC 'then C
        CodeList.Add(G00str(pAxisC, ProbeC)) 'move to probe location
        If Not CodeListSync(CodeList) Then Return False

        If DoFastProbe Then
            If Not FastProbe(AxisNo, 2, True) Then
                Return False
            End If
        Else
            If Not NormalProbe(AxisNo, 2, True) Then
                Return False
            End If
        End If

        ' Midpoint of the two touches, as in FindPocket; the opposite-sign corrections cancel.
        Center = LastProbeMachCorr + (FirstProbePos - LastProbeMachCorr) / 2
        CodeList.Clear()
        If Not UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M213")
        End If
        ' pAxisC returns before the G53 move to center, within the same list.
        ProbeC = ProbeDistance2
        CodeList.Add(G00str(pAxisC, ProbeC))
        CodeList.Add(G00G53str(pAxis, Center)) 'move to center probe location
        If Not CodeListSync(CodeList) Then Return False

        ' The result of ZeroAxis is not used; True is returned once motion completes.
        If ZeroProbedAxis Then
            'zero axis
            ZeroAxis(pAxis, Center)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Two-pass touch along one axis. It makes a fast G31 toward pAxisP from the current work
    ''' position, backs off to a fine start point, then makes a slow G31 from there. On success,
    ''' LastProbeMachCorr and the Results slot (AxisNo, ProbeNo) hold the corrected machine position
    ''' of the fine touch, and the probe is left pFineDistance back from the touch. In
    ''' ManualProbeMode the whole job goes to ManualProbe.
    ''' </summary>
    Private Function NormalProbe(ByVal AxisNo As Integer, ByVal ProbeNo As Integer, ByVal MovePositive As Boolean) As Boolean
        If ManualProbeMode Then
            Return ManualProbe(AxisNo, ProbeNo, MovePositive)
        End If

        Dim pAxis As Integer
        Dim pAxisP As Double
        If AxisNo = 1 Then
            pAxis = Me.pAxis1
            pAxisP = Me.pAxis1P
        Else
            pAxis = Me.pAxis2
            pAxisP = Me.pAxis2P
        End If

        ' The correction is the gauge height and/or half the probe diameter, chosen by the axis's
        ' count flags; any AxisNo other than 1 uses the axis-2 flags. A diameter of 4.0 with only
        ' the diameter flag set gives 2.0.
        Dim probeCorrection As Double = IIf(AxisNo = 1, IIf(Axis1CountGage, pGageHeight, 0.0) + IIf(Axis1CountDia, Me.pProbeDiameter / 2, 0.0), IIf(Axis2CountGage, pGageHeight, 0.0) + IIf(Axis2CountDia, Me.pProbeDiameter / 2, 0.0))
        ' The sign of pAxisP sets the travel direction; MovePositive False flips it, and a
        ' negative configured offset also makes the touch negative.
        If Not MovePositive Then pAxisP *= -1
        Dim Positive As Boolean = pAxisP >= 0
        ' The correction takes the sign of the travel direction: the 2.0 above becomes -2.0 for a
        ' negative touch.
        If Not Positive Then probeCorrection *= -1

        Dim axiName As String = AxisName(pAxis)
        Dim ProbeDistance As Double = GetWorkCoord(pAxis)

        Dim ProbeY, FastPos As Double
        ProbeY = 0
        FastPos = 0
        Dim FinePos As Double = 0
        Dim RetractPos As Double = 0
        Dim CodeList As New List(Of String)

        'start work at current, move some distance down, find position
        ProbeY = ProbeDistance + pAxisP

        ' The G31 target is the start plus pAxisP, so pAxisP is the longest search distance.
        If Not CheckPause() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- Probe stopped! ----")
            Return False
        End If
        ' FastProbe and ManualProbe do not call Blower; here a False result stops the touch.
        If Not Blower() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- Probe stopped! ----")
            Return False
        End If

        DebugInfo("StartWork: " & axiName & ": " & ProbeDistance.ToString("F6"))

        ' SingleProbeMode skips the fast pass, leaving a single fine-feed G31 to the start plus
        ' pAxisP.
        If Not SingleProbeMode Then
            CheckProbe()
            If IsMacroStopped() Then
                DebugInfoStat("Probe stopped!")
                DebugInfo("---- Probe stopped! ----")
                Return False
            End If

            CodeList.Clear()
            ' M214 is added ahead of G31 only when the safe probe mode LED is lit.
            If UC.GetLED(_SafeProbeModeLED) Then
                CodeList.Add("M214")
            End If
            CodeList.Add("G31 " & axiName & ProbeY.ToString("F6") & " F" & pFastFeed.ToString("F4"))
            If _doG31post Then
                CodeList.Add(_G31post)
            End If
            If Not CodeListSync(CodeList) Then Return False

            ' ProbedOK is checked after motion has stopped, and a False result is reported as no
            ' touch.
            If Not ProbedOK() Then

                DebugInfoStat("Probe did not touch!")
                DebugInfo("---- Probe did not touch: " & axiName & "=" & GetWorkCoord(pAxis).ToString("F6") & " ---- ")
                Return False
            End If

            ' FastPos is read from the controller variable at 5061 offset by the axis index, the
            ' same variable GetMachFromProbe uses.
            FastPos = UC.Getvar(5061 + pAxis - 1)
            ' The result is stored after the fast pass as well, so if the fine pass fails,
            ' LastProbeMachCorr and Results still hold the fast reading.
            LastProbeMachCorr = GetMachFromProbe(pAxis) + probeCorrection
            Results.SetAxisMach(AxisNo, ProbeNo, LastProbeMachCorr)
            DebugInfo(axiName & " fast probe: " & FastPos.ToString("F6") & " corr: " & probeCorrection.ToString("F6"))

            CodeList.Clear()
            ' The fine start point is pFineDistance back from the touch, but never behind the
            ' start position. With a start of 0.0 and pFineDistance 1.0, a touch at 12.0 gives
            ' 11.0, while a touch at 0.5 gives -0.5, which is clamped to 0.0.
            If Positive Then
                FinePos = FastPos - pFineDistance
                If FinePos < ProbeDistance Then FinePos = ProbeDistance
            Else
                FinePos = FastPos + pFineDistance
                If FinePos > ProbeDistance Then FinePos = ProbeDistance
            End If
            CodeList.Add(G00str(pAxis, FinePos)) 'move to fine pos
            ' When retract is enabled and pRetract is larger than pFineDistance, the probe backs
            ' off further to RetractPos, clamped the same way, then feeds back to FinePos with G01
            ' at the fast feed. These extra moves are skipped when clamping makes the two points
            ' equal.
            If EnableRetract And pRetract > pFineDistance Then
                If Positive Then
                    RetractPos = FastPos - pRetract
                    If RetractPos < ProbeDistance Then RetractPos = ProbeDistance
                Else
                    RetractPos = FastPos + pRetract
                    If RetractPos > ProbeDistance Then RetractPos = ProbeDistance
                End If
                If RetractPos <> FinePos Then
                    CodeList.Add("M213") 'disable safe probe mode
                    CodeList.Add(G00str(pAxis, RetractPos))
                    CodeList.Add("G01 " & axiName & FinePos.ToString("F6") & " F" & pFastFeed.ToString("F4"))
                End If
            End If
            ' Fine search target: twice pFineDistance past the fast touch, for example 12.0 + 2 *
            ' 1.0 = 14.0.
            ProbeY = FastPos + IIf(Positive, pFineDistance, -pFineDistance) * 2
            If Not CodeListSync(CodeList) Then Return False
        End If

        ' Both modes reach this point; in SingleProbeMode, ProbeY still holds the start plus
        ' pAxisP.
        CheckProbe()
        If IsMacroStopped() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- Probe stopped! ----")
            Return False
        End If

        CodeList.Clear()
        If UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M214")
        End If
        CodeList.Add("G31 " & axiName & ProbeY.ToString("F6") & " F" & pFineFeed.ToString("F4"))
        If _doG31post Then
            CodeList.Add(_G31post)
        End If
        If Not CodeListSync(CodeList) Then Return False

        If Not ProbedOK() Then
            DebugInfoStat("Probe did not touch!")
            DebugInfo("---- Probe did not touch: " & axiName & "=" & GetWorkCoord(pAxis).ToString("F6") & " ---- ")
            Return False
        End If

        ' The name FastPos is reused; from here it holds the fine-pass reading.
        FastPos = UC.Getvar(5061 + pAxis - 1)
        LastProbeMachCorr = GetMachFromProbe(pAxis) + probeCorrection
        Results.SetAxisMach(AxisNo, ProbeNo, LastProbeMachCorr)
        DebugInfo(axiName & " fine probe: " & FastPos.ToString("F6") & " corr: " & probeCorrection.ToString("F6"))

        ' Same clamped back-off as after the fast pass, so the probe is clear of the surface for
        ' the caller's next move.
        If Positive Then
            FinePos = FastPos - pFineDistance
            If FinePos < ProbeDistance Then FinePos = ProbeDistance
        Else
            FinePos = FastPos + pFineDistance
            If FinePos > ProbeDistance Then FinePos = ProbeDistance
        End If
        If Not CodeSync(G00str(pAxis, FinePos)) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Single fast-feed touch, with no fine pass and no Blower call. Its results and final back-off
    ''' match NormalProbe, so callers can use either one. ManualProbeMode overrides it in the same
    ''' way.
    ''' </summary>
    Private Function FastProbe(ByVal AxisNo As Integer, ByVal ProbeNo As Integer, ByVal MovePositive As Boolean) As Boolean
        If ManualProbeMode Then
            Return ManualProbe(AxisNo, ProbeNo, MovePositive)
        End If

        Dim pAxis As Integer
        Dim pAxisP As Double
        If AxisNo = 1 Then
            pAxis = Me.pAxis1
            pAxisP = Me.pAxis1P
        Else
            pAxis = Me.pAxis2
            pAxisP = Me.pAxis2P
        End If

        ' Same correction rule and sign handling as in NormalProbe.
        Dim probeCorrection As Double = IIf(AxisNo = 1, IIf(Axis1CountGage, pGageHeight, 0.0) + IIf(Axis1CountDia, Me.pProbeDiameter / 2, 0.0), IIf(Axis2CountGage, pGageHeight, 0.0) + IIf(Axis2CountDia, Me.pProbeDiameter / 2, 0.0))
        If Not MovePositive Then pAxisP *= -1
        Dim Positive As Boolean = pAxisP >= 0
        If Not Positive Then probeCorrection *= -1

        Dim axiName As String = AxisName(pAxis)
        Dim ProbeDistance As Double = GetWorkCoord(pAxis)

        Dim ProbeY, FastPos, FinePos As Double
        ProbeY = 0
        FastPos = 0
        FinePos = 0
        Dim CodeList As New List(Of String)

        'if fast probe, start work at current, move some distance down, find position
        ProbeY = ProbeDistance + pAxisP

        If Not CheckPause() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- Probe stopped! ----")
            Return False
        End If

        CheckProbe()
        If IsMacroStopped() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- Probe stopped! ----")
            Return False
        End If

        DebugInfo("StartWork: " & axiName & ": " & ProbeDistance.ToString("F6"))

        CodeList.Clear()
        If UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M214")
        End If
        CodeList.Add("G31 " & axiName & ProbeY.ToString("F6") & " F" & pFastFeed.ToString("F4"))
        If _doG31post Then
            CodeList.Add(_G31post)
        End If
        If Not CodeListSync(CodeList) Then Return False

        If Not ProbedOK() Then

            DebugInfoStat("Probe did not touch!")
            DebugInfo("---- Probe did not touch: " & axiName & "=" & GetWorkCoord(pAxis).ToString("F6") & " ---- ")
            Return False
        End If

        ' The reading comes from the same controller variable as in NormalProbe; the corrected
        ' value goes to LastProbeMachCorr and Results.
        FastPos = UC.Getvar(5061 + pAxis - 1)
        LastProbeMachCorr = GetMachFromProbe(pAxis) + probeCorrection
        Results.SetAxisMach(AxisNo, ProbeNo, LastProbeMachCorr)
        DebugInfo(axiName & " fast probe: " & FastPos.ToString("F6") & " corr: " & probeCorrection.ToString("F6"))

        ' Back-off clamped to the start position, as in NormalProbe.
        If Positive Then
            FinePos = FastPos - pFineDistance
            If FinePos < ProbeDistance Then FinePos = ProbeDistance
        Else
            FinePos = FastPos + pFineDistance
            If FinePos > ProbeDistance Then FinePos = ProbeDistance
        End If

        If Not CodeSync(G00str(pAxis, FinePos)) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Touch made by the operator. It unlocks the GUI and jogging, waits in Pause until the
    ''' operator confirms, then takes the current position as the touch point. Unlike the automatic
    ''' touches, it reads GetMachCoord rather than the probe variable, and it applies the same
    ''' correction.
    ''' </summary>
    Private Function ManualProbe(ByVal AxisNo As Integer, ByVal ProbeNo As Integer, ByVal MovePositive As Boolean) As Boolean

        Dim pAxis As Integer
        Dim pAxisP As Double
        If AxisNo = 1 Then
            pAxis = Me.pAxis1
            pAxisP = Me.pAxis1P
        Else
            pAxis = Me.pAxis2
            pAxisP = Me.pAxis2P
        End If

        Dim probeCorrection As Double = IIf(AxisNo = 1, IIf(Axis1CountGage, pGageHeight, 0.0) + IIf(Axis1CountDia, Me.pProbeDiameter / 2, 0.0), IIf(Axis2CountGage, pGageHeight, 0.0) + IIf(Axis2CountDia, Me.pProbeDiameter / 2, 0.0))
        If Not MovePositive Then pAxisP *= -1
        Dim Positive As Boolean = pAxisP >= 0
        If Not Positive Then probeCorrection *= -1

        Dim axiName As String = AxisName(pAxis)
        Dim ProbeDistance As Double = GetWorkCoord(pAxis)

        Dim ProbeY, FastPos, FinePos As Double
        ProbeY = 0
        FastPos = 0
        FinePos = 0
        Dim CodeList As New List(Of String)

        'if fast probe, start work at current, move some distance down, find position
        ProbeY = ProbeDistance + pAxisP

        If Not CheckPause() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- Probe stopped! ----")
            Return False
        End If

        CheckProbe()
        If IsMacroStopped() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- Probe stopped! ----")
            Return False
        End If

        CodeList.Clear()

        ' At most M214 is sent here; when the LED is off the list is empty, and CodeListSync then
        ' only waits and checks for a stop.
        If UC.GetLED(_SafeProbeModeLED) Then
            CodeList.Add("M214")
        End If

        If Not CodeListSync(CodeList) Then Return False

        Dim TouchMsg As String = "Touch " & axiName & " in " & IIf(Positive, "positive", "negative") & " direction! ** Do NOT change any settings! **"

        DebugInfoStat("")
        DebugInfoStat("Press START PROBING to confirm or CYCLE STOP to cancel")
        DebugInfoStat(TouchMsg)
        ' The GUI and jogging are unlocked while Pause waits; on confirmation both are locked
        ' again before positions are read.
        UC.DisableGUI(False)
        UC.Disablejog(False)
        ' A False result from Pause returns at once, with nothing stored.
        If Not Pause(TouchMsg) Then Return False
        UC.Disablejog(True)
        UC.DisableGUI(True)
        ' FastPos is a work coordinate here and is used only for the log and the back-off target.
        FastPos = GetWorkCoord(pAxis)
        LastProbeMachCorr = GetMachCoord(pAxis) + probeCorrection
        Results.SetAxisMach(AxisNo, ProbeNo, LastProbeMachCorr)
        DebugInfo(axiName & " manual probe: " & FastPos.ToString("F6") & " corr: " & probeCorrection.ToString("F6"))

        ' Back-off clamped to the position read at entry, as in the automatic touches.
        If Positive Then
            FinePos = FastPos - pFineDistance
            If FinePos < ProbeDistance Then FinePos = ProbeDistance
        Else
            FinePos = FastPos + pFineDistance
            If FinePos > ProbeDistance Then FinePos = ProbeDistance
        End If

        If Not CodeSync(G00str(pAxis, FinePos)) Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Runs the return-to-home sequence on a new thread so the caller is not blocked. The thread
    ''' copies the caller's culture, which ToString("F6") uses when numbers are formatted into
    ''' G-code.
    ''' </summary>
    Private Sub GotoRef()
        'Start new thread
        Dim m_thread As New Thread(AddressOf GotoRefThread)
        m_thread.CurrentCulture = Thread.CurrentThread.CurrentCulture
        m_thread.Start()
    End Sub

    ''' <summary>
    ''' Proceeds only when no reset is active and all axes are referenced, and only then switches
    ''' the button on. It builds one G53 rapid per home sequence entry, in sequence order, to each
    ''' axis's home offset, and sends them as a single list.
    ''' </summary>
    Private Sub GotoRefThread()
        Try
            Dim OrderedIndex As Integer = 0
            Dim HomeAxis As Integer = 0
            Dim HomeOffset As Double = 0
            Dim CodeList As New List(Of String)

            DebugInfo("Start")

            'goto machine home
            If IsResetActive() Then Exit Sub
            ' These exits happen before the button is switched on and also skip the switch-off
            ' below.
            If Not CheckAllReferenced() Then Exit Sub
            UC.Switchbutton(True, True, GotoRefBtn)

            'goto home
            For OrderedIndex = 0 To 5
                ' Reads six sequence slots, 0 to 5; entries of 0 or less are skipped.
                HomeAxis = MSettings.HomeSequence(OrderedIndex)
                If HomeAxis > 0 Then
                    HomeOffset = MSettings.AxisHomeOffset(HomeAxis)
                    CodeList.Add("G00 G53 " & AxisName(HomeAxis) & HomeOffset.ToString("F6"))
                End If
            Next

            ' If there are no home sequence entries, nothing is sent.
            If CodeList.Count > 0 Then
                'goto home
                CodeListSync(CodeList)
            End If

        Catch ex As Exception
            ' Exceptions are only logged; execution continues to the button switch-off.
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try
        UC.Switchbutton(True, False, GotoRefBtn)
    End Sub

    ''' <summary>
    ''' Overload that shows the stop message on the status bar.
    ''' </summary>
    Private Function CodeSync(ByVal code As String) As Boolean
        Return CodeSync(code, False)
    End Function

    ''' <summary>
    ''' Sends one G-code line and polls IsMoving every 5 ms until motion ends, then returns False if
    ''' the macro was stopped. silent suppresses only the status-bar message; the debug log entry is
    ''' always written.
    ''' </summary>
    Private Function CodeSync(ByVal code As String, ByVal silent As Boolean) As Boolean
        DebugCodeSync(code)
        UC.Codesync(code)
        While IsMoving()
            Thread.Sleep(5)
        End While
        If IsMacroStopped() Then
            If Not silent Then
                DebugInfoStat("Probe stopped!")
            End If
            DebugInfo("---- CodeSync stopped! ----")
            Return False
        End If
        DebugInfo("CodeSync OK")
        Return True
    End Function

    ''' <summary>
    ''' List form of CodeSync; a stop is always reported on the status bar.
    ''' </summary>
    Private Function CodeListSync(ByVal codelist As List(Of String)) As Boolean
        DebugCodeListSync(codelist)
        UC.Codelist(codelist)
        While IsMoving()
            Thread.Sleep(5)
        End While
        If IsMacroStopped() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- CodeListSync stopped! ----")
            Return False
        End If
        DebugInfo("CodeListSync OK")
        Return True
    End Function

    ''' <summary>
    ''' Returns 0 when the machine coordinates LED is lit, otherwise the fixture from the current
    ''' modal state; the starting value of -1 is overwritten on both paths.
    ''' </summary>
    Friend Function GetDisplayFixture() As Integer
        Dim DisplayFix As Integer = -1
        If UC.GetLED(_MachineCoordsLED) Then
            DisplayFix = 0
        Else
            Dim Modals As New Modals(Me)
            DisplayFix = Modals.Fixture
        End If
        Return DisplayFix
    End Function

    ''' <summary>
    ''' Machine position of the last probe touch: the probe variable for this axis plus the current
    ''' fixture's work offset, the G92 offset and, for axis 3 only, the Z tool offset. An
    ''' out-of-range FixtureNo is logged and 0 is returned, which callers cannot tell apart from a
    ''' real reading.
    ''' </summary>
    Private Function GetMachFromProbe(ByVal Axis As Integer) As Double
        If FixtureNo < 1 Or FixtureNo > MaxFixtureNo Then
            DebugInfoStat("Invalid fixture number: " & FixtureNo.ToString)
            Return 0
        End If

        Dim dxyz1 As Double = UC.Getfielddouble(True, _G92OffsetFields + Axis - 1)
        Dim dxyz2 As Double = 0 'add tool offset? Needed for corrected Z
        If Axis = 3 Then dxyz2 = UC.Getfielddouble(True, _ToolOffsetZField)
        ' Work offset fields are laid out six per fixture, so FixtureNo 2 on axis 1 reads
        ' _WorkOffsetFields + 6.
        Dim dxyz3 As Double = UC.Getfielddouble(True, _WorkOffsetFields + 6 * (FixtureNo - 1) + Axis - 1)

        Return UC.Getvar(5061 + Axis - 1) + dxyz3 + dxyz1 + dxyz2 'probe reading (work off + g92)
    End Function

    ''' <summary>
    ''' Current work position of an axis, read from the fixture's block of six fields. For an
    ''' out-of-range FixtureNo it logs and returns 0, and callers then use 0 as their start point.
    ''' </summary>
    Friend Function GetWorkCoord(ByVal Axis As Integer) As Double
        If FixtureNo < 1 Or FixtureNo > MaxFixtureNo Then
            DebugInfoStat("Invalid fixture number: " & FixtureNo.ToString)
            Return 0
        End If

        Dim dxyz As Double = UC.Getfielddouble(True, _WorkCoords + 6 * (FixtureNo - 1) + Axis - 1) 'work coord

        Return dxyz 'work coordinate (work off)
    End Function

    ''' <summary>
    ''' Machine position of an axis; there is no fixture check because the fields are indexed by
    ''' axis alone.
    ''' </summary>
    Friend Function GetMachCoord(ByVal Axis As Integer) As Double
        Dim dxyz As Double = UC.Getfielddouble(True, _MachCoordFields + Axis - 1) 'machine coordinate
        Return dxyz ' machCoord
    End Function

    ''' <summary>
    ''' Turns a machine position from the probe methods into a G10 L2 work offset. It subtracts the
    ''' G92 offset and, for axis 3, the Z tool offset, then writes the value to the current fixture,
    ''' or to fixtures 1 through MaxFixtureNo when ZeroOnAllOffsets is set. Results.Update runs
    ''' whether or not the G10 lines succeeded.
    ''' </summary>
    Private Function ZeroAxis(ByVal Axis As Integer, ByVal Mach As Double) As Boolean

        If FixtureNo < 1 Or FixtureNo > MaxFixtureNo Then
            DebugInfoStat("Invalid fixture number: " & FixtureNo.ToString)
            Return False
        End If

        Dim CodeList As List(Of String) = New List(Of String)
        Dim dxyz, dxyz1, dxyz2 As Double
        Dim Result As Boolean
        Dim value, axiName, CodeStr As String
        axiName = AxisName(Axis)

        dxyz1 = UC.Getfielddouble(True, _G92OffsetFields + Axis - 1)
        dxyz2 = 0 'additional add for tool offset? Needed for corrected Z
        If Axis = 3 Then dxyz2 = UC.Getfielddouble(True, _ToolOffsetZField)
        ' Removes the G92 and tool offset terms that GetMachFromProbe added. For example, Mach
        ' 12.0 with a G92 offset of 2.0 and no tool offset writes 10.0.
        dxyz = Mach - dxyz1 - dxyz2

        If ZeroOnAllOffsets Then
            ' Every fixture gets the same axis and value; the value string is rebuilt on each pass
            ' but does not change.
            For i As Integer = 1 To MaxFixtureNo
                value = dxyz.ToString("F6")
                CodeStr = "G10 L2 P" & i.ToString() & " " & axiName & value
                CodeList.Add(CodeStr)
            Next
        Else
            value = dxyz.ToString("F6")
            CodeStr = "G10 L2 P" & FixtureNo.ToString() & " " & axiName & value
            CodeList.Add(CodeStr)
        End If

        Result = CodeListSync(CodeList)
        Results.Update()
        Return Result
    End Function

    ''' <summary>
    ''' Combined offset for any fixture: the negated sum of its work offset, the G92 offset and, for
    ''' axis 3, the Z tool offset. Unlike the other readers it does not range-check the fixture
    ''' number.
    ''' </summary>
    Friend Function GetOffset(ByVal Fixture As Integer, ByVal Axis As Integer) As Double
        Dim dxyz1 As Double = UC.Getfielddouble(True, _G92OffsetFields + Axis - 1)
        Dim dxyz2 As Double = 0
        If Axis = 3 Then dxyz2 = UC.Getfielddouble(True, _ToolOffsetZField)
        Dim dxyz3 As Double = UC.Getfielddouble(True, _WorkOffsetFields + 6 * (Fixture - 1) + Axis - 1)
        Return 0 - dxyz3 - dxyz1 - dxyz2
    End Function

    ''' <summary>
    ''' Rapid to a machine coordinate. The CodeSync result is ignored and the stop is checked again
    ''' here, so a stop returns False either way.
    ''' </summary>
    Private Function GotoMach(ByVal Axis As Integer, ByVal Coord As Double) As Boolean
        CodeSync(G00G53str(Axis, Coord))
        If IsMacroStopped() Then
            DebugInfoStat("Probe stopped!")
            DebugInfo("---- GotoMach stopped! ----")
            Return False
        End If
        Return True
    End Function

End Class
