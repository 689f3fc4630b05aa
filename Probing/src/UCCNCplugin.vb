' Connects the UCCNC plugin callbacks to this plugin's own handlers and holds the plugin's shared
' state, constants and debug output helpers. Init_event must run first: it stores the host entry
' object in UC and captures the thread culture in CCulture, which every later event except
' Getproperties_event reads. Each callback then puts that culture back on its calling thread
' before it does anything else. Most callbacks pass work to the plugin logic only while
' PluginEnabled is True, and Loop_event also checks the LoopStop and LoopWorking flags. The debug
' helpers build a header from _debugname and the calling method's name, append to _debugfile when
' _debugtofile is set, and write to the console.
Imports System.Globalization
Imports System.Threading
Imports System.Reflection
Imports System.IO

Partial Public Class UCCNCplugin

    Private Sub SetPluginStrings()
        _verstr = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Do While Right(_verstr, 2) = ".0"
            _verstr = Left(_verstr, _verstr.Length - 2)
        Loop
    End Sub

#Region " UCCNC Interface sub / functions "

#Region "  Loop "

    ''' <summary>
    ''' Limits the culture check in Loop_event to its first enabled pass; Loop_event clears this
    ''' flag before it does the check.
    ''' </summary>
    Dim FirstRun As Boolean = True
    ''' <summary>
    ''' Host entry object, assigned in Init_event; every UC call in this class depends on that
    ''' assignment having happened.
    ''' </summary>
    Friend UC As Plugininterface.Entry
    ''' <summary>
    ''' When True, Loop_event returns at once without touching LoopWorking or calling ManageLoop.
    ''' </summary>
    Friend LoopStop As Boolean
    ''' <summary>
    ''' Re-entry guard: True only while ManageLoop runs, so a Loop_event call that overlaps a
    ''' running one returns without doing anything.
    ''' </summary>
    Friend LoopWorking As Boolean

    '  Init_event - This sub will be called by UCCNC when the plugin is loading.
    Public Sub Init_event(ByVal UC As Plugininterface.Entry) ', is called when plugin is loaded
        ' Stored outside the Try, so UC is already set even if culture capture or InitAndLoad
        ' throws.
        Me.UC = UC

        Try
            ' Every later event compares its own thread's culture against this captured value and
            ' restores it, because a culture setting applies to a single thread only.
            CCulture = Thread.CurrentThread.CurrentCulture 'this is to fix decimal point issues on systems where the local decimal separator is comma,
            ' If loading fails, the exception is caught and logged through DebugTry, which writes
            ' to the console even when _debug is off, so Init_event never throws to the host.
            InitAndLoad()
        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try

    End Sub

    '  Getproperties_event - This function will be called by UCCNC when the plugin gets the properties of the plugin
    Public Function Getproperties_event(ByVal Properties As Plugininterface.Entry.Pluginproperties) As Plugininterface.Entry.Pluginproperties
        ' The version string is rebuilt each time the host asks for properties, so _verstr keeps
        ' its "?" default until this runs.
        SetPluginStrings() ', sets the version string from Assembly

        Properties.author = _author
        Properties.pluginname = _pluginname
        Properties.pluginversion = _verstr 'use the assembly version

        Return Properties
    End Function

    '  Configure_event - This will be called by UCCNC when the user presses the Configure button in the langauge settings.
    Public Sub Configure_event() ', is called when plugin is configured
        ' The cultures are compared by their names, and a change is logged before the captured
        ' culture is applied to this thread; if Init_event has not run, CCulture is Nothing and
        ' this line throws.
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If


    End Sub

    '  Startup_event - This will be called by UCCNC after UCCNC is fully loaded and initialised.
    Public Sub Startup_event() ', is called when UCCNC is fully loaded and initialised
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If


    End Sub

    '  Showup_event - This will be called by UCCNC when the plugin screen is displayed. 
    Public Sub Showup_event() ', is called when plugin screen is displayed
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If


    End Sub

    '  Shutdown_event - This will be called by UCCNC when UCCNC closes. Used to save settings etc.
    Public Sub Shutdown_event() ', is called when system shuts down
        Try
            If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
                DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
                Thread.CurrentThread.CurrentCulture = CCulture
            End If

            ' Settings are saved only while the plugin is enabled; when it is disabled, shutdown
            ' only restores the culture.
            If PluginEnabled Then
                SaveSettings()
            End If

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try

    End Sub

    '  Loop_event - This is a separate thread you can use while the plugin is running. For most tasks you can choose to use this loop instead of creating separate Thread.
    Public Sub Loop_event() ', used as separate thread
        ' The checks run in this order: stop request, re-entry, then enabled state. LoopWorking is
        ' set only after all three pass, so an early exit never leaves the guard set.
        If Me.LoopStop Then Exit Sub
        If Me.LoopWorking Then
            Exit Sub
        End If
        If Not PluginEnabled Then Exit Sub

        LoopWorking = True

        ' The culture is restored only on the first enabled pass, unlike the other events, which
        ' check on every call.
        If FirstRun Then
            FirstRun = False

            If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
                DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
                Thread.CurrentThread.CurrentCulture = CCulture
            End If

        End If

        ' Any exception from ManageLoop is discarded so that LoopWorking is always cleared below;
        ' if the flag stayed True, every later Loop_event would exit at the re-entry guard.
        Try
            ManageLoop()

        Catch
        End Try

        LoopWorking = False
    End Sub

    '  Informplugin_event - This function will be called any time a plugin on a screen sends a string.
    Public Function Informplugin_event(ByVal Message As Object) As Object ', used for messaging between plugins
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If

        ' The reply depends on the message: Nothing returns True, a String returns whatever
        ' PluginMessage gives back, and any other type returns Nothing.
        If Message Is Nothing Then
            Return True
        End If
        If TypeOf Message Is String Then
            Return PluginMessage(CStr(Message))
        End If
        Return Nothing
    End Function

    '  Informplugins_event - This will be called by UCCNC after a plugin finishes executing some kind of external code.
    Public Sub Informplugins_event(ByVal Message As Object) ', is called after a message was sent by a plugin
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If


    End Sub

    '  Buttonpress_event - This will be called by UCCNC when a button press is simulated with the PressButton(int Number) function. This allows you to call subs within the plugin when you press a button on the main screen intended for the plugin. 
    Public Sub Buttonpress_event(ByVal ButtonNumber As Integer, ByVal OnScreen As Boolean) ', is called when a button is pressed

        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If

        ' The host button number is passed on unchanged; presses are ignored while the plugin is
        ' disabled.
        If PluginEnabled Then ManageButtons(ButtonNumber)

    End Sub

    '  Textfieldclick_event - This will be called by UCCNC when a field is clicked on the main screen intended for the plugin.
    Public Sub Textfieldclick_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean) 'Is called when a textfield is clicked on screen
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If

        ' Clicks are passed on only for main-screen fields and only while the plugin is enabled;
        ' both conditions are plain Booleans, so And evaluates both without side effects.
        If PluginEnabled And Ismainscreen Then ManageFields(labelnumber)


    End Sub

    '  Textfieldtexttyped_event - This will be called by UCCNC when the text in a field is changed on the main screen. 
    Public Sub Textfieldtexttyped_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean, ByVal text As String) ', is called after a fieldtext is manually changed by typing
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If

        ' The typed text goes to FieldChanged together with its label number, under the same
        ' enabled and main-screen conditions as a field click.
        If PluginEnabled And Ismainscreen Then FieldChanged(labelnumber, text)

    End Sub

    '  Cyclethreadstart_event - This function will be called by UCCNC once the cycle start thread has started
    Public Sub Cyclethreadstart_event() ', is called when cycle thread is started
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If


    End Sub

    '  Fixturechanged_event - This will be called by UCCNC when the X0 Y0 Z0 positions are changed ( for example going from fixture 1 to fixture 2 )
    Public Sub Fixturechanged_event(ByVal fixturenumber As Integer) ', is called when fixture is changed
        If Thread.CurrentThread.CurrentCulture.ToString <> CCulture.ToString Then
            DebugInfo(Thread.CurrentThread.CurrentCulture.ToString & " -> " & CCulture.ToString)
            Thread.CurrentThread.CurrentCulture = CCulture
        End If

        ' The new fixture number is passed on as given, and only while the plugin is enabled.
        If PluginEnabled Then FixtureChangedEvent(fixturenumber)

    End Sub

#End Region

#Region " common "

    ''' <summary>
    ''' Reads the host's moving state on a separate thread that has the caller's culture, then spins
    ''' on IsAlive until that thread ends. The caller is blocked throughout, and the result comes
    ''' back only through the shared IsMovingFlag field.
    ''' </summary>
    Private Function IsMoving() As Boolean
        Dim checkThread As New System.Threading.Thread(AddressOf CheckIsMoving)

        ' The worker thread copies the caller's culture, so the host call made from it uses the
        ' same number formatting.
        checkThread.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture

        checkThread.Start()
        Do
            ' Empty Do-loop
        Loop While checkThread.IsAlive

        Return IsMovingFlag
    End Function
    ''' <summary>
    ''' Runs on the worker thread started by IsMoving and stores its answer in IsMovingFlag for
    ''' IsMoving to read once the thread has ended.
    ''' </summary>
    Private Sub CheckIsMoving()
        IsMovingFlag = UC.IsMoving
    End Sub
    Private Function IsMacroStopped() As Boolean
        Return UC.Ismacrostopped
    End Function

    ''' <summary>
    ''' Shows the text in the host status bar and also logs it. Because DebugInfo takes its caller
    ''' from one stack frame up, these log lines are tagged "[DebugInfoStat]", not with the original
    ''' caller.
    ''' </summary>
    Friend Sub DebugInfoStat(ByVal str As String)
        UC.AddStatusmessage(str)
        DebugInfo(str)
    End Sub

    ''' <summary>
    ''' StackFrame(1) gives the method that called DebugTry, so a call from Init_event gets the
    ''' header "&lt;Probing&gt; [Init_event] ". Unlike DebugInfo, this helper writes to the console
    ''' whether or not _debug is set.
    ''' </summary>
    Friend Sub DebugTry(ByVal str As String)
        Dim runFunc As String = New System.Diagnostics.StackFrame(1).GetMethod().Name
        Dim outStr As String

        Dim header As String = "<" & _debugname & "> [" & runFunc & "] "

        ' The file copy is the SplitLines result plus one CrLf, written in a single append; the
        ' console copy goes through WriteLines instead.
        outStr = SplitLines(header, str) & vbCrLf
        If _debugtofile Then System.IO.File.AppendAllText(_debugfile, outStr)
        WriteLines(header, str)
    End Sub

    ''' <summary>
    ''' Same header and file handling as DebugTry, but console output appears only when _debug is
    ''' True.
    ''' </summary>
    Friend Sub DebugInfo(ByVal str As String)
        Dim runFunc As String = New System.Diagnostics.StackFrame(1).GetMethod().Name
        Dim outStr As String

        Dim header As String = "<" & _debugname & "> [" & runFunc & "] "

        outStr = SplitLines(header, str) & vbCrLf
        If _debugtofile Then System.IO.File.AppendAllText(_debugfile, outStr)
        If _debug Then WriteLines(header, str)
    End Sub

    ''' <summary>
    ''' Logs a "CodeSync" line followed by the code wrapped in single quotes, so "G0 X0" is logged
    ''' as "  'G0 X0'". Both lines go to the file in one append.
    ''' </summary>
    Friend Sub DebugCodeSync(ByVal str As String)
        Dim runFunc As String = New System.Diagnostics.StackFrame(1).GetMethod().Name
        Dim outStr As String

        Dim header As String = "<" & _debugname & "> [" & runFunc & "] "

        outStr = SplitLines(header, "CodeSync") & vbCrLf
        outStr += SplitLines(header, "  '" & str & "'") & vbCrLf

        If _debugtofile Then System.IO.File.AppendAllText(_debugfile, outStr)

        If _debug Then
            WriteLines(header, "CodeSync")
            WriteLines(header, "  '" & str & "'")
        End If
    End Sub

    ''' <summary>
    ''' Logs one "CodeListSync" line and then one quoted line for each list entry. The whole block
    ''' goes to the file in a single append; an empty list produces only the heading line.
    ''' </summary>
    Friend Sub DebugCodeListSync(ByVal codelist As List(Of String))
        Dim runFunc As String = New System.Diagnostics.StackFrame(1).GetMethod().Name
        Dim outStr As String

        Dim header As String = "<" & _debugname & "> [" & runFunc & "] "

        outStr = SplitLines(header, "CodeListSync") & vbCrLf
        For Each s As String In codelist
            outStr += SplitLines(header, "  '" & s & "'") & vbCrLf
        Next
        If _debugtofile Then System.IO.File.AppendAllText(_debugfile, outStr)

        If _debug Then
            WriteLines(header, "CodeListSync")
            For Each s As String In codelist
                WriteLines(header, "  '" & s & "'")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prints text one line at a time, with the header before each line. For example, "a" &amp;
    ''' vbCrLf &amp; "b" &amp; vbCrLf loses its final CrLf, then prints as "&lt;hdr&gt;a" and
    ''' "&lt;hdr&gt;b". Only the two-character CrLf pair splits lines, so a lone line feed stays
    ''' inside a line.
    ''' </summary>
    Private Sub WriteLines(ByVal header As String, ByVal str As String)
        Dim ind As Integer

        'trim trailing newline
        If str.Length > 1 Then
            ' Only one trailing CrLf is removed; if the text ends in two, the last printed line is
            ' just the header.
            If Right(str, 2) = vbCrLf Then
                str = Left(str, str.Length - 2)
            End If
        End If

        ' InStr is 1-based, so Left(str, ind - 1) takes the text before the break and Mid(str, ind
        ' + 2) skips both CrLf characters.
        ind = InStr(str, vbCrLf)
        Do While ind > 0
            System.Console.WriteLine(header & Left(str, ind - 1))
            str = Mid(str, ind + 2)
            ind = InStr(str, vbCrLf)
        Loop
        ' The remaining text is always printed, so an empty input still produces one line holding
        ' only the header.
        System.Console.WriteLine(header & str)
    End Sub

