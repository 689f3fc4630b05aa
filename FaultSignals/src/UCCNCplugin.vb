' Connects the plugin host's event entry points to a fault-signal handler. Init_event builds the
' device wrapper and the Signals object. The host's periodic Loop_event then feeds LED 25's state
' into Signals, and the Loop* flags keep loop passes from overlapping. Configure_event suspends
' that work while a modal settings dialog is open, and the dialog can still be refreshed through a
' delegate. String messages from other plugins are parsed into DEBUG, GETDEBUG and RESET commands,
' and a set of Debug* helpers writes prefixed lines to the console or to a file.
Option Strict On
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class UCCNCplugin

    Private Declare Function GetForegroundWindow Lib "user32.dll" () As IntPtr

    'Plugin basics
    Friend UC As Plugininterface.Entry
    ''' <summary>
    ''' LoopWorking is True only while a Loop_event pass is running, so a second call returns at
    ''' once instead of running alongside the first.
    ''' </summary>
    Friend LoopStop As Boolean
    Friend LoopWorking As Boolean
    ''' <summary>
    ''' Stays False until Init_event has created TheSignals, and is False again while the
    ''' configuration dialog is open.
    ''' </summary>
    Private LoopEnabled As Boolean = False
    Private FirstRun As Boolean = True

    Friend Const _beta As Boolean = False
    Friend _author As String = "Peter Sample"
    Friend _pluginname As String = "Fault Signals"
    Friend _verstr As String = "?"

    'Debug
    Friend _debug As Boolean = False
    Friend _debugname As String = "FaultSignals"
    Dim _debugtofile As Boolean = False
    Dim _debugfile As String = ""

    ''' <summary>
    ''' Count of signal lines, given to both Signals and ConfigForm so that both work with the same
    ''' number of lines.
    ''' </summary>
    Private Const Lines As Integer = 14

    'Program
    Friend MyDevice As UCDevice
    Friend TheSignals As Signals
    Friend CallUpdateStatus As Boolean = False
    Private UpdateStatus As UpdateStatusDelegate

    'Other data
    Private MainWindowHandler As IntPtr = GetForegroundWindow()
    Friend UCHandle As IWin32Window = Control.FromHandle(MainWindowHandler)
    ''' <summary>
    ''' Countdown used by testcmdline: the first 25 calls made while LED 25 is on return early
    ''' before the command line is read.
    ''' </summary>
    Private cnt As Integer = 25


    Private Sub SetPluginStrings()

        _verstr = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        Do While _verstr.Length > 1 And Right(_verstr, 2) = ".0"
            _verstr = Left(_verstr, _verstr.Length - 2)
        Loop


    End Sub

    Sub New()
        SetPluginStrings()
    End Sub

    Public Sub Init_event(ByVal UC As Plugininterface.Entry)
        Me.UC = UC
        MyDevice = New UCDevice(UC)
        TheSignals = New Signals(Me, Lines)
        LoopEnabled = True

    End Sub

    Public Function Getproperties_event(ByVal Properties As Plugininterface.Entry.Pluginproperties) As Plugininterface.Entry.Pluginproperties
        Properties.author = _author
        Properties.pluginname = _pluginname
        Properties.pluginversion = _verstr
        Return Properties
    End Function

    ''' <summary>
    ''' Clears LoopEnabled and then polls every 10 ms until any running loop pass ends, so no pass
    ''' is inside TheSignals while the dialog is built. The dialog is modal, so loop work resumes
    ''' only after it closes.
    ''' </summary>
    Public Sub Configure_event()

        LoopEnabled = False
        While LoopWorking
            Thread.Sleep(10)
        End While

        Dim Conf As New ConfigForm(Me, Lines)
        ' Loop_event invokes this delegate whenever CallUpdateStatus is set, even while
        ' LoopEnabled is False, which lets the open dialog keep refreshing.
        UpdateStatus = New UpdateStatusDelegate(AddressOf Conf.UpdateStatus)

        Conf.ShowDialog()
        LoopEnabled = True

    End Sub

    Public Sub Startup_event()

    End Sub

    Public Sub Showup_event()

    End Sub

    Public Sub Shutdown_event()

        Try


        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' Runs on each host cycle. Every exception is caught so that LoopWorking is always reset at
    ''' the end; otherwise every later pass would exit at the guard.
    ''' </summary>
    Public Sub Loop_event()

        If LoopStop Then Exit Sub
        If LoopWorking Then Exit Sub

        LoopWorking = True

        If FirstRun Then
            FirstRun = False
        End If

        Try
            If CallUpdateStatus Then
                UpdateStatus.Invoke()
            End If

            If LoopEnabled Then
                ' Only the current state of LED 25 is passed in; all signal logic is left to
                ' Signals.LoopEvent.
                TheSignals.LoopEvent(UC.GetLED(25))
            End If


        Catch ex As Exception

        End Try

        LoopWorking = False

    End Sub

    ''' <summary>
    ''' A Nothing message returns True, a String is handled by PluginMessage, and any other type
    ''' returns Nothing.
    ''' </summary>
    Public Function Informplugin_event(ByVal Message As Object) As Object
        If Message Is Nothing Then Return True

        If TypeOf Message Is String Then
            Return PluginMessage(CType(Message, String))
        End If
        Return Nothing

    End Function

    Public Sub Informplugins_event(ByVal Message As Object)

    End Sub

    ''' <summary>
    ''' The timestamp has millisecond precision so debug output can show the order of button events.
    ''' The toggle and release codes both force an immediate TheSignals.LoopNow, but only when LED
    ''' 25 is on and loop work is enabled.
    ''' </summary>
    Public Sub Buttonpress_event(ByVal ButtonNumber As Integer, ByVal OnScreen As Boolean)

        Dim TimeStr As String = Date.Now().ToString("HH:mm:ss.fff")
        Dim Resetting As Boolean = UC.GetLED(25)

        Select Case ButtonNumber
            Case 782
                TheSignals.CloseMessageWindow()

            Case 144 'toggle
                DebugInfo(TimeStr & " Toggle -> reset: " & Resetting.ToString)
                If LoopEnabled And Resetting Then
                    TheSignals.LoopNow()
                End If

            Case 513 ' release
                DebugInfo(TimeStr & " OFF -> reset: " & Resetting.ToString)
                If LoopEnabled And Resetting Then
                    TheSignals.LoopNow()
                End If

        End Select

    End Sub

    Public Sub Textfieldclick_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean)


    End Sub

    Public Sub Textfieldtexttyped_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean, ByVal text As String)

    End Sub

    Public Sub Cyclethreadstart_event()

    End Sub

    ''' <summary>
    ''' Sends the text to the host's status line and also passes it through DebugInfo.
    ''' </summary>
    Friend Sub DebugInfoStat(str As String)
        UC.AddStatusmessage(str)
        DebugInfo(str)
    End Sub

    ''' <summary>
    ''' StackFrame(1) names the calling method for the prefix. Unlike DebugInfo, this writes to the
    ''' console even when _debug is off, so exceptions are always visible.
    ''' </summary>
    Friend Sub DebugTry(str As String)
        Dim funcname As String = (New System.Diagnostics.StackFrame(1)).GetMethod().Name
        Dim f As String = "<" & _debugname & "> [" & funcname & "] "
        If _debugtofile Then
            System.IO.File.AppendAllText(_debugfile, SplitLines(f, str) & vbCrLf)
        End If
        WriteLines(f, str)
    End Sub

    ''' <summary>
    ''' Writes to the file whenever file output is set, but to the console only while _debug is on.
    ''' </summary>
    Friend Sub DebugInfo(str As String)
        Dim funcname As String = (New System.Diagnostics.StackFrame(1)).GetMethod().Name
        Dim f As String = "<" & _debugname & "> [" & funcname & "] "
        If _debugtofile Then
            System.IO.File.AppendAllText(_debugfile, SplitLines(f, str) & vbCrLf)
        End If
        If _debug Then
            WriteLines(f, str)
        End If
    End Sub

    Friend Sub DebugCodeSync(str As String)
        Dim funcname As String = (New System.Diagnostics.StackFrame(1)).GetMethod().Name
        Dim f As String = "<" & _debugname & "> [" & funcname & "] "
        If _debugtofile Then
            System.IO.File.AppendAllText(_debugfile, SplitLines(f, "CodeSync") & vbCrLf)
            System.IO.File.AppendAllText(_debugfile, SplitLines(f, "  '" & str & "'") & vbCrLf)
        End If
        If _debug Then
            WriteLines(f, "CodeSync")
            WriteLines(f, "  '" & str & "'")
        End If
    End Sub

    Friend Sub DebugCodeListSync(codelist As List(Of String))
        Dim funcname As String = (New System.Diagnostics.StackFrame(1)).GetMethod().Name
        Dim f As String = "<" & _debugname & "> [" & funcname & "] "
        If _debugtofile Then
            System.IO.File.AppendAllText(_debugfile, SplitLines(f, "CodeListSync") & vbCrLf)
            For Each a As String In codelist
                System.IO.File.AppendAllText(_debugfile, SplitLines(f, "  '" & a & "'") & vbCrLf)
            Next
        End If
        If _debug Then
            WriteLines(f, "CodeListSync")
            For Each a As String In codelist
                WriteLines(f, "  '" & a & "'")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Drops one trailing CRLF, then prints each CRLF-separated piece with the header in front. For
    ''' example, "a" CRLF "b" CRLF gives the two lines header+"a" and header+"b".
    ''' </summary>
    Private Sub WriteLines(header As String, str As String)
        If str.Length > 1 AndAlso Right(str, 2) = vbCrLf Then str = Left(str, str.Length - 2)

        Dim p As Integer = InStr(str, vbCrLf)
        Do While (p > 0)
            Console.WriteLine(header & Left(str, p - 1))
            str = Mid(str, p + 2)
            p = InStr(str, vbCrLf)
        Loop
        Console.WriteLine(header & str)

    End Sub

    ''' <summary>
    ''' Builds the file version of the text. Left(str, p+1) keeps each line's CRLF, so "a" CRLF "b"
    ''' becomes header+"a"+CRLF+header+"b"; the caller adds the final CRLF.
    ''' </summary>
    Private Function SplitLines(header As String, str As String) As String
        Dim p As Integer
        Dim r As String = ""
        If str.Length > 1 AndAlso Right(str, 2) = vbCrLf Then str = Left(str, str.Length - 2)

        p = InStr(str, vbCrLf)
        Do While (p > 0)
            r &= header & Left(str, p + 1)
            str = Mid(str, p + 2)
            p = InStr(str, vbCrLf)
        Loop
        r &= header & str
        Return r
    End Function


    ''' <summary>
    ''' Splits the message at its first colon and upper-cases and trims both parts, so "debug: on"
    ''' gives the name "DEBUG" and the parameter "ON". A message with no colon is a name with an
    ''' empty parameter. Unknown commands are logged and return Nothing.
    ''' </summary>
    Private Function PluginMessage(ByVal msg As String) As Object

        Try
            Dim co As Integer = InStr(msg, ":")

            Dim function_name As String = ""
            Dim function_par As String = ""
            Dim function_par_array() As String
            Dim OK As Boolean = co > 0

            If OK Then
                function_name = Left(msg, co - 1).ToUpper.Trim
                function_par = Mid(msg, co + 1).ToUpper.Trim
                function_par_array = function_par.Split(","c)
            Else
                function_name = msg.ToUpper.Trim
            End If

            Select Case function_name
                Case "DEBUG"
                    If function_par = "ON" Then
                        _debug = True
                        DebugInfo("Debug ON, version " & _verstr)
                        Return True
                    ElseIf function_par = "OFF" Then
                        DebugInfo("Debug OFF")
                        _debug = False
                        Return True
                    Else
                        DebugInfo("? Function: '" & function_name & "', parameter: '" & function_par & "'")
                    End If

                Case "GETDEBUG"
                    ' Returns the current flag as a boxed Boolean so callers can query the debug
                    ' state.
                    Return _debug

                ' Settings are reloaded only while loop work is enabled, but True is returned in
                ' either case.
                Case "RESET"
                    If LoopEnabled Then
                        DebugInfo("Reset: reloading settings")
                        TheSignals.LoadSettings()
                    End If
                    Return True

                Case Else
                    DebugInfo("? Function: '" & function_name & "', parameter: '" & function_par & "'")
            End Select

        Catch ex As Exception
            DebugTry(ex.Message)
            DebugTry(ex.StackTrace)
        End Try

        Return Nothing

    End Function


    ''' <summary>
    ''' Waits until LED 25 is on and cnt has counted down. It then looks for a "/F" argument
    ''' followed by a path and loads that file if it exists. The loop stops at Length-2 so args(a +
    ''' 1) is always in range.
    ''' </summary>
    Private Sub testcmdline()
        If Not UC.GetLED(25) Then Exit Sub
        If cnt > 0 Then cnt -= 1 : Exit Sub

        Dim args() As String = System.Environment.GetCommandLineArgs
        If args.Length > 0 Then
            For a As Integer = 0 To args.Length - 2
                If args(a).Trim.ToUpper = "/F" Then
                    Dim fn As String = args(a + 1)
                    DebugInfo(fn)

                    If System.IO.File.Exists(fn) Then
                        DebugInfo("Open " & fn)
                        UC.Loadfile(fn)
                    End If
                End If
            Next
        End If
        FirstRun = False
    End Sub

    Public Delegate Sub UpdateStatusDelegate()

End Class
