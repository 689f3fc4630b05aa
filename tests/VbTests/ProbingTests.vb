''' <summary>
''' Drives the Probing plug-in in a HostRun host through its screen buttons, fields and Informplugin
''' messages, and checks the fields and the host output it produces. Start runs the typed host
''' commands before the plug-in starts, so the surfaces, LEDs and checks they name are in place, and
''' waits until the plug-in shows its modal text. Until captures the output from a mark up to an
''' ending marker. StartProbe, Confirm and Paused build on Until to run one probe and answer its
''' prompts. Several tests open a profile again with HostRun(name, False) to read what the earlier
''' run saved.
''' </summary>
Public Class ProbingTests
  Const Dll As String = "Probing.dll"

  ''' <summary>Starts the plug-in with fine distance 1 and feeds 100 / 10, after the given typed commands.</summary>
  Private Shared Function Start(profile As String, ParamArray commands() As String) As HostRun
    Dim run As New HostRun(profile)
    ' The commands run before Start(Dll), so the plug-in starts into that state.
    For Each c In commands : run.Host.Command(c) : Next
    run.Host.Start(Dll)
    ' Any later SetFields on 2706, 2709 or 2710 replaces these start values.
    SetFields(run, 2706, "1", 2709, "100", 2710, "10")
    ' The loop reads the modal text once before the buttons are taken.
    HostRun.WaitFor(Function() Field(run, 2700) = "Probe tool in Z using touch probe, move back")
    Return run
  End Function

  Private Shared Sub SetFields(run As HostRun, ParamArray pairs() As Object)
    ' Pairs alternate field number and text, so SetFields(run, 2706, "1", 2709, "100") sets two
    ' fields. An odd count puts pairs(i + 1) out of range on the last step.
    For i As Integer = 0 To pairs.Length - 1 Step 2
      run.Host.Mainform.AS3.Setfieldtext(CStr(pairs(i + 1)), CInt(pairs(i)))
    Next
  End Sub

  Private Shared Function Field(run As HostRun, n As Integer) As String
    Return run.Host.Mainform.AS3.Getfield(n)
  End Function

  Private Shared Sub Press(run As HostRun, ParamArray buttons() As Integer)
    For Each b In buttons : run.Host.PressButton(b, True) : Next
  End Sub

  ''' <summary>What the host printed from now until the probe run ends (the safe probe mode is given back).</summary>
  Private Shared Function Until(run As HostRun, action As Action, Optional ending As String = "CALLBUTTON: 546") As String
    ' The output length is marked before the action, so only newer text can satisfy the ending,
    ' and the returned string starts at that mark.
    Dim from As Integer = run.Output.Length
    action()
    Try
      HostRun.WaitFor(Function() run.Output.Substring(from).Contains(ending))
    Catch e As TimeoutException
      ' The message carries the text captured since the mark, so a failing test shows what the
      ' host printed.
      Throw New TimeoutException("no '" & ending & "' in:" & Environment.NewLine & run.Output.Substring(from))
    End Try
    Return run.Output.Substring(from)
  End Function

  ''' <summary>Presses Start probing and waits for the button to go off: a tool probe inside gives the safe probe mode back too.</summary>
  Private Shared Function StartProbe(run As HostRun) As String
    ' A separate mark is taken because Until's text is discarded here. The result covers the whole
    ' probe, up to the moment button 821 turns off.
    Dim from As Integer = run.Output.Length
    Until(run, Sub() Press(run, 821))
    HostRun.WaitFor(Function() Not run.Host.Mainform.AS3.Getbuttonstate(821))
    Return run.Output.Substring(from)
  End Function

  ''' <summary>Answers a Confirm prompt (or resumes a pause) with Start probing.</summary>
  Private Shared Sub Confirm(run As HostRun, prompt As String)
    ' Order matters: first the prompt, then the paused LED, then the press. A press made earlier
    ' could arrive before the pause takes Start probing.
    run.WaitOutput("STATUS: " & prompt)
    Paused(run)
    Press(run, 821)
  End Sub

  ''' <summary>Waits for the paused LED, which comes on just before the pause takes Start probing.</summary>
  Private Shared Sub Paused(run As HostRun)
    HostRun.WaitFor(Function() run.Host.Exec.GetLED(301))
    ' The 50 ms covers the gap between the LED coming on and the pause taking the button.
    Threading.Thread.Sleep(50)
  End Sub

  Private Shared Function Inform(run As HostRun, message As String) As Object
    ' The plug-in's answer comes back as Object, so the tests compare it with True, False or a
    ' string.
    Return run.Host.Exec.Informplugin(Dll, message)
  End Function

  <Fact>
  Public Sub ItStartsOnANewEnoughHostAndKeepsItsSettingsPerMode()
    Using run As New HostRun("probing-old")
      ' With this version line in field 902, ISPLUGINENABLED answers False; a run made by Start
      ' answers True.
      run.Host.Mainform.AS3.Setfieldtext("Software version: 1.2111", 902)
      run.Host.Start(Dll)
      Assert.Equal(False, Inform(run, "ISPLUGINENABLED"))
    End Using
    Using run = Start("probing-settings")
      Assert.Equal(True, Inform(run, "ISPLUGINENABLED"))
      Assert.True(run.Host.Mainform.AS3.Getbuttonstate(801))
      ' Setting 1.5 and pressing 885 writes FineDistance 1.5 into the profile at once.
      SetFields(run, 2706, "1.5")
      Press(run, 885)
      Assert.Equal("1.5", run.Host.Exec.Readkey("Probing", "FineDistance", ""))
      ' Pressing 876 and 802 and then typing 2.5 leaves the value to be saved when the run closes.
      ' The reopened profile holds Set_Simple starting "0,2.5,", button 802 comes back on, and
      ' pressing 801 shows that mode's own 0.
      Press(run, 876, 802)
      SetFields(run, 2706, "2.5")
    End Using
    Using run As New HostRun("probing-settings", False)
      ' Set_Simple is read before the plug-in starts again, so the earlier run wrote it.
      Assert.StartsWith("0,2.5,", run.Host.Exec.Readkey("Probing", "Set_Simple", ""))
      run.Host.Start(Dll)
      Assert.True(run.Host.Mainform.AS3.Getbuttonstate(802))
      Assert.Equal("2.5", Field(run, 2706))
      Press(run, 801)
      Assert.Equal("0", Field(run, 2706))
    End Using
    ' the same under a culture with a ',' decimal
    Dim comma As New Globalization.CultureInfo("de-DE")
    Using run As New HostRun("probing-comma")
      run.Host.OnUI(Sub()
                      ' The culture is set on the UI thread in the same call as Start, so the
                      ' plug-in runs under de-DE. The profile still stores "2.5", while the field
                      ' shows and accepts "2,5".
                      Threading.Thread.CurrentThread.CurrentCulture = comma
                      run.Host.Start(Dll)
                    End Sub)
      Press(run, 876, 802)
      SetFields(run, 2706, "2,5")
    End Using
    Using run As New HostRun("probing-comma", False)
      Assert.StartsWith("0,2.5,", run.Host.Exec.Readkey("Probing", "Set_Simple", ""))
      run.Host.OnUI(Sub()
                      Threading.Thread.CurrentThread.CurrentCulture = comma
                      run.Host.Start(Dll)
                    End Sub)
      Assert.Equal("2,5", Field(run, 2706))
    End Using
  End Sub

  <Fact>
  Public Sub TheModeAxisAndToggleButtonsSelectTheStatusShowsThePlanAndTheToolItsDiameter()
    Using run = Start("probing-select")
      ' 804 with 822 gives "Find center in X". Pressing 823 turns 822 off and gives "Find center
      ' in Y", while 804 stays on.
      Press(run, 804, 822)
      Assert.Equal("Find center in X", Field(run, 2700))
      Press(run, 812, 828, 823)
      Assert.True(run.Host.Mainform.AS3.Getbuttonstate(804))
      Assert.False(run.Host.Mainform.AS3.Getbuttonstate(828))
      Assert.False(run.Host.Mainform.AS3.Getbuttonstate(822))
      Assert.Equal("Find center in Y", Field(run, 2700))
      Press(run, 806, 814, 822, 829)
      Assert.Equal("Probe -Y, move back, probe +X, move back", Field(run, 2700))
      Press(run, 853)
      Assert.True(run.Host.Mainform.AS3.Getbuttonstate(853))
      ' Tool 3 gets diameter 6 in the tool table, and field 2705 follows once tool 3 becomes
      ' current.
      run.Host.Exec.Writekey("Tooltablevalues", "Tooldiameter3", "6")
      run.Host.Exec.Setcurrenttool(3)
      HostRun.WaitFor(Function() Field(run, 2705) = "6")
    End Using
  End Sub

  <Fact>
  Public Sub EachModeMeasuresTheSurfacesAndZeroWritesTheWorkOffsets()
    ' The surfaces lie at X 10 and -10, Y 8 and -12, and Z 5. The center modes therefore expect 10
    ' and -10, a width of 20 and a center of 0 in X, and 8 and -12, a width of 20 and a center of
    ' -2 in Y.
    Using run = Start("probing-modes", "code G0 G53 Z20", "surface X 10 -10", "surface Y 8 -12", "surface Z 5")
      ' mode and axis buttons, P1, P2, C, start position; results 2711-2714 (axis 1) and 2716-2719 (axis 2)
      Dim cases = {
        ({802, 824}, "-30", "0", "0", "X0 Y0", {"5.0000", "", "", ""}, {"", "", "", ""}),
        ({804, 822}, "30", "0", "0", "X0 Y0", {"10.0000", "-10.0000", "20.0000", "0.0000"}, {"", "", "", ""}),
        ({805, 822, 836}, "30", "0", "5", "X0 Y0", {"10.0000", "-10.0000", "20.0000", "0.0000"}, {"", "", "", ""}),
        ({806, 813, 822, 829}, "30", "30", "0", "X0 Y0", {"-10.0000", "", "", ""}, {"-12.0000", "", "", ""}),
        ({807, 817, 822, 829}, "10", "10", "0", "X-15 Y-17", {"-10.0000", "", "", ""}, {"-12.0000", "", "", ""}),
        ({808, 822, 829}, "30", "30", "0", "X0 Y0", {"10.0000", "-10.0000", "20.0000", "0.0000"}, {"8.0000", "-12.0000", "20.0000", "-2.0000"}),
        ({809, 822, 829}, "30", "30", "0", "X0 Y0", {"10.0000", "-10.0000", "20.0000", "0.0000"}, {"8.0000", "-12.0000", "20.0000", "-2.0000"}),
        ({810, 822, 829, 836}, "30", "30", "5", "X0 Y0", {"10.0000", "-10.0000", "20.0000", "0.0000"}, {"8.0000", "-12.0000", "20.0000", "-2.0000"}),
        ({811, 822, 829, 836}, "30", "30", "5", "X0 Y0", {"10.0000", "-10.0000", "20.0000", "0.0000"}, {"8.0000", "-12.0000", "20.0000", "-2.0000"})}
      For Each c In cases
        Press(run, c.Item1)
        SetFields(run, 2701, c.Item2, 2702, c.Item3, 2703, c.Item4)
        ' Each case starts from G53 Z20 plus its own X and Y start position.
        run.Host.Command("code G0 G53 Z20 " & c.Item5)
        Assert.Contains("successfully", StartProbe(run))
        ' Assert.Equal compares the expected array with the field texts element by element.
        Assert.Equal(c.Item6, {2711, 2712, 2713, 2714}.Select(Function(n) Field(run, n)))
        Assert.Equal(c.Item7, {2716, 2717, 2718, 2719}.Select(Function(n) Field(run, n)))
      Next

      Press(run, 803, 822, 835)
      SetFields(run, 2701, "30", 2703, "10")
      run.Host.Command("code G0 G53 Z20 X0 Y0")
      Assert.Contains("Angle probed successfully", StartProbe(run))
      Assert.Equal("0.0000", Field(run, 2715))

      Press(run, 802, 824, 851)
      SetFields(run, 2701, "-30")
      ' With 851, the Z result 5 is written as G10 L2 P1 Z5.000000, host field 135 becomes 5, and
      ' field 141 stays 0. With 852, the same result goes to P6 and field 165.
      Assert.Contains("G10 L2 P1 Z5.000000", StartProbe(run))
      Assert.Equal("5", Field(run, 135))
      Assert.Equal("0", Field(run, 141))
      Press(run, 852)
      Dim all As String = StartProbe(run)
      Assert.Contains("G10 L2 P6 Z5.000000", all)
      Assert.Equal("5", Field(run, 165))

      ' Given without a height, the Z surface leaves the probe nothing to touch.
      run.Host.Command("surface Z")
      Assert.Contains("Probe did not touch!", StartProbe(run))
    End Using
  End Sub

  <Fact>
  Public Sub ToolsAreProbedWithTheTouchMobileAndFixedProbe()
    Using run = Start("probing-tools", "code G0 G53 X0 Y0 Z20", "surface Z 5", "check 1 1", "check 10 1", "check 19 1", "led 56 1", "led 57 1", "led 58 1")
      SetFields(run, 2701, "-30")
      ' not homed: refused, and the motion mode is given back
      run.Host.Command("led 58 0")
      run.Host.Command("code G1")
      Assert.Contains("STATUS: The machine was not yet homed!", StartProbe(run))
      Assert.StartsWith("G1|", Field(run, 877))
      run.Host.Command("led 58 1")
      Press(run, 851)
      Assert.Contains("G10 L2 P1 Z5.000000", StartProbe(run))

      ' the mobile probe at X50, the workpiece referenced at the current height
      Press(run, 841)
      run.Host.Command("code G0 G53 X50 Z20")
      ' Button 846 is pressed as a host command, and Confirm answers its prompt; field 2720 then
      ' holds the saved X of 50.
      run.Host.Command("button 846")
      Confirm(run, "Save current as mobile probe position?")
      run.WaitOutput("STATUS: Mobile probe position saved")
      Assert.Equal("50.0000", Field(run, 2720))
      run.Host.Command("code G0 G53 X0 Z5")
      ' Referencing at Z5 probes with G31 in the mobile probe position.
      Dim referenced As String = Until(run, Sub()
                                              run.Host.Command("button 849")
                                              Confirm(run, "The machine will probe in mobile probe position to reference the workpiece")
                                            End Sub, "Workpiece referenced successfully.")
      Assert.Contains("G31 Z", referenced)
      run.Host.Command("code G0 G53 X0 Z20")
      Assert.Contains("Tool probed successfully.", StartProbe(run))
      ' After the tool probe, field 135 is 5 and field 871 is 0.
      Assert.Equal("5", Field(run, 135))
      Assert.Equal("0", Field(run, 871))

      ' the fixed probe: saving it probes it
      Press(run, 842)
      run.Host.Command("code G0 G53 X-40 Z20")
      ' Saving the fixed probe at X-40 also probes it, so Until waits for the save message after
      ' the confirmation, and field 2726 holds -40.
      Until(run, Sub()
                   run.Host.Command("button 847")
                   Confirm(run, "Save current as fixed probe position and start probing?")
                 End Sub, "Fixed probe position saved")
      Assert.Equal("-40.0000", Field(run, 2726))
      run.Host.Command("code G0 G53 X0 Z20")
      ' Button 850 references the workpiece without a prompt.
      Until(run, Sub() Press(run, 850), "Workpiece referenced successfully.")
      Assert.Contains("Tool probed successfully.", StartProbe(run))
    End Using
  End Sub

  <Fact>
  Public Sub APauseAndTheManualTouchWaitForStartProbingAndStopEndsThem()
    Using run = Start("probing-pause", "code G0 G53 Z20", "surface Z 5")
      Press(run, 802, 824, 855)
      SetFields(run, 2701, "-30")
      ' The pause is answered by Confirm, and the probe then finishes successfully.
      Assert.Contains("Probed successfully.", Until(run, Sub()
                                                           Press(run, 821)
                                                           Confirm(run, "Probe paused.")
                                                         End Sub))
      ' A stop during the pause ends the probe with "Probe stopped!".
      Assert.Contains("Probe stopped!", Until(run, Sub()
                                                     Press(run, 821)
                                                     Paused(run)
                                                     run.Host.Command("stop")
                                                   End Sub))
      Press(run, 855, 856)
      ' In the manual touch, jogging stays enabled. The machine is moved to Z4 by code, and a
      ' second press of 821 takes that position, so no G31 is sent and the result is 4.0000.
      Dim manual As String = Until(run, Sub()
                                          Press(run, 821)
                                          run.WaitOutput("STATUS: Touch Z in negative direction!")
                                          Paused(run)
                                          Assert.False(run.Host.Exec.jogdisabled)
                                          run.Host.Command("code G1 G53 Z4")
                                          Press(run, 821)
                                        End Sub)
      Assert.DoesNotContain("G31", manual)
      Assert.Equal("4.0000", Field(run, 2711))
    End Using
  End Sub

  <Fact>
  Public Sub ReferenceBlowerQuickJumpAndInfoButtons()
    Using run = Start("probing-buttons", "led 56 1", "led 57 1", "led 58 1", "check 1 1", "check 10 1", "check 19 1",
                      "field 7 -5", "field 22 -6", "field 37 -7", "combo 4 Z", "combo 5 X", "combo 6 Y")
      ' Fields 7, 22 and 37 hold -5, -6 and -7, and combos 4, 5 and 6 hold Z, X and Y. Button 858
      ' therefore moves Z to -7, then X to -5, then Y to -6, which is why Y-6 is the ending.
      Dim home As String = Until(run, Sub() Press(run, 858), "G00 G53 Y-6.000000")
      Assert.Contains("CODE: G00 G53 Z-7.000000" & Environment.NewLine & "CODE: G00 G53 X-5.000000", home)

      SetFields(run, 2740, "2")
      ' The pause lets the plug-in read field 2740 before the buttons are pressed; its 2 becomes
      ' the dwell G04 P2.0000 between M08 and M09.
      Threading.Thread.Sleep(200)
      Press(run, 879)
      Assert.Contains("CODE: M08" & Environment.NewLine & "CODE: G04 P2.0000" & Environment.NewLine & "CODE: M09", Until(run, Sub() Press(run, 884), "M09"))
      ' Fields 2738 and 2739 give output 1 3, which is switched on and then off.
      SetFields(run, 2738, "1", 2739, "3")
      Threading.Thread.Sleep(200)
      Press(run, 880)
      Until(run, Sub() Press(run, 884), "OUTPIN: 1 3 0")
      Assert.Contains("OUTPIN: 1 3 1", run.Output)

      ' Pressing 800 after mode 810 leaves 801 on.
      Press(run, 810, 800)
      Assert.True(run.Host.Mainform.AS3.Getbuttonstate(801))

      Press(run, 857)
      Dim info As Form = run.WaitForm(Function(f) f.Text = "Probing help")
      ' Without Probe_help.mht, the help window shows a text saying so.
      Assert.Contains("Probe_help.mht is missing", HostRun.On(info, Function() info.Controls(0).Text))
      info.Invoke(New Action(AddressOf info.Close))
      HostRun.WaitFor(Function() Not run.OpenForms().Contains(info))
    End Using
  End Sub

  <Fact>
  Public Sub AFixtureChangeRefreshesTheResultsAndApplyReadsTheMachineAgain()
    ' The Z surface is at 5.125 and P2 has a Z offset of 3. After fixture 55, which is P2 in the
    ' G10 L2 numbering, the result becomes 5.125 - 3 = 2.125.
    Using run = Start("probing-fixture", "code G0 G53 Z20", "surface Z 5.125", "code G10 L2 P2 Z3")
      Press(run, 802, 824)
      SetFields(run, 2701, "-30")
      StartProbe(run)
      Assert.Equal("5.1250", Field(run, 2711))
      run.Host.Command("fixture 55")
      HostRun.WaitFor(Function() Field(run, 2711) = "2.1250")
      Assert.Equal("G0|G17|G40|G49|G50|G55|G64|G69|G90|G94|G98", Field(run, 877))

      For Each c In {"led 58 1", "check 19 1", "field 37 -7", "combo 4 Z"} : run.Host.Command(c) : Next
      ' The settings typed after start take effect once 168 is pressed, so 858 moves Z to -7.
      run.Host.PressButton(168, True)
      Threading.Thread.Sleep(100)
      Until(run, Sub() Press(run, 858), "G00 G53 Z-7.000000")
    End Using
  End Sub

  <Fact>
  Public Sub MessagesAnswerAndSetTheDebugAndG31Post()
    Using run = Start("probing-messages", "code G0 G53 Z20", "surface Z 5", "check 19 1")
      Assert.Equal("1", Inform(run, "GETVERSION"))
      ' MOVETO answers False until DEBUG:ON and button 167. "Z12,5" is read with a comma as 12.5
      ' into field 873.
      Assert.Equal(False, Inform(run, "MOVETO:Z10"))
      Assert.Equal(True, Inform(run, "DEBUG:ON"))
      run.Host.PressButton(167, True)
      Threading.Thread.Sleep(100)
      Assert.Equal(True, Inform(run, "MOVETO:Z12,5"))
      Assert.Equal("12.5", Field(run, 873))
      Assert.Equal(True, Inform(run, "MOVETO:Z10"))
      Assert.Equal("10", Field(run, 873))
      Assert.Equal(True, Inform(run, "DEBUG:OFF"))
      Assert.Equal(True, Inform(run, "ENABLEG31POST:ON"))
      Assert.Equal(True, Inform(run, "SETG31POST:M1234"))
      Press(run, 802, 824)
      SetFields(run, 2701, "-30", 2706, "2")
      ' The G31 post code M1234 is printed right after the probe contact.
      Assert.Contains("G31 Z-20.000000 F100.0000" & Environment.NewLine & "PROBE: contact" & Environment.NewLine & "CODE: M1234", StartProbe(run))
      ' RESETPROBINGPLUGIN sets field 2706 back to 0.
      Inform(run, "RESETPROBINGPLUGIN")
      Assert.Equal("0", Field(run, 2706))
    End Using
  End Sub

  <Fact>
  Public Sub AFreshProfileLiftsToTheSafeHeightAndAnUnselectedAxisStaysUnselected()
    Using run = Start("probing-safe", "check 1 1", "check 10 1", "check 19 1")
      run.Host.PressButton(167, True)
      Threading.Thread.Sleep(100)
      ' Field 2734 set to 30 shows up in 2708. MOVETO:X5 then first lifts to G53 Z30 before moving
      ' X, and the run ends at M214.
      SetFields(run, 2734, "30")
      HostRun.WaitFor(Function() Field(run, 2708) = "30")
      Inform(run, "DEBUG:ON")
      Assert.Contains("CODE: G00 G53 Z30.000000" & Environment.NewLine & "CODE: G0 G53 X5.000000", Until(run, Sub() Inform(run, "MOVETO:X5"), "M214"))
      Press(run, 804)
    End Using
    Using run As New HostRun("probing-safe", False)
      run.Host.Start(Dll)
      ' After 804 was pressed and the profile reopened, none of 822, 823 and 824 is selected.
      Assert.False({822, 823, 824}.Any(Function(b) run.Host.Mainform.AS3.Getbuttonstate(b)))
    End Using
  End Sub
End Class
