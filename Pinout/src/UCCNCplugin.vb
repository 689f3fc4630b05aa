' Connects the Pinout form to the plugin interface. The host calls the *_event methods, and this
' class creates, shows, refreshes and closes a PluginForm that is given this object. Init_event
' has to run first, since it stores the Plugininterface.Entry argument, creates the form and reads
' the button and LED description lists. Loop_event refreshes the form's controls and triggers the
' form's reload handler on a press of button 167. The Debug methods prefix each line with the
' calling method's name and write to the console or a file, depending on two flags that both start
' False.
Imports System.Windows.Forms
Imports System.IO

Public Class UCCNCplugin

    ' Variables
    Friend UC As Plugininterface.Entry

    ' Private variables
    Friend LoopStop As Boolean
    ''' <summary>
    ''' True for the duration of one Loop_event pass, so an overlapping call returns at once.
    ''' </summary>
    Friend LoopWorking As Boolean
    ''' <summary>
    ''' When True, Getproperties_event appends " beta" to the version string.
    ''' </summary>
    Private _beta As Boolean = False
    Friend _pluginname As String = "Pin mapping"
    Friend _verstr As String = "?"
    Private _debug As Boolean = False
    Private _debugname As String = "Pinout"
    Private _debugtofile As Boolean = False
    Private _debugfile As String = ""
    Private FirstRun As Boolean = True

    Private MyForm As Pinout.PluginForm

    ' A gombok nevei
    Friend buttdesc As List(Of Plugininterface.Entry.Functionproperties)
    ' A LED-ek nevei
    Friend leddesc As List(Of Plugininterface.Entry.Functionproperties)

    ''' <summary>
    ''' Loop_event touches the form's controls only while this is True.
    ''' </summary>
    Friend FormIsReady As Boolean = False
    Friend ReloadFlag As Boolean = False

    ' Functions

    Public Sub Init_event(ByVal UC As Plugininterface.Entry)
        Me.UC = UC
        ' The form is created before the description lists are read.
        MyForm = New PluginForm(Me)
        ' A gombok nevei
        buttdesc = UC.Getbuttonsdescriptions()
        ' A LED-ek nevei
        leddesc = UC.GetLEDsdescriptions()
    End Sub

    Public Function Getproperties_event(ByVal Properties As Plugininterface.Entry.Pluginproperties) _
            As Plugininterface.Entry.Pluginproperties

        ' Generate version string

        _verstr = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString

        While (Right(_verstr, 2) = ".0")
            _verstr = Left(_verstr, _verstr.Length - 2)
        End While

        If _beta Then _verstr = _verstr & " beta"

        ' Set properties

        Properties.author = "Alex Sample"
        Properties.pluginname = _pluginname
        Properties.pluginversion = _verstr

        ' Return properties

        Return Properties

    End Function

    Public Sub Configure_event()

    End Sub

    Public Sub Startup_event()
        ' Relies on Init_event having created the form; a disposed form is replaced by a new one.
        If MyForm.IsDisposed Then
            MyForm = New PluginForm(Me)
        End If
        MyForm.Show()
    End Sub

    Public Sub Showup_event()
        ' Unlike Startup_event, this also covers a form that was never created.
        If MyForm Is Nothing Then
            MyForm = New PluginForm(Me)
        ElseIf MyForm.IsDisposed Then
            MyForm = New PluginForm(Me)
        End If
        MyForm.Show()
        MyForm.BringToFront()
    End Sub

    Public Sub Shutdown_event()
        Try
            ' Any exception from Close is swallowed so shutdown continues.
            MyForm.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Loop_event()
        If LoopStop Then Exit Sub
        If LoopWorking Then Exit Sub
        If (MyForm Is Nothing) OrElse MyForm.IsDisposed Then Exit Sub

        ' This prevents re-calling if the calls don't return fast enuf

        LoopWorking = True

        If FirstRun Then
            FirstRun = False
        End If

        Try
            ' Controls are only updated once FormIsReady is set. ReloadFlag holds the Apply button's
            ' last state, so the form is reloaded once per press, as the Reload settings button does.
            If FormIsReady Then
                MyForm.UpdateControls()
                If UC.Getbuttonstate(167) Then
                    ' Invoke runs the handler on the thread that owns the form and waits for it to
                    ' finish. LoopWorking stays True meanwhile, so loop calls arriving in that
                    ' time return early.
                    If Not ReloadFlag Then MyForm.Invoke(New MethodInvoker(Sub() MyForm.btnReload_Click(MyForm, EventArgs.Empty)))
                    ReloadFlag = True
                Else
                    ReloadFlag = False
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged, and LoopWorking is still cleared below, so the next call
            ' runs normally.
            Console.WriteLine("Pinout: " & ex.Message)
        End Try

        LoopWorking = False

    End Sub

    Public Function Informplugin_event(ByVal Message As Object) As Object
        ' Returns True only for a null message; any other message gets Nothing.
        If Message Is Nothing Then Return True
        Return Nothing
    End Function

    Public Sub Informplugins_event(ByVal Message As Object)
    End Sub

    Public Sub Buttonpress_event(ByVal ButtonNumber As Integer, ByVal OnScreen As Boolean)
    End Sub

    Public Sub Textfieldclick_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean)
    End Sub

    Public Sub Textfieldtexttyped_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean, ByVal text As String)
    End Sub

    Public Sub Cyclethreadstart_event()
    End Sub



    ' Debug function
    Friend Sub DebugInfo(ByVal str As String)
        Dim method As String
        ' StackFrame(1) is the caller's frame, so the header names the method that asked for the
        ' log line.
        method = New System.Diagnostics.StackFrame(1).GetMethod.Name
        Dim header As String = "<" & _debugname & "> [" & method & "] "
        ' Console and file output are independent of each other; with both flags False, nothing is
        ' written.
        If _debug Then WriteLines(header, str)
        If _debugtofile Then File.AppendAllText(_debugfile, SplitLines(header, str) & vbCrLf)
    End Sub

    Friend Sub DebugCodeSync(ByVal str As String)
        Dim method As String
        method = New System.Diagnostics.StackFrame(1).GetMethod.Name
        Dim header As String = "<" & _debugname & "> [" & method & "] "
        ' Logs a fixed "CodeSync" line, then the given text in single quotes, indented by two
        ' spaces.
        If _debug Then
            WriteLines(header, "CodeSync")
            WriteLines(header, "  '" & str & "'")
        End If
        If _debugtofile Then
            File.AppendAllText(_debugfile, SplitLines(header, "CodeSync") & vbCrLf)
            File.AppendAllText(_debugfile, SplitLines(header, "  '" & str & "'") & vbCrLf)
        End If
    End Sub

    Friend Sub DebugCodeListSync(ByVal codelist As List(Of String))
        Dim method As String
        method = New System.Diagnostics.StackFrame(1).GetMethod.Name
        Dim header As String = "<" & _debugname & "> [" & method & "] "
        If _debug Then
            WriteLines(header, "CodeListSync")
            ' Writes one quoted line per list entry, each with the same header.
            For Each line In codelist
                WriteLines(header, "  '" & line & "'")
            Next
        End If
        If _debugtofile Then
            File.AppendAllText(_debugfile, SplitLines(header, "CodeListSync") & vbCrLf)
            For Each line In codelist
                File.AppendAllText(_debugfile, SplitLines(header, "  '" & line & "'") & vbCrLf)
            Next
        End If
    End Sub

    Private Sub WriteLines(ByVal header As String, ByVal str As String)
        Dim i As Integer
        ' InStr is 1-based and returns 0 when no CRLF is left, which ends the loop. Mid from i + 2
        ' skips both CRLF characters, so "a" & vbCrLf & "b" prints header & "a" and then header &
        ' "b".
        i = InStr(str, vbCrLf)
        While i
            Console.WriteLine(header & Microsoft.VisualBasic.Left(str, i - 1))
            str = Microsoft.VisualBasic.Mid(str, i + 2)
            i = InStr(str, vbCrLf)
        End While
        Console.WriteLine(header & str)
    End Sub

    ''' <summary>
    ''' Builds the same header-prefixed lines as WriteLines into one CRLF-joined string with no
    ''' trailing CRLF; callers add one when appending to the file.
    ''' </summary>
    Private Function SplitLines(ByVal header As String, ByVal str As String) As String
        Dim i As Integer
        Dim output As String = ""
        i = InStr(str, vbCrLf)
        While i
            output = output & header & Microsoft.VisualBasic.Left(str, i - 1) & vbCrLf
            str = Microsoft.VisualBasic.Mid(str, i + 2)
            i = InStr(str, vbCrLf)
        End While
        output = output & header & str
        Return output
    End Function

End Class
