Public Class PinoutTests
  Const Dll As String = "Pinout.dll"

  Private Shared Function Port(run As HostRun, n As Integer) As Object
    Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
    Dim ports = DirectCast(f.GetType.GetField("Ports", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f), Array)
    Return ports.GetValue(n)
  End Function

  Private Shared Function Call_(run As HostRun, target As Object, method As String, ParamArray args() As Object) As Object
    Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
    Return HostRun.On(f, Function() target.GetType.GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, args))
  End Function

  <Fact>
  Public Sub TheWindowShowsThePinsOfTheProfileAndTheLiveInputs()
    Dim ini As String = Path.Combine(Application.StartupPath, "Plugins", "Pinout.ini")
    If File.Exists(ini) Then File.Delete(ini)
    Using run As New HostRun("pinout")
      For Each k In {"IOsetup|Xlimitminusport|1", "IOsetup|Xlimitminuspin|10", "IOsetup|Xlimitminusactivelow|True", "IOsetup|M3port|1", "IOsetup|M3pin|2",
                     "Plugins_enabled|FaultSignals.dll|True", "FaultSignals|Enable1|True", "FaultSignals|Port1|1", "FaultSignals|Pin1|11", "FaultSignals|Description1|Door open"}
        Dim p() As String = k.Split("|"c)
        run.Host.Exec.Writekey(p(0), p(1), p(2))
      Next
      run.Host.Start(Dll)
      Dim f As Form = DirectCast(run.PluginField(Dll, "MyForm"), Form)
      Assert.True(run.OnUI(Function() f.Visible))
      Dim port1 As Object = Port(run, 0)
      Assert.Equal("/X Limit -", Call_(run, port1, "GetInfo", 10))
      Assert.Equal("M3 Spindle CW", Call_(run, port1, "GetInfo", 2))
      Assert.Equal("Door open", Call_(run, port1, "GetInfo", 11))
      Assert.Contains("Column1=I,38,X Limit -", File.ReadAllText(ini))
      run.Host.OnUI(Sub() DirectCast(run.Find(f, "tcPorts"), TabControl).SelectedIndex = 1)
      run.Host.Command("led 10 1")
      HostRun.WaitFor(Function() CBool(Call_(run, port1, "GetLED", 10)))

      run.Host.Exec.Writekey("IOsetup", "M3pin", "3")
      run.Host.Mainform.AS3.Switchbutton(True, 167)
      HostRun.WaitFor(Function() CStr(Call_(run, port1, "GetInfo", 3)) = "M3 Spindle CW")
      Threading.Thread.Sleep(300)
      Assert.Equal("", Call_(run, port1, "GetInfo", 2))
      Assert.Equal("/X Limit -", Call_(run, port1, "GetInfo", 10))
      run.Host.Mainform.AS3.Switchbutton(False, 167)
    End Using
  End Sub
End Class
