''' <summary>
''' Runs the Pinout plug-in inside a HostRun host and checks its window by reading private fields
''' and invoking private methods of the plug-in's form and its port controls through reflection.
''' Each test writes profile keys or host fields, calls Host.Start(Dll), and then inspects the
''' window. Port, Call_ and FormField each fetch the form from the plug-in's MyForm field, so they
''' work only after that start. Changes made while the plug-in runs are awaited with
''' HostRun.WaitFor, because the window takes them up after the write rather than at once.
''' </summary>
Public Class PinoutTests
  Const Dll As String = "Pinout.dll"

  ''' <summary>
  ''' Returns element n, zero-based, of the form's private Ports array, so Port(run, 0) is the
  ''' control the tests call port1. Only the reference is read here; its methods are run through
  ''' Call_.
  ''' </summary>
  Private Shared Function Port(run As HostRun, n As Integer) As Object
    Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
    Dim ports = DirectCast(f.GetType.GetField("Ports", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f), Array)
    Return ports.GetValue(n)
  End Function

  ''' <summary>
  ''' Invokes a private instance method of target through HostRun.On with the plug-in form, so the
  ''' call runs on the thread that owns that form, and returns its result boxed. The method is found
  ''' by name alone, so ParamArray args must match its one signature, for example GetInfo with one
  ''' Integer pin.
  ''' </summary>
  Private Shared Function Call_(run As HostRun, target As Object, method As String, ParamArray args() As Object) As Object
    Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
    Return HostRun.On(f, Function() target.GetType.GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, args))
  End Function

  <Fact>
  Public Sub TheWindowShowsThePinsOfTheProfileAndTheLiveInputs()
    ' The plug-in's ini is deleted first, so the function monitor column checked below must have
    ' been written during this run.
    Dim ini As String = Path.Combine(Application.StartupPath, "Plugins", "Pinout.ini")
    If File.Exists(ini) Then File.Delete(ini)
    Using run As New HostRun("pinout")
      ' Each entry is section|key|value. They put X limit minus on port 1 pin 10 (active low), M3
      ' on pin 2, and X and Y home on pins 4 and 5. A FaultSignals entry puts "Door open" on pin
      ' 11. Pins 4 and 5 are later reported as outputs.
      For Each k In {"IOsetup|Xlimitminusport|1", "IOsetup|Xlimitminuspin|10", "IOsetup|Xlimitminusactivelow|True", "IOsetup|M3port|1", "IOsetup|M3pin|2",
                     "IOsetup|Xhomeport|1", "IOsetup|Xhomepin|4", "IOsetup|Yhomeport|1", "IOsetup|Yhomepin|5",
                     "Plugins_enabled|FaultSignals.dll|True", "FaultSignals|Enable1|True", "FaultSignals|Port1|1", "FaultSignals|Pin1|11", "FaultSignals|Description1|Door open"}
        Dim p() As String = k.Split("|"c)
        run.Host.Exec.Writekey(p(0), p(1), p(2))
      Next
      ' Starting after the writes means the window is built from these keys.
      run.Host.Start(Dll)
      Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
      Assert.True(run.OnUI(Function() f.Visible))
      Dim port1 As Object = Port(run, 0)
      ' GetInfo takes a pin number on that port and returns its function text. The leading slash
      ' appears only on pin 10, the one pin set active low, and pin 11 shows the FaultSignals
      ' description.
      Assert.Equal("/X Limit -", Call_(run, port1, "GetInfo", 10))
      Assert.Equal("M3 Spindle CW", Call_(run, port1, "GetInfo", 2))
      Assert.Equal("Door open", Call_(run, port1, "GetInfo", 11))
      Assert.Contains("Column1=I,38,X Limit -", File.ReadAllText(ini))
      ' Each live check is made with its own tab selected: index 1 for the port's pin LED, then
      ' index 0 for the function monitor.
      run.Host.OnUI(Sub() DirectCast(run.Find(f, "tcPorts"), TabControl).SelectedIndex = 1)
      run.Host.Command("led 10 1")
      HostRun.WaitFor(Function() CBool(Call_(run, port1, "GetLED", 10)))
      run.Host.OnUI(Sub() DirectCast(run.Find(f, "tcPorts"), TabControl).SelectedIndex = 0)
      run.Host.Command("led 38 1")
      ' FnLEDState is a two-dimensional Boolean array. Element (0, 0) is awaited after LED 38 goes
      ' on, and 38 is the number in the first monitor column "I,38,X Limit -" asserted above.
      HostRun.WaitFor(Function() CBool(DirectCast(FormField(run, "FnLEDState"), Boolean(,))(0, 0)))

      Assert.Contains("Invalid I/O pin for X Home: port 1, pin 4 is output", CStr(FormField(run, "Problems")))
      ' M3 moves to pin 3 and X home to pin 12. After host button 167 is switched on, pin 3
      ' showing M3 is the sign that the new keys were read.
      run.Host.Exec.Writekey("IOsetup", "M3pin", "3")
      run.Host.Exec.Writekey("IOsetup", "Xhomepin", "12")
      run.Host.Mainform.AS3.Switchbutton(True, 167)
      HostRun.WaitFor(Function() CStr(Call_(run, port1, "GetInfo", 3)) = "M3 Spindle CW")
      ' Pin 2 has no wait condition of its own, so a short pause lets the refresh finish before it
      ' is checked to be empty.
      Threading.Thread.Sleep(300)
      Assert.Equal("", Call_(run, port1, "GetInfo", 2))
      ' The problems are listed anew: the mended one is gone, the other one is listed once.
      Dim problems As String = CStr(FormField(run, "Problems"))
      Assert.DoesNotContain("X Home", problems)
      Assert.Single(Text.RegularExpressions.Regex.Matches(problems, "Invalid I/O pin for Y Home: port 1, pin 5 is output"))
      ' The active-low pin keeps its slash across the reload.
      Assert.Equal("/X Limit -", Call_(run, port1, "GetInfo", 10))
      run.Host.Mainform.AS3.Switchbutton(False, 167)
    End Using
  End Sub

  ''' <summary>
  ''' Looks the field up with public and non-public instance flags, then retries with a leading
  ''' underscore. This covers plain fields and the _name backing fields that VB creates for
  ''' WithEvents controls. If neither name exists, GetValue is called on Nothing and throws. Nothing
  ''' here switches to the UI thread.
  ''' </summary>
  Private Shared Function FormField(run As HostRun, name As String) As Object
    Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
    Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
    Return If(f.GetType.GetField(name, flags), f.GetType.GetField("_" & name, flags)).GetValue(f)
  End Function

  <Fact>
  Public Sub TheBoardIdChoosesTheLayoutAndProblemsAreListed()
    Using run As New HostRun("pinout-m44")
      run.Host.Mainform.AS3.Setfieldtext("Device: UC300ETH_M44", 907)
      ' An E-Stop on port 5, pin 5 is a pin that this board reports as an output, which produces
      ' the problem checked below.
      run.Host.Exec.Writekey("IOsetup", "Estopport", "5")
      run.Host.Exec.Writekey("IOsetup", "Estoppin", "5")
      run.Host.Start(Dll)
      Dim tabs = DirectCast(FormField(run, "tcPorts"), TabControl)
      ' The tab texts are collected on the UI thread; on this board one tab is titled "Input
      ' port".
      Assert.Contains("Input port", run.OnUI(Function() tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray()))
      ' Port(run, 3) is the fourth port, and on this board its pin 1 reads "[4/I5]".
      Assert.Equal("[4/I5]", Call_(run, Port(run, 3), "GetInfo", 1))
      Assert.Contains("Invalid I/O pin for E-Stop: port 5, pin 5 is output", CStr(FormField(run, "Problems")))
      Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
      ' The click is posted with BeginInvoke, so the test thread is not held while the
      ' ShowProblems dialog is open and can go on to WaitForm.
      f.BeginInvoke(New Action(Sub() DirectCast(FormField(run, "btnProblems"), Button).PerformClick()))
      Dim dialog As Form = run.WaitForm(Function(x) x.Name = "ShowProblems")
      Assert.Contains("port 5, pin 5 is output", run.OnUI(Function() run.Find(dialog, "TextBox1").Text))
      run.Host.OnUI(Sub() DirectCast(run.Find(dialog, "btnClose"), Button).PerformClick())
      ' The run ends only after the dialog has left the open forms.
      HostRun.WaitFor(Function() Not run.OpenForms().Contains(dialog))
    End Using
    Using run As New HostRun("pinout-analog")
      run.Host.Mainform.AS3.Setfieldtext("Device: UC300ETH_5LPT", 907)
      ' Analog input 1 is set to variable 5, so GetAnInVar(1) returns "#5". Host field 909 holds
      ' 1234, and the tbAnIn1 box on tab 6 is awaited to show that text.
      run.Host.Exec.Writekey("Analogsetup", "Input1var", "5")
      run.Host.Mainform.AS3.Setfieldtext("1234", 909)
      run.Host.Start(Dll)
      Dim analog As Control = DirectCast(FormField(run, "Analog"), Control)
      Assert.Equal("#5", Call_(run, analog, "GetAnInVar", 1))
      run.Host.OnUI(Sub() DirectCast(FormField(run, "tcPorts"), TabControl).SelectedIndex = 6)
      HostRun.WaitFor(Function() run.OnUI(Function() run.Find(DirectCast(run.PluginField(Dll, "MyForm"), Form), "tbAnIn1").Text) = "1234")
    End Using
    Using run As New HostRun("pinout-isobob")
      run.Host.Mainform.AS3.Setfieldtext("Device: UC300ETH_ISOBOB", 907)
      run.Host.Start(Dll)
      ' On the ISOBOB board the connector button is disabled.
      Assert.False(run.OnUI(Function() DirectCast(FormField(run, "btnConnector"), Button).Enabled))
    End Using
    Using run As New HostRun("pinout-unknown")
      run.Host.Mainform.AS3.Setfieldtext("Device: XYZ", 907)
      run.Host.Start(Dll)
      ' An unknown device line is listed as invalid, and Device falls back to "UC100".
      Assert.Contains("Device type 'Device: XYZ' invalid", CStr(FormField(run, "Problems")))
      Assert.Equal("UC100", FormField(run, "Device"))
    End Using
  End Sub

  <Fact>
  Public Sub TheConnectorSwitchesTheMonitorResetsJogStopsWhileActiveAndCloseSavesThePosition()
    Dim ini As String = Path.Combine(Application.StartupPath, "Plugins", "Pinout.ini")
    Using run As New HostRun("pinout-buttons")
      run.Host.Start(Dll)
      Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
      Dim port1 As Object = Port(run, 0)
      ' IsDB25 must differ before and after one connector click, so each click toggles the
      ' connector type.
      Dim wasDB25 As Boolean = CBool(Call_(run, port1, "IsDB25"))
      run.Host.OnUI(Sub() DirectCast(FormField(run, "btnConnector"), Button).PerformClick())
      Assert.NotEqual(wasDB25, CBool(Call_(run, port1, "IsDB25")))
      Dim pinout As New IniReader(ini)
      ' The first monitor column is overwritten with a single entry. The reset must rewrite it to
      ' the default that starts with "I,38,X Limit -", the same value the first test finds after a
      ' fresh start.
      pinout.Write("FunctionMonitor", "Column1", "I,1,Only one")
      run.Host.OnUI(Sub() DirectCast(FormField(run, "btnResetFnM"), Button).PerformClick())
      Assert.StartsWith("I,38,X Limit -", pinout.ReadString("FunctionMonitor", "Column1"))
      ' Without a window manager nothing activates a window, so the form's own events are raised.
      Dim raise = Sub(name As String) run.Host.OnUI(Sub() GetType(Form).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty}))
      ' While the window is active, the host's jogdisabled is set, and deactivating the window
      ' clears it again.
      raise("OnActivated")
      Assert.True(run.Host.Exec.jogdisabled)
      raise("OnDeactivate")
      Assert.False(run.Host.Exec.jogdisabled)
      ' WindowPos is set to a value that does not match the final pattern, so a match proves that
      ' closing wrote a fresh position of two integers, such as "-8,120".
      pinout.Write("Pinout", "WindowPos", "none")
      run.Host.OnUI(Sub() DirectCast(FormField(run, "btnClose"), Button).PerformClick())
      ' IsDisposed marks the end of the close before the ini is read.
      HostRun.WaitFor(Function() f.IsDisposed)
      Assert.Matches("^-?\d+,-?\d+$", pinout.ReadString("Pinout", "WindowPos"))
    End Using
  End Sub

  <Fact>
  Public Sub TheSmallViewKeepsItsLookAndBringsTheMainWindowBack()
    Dim ini As New IniReader(Path.Combine(Application.StartupPath, "Plugins", "Pinout.ini"))
    Using run As New HostRun("pinout-small")
      run.Host.Start(Dll)
      Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
      ' The small view click hides the main form and shows svForm; both conditions are awaited
      ' together on the UI thread.
      run.Host.OnUI(Sub() DirectCast(FormField(run, "btnSmallView"), Button).PerformClick())
      Dim sv As Form = DirectCast(FormField(run, "svForm"), Form)
      HostRun.WaitFor(Function() run.OnUI(Function() sv.Visible And Not f.Visible))
      ' The menu items are read from the small view's fields named with a leading underscore.
      Dim item = Function(name As String) DirectCast(sv.GetType.GetField("_" & name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(sv), ToolStripMenuItem)
      ' All three clicks run in one UI call: 50% opacity, a dark background, then close. Closing
      ' must bring the main window back and leave both choices saved.
      run.Host.OnUI(Sub()
                      item("Opa50").PerformClick()
                      item("BackDark").PerformClick()
                      item("CloseToolStripMenuItem").PerformClick()
                    End Sub)
      HostRun.WaitFor(Function() run.OnUI(Function() f.Visible))
      ' The value is parsed with the invariant culture, so "0.5" reads as 0.5 under any locale.
      Assert.Equal(0.5, Double.Parse(ini.ReadString("SmallView", "Opacity"), Globalization.CultureInfo.InvariantCulture))
      Assert.Equal("True", ini.ReadString("SmallView", "DarkTheme"))
    End Using
  End Sub
  <Fact>
  Public Sub AForeignProfileShowsItsOwnPinsWithoutLiveInputsAndBack()
    ' The file dialog opens in the working folder; a short name keeps Mono's combo box from scrolling.
    Dim file As String = "foreign-pinout.pro"
    Dim foreign As New IniReader(Path.Combine(Environment.CurrentDirectory, file))
    ' An input trigger and the probe both sit on pin 13, and an output trigger sits on pin 14,
    ' which gives the combined texts checked below.
    For Each k In {"Statistics|UCdevicetype|UC100", "Triggers|Inputtrigger1button|128", "Triggers|Inputtrigger1port|1", "Triggers|Inputtrigger1pin|13",
                   "Triggers|Outputtrigger1LED|54", "Triggers|Outputtrigger1port|1", "Triggers|Outputtrigger1pin|14",
                   "IOsetup|Probeport|1", "IOsetup|Probepin|13"}
      Dim p() As String = k.Split("|"c)
      foreign.Write(p(0), p(1), p(2))
    Next
    Using run As New HostRun("pinout-own")
      run.Host.Start(Dll)
      Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
      ' The click is posted because the file dialog holds the UI thread until it closes.
      f.BeginInvoke(New Action(Sub() DirectCast(FormField(run, "btnForeign"), Button).PerformClick()))
      Dim open As Form = run.WaitForm(Function(x) x IsNot f AndAlso x.Text = "Open")
      run.Host.OnUI(Sub()
                      ' Every control of the Open dialog is gathered, since add recurses into each
                      ' child through its own variable.
                      Dim all As New List(Of Control)
                      Dim add As Action(Of Control) = Sub(c)
                                                        all.Add(c)
                                                        For Each child As Control In c.Controls
                                                          add(child)
                                                        Next
                                                      End Sub
                      add(open)
                      ' The file name goes into the first control whose exact type is ComboBox and
                      ' that can be edited; then the dialog's Open button is clicked.
                      all.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) And c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                      all.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                    End Sub)
      ' A SelectDevice dialog follows the file choice, and its Select button accepts it.
      Dim selectDevice As Form = run.WaitForm(Function(x) x.Name = "SelectDevice")
      run.Host.OnUI(Sub() DirectCast(run.Find(selectDevice, "btnSelect"), Button).PerformClick())
      HostRun.WaitFor(Function() run.OnUI(Function() f.Text.EndsWith("- Foreign profile")))
      Dim port1 As Object = Port(run, 0)
      ' Pin 13 carries both the probe and the trigger's Cyclestart, joined by ", ".
      Assert.Equal("Probe, Cyclestart", Call_(run, port1, "GetInfo", 13))
      Assert.Equal("Cyclerunning", Call_(run, port1, "GetInfo", 14))
      run.Host.OnUI(Sub() DirectCast(FormField(run, "tcPorts"), TabControl).SelectedIndex = 1)
      ' In the foreign view the live inputs are not shown: after LED 13 and 300 ms, pin 13 is
      ' still unlit.
      run.Host.Command("led 13 1")
      Threading.Thread.Sleep(300)
      Assert.False(CBool(Call_(run, port1, "GetLED", 13)))
      ' The UCCNC button returns to the host's own profile, and the title drops "Foreign". The
      ' same LED then shows on pin 13 of a freshly fetched port.
      run.Host.OnUI(Sub() DirectCast(FormField(run, "btnUCCNC"), Button).PerformClick())
      Assert.DoesNotContain("Foreign", run.OnUI(Function() f.Text))
      run.Host.OnUI(Sub() DirectCast(FormField(run, "tcPorts"), TabControl).SelectedIndex = 1)
      HostRun.WaitFor(Function() CBool(Call_(run, Port(run, 0), "GetLED", 13)))
    End Using
  End Sub
End Class