#End Region

#End Region


#Region " Plugin Specific Stuff "

#Region " Global Variables "

#Region " Constants "

    Private Const AS3 As Boolean = True

    Private Const AS3Jog As Boolean = False

    Friend Const _ResetLED As Integer = 25
    Friend Const _ProbingLED As Integer = 24
    Friend Const _ProbeLED As Integer = 37
    Friend Const _DemoModeLED As Integer = 218
    Friend Const _CyclestartLED As Integer = 54
    Friend Const _SafeProbeModeLED As Integer = 243
    Friend Const _XHomedLED As Integer = 56
    Friend Const _YHomedLED As Integer = 57
    Friend Const _ZHomedLED As Integer = 58
    Friend Const _AHomedLED As Integer = 59
    Friend Const _BHomedLED As Integer = 60
    Friend Const _CHomedLED As Integer = 61
    Friend Const _ProbedOKLED As Integer = 244
    Friend Const _MachineCoordsLED As Integer = 62

    Friend Const _AxisHomeOffsetBase As Integer = 7 '+offset

    Friend Const _AxisEnabledBase As Integer = 1
    Friend Const _DisplayDecimalsField As Integer = 195
    Friend Const _HomeSequenceBase As Integer = 4
    Friend Const _SlaveAxisBase As Integer = 1
    Friend Const _FloodMistEnabledCB As Integer = 70
    Friend Const _FloodM7OnDelayField As Integer = 187
    Friend Const _MistM8OnDelayField As Integer = 188

    Friend Const _SoftwareVersion As Integer = 902
    Friend Const _G92OffsetFields As Integer = 500
    Friend Const _ToolOffsetZField As Integer = 169
    Friend Const _WorkOffsetFields As Integer = 133
    Friend Const _WorkCoords As Integer = 97 '3 axes

    Friend Const _SetFeedRateField As Integer = 867

    Friend Const _ActiveModalsField As Integer = 877
    Friend Const _MachCoordFields As Integer = 871
    Friend Const _ActiveToolNumber As Integer = 897

    Friend Const _G54Button As Integer = 118
    Friend Const _G55Button As Integer = 119
    Friend Const _G56Button As Integer = 120
    Friend Const _G57Button As Integer = 121
    Friend Const _G58Button As Integer = 122
    Friend Const _G59Button As Integer = 123

    Friend Const _SafeProbeModeOnButton As Integer = 545
    Friend Const _SafeProbeModeOffButton As Integer = 546

    Friend Const _ApplySettingsBtn As Integer = 168
    Friend Const _SaveSettingsBtn As Integer = 167

