' Acts as the host's plug-in entry point: the host calls the *_event methods, and only Init_event,
' Getproperties_event, Shutdown_event, Informplugin_event and Textfieldclick_event do any work.
' Init_event keeps the host handle, checks the host version and, only if that passes, loads
' Settings and the comma-separated field lists. PluginEnabled gates the other handlers. Clicking a
' field opens AlphaForm for text or CalcForm for numbers and writes the accepted value back
' through UC. Other code can open the same forms by sending string messages to Informplugin_event.
' Shutdown_event saves the settings.
Imports System.Reflection
Imports System.IO

Public Class UCCNCplugin
    Friend UC As Plugininterface.Entry
    Friend LoopStop As Boolean
    Friend LoopWorking As Boolean
    Private FirstRun As Boolean = True

    Private _beta As Boolean = False
    Friend _pluginname As String = "On-Screen Keyboard"
    Friend _verstr As String = "?"

    Private _debug As Boolean = False
    Private _debugname As String = "UCCNC_OSK"
    Private _debugtofile As Boolean = False
    Private _debugfile As String = ""

    Friend PluginEnabled As Boolean = False
    Private IgnoreFields As String = ""
    Private TextFields As String = ""
    Private MDIFields As String = ""

    ''' <summary>
    ''' These record the field that was clicked last. Textfieldclick_event sets them before opening
    ''' a form, so the forms, which receive this instance, can read them.
    ''' </summary>
    Friend CurrentField As Integer = 0
    Friend CurrentAS3 As Boolean = False
    Friend CurrentText As String = ""

    ''' <summary>
    ''' The host version, read as a Double, must be at least this value; see CheckUCCNCVersion.
    ''' </summary>
    Private Const MinimumVersion As Double = 1.2113

    Sub Init_event(ByVal UC As Plugininterface.Entry)
        Me.UC = UC
        ' If the check fails, Settings.Load is skipped and MyIni stays unset. That is why the
        ' handlers return early while PluginEnabled is False.
        PluginEnabled = CheckUCCNCVersion()
        If PluginEnabled Then
            Settings.Load()
            ' Each value is a comma-separated list of label numbers from the host's key store.
            ' Textfieldclick_event uses these lists to override how a field is handled.
            IgnoreFields = UC.Readkey("UCCNC_OSK", "IgnoreFields", "")
            TextFields = UC.Readkey("UCCNC_OSK", "TextFields", "")
            MDIFields = UC.Readkey("UCCNC_OSK", "MDIFields", "")
        End If
    End Sub

    Function Getproperties_event(ByVal Properties As Plugininterface.Entry.Pluginproperties) As Plugininterface.Entry.Pluginproperties
        _verstr = Assembly.GetExecutingAssembly.GetName.Version.ToString

        Do While Right(_verstr, 2) = ".0"
            _verstr = Left(_verstr, _verstr.Length - 2)
        Loop
        If InStr(_verstr, ".") < 1 Then _verstr &= ".0"
        If _beta Then _verstr &= " beta"

        Properties.author = "John Doe"
        Properties.pluginname = _pluginname
        Properties.pluginversion = _verstr
        Return Properties

    End Function

    Sub Configure_event()

    End Sub

    Sub Startup_event()

    End Sub

    Sub Showup_event()

    End Sub

    Sub Shutdown_event()
        'save settings
        Try
            ' Any exception while saving is discarded, so a failed write cannot stop the host's
            ' shutdown.
            If PluginEnabled Then
                Settings.Save()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Sub Loop_event()

    End Sub

    Function Informplugin_event(ByVal Message As Object) As Object
        ' A Nothing message acts as a probe and returns the boxed PluginEnabled value.
        If Message Is Nothing Then Return PluginEnabled
        If PluginEnabled = False Then Return Nothing
        If TypeOf Message Is String Then
            Dim msg As String = CStr(Message)
            ' The command prefix is matched without regard to case, but Mid takes the argument
            ' from the original msg, so "CALC:12.5" starts the calculator with "12.5".
            If msg.ToLower = "calc" Or Left(msg.ToLower, 5) = "calc:" Then
                Dim CalcForm As New CalcForm(Me)
                If msg.ToLower = "calc" Then
                    CalcForm.InputText = "0"
                Else
                    CalcForm.InputText = Mid(msg, 6)
                End If
                CalcForm.ShowDialog()
                ' On cancel this returns an empty Double?, which becomes Nothing when boxed into
                ' the Object result.
                If CalcForm.FormResult Then Return CalcForm.Result Else Return New Double?
            End If
            If msg.ToLower = "text" Or Left(msg.ToLower, 5) = "text:" Then
                Dim AlphaForm As New AlphaForm(Me)
                If msg.ToLower = "text" Then
                    AlphaForm.InputText = ""
                Else
                    AlphaForm.InputText = Mid(msg, 6)
                End If
                AlphaForm.EnablePrev = False
                AlphaForm.ShowDialog()
                ' On cancel the code falls through to the final Return Nothing.
                If AlphaForm.FormResult Then Return AlphaForm.InputText
            End If
            If msg.ToLower = "password" Or Left(msg.ToLower, 9) = "password:" Then
                Dim AlphaForm As New AlphaForm(Me)
                AlphaForm.InputText = ""
                AlphaForm.EnablePrev = False
                AlphaForm.IsPassword = True
                If msg.ToLower = "password" Then
                    AlphaForm.TitleText = "Enter password"
                Else
                    ' For "password:Enter PIN" the title becomes "Enter PIN"; characters 10 onward
                    ' follow the colon.
                    AlphaForm.TitleText = Mid(msg, 10).Trim()
                End If
                AlphaForm.ShowDialog()
                If AlphaForm.FormResult Then Return AlphaForm.InputText
            End If
            ' Unlike the other commands, "mdi" returns nothing. An accepted result goes straight
            ' into main-screen field 1000, which is then validated.
            If msg.ToLower = "mdi" Then
                Dim AlphaForm As New AlphaForm(Me)
                AlphaForm.InputText = ""
                AlphaForm.IsMDI = True
                AlphaForm.TitleText = "MDI"
                AlphaForm.ShowDialog()
                If AlphaForm.FormResult Then
                    UC.Focusoutoffield()
                    UC.Setfieldtext(True, AlphaForm.InputText, 1000)
                    UC.Validatefield(True, 1000)
                End If
            End If
        End If

        Return Nothing
    End Function

    Sub Informplugins_event(ByVal Message As Object)

    End Sub

    Sub Buttonpress_event(ByVal ButtonNumber As Integer, ByVal OnScreen As Boolean)

    End Sub

    Sub Textfieldclick_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean)
        If PluginEnabled = False Then Exit Sub
        Dim MDI As Boolean = False
        Dim IsText As Boolean = False
        ' By default, main-screen field 216 is text, main-screen field 1000 is text in MDI mode,
        ' and every other field opens the calculator unless one of the lists below says otherwise.
        If Ismainscreen And labelnumber = 216 Then IsText = True
        If Ismainscreen And labelnumber = 1000 Then
            IsText = True
            MDI = True
        End If
        ' Wrapping both sides in commas makes a match exact. With IgnoreFields "112,5", label 12
        ' looks for ",12," in ",112,5," and does not find it. The ignore test comes before
        ' CurrentField is updated, so an ignored click leaves the current-field state unchanged.
        If InStr("," & IgnoreFields & ",", "," & labelnumber.ToString & ",") > 0 Then Exit Sub
        If InStr("," & TextFields & ",", "," & labelnumber.ToString & ",") > 0 Then
            IsText = True
        End If
        ' The MDI list is checked last, so a label that is in both TextFields and MDIFields ends
        ' up in MDI mode.
        If InStr("," & MDIFields & ",", "," & labelnumber.ToString & ",") > 0 Then
            IsText = True
            MDI = True
        End If
        CurrentField = labelnumber
        CurrentAS3 = Ismainscreen
        ' For main-screen fields 232 and 233, '%' is removed so the calculator receives a bare
        ' number.
        If CurrentAS3 And (CurrentField = 232 Or CurrentField = 233) Then
            CurrentText = UC.Getfield(CurrentAS3, CurrentField).Replace("%", "").Trim
        Else
            CurrentText = UC.Getfield(CurrentAS3, CurrentField).Trim
        End If
        ' The value goes back through the same three calls on both paths: leave the field, set it,
        ' then validate. Text uses Setfieldtext with the string, and numbers use Setfield with
        ' CalcForm.Result.
        If IsText Then
            Dim AlphaForm As New AlphaForm(Me)
            AlphaForm.InputText = CurrentText
            AlphaForm.IsMDI = MDI
            AlphaForm.TitleText = IIf(MDI, "MDI", "")
            AlphaForm.ShowDialog()
            If AlphaForm.FormResult Then
                UC.Focusoutoffield()
                UC.Setfieldtext(CurrentAS3, AlphaForm.InputText, CurrentField)
                UC.Validatefield(CurrentAS3, CurrentField)
            End If
        Else
            Dim CalcForm As New CalcForm(Me)
            CalcForm.InputText = CurrentText
            CalcForm.ShowDialog()
            If CalcForm.FormResult Then
                UC.Focusoutoffield()
                UC.Setfield(CurrentAS3, CalcForm.Result, CurrentField)
                UC.Validatefield(CurrentAS3, CurrentField)
            End If
        End If
    End Sub

    Sub Textfieldtexttyped_event(ByVal labelnumber As Integer, ByVal Ismainscreen As Boolean, ByVal text As String)

    End Sub

    Sub Cyclethreadstart_event()

    End Sub
#Region "Debugging functions"
    ''' <summary>
    ''' The message always goes to the host status bar, whatever the debug flags say, and then
    ''' passes to DebugInfo for optional console or file output.
    ''' </summary>
    Friend Sub DebugInfoStat(ByVal str As Object)
        UC.AddStatusmessage(str)
        DebugInfo(str)
    End Sub
    Friend Sub DebugInfo(ByVal str As String)
        ' StackFrame(1) is the caller's frame, so a call from CheckUCCNCVersion gets the header
        ' "<UCCNC_OSK> [CheckUCCNCVersion] ".
        Dim methname As String = New StackFrame(1).GetMethod().Name
        Dim header As String = "<" & _debugname & "> [" & methname & "] "
        ' Console and file output are separate flags, and both start False.
        If _debug Then WriteLines(header, str)
        If _debugtofile Then
            File.AppendAllText(_debugfile, SplitLines(header, str) & vbCrLf)
        End If
    End Sub
    Friend Sub DebugCodeSync(ByVal str As String)
        Dim methname As String = New StackFrame(1).GetMethod().Name
        Dim header As String = "<" & _debugname & "> [" & methname & "] "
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
        Dim methname As String = New StackFrame(1).GetMethod().Name
        Dim header As String = "<" & _debugname & "> [" & methname & "] "
        If _debug Then
            WriteLines(header, "CodeListSync")
            For Each str As String In codelist
                WriteLines(header, "  '" & str & "'")
            Next
        End If
        If _debugtofile Then
            File.AppendAllText(_debugfile, SplitLines(header, "CodeListSync") & vbCrLf)
            For Each str As String In codelist
                File.AppendAllText(_debugfile, SplitLines(header, "  '" & str & "'") & vbCrLf)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Splits only on CRLF pairs and prefixes each piece with the header. "a" &amp; vbCrLf &amp;
    ''' "b" prints two lines, while a lone LF stays inside a line.
    ''' </summary>
    Private Sub WriteLines(ByVal header As String, ByVal str As String)
        Dim i As Integer = InStr(str, vbCrLf)
        Do While i > 0
            Console.WriteLine(header & Left(str, i - 1))
            str = Mid(str, i + 2)
            i = InStr(str, vbCrLf)
        Loop
        Console.WriteLine(header & str)
    End Sub
    ''' <summary>
    ''' The same splitting as WriteLines, but the pieces are joined into one string with CRLF
    ''' between them and none at the end. The callers add the final vbCrLf.
    ''' </summary>
    Private Function SplitLines(ByVal header As String, ByVal str As String) As String
        Dim i As Integer
        Dim result As String = ""
        i = InStr(str, vbCrLf)
        Do While i > 0
            result &= header & Left(str, i - 1) & vbCrLf
            str = Mid(str, i + 2)
            i = InStr(str, vbCrLf)
        Loop
        result &= header & str
        Return result
    End Function
#End Region

    Friend Function CheckUCCNCVersion() As Boolean
        Try
            ' Takes the trimmed text of main-screen field 902 from its 19th character onward as
            ' the version number.
            Dim UCCNCVerStr As String = Mid(Trim(UC.Getfield(True, 902)), 19)
            Dim UCCNCVer As Double
            ' If parsing fails the value stays 0, which counts as too old. The version is written
            ' with a '.' whatever the culture.
            Double.TryParse(UCCNCVerStr, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, UCCNCVer)
            ' A version that is too old posts two status messages and returns False, which leaves
            ' PluginEnabled False for the whole session.
            If UCCNCVer < MinimumVersion Then
                Me.DebugInfoStat("*** requires UCCNC " & MinimumVersion.ToString & " or later")
                DebugInfoStat("*** This version of " & _pluginname & " plugin")
                Return False
            End If
            Return True
        Catch ex As Exception
            DebugInfo(ex.Message)
            DebugInfo(ex.StackTrace)
            ' After an exception the user sees a message box and the method falls through to
            ' Return False.
            MsgBox(_pluginname & " - CheckUCCNCVersion: " & ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Console.Beep blocks for ClickLength milliseconds, so each button click pauses the UI for
    ''' that long when clicks are enabled.
    ''' </summary>
    Friend Sub ButtonClick()
        If Settings.Click Then
            Console.Beep(Settings.ClickTone, Settings.ClickLength)
        End If

    End Sub
End Class
