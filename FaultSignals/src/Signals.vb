''' <summary>
''' Keeps a table of configurable input signals, indexed 0 to size, and turns their levels into
''' warning, stop, reset or LED actions on each polling pass. The constructor sizes the parallel
''' settings arrays and fills them with LoadSettings. Save writes them back and calls Init, which
''' clears the per-signal counters and enables the loop. LoopEvent, called once per pass directly or
''' through LoopNow, reads each enabled signal through the device pin map, applies start and action
''' delays counted in passes of LoopMillisec, and fires at most one action per pass. Actions are
''' reported through debug output, status messages or a MessageWindow on its own thread, and the
''' resulting text is exposed through ActionStr, ActionSignalsStr and AllSignalsStr.
''' </summary>
Friend Class Signals
    Private UC As Plugininterface.Entry
    Private UCP As UCCNCplugin
    ''' <summary>
    ''' Set by CheckAddStatusmessage; when False, warnings always open the message window instead of
    ''' writing a status message.
    ''' </summary>
    Private AddStatusmessageExists As Boolean = False



    ''' <summary>
    ''' Length of one polling pass in milliseconds; delays are stored as pass counts, so millisecond
    ''' values are converted through this constant.
    ''' </summary>
    Public Const LoopMillisec As Integer = 40
    ''' <summary>
    ''' Highest valid index, not the count: every array is ReDim'd to _size, giving _size + 1
    ''' entries, and every loop runs 0 To _size.
    ''' </summary>
    Private _size As Integer
    Private _Enable() As Boolean
    Private _Port() As Integer
    Private _Pin() As Integer
    Private _ActiveLow() As Boolean
    Private _Description() As String
    Private _Action() As Actions
    ''' <summary>
    ''' Stored in passes, not milliseconds; LoadSettings and Save read and write these raw counts,
    ''' while the StartDelay and ActionDelay properties convert.
    ''' </summary>
    Private _StartDelay() As Integer
    Private _ActionDelay() As Integer
    Private _LED() As Integer
    Private _Invert() As Boolean

    Public Enum Actions
        DoWarning = 0
        DoStop = 1
        DoReset = 2
        DoSetLED = 3
    End Enum

    ''' <summary>
    ''' Default property, so an instance can be indexed directly to read or set a signal's Enable
    ''' flag; like every indexed property here it throws for ptr outside 0 to _size.
    ''' </summary>
    Default Public Property Enable(ByVal ptr As Integer) As Boolean
        Get
            Return _Enable(ptr)
        End Get
        Set(ByVal value As Boolean)
            _Enable(ptr) = value
        End Set
    End Property

    Public Property Port(ByVal ptr As Integer) As Integer
        Get
            Return _Port(ptr)
        End Get
        Set(ByVal value As Integer)
            _Port(ptr) = value
        End Set
    End Property

    Public Property Pin(ByVal ptr As Integer) As Integer
        Get
            Return _Pin(ptr)
        End Get
        Set(ByVal value As Integer)
            _Pin(ptr) = value
        End Set
    End Property

    Public Property ActiveLow(ByVal ptr As Integer) As Boolean
        Get
            Return _ActiveLow(ptr)
        End Get
        Set(ByVal value As Boolean)
            _ActiveLow(ptr) = value
        End Set
    End Property

    Public Property Description(ByVal ptr As Integer) As String
        Get
            Return _Description(ptr)
        End Get
        Set(ByVal value As String)
            _Description(ptr) = value
        End Set
    End Property

    Public Property Action(ByVal ptr As Integer) As Actions
        Get
            Return _Action(ptr)
        End Get
        Set(ByVal value As Actions)
            _Action(ptr) = value
        End Set
    End Property

    ''' <summary>
    ''' Rounds down to whole passes: setting 1000 stores 1000 \ 40 = 25 and reads back 1000, while
    ''' setting 130 stores 3 and reads back 120.
    ''' </summary>
    Public Property StartDelay(ByVal ptr As Integer) As Integer
        Get
            Return _StartDelay(ptr) * LoopMillisec
        End Get
        Set(ByVal value As Integer)
            _StartDelay(ptr) = value \ LoopMillisec
        End Set
    End Property

    Public Property ActionDelay(ByVal ptr As Integer) As Integer
        Get
            Return _ActionDelay(ptr) * LoopMillisec
        End Get
        Set(ByVal value As Integer)
            _ActionDelay(ptr) = value \ LoopMillisec
        End Set
    End Property

    Public Property LED(ByVal ptr As Integer) As Integer
        Get
            Return _LED(ptr)
        End Get
        Set(ByVal value As Integer)
            _LED(ptr) = value
        End Set
    End Property

    Public Property Invert(ByVal ptr As Integer) As Boolean
        Get
            Return _Invert(ptr)
        End Get
        Set(ByVal value As Boolean)
            _Invert(ptr) = value
        End Set
    End Property

    ''' <summary>
    ''' Together with _ActionSignalsStr, holds the name and signal list of the most recent reset,
    ''' stop or warning; both keep their values across passes until another action replaces them.
    ''' </summary>
    Private _ActionStr As String = ""
    Public ReadOnly Property ActionStr() As String
        Get
            Return _ActionStr
        End Get
    End Property
    Private _ActionSignalsStr As String = ""
    Public ReadOnly Property ActionSignalsStr() As String
        Get
            Return _ActionSignalsStr
        End Get
    End Property
    ''' <summary>
    ''' Rebuilt every pass from the armed and active signals, so it is empty as soon as none are.
    ''' </summary>
    Private _AllSignalsStr As String = ""
    Public ReadOnly Property AllSignalsStr() As String
        Get
            Return _AllSignalsStr
        End Get
    End Property
    ''' <summary>
    ''' Set by CloseMessageWindow and cleared each time a new message window opens.
    ''' </summary>
    Private _CloseMessage As Boolean = False
    Public ReadOnly Property CloseMessage() As Boolean
        Get
            Return _CloseMessage
        End Get
    End Property
    Private _MsgBoxOnWarning As Boolean = False
    Public Property MsgBoxOnWarning() As Boolean
        Get
            Return _MsgBoxOnWarning
        End Get
        Set(ByVal value As Boolean)
            _MsgBoxOnWarning = value
        End Set
    End Property

    ''' <summary>
    ''' Lets DisplayMessageThread keep only one message window open at a time.
    ''' </summary>
    Private _IsMessageDisplayed As Boolean = False

    ''' <summary>
    ''' Runtime state per signal, recreated by Init: remaining start passes, remaining action
    ''' passes, level seen on the last pass, whether the fault is active, and whether it has already
    ''' been reported.
    ''' </summary>
    Private _StartCnt() As Integer
    Private _ActionCnt() As Integer
    Private _LastState() As Boolean
    Private _Active() As Boolean
    Private _Handled() As Boolean

    ''' <summary>
    ''' Defaults are written first so any key that LoadSettings fails on leaves a defined value; the
    ''' runtime arrays stay unallocated until Init runs on the first LoopEvent.
    ''' </summary>
    Public Sub New(ByVal _ucp As UCCNCplugin, ByVal size As Integer)
        UCP = _ucp
        UC = UCP.UC
        _size = size
        ReDim _Enable(_size)
        ReDim _Port(_size)
        ReDim _Pin(_size)
        ReDim _ActiveLow(_size)
        ReDim _Description(_size)
        ReDim _Action(_size)
        ReDim _StartDelay(_size)
        ReDim _ActionDelay(_size)
        ReDim _LED(_size)
        ReDim _Invert(_size)
        For i As Integer = 0 To _size
            _Enable(i) = False
            _Port(i) = 0
            _Pin(i) = 0
            _ActiveLow(i) = False
            _Description(i) = ""
            _Action(i) = Actions.DoWarning
            _StartDelay(i) = 0
            _ActionDelay(i) = 0
            _LED(i) = 0
            _Invert(i) = False
        Next
        LoadSettings()
        CheckAddStatusmessage()
    End Sub

    Public Sub LoadSettings()
        ' Stops the loop and waits for a running pass to finish before the arrays change; the loop
        ' stays disabled until FirstRun makes the next LoopEvent call Init.
        LoopEnabled = False
        While LoopWorking
            System.Threading.Thread.Sleep(10)
        End While
        Try

            Dim n As String
            For i As Integer = 0 To _size
                ' Keys are numbered from 1, so index 0 is stored as Enable1, Port1 and so on.
                n = (i + 1).ToString
                _Enable(i) = Convert.ToBoolean(UC.Readkey("FaultSignals", "Enable" + n, "False"))
                _Port(i) = Convert.ToInt32(UC.Readkey("FaultSignals", "Port" + n, "0"))
                _Pin(i) = Convert.ToInt32(UC.Readkey("FaultSignals", "Pin" + n, "0"))
                _ActiveLow(i) = Convert.ToBoolean(UC.Readkey("FaultSignals", "ActiveLow" + n, "False"))
                _Description(i) = UC.Readkey("FaultSignals", "Description" + n, "")
                ' The action is stored by its enum name, for example DoStop, and parsed back by
                ' name.
                _Action(i) = CType([Enum].Parse(GetType(Actions), UC.Readkey("FaultSignals", "Action" + n, Actions.DoWarning.ToString)), Actions)
                _StartDelay(i) = Convert.ToInt32(UC.Readkey("FaultSignals", "StartDelay" + n, "0"))
                _ActionDelay(i) = Convert.ToInt32(UC.Readkey("FaultSignals", "ActionDelay" + n, "0"))
                _LED(i) = Convert.ToInt32(UC.Readkey("FaultSignals", "LED" + n, "0"))
                _Invert(i) = Convert.ToBoolean(UC.Readkey("FaultSignals", "Invert" + n, "False"))
            Next
            _MsgBoxOnWarning = Convert.ToBoolean(UC.Readkey("FaultSignals", "MsgBoxOnWarning", "False"))
        Catch ex As Exception
            Console.WriteLine("Signals (New): " & ex.Message)
        End Try
        FirstRun = True
    End Sub

    Public Sub Save()
        ' The maximum is _size + 2: one step per signal (values 1 to _size + 1) and a final step
        ' for the global key.
        Dim p As New Progress
        p.Text = "Saving settings..."
        p.ProgressBar1.Maximum = _size + 2
        p.ProgressBar1.Value = 0
        p.Show()
        Dim n As String
        For i As Integer = 0 To _size
            p.ProgressBar1.Value = i + 1
            n = (i + 1).ToString
            UC.Writekey("FaultSignals", "Enable" + n, _Enable(i).ToString)
            UC.Writekey("FaultSignals", "Port" + n, _Port(i).ToString)
            UC.Writekey("FaultSignals", "Pin" + n, _Pin(i).ToString)
            UC.Writekey("FaultSignals", "ActiveLow" + n, _ActiveLow(i).ToString)
            UC.Writekey("FaultSignals", "Description" + n, _Description(i))
            UC.Writekey("FaultSignals", "Action" + n, _Action(i).ToString)
            UC.Writekey("FaultSignals", "StartDelay" + n, _StartDelay(i).ToString)
            UC.Writekey("FaultSignals", "ActionDelay" + n, _ActionDelay(i).ToString)
            UC.Writekey("FaultSignals", "LED" + n, _LED(i).ToString)
            UC.Writekey("FaultSignals", "Invert" + n, _Invert(i).ToString)
        Next
        p.ProgressBar1.Value = _size + 2
        UC.Writekey("FaultSignals", "MsgBoxOnWarning", _MsgBoxOnWarning.ToString)

        ' Restarts the runtime state so edited delays and actions take effect from a clean start,
        ' and re-enables the loop.
        Init()
        p.Close()
    End Sub

    Private Sub Init()
        ' With LastState and ActionCnt cleared, faults that are still present are seen as new
        ' rising edges and go through their action delay again.
        ReDim _StartCnt(_size)
        ReDim _ActionCnt(_size)
        ReDim _LastState(_size)
        ReDim _Active(_size)
        ReDim _Handled(_size)
        For i As Integer = 0 To _size
            _StartCnt(i) = 0
            _ActionCnt(i) = 0
            _LastState(i) = False
            _Active(i) = False
            _Handled(i) = False
        Next
        LoopEnabled = True
    End Sub
    ''' <summary>
    ''' LoadSettings sets FirstRun again, so the pass after a reload calls Init and re-enables the
    ''' loop.
    ''' </summary>
    Private FirstRun As Boolean = True
    Private LoopEnabled As Boolean = False
    Private LoopWorking As Boolean = False
    ''' <summary>
    ''' Levels of the reset and run inputs from the previous pass, used to detect their edges.
    ''' </summary>
    Private LastReset As Boolean = False
    Private LastRun As Boolean = False
    Public Sub LoopNow()
        ' The input is read before waiting for a running pass; waiting here keeps LoopEvent from
        ' skipping this call, since it exits when LoopWorking is set.
        Dim reset As Boolean = Not UC.GetLED(25)
        While LoopWorking
            System.Threading.Thread.Sleep(1)
        End While
        LoopEvent(reset)
    End Sub
    Public Sub LoopEvent(ByVal ResetToCheck As Boolean)
        ' The first pass after construction or LoadSettings allocates the runtime state.
        If FirstRun Then
            FirstRun = False
            Init()
        End If
        If LoopEnabled = False Then Exit Sub
        ' A call arriving while another pass runs is skipped rather than queued; LoopWorking is
        ' cleared at the end even after an error because the outer Try swallows everything.
        If LoopWorking Then Exit Sub
        LoopWorking = True
        Try

            ' LoopNow passes the inverted input, so ResetOff there equals the raw GetLED(25)
            ' value.
            Dim ResetOff As Boolean = Not ResetToCheck

            Dim NewDataReset As Boolean = False
            ' Read fresh each pass; its change to True is the arming edge for stop signals.
            Dim RunActive As Boolean = UC.GetLED(54)
            Dim NewDataStop As Boolean = False

            Dim CheckReset As Boolean = False
            Dim CheckStop As Boolean = False

            Dim Armed As Boolean = False
            Dim ArmingEdge As Boolean = False
            Dim sig As Boolean = False
            Dim Changed As Boolean = False
            Dim Info As Boolean = False
            Dim DoWarning As Boolean = False
            Dim DoStop As Boolean = False
            Dim DoReset As Boolean = False
            Dim InfoStr As String = ""
            Dim WarningStr As String = ""
            Dim StopStr As String = ""
            Dim ResetStr As String = ""
            Dim ChangeDetected As Boolean = False
            Dim PinData As UCDevice.PinData


            Dim Timestamp As String = DateTime.Now.ToString("HH:mm:ss.fff")

            'Reset the live list (to ensure it is cleared when no faults appear); the action strings
            'stay until the next action, so the message window can show them
            _AllSignalsStr = ""

            ' A change of either input sets its NewData flag to the new level, so only a change to
            ' True becomes an arming edge that restarts start delays.
            If ResetOff <> LastReset Then
                CheckReset = True
                NewDataReset = ResetOff
                LastReset = ResetOff
            End If
            If RunActive <> LastRun Then
                CheckStop = True
                NewDataStop = RunActive
                LastRun = RunActive
            End If
            If CheckReset Then
                UCP.DebugInfo(Timestamp & " ResetOff: " & ResetOff.ToString)
            End If
            If CheckStop Then
                UCP.DebugInfo(Timestamp & " RunActive: " & RunActive.ToString)
            End If
            For i As Integer = 0 To _size
                If _Enable(i) Then
                  Try
                    ' PinInfo maps the configured port and pin to the LED number whose state is
                    ' read as the input.
                    PinData = UCP.MyDevice.PinInfo(_Port(i), _Pin(i))
                    sig = UC.GetLED(PinData.LED)

                    ' From here on, sig True means the fault condition is present.
                    If _ActiveLow(i) Then sig = Not sig

                    Changed = (sig <> _LastState(i))

                    'Set internal appropriate flags for specific signal
                    Select Case _Action(i)
                        ' ArmingEdge restarts the start delay.
                        Case Actions.DoReset, Actions.DoWarning
                            ' Warning and reset signals are armed by the reset input, stop signals
                            ' by the run input; SetLED signals are never armed, so they only drive
                            ' their LED and never produce actions or info text.
                            Armed = ResetOff
                            ArmingEdge = NewDataReset
                        Case Actions.DoStop
                            Armed = RunActive
                            ArmingEdge = NewDataStop
                        Case Actions.DoSetLED
                            Armed = False
                            ArmingEdge = False
                    End Select

                    If ArmingEdge Then
                        ' A start count of N skips evaluation for N passes: this pass already
                        ' decrements it to N - 1, and evaluation resumes on the pass where it is
                        ' found at 0. Handled is cleared so a fault that is still present is
                        ' reported again.
                        _StartCnt(i) = _StartDelay(i)
                        _Handled(i) = False
                        UCP.DebugInfo(Timestamp & " " & _Description(i) & " StartCnt is set to " & _StartCnt(i).ToString)
                    End If

                    ' While the start count runs, edges are not evaluated but _LastState is still
                    ' updated at the end, so a change during the delay is never seen as Changed;
                    ' afterwards only the current level and the existing ActionCnt decide.
                    If _StartCnt(i) = 0 Then
                        If Changed Then
                            ' Rising edge with ActionDelay 3: this pass sets ActionCnt to 3 and
                            ' the level check below drops it to 2, the next passes take it to 1
                            ' and 0, and the fault becomes active on the fourth pass. With
                            ' ActionDelay 0 it becomes active on the edge pass itself.
                            If sig Then
                                'Start counter is cleared
                                'Change detected

                                _ActionCnt(i) = _ActionDelay(i)
                                UCP.DebugInfo(Timestamp & " " & _Description(i) & " ActionCnt is set to " & _ActionCnt(i).ToString)
                            Else
                                ' A falling edge clears Active and Handled; an info entry is added
                                ' only when the signal had been active, and never for SetLED
                                ' signals.
                                If _Active(i) Then
                                    'Start counter has been cleared AND action (reset, stop, warning, etc...) has been triggered

                                    If _Action(i) <> Actions.DoSetLED Then
                                        'Signal deactivator
                                        If InfoStr <> "" Then InfoStr += ", "

                                        InfoStr += _Description(i) & " deactivated"
                                        Info = True
                                    End If
                                End If
                                _Active(i) = False
                                _Handled(i) = False
                            End If
                        End If
                        ' Active is set as soon as the action count reaches 0, armed or not;
                        ' Handled keeps the same fault from being reported again on every pass.
                        If sig Then
                            If _ActionCnt(i) = 0 Then
                                _Active(i) = True
                                If Not _Handled(i) Then
                                    'Start counter is cleared AND action counter is cleared
                                    'Signal indicates error

                                    If Armed Then
                                        Select Case _Action(i)
                                            Case Actions.DoWarning
                                                DoWarning = True
                                            Case Actions.DoStop
                                                DoStop = True
                                            Case Actions.DoReset
                                                DoReset = True
                                        End Select

                                    ElseIf _Action(i) <> Actions.DoSetLED Then

                                        'Signal activator
                                        If InfoStr <> "" Then InfoStr += ", "
                                        InfoStr += _Description(i) & " activated"
                                        Info = True

                                    End If
                                End If
                            Else
                                _ActionCnt(i) -= 1
                            End If
                        End If
                    Else
                        _StartCnt(i) -= 1
                    End If

                    '_____________________________________________________________________________________________________________________________
                    'Activation add-string
                    If Armed And _Active(i) Then

                        Select Case _Action(i)
                            Case Actions.DoWarning
                                ' Armed, active signals are listed on every pass they stay active,
                                ' not only on the pass that triggered an action, so these lists
                                ' also feed the also-active debug lines.
                                WarningStr += IIf(WarningStr = "", _Description(i), ", " + _Description(i))
                            Case Actions.DoStop
                                StopStr += IIf(StopStr = "", _Description(i), ", " + _Description(i))
                            Case Actions.DoReset
                                ResetStr += IIf(ResetStr = "", _Description(i), ", " + _Description(i))
                        End Select

                        _AllSignalsStr += IIf(_AllSignalsStr = "", _Description(i), ", " + _Description(i))

                    End If
                    _LastState(i) = sig
                    '_____________________________________________________________________________________________________________________________


                    If _LED(i) > 0 Then
                        ' Driven every pass from Active, inverted when Invert is set; an LED
                        ' number of 0 means no output.
                        UC.SetLED(IIf(_Invert(i), Not _Active(i), _Active(i)), _LED(i))
                    End If
                  Catch ex As Exception
                    ' A failing signal is logged and the signals after it are still handled.
                    UCP.DebugInfo(Timestamp & " " & _Description(i) & ": " & ex.Message)
                  End Try
                End If
            Next

            'Simulate a reset of the control...
            If DoReset Then
                ' Only one branch runs per pass, in the order reset, stop, warning, then info;
                ' signals of the other kinds are only written to the debug output as also active.
                UC.Callbutton(512)
                UCP.DebugInfo(Timestamp & " * Reset caused by: " & ResetStr)
                If StopStr <> "" Then
                    UCP.DebugInfo(Timestamp & " * Also active (Stop): " & StopStr)
                End If
                If WarningStr <> "" Then
                    UCP.DebugInfo(Timestamp & " * Also active (Warning): " & WarningStr)
                End If

                _ActionStr = "Reset"
                _ActionSignalsStr = ResetStr
                DisplayMessage()

                ChangeDetected = True
            ElseIf DoStop Then
                UC.Callbutton(130)
                UCP.DebugInfo(Timestamp & " * Stop caused by: " & StopStr)
                If ResetStr <> "" Then
                    UCP.DebugInfo(Timestamp & " * Also active (Reset): " & ResetStr)
                End If
                If WarningStr <> "" Then
                    UCP.DebugInfo(Timestamp & " * Also active (Warning): " & WarningStr)
                End If

                _ActionStr = "Stop"
                _ActionSignalsStr = StopStr
                DisplayMessage()

                ChangeDetected = True

            ElseIf DoWarning Then
                UCP.DebugInfo(Timestamp & " * Warning caused by: " & WarningStr)
                If ResetStr <> "" Then
                    UCP.DebugInfo(Timestamp & " * Also active (Reset): " & ResetStr)
                End If
                If StopStr <> "" Then
                    UCP.DebugInfo(Timestamp & " * Also active (Stop): " & StopStr)
                End If
                _ActionStr = "Warning"
                _ActionSignalsStr = WarningStr
                ' Without AddStatusmessage the warning always opens the message window; with it,
                ' the window opens only when MsgBoxOnWarning is set, and the status line is
                ' written either way.
                If AddStatusmessageExists Then
                    If _MsgBoxOnWarning Then
                        DisplayMessage()
                    End If
                    UC.AddStatusmessage("WARNING! Active: " & WarningStr)
                Else
                    DisplayMessage()
                End If

                ChangeDetected = True

            ElseIf Info Then
                UCP.DebugInfo(Timestamp & " * Info caused by: " & InfoStr)
                ' Info changes reach the user only as a status message, so without
                ' AddStatusmessage they go only to the debug output.
                If AddStatusmessageExists Then
                    UC.AddStatusmessage("Fault Signals: " & InfoStr)
                End If
                ChangeDetected = True
            End If

            ' Every active signal is marked, including ones not part of the reported action, so
            ' none is reported again until its falling edge or the next arming edge clears
            ' Handled.
            If ChangeDetected Then
                'Everything that is active now, is handled
                For i As Integer = 0 To _size
                    If _Active(i) Then _Handled(i) = True
                Next
            End If


        Catch ex As Exception
            'Ignore any errors
        End Try
        LoopWorking = False
    End Sub

    ''' <summary>
    ''' The modal window runs on a new thread so the polling pass is not blocked; the thread takes
    ''' the caller's culture.
    ''' </summary>
    Private Sub DisplayMessage()
        Dim t As New System.Threading.Thread(AddressOf DisplayMessageThread)
        t.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        t.Start()
    End Sub

    Private Sub DisplayMessageThread()
        ' A call while a window is open returns at once, so later actions open no new window and
        ' only change the strings.
        If _IsMessageDisplayed Then
            Exit Sub
        End If
        _IsMessageDisplayed = True
        _CloseMessage = False
        Dim mf As New MessageWindow(Me, UCP)
        mf.ShowDialog()
        _IsMessageDisplayed = False
    End Sub

    ''' <summary>
    ''' Does nothing when no window is open; otherwise raises the flag read through CloseMessage.
    ''' </summary>
    Public Sub CloseMessageWindow()
        If Not _IsMessageDisplayed Then
            Exit Sub
        End If
        _CloseMessage = True
    End Sub



    ''' <summary>
    ''' Loads the Plugininterface assembly by name and looks for a public AddStatusmessage method on
    ''' its Entry type; any failure leaves the flag False, so UC.AddStatusmessage is then never
    ''' called.
    ''' </summary>
    Private Sub CheckAddStatusmessage()
        AddStatusmessageExists = False
        Try
            Dim ass As System.Reflection.Assembly
            Dim t As Type
            Dim meth As System.Reflection.MethodInfo
            ass = System.Reflection.Assembly.Load("Plugininterface")
            t = ass.GetType("Plugininterface.Entry")
            If Not t Is Nothing Then
                meth = t.GetMethod("AddStatusmessage")
                If Not meth Is Nothing Then AddStatusmessageExists = True
            End If

        Catch ex As Exception
            Console.WriteLine("Signals (CheckAddStatusmessage): " & ex.Message)
        End Try
    End Sub

End Class
