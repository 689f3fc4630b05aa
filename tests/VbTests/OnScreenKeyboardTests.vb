Public Class OnScreenKeyboardTests
  Const Dll As String = "UCCNCOSK.dll"
  Const Calc As String = "CalcForm"
  Const Keyboard As String = "AlphaForm"

  Private Shared Function Start(profile As String) As HostRun
    Dim ini As String = Path.Combine(Application.StartupPath, "Plugins", "UCCNCOSK.ini")
    If File.Exists(ini) Then File.Delete(ini)
    Dim run As New HostRun(profile)
    run.Host.Exec.Writekey("UCCNC_OSK", "IgnoreFields", "300")
    run.Host.Exec.Writekey("UCCNC_OSK", "TextFields", "301")
    run.Host.Exec.Writekey("UCCNC_OSK", "MDIFields", "302")
    run.Host.Start(Dll)
    Return run
  End Function

  ''' <summary>The open calculator (once it has evaluated its text) or keyboard.</summary>
  Private Shared Function Open(run As HostRun, name As String) As Form
    Dim f As Form = Nothing
    HostRun.WaitFor(Function()
                      f = run.OpenForms().FirstOrDefault(Function(x) x.Name = name AndAlso x.Visible)
                      If f Is Nothing Then Return False
                      If name = Keyboard Then Return HostRun.On(f, Function() f.Controls.OfType(Of Button).Any(Function(b) TypeOf b.Tag Is Integer AndAlso CInt(b.Tag) = 55))
                      Dim eval As Object = f.GetType.GetField("MyEval", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
                      Return CType(eval, Object).GetFunctionType("X") <> 0
                    End Function)
    Threading.Thread.Sleep(100)
    HostRun.On(f, Function() 0)
    Return f
  End Function

  ''' <summary>Types into the open calculator or keyboard and reads what it shows.</summary>
  Private Shared Function Typed(f As Form, text As String) As String
    Return HostRun.On(f, Function()
                           f.Controls.Find("tbInput", True)(0).Text = text
                           Dim status = f.Controls.Find("tbStatus", True)
                           Return If(status.Length > 0, status(0).Text, "")
                         End Function)
  End Function

  Private Shared Sub Press(f As Form, button As String)
    HostRun.On(f, Function()
                    DirectCast(f.Controls.Find(button, True)(0), Button).PerformClick()
                    Return 0
                  End Function)
  End Sub

  Private Shared Sub PressKey(f As Form, tag As Integer)
    HostRun.On(f, Function()
                    f.Controls.OfType(Of Button).First(Function(b) TypeOf b.Tag Is Integer AndAlso CInt(b.Tag) = tag).PerformClick()
                    Return 0
                  End Function)
  End Sub

  Private Shared Sub Closed(run As HostRun, f As Form)
    HostRun.WaitFor(Function() Not run.OpenForms().Contains(f))
  End Sub

  Private Shared Function Ask(run As HostRun, message As String) As Threading.Tasks.Task(Of Object)
    Return Threading.Tasks.Task.Run(Function() run.Host.Exec.Informplugin(Dll, message))
  End Function

  <Fact>
  Public Sub AnOlderHostDisablesThePlugIn()
    Using run As New HostRun("osk-old")
      run.Host.Mainform.AS3.Setfieldtext("Software version: 1.2112", 902)
      run.Host.Start(Dll)
      Assert.Equal(False, run.Host.Exec.Informplugin(Dll, Nothing))
      Assert.Null(run.Host.Exec.Informplugin(Dll, "calc"))
    End Using
  End Sub

  <Fact>
  Public Sub ClickingANumericFieldCalculatesIntoIt()
    Using run = Start("osk-click")
      run.Host.Command("field 100 12.5")
      run.Host.Command("click 100")
      Dim f As Form = Open(run, Calc)
      Assert.Equal("12.5", Input(f))
      Typed(f, "1+2*3")
      Press(f, "btnNEnt")
      Closed(run, f)
      HostRun.WaitFor(Function() run.Host.Mainform.AS3.Getfield(100) = "7")
    End Using
  End Sub

  <Fact>
  Public Sub TextAndMDIFieldsOpenTheKeyboardAndIgnoredFieldsNothing()
    Using run = Start("osk-fields")
      run.Host.Command("click 300")
      Threading.Thread.Sleep(300)
      Assert.Null(run.FindForm(Calc))
      run.Host.Command("field 301 old")
      run.Host.Command("click 301")
      Dim f As Form = Open(run, Keyboard)
      Typed(f, "new text")
      PressKey(f, 55)
      Closed(run, f)
      HostRun.WaitFor(Function() run.Host.Mainform.AS3.Getfield(301) = "new text")
      run.Host.Command("click 302")
      f = Open(run, Keyboard)
      Assert.Contains("--    MDI    --", HostRun.On(f, Function() f.Text))
      Typed(f, "G0 X1")
      PressKey(f, 55)
      Closed(run, f)
      HostRun.WaitFor(Function() run.Host.Mainform.AS3.Getfield(302) = "G0 X1")
    End Using
  End Sub

  <Fact>
  Public Sub TheCalculatorKnowsTheHostAndShowsErrors()
    Using run = Start("osk-calc")
      run.Host.Exec.Setvar(2.5, 5)
      run.Host.Exec.machpos(0) = 3
      run.Host.Mainform.AS3.Setfieldtext("40", 77)
      Dim answer = Ask(run, "calc:X+5")
      Dim f As Form = Open(run, Calc)
      HostRun.WaitFor(Function() HostRun.On(f, Function() f.Controls.Find("tbStatus", True)(0).Text).StartsWith("Result: 8"))
      Assert.Equal(Color.LightGreen, HostRun.On(f, Function() f.Controls.Find("tbInput", True)(0).BackColor))
      Assert.StartsWith("Result: 1024", Typed(f, "POW[2;10]"))
      Assert.StartsWith("Result: 2.5", Typed(f, "#5"))
      Assert.StartsWith("Result: 42", Typed(f, "FIELD[77]+2"))
      Assert.Contains("Pos: 4", Typed(f, "2 + * 3"))
      Assert.Equal(Color.Red, HostRun.On(f, Function() f.Controls.Find("tbInput", True)(0).BackColor))
      Typed(f, "6*7")
      Press(f, "btnMS")
      Press(f, "btnNEnt")
      Closed(run, f)
      Assert.True(answer.Wait(5000))
      Assert.Equal(42.0, answer.Result)
      answer = Ask(run, "calc")
      f = Open(run, Calc)
      Typed(f, "")
      Press(f, "btnMR")
      Assert.Equal("6*7", Input(f))
      Press(f, "btnMC")
      Press(f, "btnESC")
      Closed(run, f)
      Assert.True(answer.Wait(5000))
    End Using
  End Sub

  <Fact>
  Public Sub TextPasswordAndMDIMessagesAnswer()
    Using run = Start("osk-messages")
      Dim answer = Ask(run, "text:abc")
      Dim f As Form = Open(run, Keyboard)
      PressKey(f, 55)
      Closed(run, f)
      Assert.True(answer.Wait(5000))
      Assert.Equal("abc", answer.Result)
      answer = Ask(run, "password:Your secret")
      f = Open(run, Keyboard)
      Assert.Contains("Your secret", HostRun.On(f, Function() f.Text))
      Assert.True(HostRun.On(f, Function() DirectCast(f.Controls.Find("tbInput", True)(0), TextBox).UseSystemPasswordChar))
      Typed(f, "s3cret")
      PressKey(f, 55)
      Closed(run, f)
      Assert.True(answer.Wait(5000))
      Assert.Equal("s3cret", answer.Result)
      Assert.DoesNotContain("s3cret", CType(run.PluginModule(Dll, "Settings", "PrevList"), List(Of String)))
      answer = Ask(run, "mdi")
      f = Open(run, Keyboard)
      Assert.Contains("--    MDI    --", HostRun.On(f, Function() f.Text))
      Typed(f, "M3")
      PressKey(f, 55)
      Closed(run, f)
      Assert.True(answer.Wait(5000))
      Assert.Equal("M3", run.Host.Mainform.AS3.Getfield(1000))
    End Using
  End Sub

  <Fact>
  Public Sub SettingsSurviveARestart()
    Using run = Start("osk-settings")
      Dim answer = Ask(run, "calc:1+1")
      Dim f As Form = Open(run, Calc)
      Press(f, "btnMS")
      Press(f, "btnNEnt")
      Closed(run, f)
      Assert.True(answer.Wait(5000))
    End Using
    Using run As New HostRun("osk-settings", False)
      run.Host.Start(Dll)
      Dim answer = Ask(run, "calc")
      Dim f As Form = Open(run, Calc)
      Typed(f, "")
      Press(f, "btnMR")
      Assert.Equal("1+1", Input(f))
      Press(f, "btnESC")
      Closed(run, f)
      Assert.True(answer.Wait(5000))
    End Using
  End Sub


  ''' <summary>Clicks a button of a form that opens a modal one, without waiting for it, and returns the new form.</summary>
  Private Shared Function OpenFrom(run As HostRun, f As Form, button As String, name As String) As Form
    f.BeginInvoke(New Action(Sub() DirectCast(f.Controls.Find(button, True)(0), Button).PerformClick()))
    Dim opened As Form = run.WaitForm(Function(x) x.Name = name)
    Threading.Thread.Sleep(100)
    Return opened
  End Function

  Private Shared Sub PressKeyAsync(f As Form, tag As Integer)
    f.BeginInvoke(New Action(Sub() f.Controls.OfType(Of Button).First(Function(b) TypeOf b.Tag Is Integer AndAlso CInt(b.Tag) = tag).PerformClick()))
  End Sub

  Private Shared Function Input(f As Form) As String
    Return HostRun.On(f, Function() f.Controls.Find("tbInput", True)(0).Text)
  End Function

  <Fact>
  Public Sub TheFunctionsFormInsertsATokenAndSaveLoadKeepsExpressions()
    Using run = Start("osk-functions")
      Dim answer = Ask(run, "calc")
      Dim f As Form = Open(run, Calc)
      Dim fn As Form = OpenFrom(run, f, "btnFn", "Functions")
      Press(fn, "BtnFabs")
      HostRun.WaitFor(Function() Input(f).ToUpper = "ABS[")
      Typed(f, "2+2")
      fn = OpenFrom(run, f, "btnFn", "Functions")
      Dim sl As Form = OpenFrom(run, fn, "btnSave", "SaveLoad")
      Press(sl, "btnM01")
      Closed(run, sl)
      Dim ini As New IniReader(Path.Combine(Application.StartupPath, "Plugins", "UCCNCOSK.ini"))
      Assert.Equal("2+2", ini.ReadString("SavedExpressions", "Expression0"))
      Typed(f, "")
      sl = OpenFrom(run, fn, "btnLoad", "SaveLoad")
      Press(sl, "btnM01")
      Closed(run, sl)
      Assert.Equal("2+2", Input(f))
      sl = OpenFrom(run, fn, "btnClr", "SaveLoad")
      sl.BeginInvoke(New Action(Sub() DirectCast(sl.Controls.Find("btnM01", True)(0), Button).PerformClick()))
      Dim box As Form = run.WaitForm(Function(x) x.GetType.Name.Contains("MessageBox"))
      box.Invoke(Sub() box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick())
      HostRun.WaitFor(Function() ini.ReadString("SavedExpressions", "Expression0", "x") = "")
      Threading.Thread.Sleep(200)
      If run.OpenForms().Contains(sl) Then Press(sl, "btnESC")
      Closed(run, sl)
      Press(fn, "btnESC")
      Closed(run, fn)
      Press(f, "btnESC")
      Assert.True(answer.Wait(5000))
    End Using
  End Sub

  <Fact>
  Public Sub TheKeyboardTypesSwitchesLayoutAndCapsKeepsThePrevListAndInsertsACalculation()
    Using run = Start("osk-keyboard")
      run.Host.Command("click 301")
      Dim f As Form = Open(run, Keyboard)
      Typed(f, "")
      PressKey(f, 14)
      Assert.Equal("q", Input(f))
      PressKey(f, 10)
      PressKey(f, 26)
      HostRun.WaitFor(Function() HostRun.On(f, Function() f.Controls.OfType(Of Button).First(Function(b) TypeOf b.Tag Is Integer AndAlso CInt(b.Tag) = 14).Text) = "a")
      PressKey(f, 10)
      PressKey(f, 38)
      PressKey(f, 14)
      Assert.Equal("qA", Input(f))
      PressKey(f, 10)
      PressKeyAsync(f, 13)
      Dim calcForm As Form = Open(run, Calc)
      Typed(calcForm, "6*7")
      Press(calcForm, "btnNEnt")
      Closed(run, calcForm)
      HostRun.WaitFor(Function() Input(f).EndsWith("42"))
      Typed(f, "qA42")
      PressKey(f, 55)
      Closed(run, f)
      HostRun.WaitFor(Function() run.Host.Mainform.AS3.Getfield(301) = "qA42")
      run.Host.Command("click 301")
      f = Open(run, Keyboard)
      Typed(f, "")
      PressKeyAsync(f, 11)
      Dim prev As Form = run.WaitForm(Function(x) x.Name = "SelectPrev")
      HostRun.On(prev, Function()
                         Dim list = DirectCast(prev.Controls.Find("lbPrevList", True)(0), ListBox)
                         list.SelectedItem = "qA42"
                         DirectCast(prev.Controls.Find("btnOK", True)(0), Button).PerformClick()
                         Return 0
                       End Function)
      HostRun.WaitFor(Function() Input(f) = "qA42")
      ' letter mode 2: the ampersand function key types one &
      Typed(f, "")
      PressKey(f, 56)
      PressKey(f, 56)
      PressKey(f, 27)
      Assert.Equal("&", Input(f))
      PressKey(f, 12)
      Closed(run, f)
    End Using
  End Sub

  <Fact>
  Public Sub cEvalRules()
    Dim e As New cEval(New Double() {0, 7})
    Dim value = Function(t As String) As Double?
                  Assert.True(e.Evaluate(t), t & ": " & e.ErrorText)
                  Return e.Result
                End Function
    Assert.Equal(7.0, value("1+2*3"))
    Assert.Equal(9.0, value("[1+2]*3"))
    Assert.Equal(-1.0, value("-[2-1]"))
    Assert.Equal(5.0, value("+2--3"))
    Assert.Equal(0.00001, value("1E-05"))
    Assert.Equal(3.0, value("max[1;3]"))
    Assert.Equal(Math.PI * 2, value("2*pi"))
    Assert.Equal(7.0, value("#1"))
    e.AddFunction("TWICE", Function(ByRef p() As Double) p(1) * 2, 1)
    Assert.Equal(cEval.eFNType.User, e.GetFunctionType("twice"))
    Assert.Equal(cEval.eFNType.UnDef, e.GetFunctionType("nothing"))
    Assert.Equal(8.0, value("Twice[4]"))
    Assert.True(e.Evaluate(""))
    Assert.Null(e.Result)
    For Each bad In {"1/0", "2+", "POW[2]", "#9", "SQRT[-1]", "FOO", "[1"}
      Assert.False(e.Evaluate(bad), bad)
      Assert.NotEqual("", e.ErrorText)
    Next
    e.Evaluate("2+3/0")
    Assert.Equal(4, e.ParseError)
    e.AddFunction("BAD", Function(ByRef p() As Double)
                           Throw New InvalidOperationException("no")
                         End Function, 0)
    Assert.False(e.Evaluate("BAD"))
    Assert.False(New cEval(Nothing).Evaluate("#0"))
  End Sub
End Class
