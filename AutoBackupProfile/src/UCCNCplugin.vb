''' <summary>
''' Backs up the current UCCNC profile file once per session and lets other plugins trigger backups
''' through string messages. UCCNC calls Init_event first to supply UC, which every backup,
''' configuration and message path then relies on. On the first Loop_event a background thread
''' copies the profile into the folder set by BackupPath, adding a timestamp to the name. It then
''' deletes all but the newest SaveLast copies and records the source and target pair in
''' .Restore.ini under the profile name. Config edits BackupPath and SaveLast through the ConfigABP
''' dialog.
''' </summary>
Public Class UCCNCplugin
#Region " Default variables and functions "
  Friend UC As Plugininterface.Entry

  ' Set this to True if you want to temporary stop the Loop_event from being called.
  Friend LoopStop As Boolean
  ' Boolean to check if our Loop_event is currently busy so the next event does not start before the previous one ends. Do not change value here.
  Friend LoopWorking As Boolean

  ''' <summary>
  ''' Cleared before the backup starts, so only the first Loop_event call in a session triggers a
  ''' backup.
  ''' </summary>
  Private FirstRun As Boolean = True

#End Region

#Region " Local variables "

  ' Minimum version of UCCNC required by this plugin
  Private Const MinimumVersion As Double = 1.2113

  ' Plugin Info
  Friend Const _beta As Boolean = False
  Friend _author As String = "John Smith"
  Friend _pluginname As String = "Auto backup profile"
  Friend _verstr As String = "?"

  ' Debug use
  Friend _debug As Boolean = False
  Friend _debugname As String = "AutoBackupProfile"
  Private _debugtofile As Boolean = False
  Private _debugfile As String = ""

#End Region

#Region " Button Events - Put your code that needs to run on these events in this region "

  Public Sub New()
    SetPluginStrings()
  End Sub

  Private Sub SetPluginStrings()
    _verstr = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    Do While _verstr.Length > 1 And Right(_verstr, 2) = ".0"
      _verstr = Left(_verstr, _verstr.Length - 2)
    Loop
  End Sub

  Public Sub Init_event(ByVal UC As Plugininterface.Entry)
    Me.UC = UC
  End Sub

  Public Function Getproperties_event(ByVal Properties As Plugininterface.Entry.Pluginproperties) As Plugininterface.Entry.Pluginproperties
    Properties.author = _author
    Properties.pluginname = _pluginname
    Properties.pluginversion = _verstr
    Return Properties
  End Function

  Public Sub Configure_event()
    Config()
  End Sub

  Public Sub Startup_event()
  End Sub

  Public Sub Showup_event()
  End Sub

  Public Sub Shutdown_event()
  End Sub

  Public Sub Loop_event()
    ' Set this to True if you want to temporary stop the Loop_event from being called.
    If LoopStop Then Exit Sub

    ' If this plugin was busy on the previous call of Loop_event then exit now.
    If LoopWorking Then Exit Sub
    ' DoBackup only starts a thread and returns at once, so this flag is already reset while the
    ' copy is still running.
    LoopWorking = True

    If FirstRun Then
      FirstRun = False
      DoBackup()
    End If

    LoopWorking = False
  End Sub

  Public Function Informplugin_event(ByVal Message As Object)
    ' A Nothing message is answered with True, a string goes to PluginMessage, and any other type
    ' gets Nothing.
    If Message Is Nothing Then Return True
    If TypeOf Message Is String Then Return PluginMessage(Message)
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

#End Region

#Region " Debug "

  Friend Sub DebugInfoStat(ByVal str As String)
    UC.AddStatusmessage(str)
    DebugInfo(str)
  End Sub

  Friend Sub DebugInfo(ByVal str As String)
    ' Frame 1 is the method that called this one, so the header names where the log line came
    ' from.
    Dim method = New System.Diagnostics.StackFrame(1).GetMethod().Name
    Dim header As String = "<" + _debugname + "> [" + method + "] "

    ' File output depends only on _debugtofile and is written even when _debug is False.
    If _debugtofile Then System.IO.File.AppendAllText(_debugfile, SplitLines(header, str) + vbCrLf)
    If _debug Then WriteLines(header, str)
  End Sub

  Friend Sub DebugTry(ByVal str As String)
    Dim method = New System.Diagnostics.StackFrame(1).GetMethod().Name
    Dim header As String = "<" + _debugname + "> [" + method + "] "

    If _debugtofile Then System.IO.File.AppendAllText(_debugfile, SplitLines(header, str) + vbCrLf)
    ' Unlike DebugInfo, this always writes to the console, whatever the value of _debug.
    WriteLines(header, str)
  End Sub

  Friend Sub DebugCodeSync(ByVal str As String)
    Dim method = New System.Diagnostics.StackFrame(1).GetMethod().Name
    Dim header As String = "<" + _debugname + "> [" + method + "] "

    If _debugtofile Then
      System.IO.File.AppendAllText(_debugfile, SplitLines(header, "CodeSync") + vbCrLf)
      System.IO.File.AppendAllText(_debugfile, SplitLines(header, "  '" + str + "'") + vbCrLf)
    End If

    If _debug Then
      WriteLines(header, "CodeSync")
      WriteLines(header, "  '" + str + "'")
    End If
  End Sub

  Friend Sub DebugCodeListSync(ByVal codelist As List(Of String))
    Dim method = New System.Diagnostics.StackFrame(1).GetMethod().Name
    Dim header As String = "<" + _debugname + "> [" + method + "] "

    If _debugtofile Then
      System.IO.File.AppendAllText(_debugfile, SplitLines(header, "CodeListSync") + vbCrLf)
      For Each l In codelist
        System.IO.File.AppendAllText(_debugfile, SplitLines(header, "  '" + l + "'") + vbCrLf)
      Next
    End If

    If _debug Then
      WriteLines(header, "CodeListSync")
      For Each l In codelist
        WriteLines(header, "  '" + l + "'")
      Next
    End If
  End Sub

  Private Sub WriteLines(ByVal header As String, ByVal str As String)
    Dim usep As Integer
    ' One trailing CRLF is dropped so no empty, header-only line is printed, so "a" CRLF "b" CRLF
    ' prints two lines.
    If str.Length > 1 Then If Right(str, 2) = vbCrLf Then str = Left(str, str.Length - 2)
    usep = InStr(str, vbCrLf)
    While usep > 0
      System.Console.WriteLine(header + Left(str, usep - 1))
      str = Mid(str, usep + 2)
      usep = InStr(str, vbCrLf)
    End While
    System.Console.WriteLine(header + str)
  End Sub

  Private Function SplitLines(ByVal header As String, ByVal str As String) As String
    Dim usep As Integer
    Dim retval As String = ""
    If str.Length > 1 Then If Right(str, 2) = vbCrLf Then str = Left(str, str.Length - 2)
    usep = InStr(str, vbCrLf)
    While usep > 0
      ' Left(str, usep + 1) keeps the CRLF pair, so each inner line stays terminated in the
      ' result, while the last piece gets no terminator and the callers append vbCrLf themselves.
      retval += header + Left(str, usep + 1)
      str = Mid(str, usep + 2)
      usep = InStr(str, vbCrLf)
    End While
    retval += header + str
    Return retval
  End Function

#End Region

#Region " Check version of UCCNC "

  Friend Function CheckUCCNCVersion() As Boolean
    ' check UCCNC version

    Try
      ' Text from the 19th character on is parsed, with a '.' whatever the culture; if parsing
      ' fails the version stays 0 and counts as too old.
      Dim UCCNCversion As String = Mid(Trim(UC.Getfield(True, 902)), 19)
      Dim UCCNCversionNum As Double
      Double.TryParse(UCCNCversion, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, UCCNCversionNum)
      If UCCNCversionNum < MinimumVersion Then
        DebugInfoStat("*** requires UCCNC " + MinimumVersion.ToString + " or later")
        DebugInfoStat("*** This version of " + _pluginname + " plugin")
        Return False
      End If
    Catch ex As Exception
      DebugTry(ex.Message)
      DebugTry(ex.StackTrace)
      MessageBox.Show(ex.Message, _pluginname + " - CheckUCCNCVersion")
      ' In a Boolean function Nothing becomes False, so an exception reports the version as
      ' unusable.
      Return Nothing
    End Try
    Return True
  End Function

#End Region

#Region " PluginMessage - code sync "

  Private Function PluginMessage(ByVal msg As String) As Object
    Try
      ' The text is split at the first colon only, so "BACKUP: C:\p.pro" gives command "BACKUP"
      ' and parameter "C:\p.pro" with the drive colon intact.
      Dim possep As Integer = InStr(msg, ":")
      Dim command As String = ""
      Dim parameter As String = ""
      Dim parameters() As String = {}
      Dim hasparams As Boolean = possep > 0

      If hasparams Then
        command = Left(msg, possep - 1).Trim
        parameter = Mid(msg, possep + 1).Trim
        parameters = parameter.Split(",")
      Else
        command = msg.Trim
      End If

      Select Case command.ToUpper
        Case "DEBUG"
          Select Case parameter.ToUpper
            Case "ON"
              _debug = True
              DebugInfo("Debug ON, version " + _verstr)
              Return True
            Case "OFF"
              DebugInfo("Debug OFF")
              _debug = False
              Return True
            Case Else
              ' Unknown parameters fall out of the Select and reach the final Return Nothing.
              DebugInfo("? Function: '" + command + "', parameter: '" + parameter + "'")
          End Select
        Case "ISREADY"
          ' True once Init_event has supplied the host handle.
          Return Not (UC Is Nothing)
        Case "GETDEBUG"
          Return _debug
        Case "BACKUP"
          If UC Is Nothing Then
            DebugTry("UC is null: " + parameter)
            Return False
          Else
            ' Here the parameter is the full path of the file to back up, not a profile name.
            Return BackupFile(parameter)
          End If
        Case Else
          DebugInfo("? Function: '" + command + "', parameter: '" + parameter + "'")
      End Select

    Catch ex As Exception
      DebugTry(ex.Message)
      DebugTry(ex.StackTrace)
      MessageBox.Show(ex.Message, _pluginname + " - PluginMessage")
    End Try
    Return Nothing
  End Function

#End Region

  Private Sub DoBackup()
    Dim t As Threading.Thread
    t = New Threading.Thread(AddressOf DoBackupThread)
    ' The new thread is given the caller's culture so that it parses and formats values the same
    ' way.
    t.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture
    t.Start()
  End Sub

  Private Sub DoBackupThread()
    BackupFile(UC.Getprofilename)
  End Sub

  Private Function BackupFile(ByVal source As String) As Boolean
    Try
      Dim bpath As String = UC.Readkey("AutoBackupProfile", "BackupPath", "")
      ' "0" means keep every copy; a non-numeric value throws and is caught below.
      Dim savelast As Integer = Convert.ToInt32(UC.Readkey("AutoBackupProfile", "SaveLast", "0"))

      If bpath = "" Then
        ' With no folder set, the plugin's own configuration dialog is opened and nothing is
        ' copied.
        UC.Configplugin("AutoBackupProfile.dll")
        Return False
      End If

      If Not System.IO.File.Exists(source) Then
        MessageBox.Show("File " + source + " does not exist.", _pluginname + " - BackupFile")
        Return False
      End If

      Dim TheDate As System.DateTime = System.DateTime.Now
      ' The stamp reads -yyyyMMdd-HHmmss, with each part zero-padded by TwoDigits so it always
      ' fits the eight and six "?" places of maskname.
      Dim tname As String = "-" + TheDate.Year.ToString + TwoDigits(TheDate.Month) + TwoDigits(TheDate.Day) + "-" + TwoDigits(TheDate.Hour) + TwoDigits(TheDate.Minute) + TwoDigits(TheDate.Second)

      Dim aname As String = System.IO.Path.GetFileNameWithoutExtension(source)
      Dim aext As String = System.IO.Path.GetExtension(source)
      Dim targetname As String = aname + tname + aext
      ' Only timestamped copies of this same file name match, so other files in the folder are
      ' never pruned.
      Dim maskname As String = aname + "-????????-??????" + aext
      ' A leading ".\" is resolved against the UCCNC startup folder, and any other path is used as
      ' given.
      Dim subdir As String = GetAbsolutePath(Application.StartupPath, bpath)
      Dim target As String = subdir + IIf(Right(subdir, 1) = "\", "", "\") + targetname
      Dim restoreini As String = subdir + IIf(Right(subdir, 1) = "\", "", "\") + ".Restore.ini"

      ' File.Copy without overwrite throws if the target exists, for example when two backups run
      ' in the same second, and the Catch below reports it.
      System.IO.File.Copy(source, target)

      ' Pruning runs after the copy, so the new copy counts as one of the SaveLast kept files.
      ClearOldFiles(subdir, maskname, savelast)

      Dim Current_Profile As String = UC.Getfield(True, 900)
      ' Field 900 is reduced to the trimmed, uppercased text after its first colon, and this is
      ' only a fallback for the DASH RealProfileName key.
      Current_Profile = Mid(Current_Profile, InStr(Current_Profile, ":") + 1).Trim.ToUpper
      Current_Profile = UC.Readkey("DASH", "RealProfileName", Current_Profile)

      Dim res As New IniReader(restoreini)
      ' The section is the profile name, the key is the file name with extension, and the value is
      ' "source","target" in quotes.
      res.Write(Current_Profile, aname + aext, """" + source + """,""" + target + """")

      Return True

    Catch ex As Exception
      DebugTry(ex.Message)
      DebugTry(ex.StackTrace)
      MessageBox.Show(ex.Message, _pluginname + " - BackupFile")
    End Try
    Return Nothing
  End Function

  Private Function TwoDigits(ByVal num As Integer) As String
    ' Pads to two characters, so 5 gives "05" and 12 gives "12".
    Return Right("0" + num.ToString, 2)
  End Function

  Private Sub ClearOldFiles(ByVal sFolder As String, ByVal joker As String, ByVal remainingFiles As Integer)
    Dim i As Integer
    Dim afName() As String
    Dim j As Integer
    Dim fName As String
    Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

    ' Zero means unlimited, so no file is deleted.
    If remainingFiles = 0 Then Exit Sub

    Try
      files = My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, joker)
      If files.Count > remainingFiles Then
        ReDim afName(0 To files.Count - 1)
        j = 0
        For Each fName In files
          afName(j) = fName
          j += 1
        Next
        ' The names differ only in their fixed-width timestamps, so an ascending sort puts the
        ' oldest first, and with 7 files and 5 kept the loop deletes the first 2.
        System.Array.Sort(afName)
        For i = 1 To files.Count - remainingFiles
          System.IO.File.Delete(afName(i - 1))
        Next i
      End If
    Catch ex As Exception
      DebugTry(ex.Message)
      DebugTry(ex.StackTrace)
      DebugTry("sFolder: '" + sFolder + "'")
      DebugTry("joker:   '" + joker + "'")
      MessageBox.Show(ex.Message, _pluginname + " - ClearOldFiles")
    End Try
  End Sub

#Region " Configuration dialog handling "

  Private Sub Config()
    Dim bkpdir As String = UC.Readkey("AutoBackupProfile", "BackupPath", "")
    Dim savelast As Integer = Convert.ToInt32(UC.Readkey("AutoBackupProfile", "SaveLast", "0"))
    ' Only a ".\" prefix counts as relative, and the dialog is shown the expanded absolute path.
    Dim relative As Boolean = (Left(bkpdir, 2) = ".\")
    If relative Then
      ' Mid from 2 keeps the backslash, so ".\bk" becomes the startup folder plus "\bk".
      bkpdir = System.IO.Path.GetFullPath(Application.StartupPath + Mid(bkpdir, 2))
    End If

    Dim frm As New ConfigABP(Me)
    frm.bkpdir = bkpdir
    frm.relative = relative
    frm.savelast = savelast
    frm.ShowDialog()

    Dim bdir As String = frm.bkpdir
    Dim rel As Boolean = frm.relative
    Dim sl As Integer = frm.savelast

    ' The profile is written only if something changed, and a relative choice is converted back
    ' from the dialog's absolute path first.
    If bdir <> bkpdir Or rel <> relative Or sl <> savelast Then
      If rel Then
        bdir = GetRelativePath(Application.StartupPath, bdir)
      End If
      UC.Writekey("AutoBackupProfile", "BackupPath", bdir)
      UC.Writekey("AutoBackupProfile", "SaveLast", sl.ToString)
      MessageBox.Show("Settings are saved to the profile," + vbCrLf + "but will take effect only on next start of UCCNC.")
    End If
  End Sub

#End Region


End Class
