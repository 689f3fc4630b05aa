''' <summary>
''' Checks the fault-signals plug-in by configuring signal slots, switching input LEDs with host
''' commands and watching the host's output lines, LEDs and the "Fault Signals" message window.
''' Start writes signal 1's keys plus any extras before loading the DLL. Tests that raise a window
''' end with CloseMessageWindow so the next run starts with none open. Timing checks pair fixed
''' sleeps, which must pass with nothing happening, with WaitOutput for the event that must come
''' afterwards.
''' </summary>
Public Class FaultSignalsTests
  Const Dll As String = "FaultSignals.dll"

  ''' <summary>Starts the plug-in with signal 1 on port 1, pin 10 (LED 10) and the given settings.</summary>
  Private Shared Function Start(profile As String, ParamArray keys() As String) As HostRun
    Dim run As New HostRun(profile)
    ' Each entry is "Name=Value" with no further "="; the extra keys follow the four defaults.
    For Each k In {"Enable1=True", "Port1=1", "Pin1=10", "Description1=Door open"}.Concat(keys)
      run.Host.Exec.Writekey("FaultSignals", k.Split("="c)(0), k.Split("="c)(1))
    Next
    run.Host.Start(Dll)
    Return run
  End Function

  Private Shared Function MessageWindow(run As HostRun) As Form
    Return run.WaitForm(Function(x) x.Text = "Fault Signals")
  End Function

  Private Shared Sub CloseMessageWindow(run As HostRun, w As Form)
    ' The host command "button 782" is what closes the window; the test then waits until it is
    ' gone.
    run.Host.Command("button 782")
    HostRun.WaitFor(Function() Not run.OpenForms().Contains(w))
  End Sub

  Private Shared Function Count(text As String, part As String) As Integer
    ' Counts matches by length loss, e.g. "ab ab" with part "ab" gives (5 - 1) \ 2 = 2.
    Return (text.Length - text.Replace(part, "").Length) \ part.Length
  End Function

  <Fact>
  Public Sub AResetSignalResetsOnceAndTheMessageWindowShowsItUntilButton782()
    Using run = Start("fs-reset", "Action1=DoReset")
      run.Host.Command("led 10 1")
      run.WaitOutput("CALLBUTTON: 512")
      Dim w As Form = MessageWindow(run)
      Assert.Equal("Reset", HostRun.On(w, Function() w.Controls("lblAction").Text))
      Assert.Equal("Caused by: Door open", HostRun.On(w, Function() w.Controls("lblSignals").Text))
      ' After the wait, a single CALLBUTTON line proves the reset was not repeated.
      Threading.Thread.Sleep(300)
      Assert.Equal(1, Count(run.Output, "CALLBUTTON: 512"))
      Assert.True(run.Host.Exec.GetLED(25))
      CloseMessageWindow(run, w)
    End Using
  End Sub

  <Fact>
  Public Sub AStopSignalActsOnlyWhileTheCycleRuns()
    Using run = Start("fs-stop", "Action1=DoStop")
      run.Host.Command("led 10 1")
      run.WaitOutput("STATUS: Fault Signals: Door open activated")
      ' An active stop signal sends nothing until LED 54 is set.
      Assert.DoesNotContain("CALLBUTTON: 130", run.Output)
      run.Host.Command("led 54 1")
      run.WaitOutput("CALLBUTTON: 130")
      ' The test expects the plug-in to clear LED 54 after the stop.
      HostRun.WaitFor(Function() Not run.Host.Exec.GetLED(54))
      CloseMessageWindow(run, MessageWindow(run))
    End Using
  End Sub

  <Fact>
  Public Sub AWarningWritesTheStatusLineAfterItsActionDelay()
    ' ActiveLow makes the signal active while LED 10 is off, so turning the LED on must give no
    ' warning. After LED 10 goes back off, the action delay keeps the warning away for more than
    ' 250 ms before it arrives.
    Using run = Start("fs-warning", "Action1=DoWarning", "ActionDelay1=10", "ActiveLow1=True")
      Threading.Thread.Sleep(200)
      run.Host.Command("led 10 1")
      Threading.Thread.Sleep(200)
      Assert.DoesNotContain("WARNING", run.Output)
      run.Host.Command("led 10 0")
      Threading.Thread.Sleep(250)
      Assert.DoesNotContain("WARNING", run.Output)
      run.WaitOutput("STATUS: WARNING! Active: Door open")
    End Using
  End Sub

  <Fact>
  Public Sub TheStartDelayHoldsTheSignalOffAfterArming()
    ' The start delay keeps the reset from firing within the first 500 ms, though the input is
    ' already active.
    Using run = Start("fs-startdelay", "Action1=DoReset", "StartDelay1=25")
      run.Host.Command("led 10 1")
      Threading.Thread.Sleep(500)
      Assert.DoesNotContain("CALLBUTTON: 512", run.Output)
      run.WaitOutput("CALLBUTTON: 512")
      CloseMessageWindow(run, MessageWindow(run))
    End Using
  End Sub

  <Fact>
  Public Sub SetLEDDrivesTheChosenLEDInvertedOrNot()
    ' Signal 1 is inverted, so LED 300 is lit while it is inactive and goes dark when it triggers,
    ' while signal 2 lights LED 301. Neither action writes a STATUS line.
    Using run = Start("fs-led", "Action1=DoSetLED", "LED1=300", "Invert1=True", "Enable2=True", "Port2=2", "Pin2=1", "Action2=DoSetLED", "LED2=301")
      HostRun.WaitFor(Function() run.Host.Exec.GetLED(300))
      run.Host.Command("led 10 1")
      run.Host.Command("led 69 1")
      HostRun.WaitFor(Function() Not run.Host.Exec.GetLED(300) And run.Host.Exec.GetLED(301))
      Assert.DoesNotContain("STATUS", run.Output)
    End Using
  End Sub

  <Fact>
  Public Sub ReleasingTheResetChecksTheSignalsAtOnceAndResetMessageReloads()
    Using run = Start("fs-buttons", "Action1=DoReset", "StartDelay1=1000")
      run.Host.Command("reset 1")
      run.Host.Command("led 10 1")
      Threading.Thread.Sleep(200)
      ' A zero start delay is written and then reloaded by the RESET message. Still nothing fires
      ' until "button 513".
      run.Host.Exec.Writekey("FaultSignals", "StartDelay1", "0")
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "RESET"))
      Threading.Thread.Sleep(200)
      Assert.DoesNotContain("CALLBUTTON: 512", run.Output)
      run.Host.Command("button 513")
      run.WaitOutput("CALLBUTTON: 512")
      CloseMessageWindow(run, MessageWindow(run))
    End Using
  End Sub

  <Fact>
  Public Sub TheSettingsDialogSavesAndMonitoringResumes()
    Using run As New HostRun("fs-config")
      run.Host.Start(Dll)
      run.Host.Command("config " + Dll)
      Dim f As Form = run.WaitForm("Fault Signals v")
      ' The plug-in sets CallUpdateStatus while its dialog is open, and the test expects it
      ' cleared once the dialog closes.
      HostRun.WaitFor(Function() CBool(run.PluginField(Dll, "CallUpdateStatus")))
      run.Host.OnUI(Sub()
                      ' The dialog's controls count from 0 while the stored keys count from 1, so
                      ' row 0 is saved as Enable1 and Pin1.
                      DirectCast(run.Find(f, "Enable0"), CheckBox).Checked = True
                      DirectCast(run.Find(f, "Port0"), NumericUpDown).Value = 1
                      DirectCast(run.Find(f, "Pin0"), NumericUpDown).Value = 5
                      run.Find(f, "Description0").Text = "Air pressure"
                      DirectCast(run.Find(f, "StartDelay0"), NumericUpDown).Value = 400
                      ' With this box unchecked, the warning only writes a status line.
                      DirectCast(run.Find(f, "MsgBoxOnWarning"), CheckBox).Checked = False
                      DirectCast(run.Find(f, "btnOK"), Button).PerformClick()
                    End Sub)
      HostRun.WaitFor(Function() f.IsDisposed OrElse Not run.OnUI(Function() f.Visible))
      Assert.False(CBool(run.PluginField(Dll, "CallUpdateStatus")))
      Assert.Equal("True", run.Host.Exec.Readkey("FaultSignals", "Enable1", ""))
      Assert.Equal("5", run.Host.Exec.Readkey("FaultSignals", "Pin1", ""))
      ' A control value of 400 is expected back as "10". Action1 was never set but is saved as
      ' DoWarning, and slot 15 is written as disabled.
      Assert.Equal("10", run.Host.Exec.Readkey("FaultSignals", "StartDelay1", ""))
      Assert.Equal("DoWarning", run.Host.Exec.Readkey("FaultSignals", "Action1", ""))
      Assert.Equal("False", run.Host.Exec.Readkey("FaultSignals", "Enable15", ""))
      run.Host.Command("led 5 1")
      run.WaitOutput("STATUS: WARNING! Active: Air pressure")
    End Using
  End Sub

  <Fact>
  Public Sub DebugMessagesAnswer()
    Using run As New HostRun("fs-debug")
      run.Host.Start(Dll)
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, Nothing))
      ' Lower-case input with a space after the colon is accepted.
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "debug: on"))
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "GETDEBUG"))
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "DEBUG:OFF"))
      Assert.Equal(False, run.Host.Exec.Informplugin(Dll, "GETDEBUG"))
    End Using
  End Sub
End Class