#End Region

#End Region

#End Region

#Region " Private Variables "

    Private Const _ProbePositive As Boolean = True
    Private Const _ProbeNegative As Boolean = False

    Private Const TabBase As Integer = 26
    Private Const TabLEDBase As Integer = 187

    Private ProbeRWS As ReadWriteSettings
    ''' <summary>
    ''' A VB array bound is the upper index, so this holds 12 entries, indexed 0 through 11.
    ''' </summary>
    Private PSet(11) As ProbeSettings

    ''' <summary>
    ''' Results is created with a reference to this plugin instance, and so are the AllAxes
    ''' coordinate sets below.
    ''' </summary>
    Private Results As New Results(Me)

    Private LastProbeTabLED As Boolean = False
    Private ScreensetName As String = ""

    Private ProbeMode As Integer = 0

    ''' <summary>
    ''' Each probing mode keeps its own target values (Doubles) and axis selections (Integers). All
    ''' start at zero, separately from the pAxis fields used by the probe that is currently running.
    ''' </summary>
    Private ToolP As Double = 0.0
    Private ToolAxis As Integer = 0
    Private ToolProbeMode As Integer = 0

    Private SimpleP As Double = 0.0
    Private SimpleAxis As Integer = 0

    Private AngleP As Double = 0.0
    Private AnglePAxis As Integer = 0
    Private AngleC As Double = 0.0
    Private AngleCAxis As Integer = 0

    Private PocketP As Double = 0.0
    Private PocketAxis As Integer = 0

    Private OuterP As Double = 0.0
    Private OuterPAxis As Integer = 0
    Private OuterC As Double = 0.0
    Private OuterCAxis As Integer = 0

    Private InnerCornerP1 As Double = 0.0
    Private InnerCornerAxis1 As Integer = 0
    Private InnerCornerP2 As Double = 0.0
    Private InnerCornerAxis2 As Integer = 0
    Private InnerCornerSelect As Integer = 0

    Private OuterCornerP1 As Double = 0.0
    Private OuterCornerAxis1 As Integer = 0
    Private OuterCornerP2 As Double = 0.0
    Private OuterCornerAxis2 As Integer = 0
    Private OuterCornerSelect As Integer = 0

    Private RectInnerP1 As Double = 0.0
    Private RectInnerAxis1 As Integer = 0
    Private RectInnerP2 As Double = 0.0
    Private RectInnerAxis2 As Integer = 0

    Private CircleInnerP1 As Double = 0.0
    Private CircleInnerAxis1 As Integer = 0
    Private CircleInnerP2 As Double = 0.0
    Private CircleInnerAxis2 As Integer = 0

    Private RectOuterP1 As Double = 0.0
    Private RectOuterAxis1 As Integer = 0
    Private RectOuterP2 As Double = 0.0
    Private RectOuterAxis2 As Integer = 0
    Private RectOuterC As Double = 0.0
    Private RectOuterAxisC As Integer = 0

    Private CircleOuterP1 As Double = 0.0
    Private CircleOuterAxis1 As Integer = 0
    Private CircleOuterP2 As Double = 0.0
    Private CircleOuterAxis2 As Integer = 0
    Private CircleOuterC As Double = 0.0
    Private CircleOuterAxisC As Integer = 0

    '/for the current probe function
    Friend pAxis1 As Integer = 0
    Private pAxis1P As Double = 0.0
    Friend pAxis2 As Integer = 0
    Private pAxis2P As Double = 0.0
    Private pAxisC As Integer = 0
    Private pAxisCC As Double = 0.0

    Private ProbeInWpProbePos As Boolean = False
    ''' <summary>
    ''' The workpiece, mobile and fixed probe positions are held as three separate coordinate sets.
    ''' </summary>
    Private TouchProbeWpCoords As New AllAxes(Me)
    Private MobileProbeCoords As New AllAxes(Me)
    Private FixedProbeCoords As New AllAxes(Me)
    Private SaveMobileProbePos As Boolean = False
    Private SaveWpReferences As Boolean = False

    Private MobileRefBase As Double = 0.0
    Private MobileWpOffset As Double

    Private MobileWpReferenced As Boolean

    Private FixedRefBase As Double = 0.0
    Private FixedWpOffset As Double

    Private FixedWpReferenced As Boolean

    Private pGageHeight As Double = 0.0
    Private pProbeDiameter As Double = 0.0

    Private pFineDistance As Double = 0.0
    Private pRetract As Double = 0.0

    Private pSafeXYZ As Double = 0.0
    Private pFastFeed As Double = 0.0
    Private pFineFeed As Double = 0.0

    Private ZeroProbedAxis As Boolean = False
    Private ZeroOnAllOffsets As Boolean = False
    Private SingleProbeMode As Boolean = False
    Private EnableRetract As Boolean = False
    Private PauseBeforeProbe As Boolean = False
    Private ManualProbeMode As Boolean = False
    Private InfoMode As Boolean = False


    Private Axis1CountGage As Boolean = False
    Private Axis1CountDia As Boolean = False
    Private Axis2CountGage As Boolean = False
    Private Axis2CountDia As Boolean = False

    Private pSafeX As Double = 0.0
    Private pSafeY As Double = 0.0
    Private pSafeZ As Double = 0.0
    Private SafeXPositive As Boolean = True
    Private SafeYPositive As Boolean = True
    Private SafeZPositive As Boolean = True

    Private OverrideProbeDia As Boolean = False
    Private ProbeDiameterOvr As Double = 0.0

    Private LimitTraverseSpeed As Boolean = False
    Private TraverseSpeedLimit As Double = 0.0

    Private SeparateSettingsPerMode As Boolean = False

    Private IsToolProbe As Boolean = False

    Private BlowMode As Integer = 0
    Private BlowPort As Integer = 0
    Private BlowPin As Integer = 0
    Private BlowActiveLow As Boolean = False
    Private BlowTime As Double = 0.0
    Private BlowType As Integer = 0

    Private ToolChangeCoords As New AllAxes(Me)
    Private SavedCoords As New AllAxes(Me)

    Private IsProbeRunning As Boolean = False
    Private Paused As Boolean = False
    Private PauseTextFlashCnt As Integer = 0
    Private PauseText As String = ""
    Private Const PauseStatusText As String = "Probe paused."

    Private LastProbeMachCorr As Double = 0.0

    Private MaxFixtureNo As Integer = 0 '# parameters
    ''' <summary>
    ''' Bound 42 gives 43 elements, indexed 0 through 42.
    ''' </summary>
    Private LastOffsets(42) As Double


    Private LastProbing As Boolean = False
    Private LastMachLED As Boolean = False
    Private LastModalsText As String = ""
    Private LastModals As Modals
    ''' <summary>
    ''' Starts at -1, unlike the zero defaults of the other tracking fields.
    ''' </summary>
    Private LastTool As Integer = -1

    Friend FixtureNo As Integer = 0 '1..6

    Friend MSettings As MachineSettings
    Private KeyGroups As New List(Of cKeyGroup)

    Private KeysEnabled As Boolean = False
    ''' <summary>
    ''' Written only by the CheckIsMoving worker thread and read by IsMoving after that thread has
    ''' ended.
    ''' </summary>
    Private IsMovingFlag As Boolean = False
    Private IsStoppedFlag As Boolean = False

    ''' <summary>
    ''' Nothing until Init_event captures it; every culture check in the event handlers dereferences
    ''' it.
    ''' </summary>
    Private CCulture As CultureInfo

    Private ToolProbeResult As Boolean = False

    Private Inform As InfoForm
    Private InfoFile As String = ""
    Private InfoShown As Boolean = False

    ''' <summary>
    ''' False by default. Saving at shutdown, the loop, and the button, field and fixture forwarding
    ''' all check it, so none of them run plugin logic while it is False.
    ''' </summary>
    Private PluginEnabled As Boolean = False

    Private SMTresult As Boolean
#End Region

    'General Settings Variabless
    '______________________________________________________________________________________________________________________
    'Minimum UCCNC version to run this plugin
    Private Const MinimumVersion As Double = 1.2112
    'Public properties
    Friend Const _beta As Boolean = False
    Friend _author As String = "Alex Example"
    Friend _pluginname As String = "Probing"
    ''' <summary>
    ''' Placeholder shown until Getproperties_event calls SetPluginStrings.
    ''' </summary>
    Friend _verstr As String = "?"
    'Private variables
    Friend _debug As Boolean = False
    Friend _debugname As String = "Probing"
    ''' <summary>
    ''' When True, all four debug helpers append their formatted output to _debugfile.
    ''' </summary>
    Private _debugtofile As Boolean = False
    Private _debugfile As String = ""
    Private _internal_log As New List(Of String)
    Private atilCnt As Integer = 0
    Private atilLastDTStr As String = ""
    Private _myinfoenabled As Boolean
    Private _emulator As Boolean = False
    Private _doG31post As Boolean = False
    Private _G31post As String = ""

    Private BtnBase As Integer = 800
    Private LEDBase As Integer = 300
    Private FldBase As Integer = 2700

    Private LastBtn As Integer = 0
    Private LastLED As Integer = 0
    Private LastFld As Integer = 0


    Private QuickJumpBtn As Integer = 0
    Private ModeBtnBase As Integer = 0
    Private InnerCornerSelectBtnBase As Integer = 0
    Private OuterCornerSelectBtnBase As Integer = 0
    Private StartProbeBtn As Integer = 0
    Private Axis1BtnBase As Integer = 0
    Private Axis2BtnBase As Integer = 0
    Private AxisCBtnBase As Integer = 0
    Private ToolProbeModeBtnBase As Integer = 0

    Private SetAsWpProbePosBtn As Integer = 0
    Private ProbeInWpProbePosBtn As Integer = 0
    Private GotoWpProbePosBtn As Integer = 0
    Private SetAsMobileProbePosBtn As Integer = 0
    Private SetAsFixedProbePosBtn As Integer = 0
    Private GotoProbePosBtn As Integer = 0

    Private RefCurrentAsWpBtn As Integer = 0
    Private RefProbeAsWpBtn As Integer = 0

    Private ZeroProbedAxisBtn As Integer = 0
    Private ZeroOnAllOffsetsBtn As Integer = 0
    Private SingleProbeModeBtn As Integer = 0
    Private EnableRetractBtn As Integer = 0
    Private PauseBeforeProbeBtn As Integer = 0
    Private ManualProbeModeBtn As Integer = 0
    Private InfoBtn As Integer = 0

    Private GotoRefBtn As Integer = 0

    Private Axis1CountGageBtn As Integer = 0
    Private Axis1CountDiaBtn As Integer = 0
    Private Axis2CountGageBtn As Integer = 0
    Private Axis2CountDiaBtn As Integer = 0

    Private MobileProbePosAEnaBtn As Integer = 0
    Private MobileProbePosBEnaBtn As Integer = 0
    Private MobileProbePosCEnaBtn As Integer = 0
    Private FixedProbePosAEnaBtn As Integer = 0
    Private FixedProbePosBEnaBtn As Integer = 0
    Private FixedProbePosCEnaBtn As Integer = 0

    Private SafeXPositiveBtn As Integer = 0
    Private SafeYPositiveBtn As Integer = 0
    Private SafeZPositiveBtn As Integer = 0
    Private SaveMobileProbePosBtn As Integer = 0
    Private SaveWpReferencesBtn As Integer = 0

    Private OverrideProbeDiaBtn As Integer = 0
    Private LimitTraverseSpeedBtn As Integer = 0

    Private SeparateSettingsPerModeBtn As Integer = 0

    Private BlowModeBtnBase As Integer = 0
    Private BlowOffBtn As Integer = 0
    Private BlowM7Btn As Integer = 0
    Private BlowM8Btn As Integer = 0
    Private BlowPortPinBtn As Integer = 0
    Private BlowActiveLowBtn As Integer = 0
    Private BlowTypeBtnBase As Integer = 0
    Private BlowToolProbesBtn As Integer = 0
    Private BlowAllProbesBtn As Integer = 0
    Private BlowerBtn As Integer = 0

    Private SaveProbeSettingsBtn As Integer = 0

    Private ProbeErrorLED As Integer = 0
    Private ProbePausedLED As Integer = 0
    Private Axis1DisableLED As Integer = 0
    Private Axis2DisableLED As Integer = 0
    Private AxisCDisableLED As Integer = 0

    Private TouchProbeWpCoordsSavedLED As Integer = 0
    Private MobileProbeCoordsSavedLED As Integer = 0
    Private FixedProbeCoordsSavedLED As Integer = 0

    Private MobileWpReferencedLED As Integer = 0
    Private FixedWpReferencedLED As Integer = 0

    Private ProbeInProgressLED As Integer = 0
    Private StatusFld As Integer = 0

    Private Axis1PFld As Integer = 0
    Private Axis2PFld As Integer = 0
    Private Axis3CFld As Integer = 0

    Private GageHeightFld As Integer = 0
    Private ProbeDiameterFld As Integer = 0

    Private FineDistanceFld As Integer = 0
    Private RetractFld As Integer = 0

    Private SafeXYZFld As Integer = 0
    Private FastFeedFld As Integer = 0
    Private FineFeedFld As Integer = 0

    ''' <summary>
    ''' Declared Friend, unlike the neighbouring fields, so other types in the same assembly can
    ''' read these field numbers.
    ''' </summary>
    Friend ResultsPos1PFld As Integer = 0
    Friend ResultsPos1NFld As Integer = 0
    Friend ResultsSize1Fld As Integer = 0
    Friend ResultsCenter1Fld As Integer = 0
    Friend ResultsAngleFld As Integer = 0
    Friend ResultsPos2PFld As Integer = 0
    Friend ResultsPos2NFld As Integer = 0
    Friend ResultsSize2Fld As Integer = 0
    Friend ResultsCenter2Fld As Integer = 0

    Private MobileProbePosFldBase As Integer = 0
    Private FixedProbePosFldBase As Integer = 0

    Private SafeXFld As Integer = 0
    Private SafeYFld As Integer = 0
    Private SafeZFld As Integer = 0
    Private SafeXYZLabelFld As Integer = 0

    Private OverrideProbeDiaFld As Integer = 0
    Private TraverseSpeedLimitFld As Integer = 0
    Private BlowPortFld As Integer = 0
    Private BlowPinFld As Integer = 0
    Private BlowTimeFld As Integer = 0


End Class
