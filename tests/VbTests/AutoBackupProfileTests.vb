''' <summary>
''' Exercises the auto-backup plug-in through a hosted run: its first loop, its settings dialog, its
''' plug-in messages and the IniReader class it relies on. Each test gets a fresh folder from Folder
''' and writes the plug-in's "AutoBackupProfile" keys before Start loads the DLL, so the plug-in
''' sees them at start. Message boxes are answered from the test thread by CloseMessageBox while the
''' call that raised them waits, in some tests on a separate task.
''' </summary>
Public Class AutoBackupProfileTests
  Const Dll As String = "AutoBackupProfile.dll"

  Private Shared Function Folder(name As String) As String
    ' The folder is deleted and recreated under the startup path, so each test begins with it
    ' empty.
    Dim d As String = Path.Combine(Application.StartupPath, name)
    If Directory.Exists(d) Then Directory.Delete(d, True)
    Directory.CreateDirectory(d)
    Return d
  End Function

  ''' <summary>Answers the message box that the plug-in shows, on its own thread.</summary>
  Private Shared Sub CloseMessageBox(run As HostRun)
    ' Matches on the form type's name rather than its caption and waits until such a form exists.
    Dim box As Form = run.WaitForm(Function(f) f.GetType.Name.Contains("MessageBox"))
    ' Invoke runs the click on the box's own thread; the first button is clicked, whatever its
    ' text.
    box.Invoke(Sub() box.Controls.OfType(Of Button).First.PerformClick())
  End Sub

  <Fact>
  Public Sub TheFirstLoopBacksUpTheProfileKeepsTheNewestAndRecordsIt()
    Dim dir As String = Folder("ABPauto")
    ' With SaveLast 2, the oldest abp-auto copy should go and the 20200102 copy should stay beside
    ' the new one. The "other" file has a different prefix and must survive.
    For Each old In {"abp-auto-20200101-000000.pro", "abp-auto-20200102-000000.pro", "other-20200101-000000.pro"}
      File.WriteAllText(Path.Combine(dir, old), "old")
    Next
    Using run As New HostRun("abp-auto")
      run.Host.Exec.Writekey("AutoBackupProfile", "BackupPath", ".\ABPauto")
      run.Host.Exec.Writekey("AutoBackupProfile", "SaveLast", "2")
      run.Host.Start(Dll)
      ' The restore record file is written last, so its appearance marks the end of the loop.
      HostRun.WaitFor(Function() File.Exists(Path.Combine(dir, ".Restore.ini")))
      ' The timestamp names sort chronologically, so the fresh copy sorts after the 20200102 one.
      Dim copies = Directory.GetFiles(dir, "abp-auto-*.pro").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray
      Assert.Equal(2, copies.Length)
      Assert.Equal("abp-auto-20200102-000000.pro", copies(0))
      Assert.Matches("^abp-auto-\d{8}-\d{6}\.pro$", copies(1))
      Assert.True(File.Exists(Path.Combine(dir, "other-20200101-000000.pro")))
      ' The record sits in an upper-case section named after the profile, under the profile's .pro
      ' file name.
      Dim record As String = New IniReader(Path.Combine(dir, ".Restore.ini")).ReadString("ABP-AUTO", "abp-auto.pro")
      ' The record is a quoted, comma-separated list: profile name first, new copy's file name
      ' last.
      Assert.StartsWith("""" + run.Host.Exec.mainform.LS.Getprofilename + """,""", record)
      Assert.EndsWith(copies(1) + """", record)
    End Using
  End Sub

  <Fact>
  Public Sub WithoutABackupFolderTheStartOpensTheSettingsAndCancelWritesNothing()
    Using run As New HostRun("abp-nofolder")
      ' No BackupPath key is written, which is what makes the plug-in open its settings at start.
      run.Host.Exec.Writekey("DASH", "RealProfileName", "X")
      run.Host.Start(Dll)
      Dim dialog As Form = run.WaitForm("Auto backup profile")
      ' A value is edited before cancelling, so the test shows an edited setting is discarded, not
      ' merely an untouched one.
      run.Host.OnUI(Sub() DirectCast(run.Find(dialog, "nudSaveLast"), NumericUpDown).Value = 4)
      run.Host.OnUI(Sub() DirectCast(run.Find(dialog, "btnCancel"), Button).PerformClick())
      ' The dialog may be disposed or only hidden, and Visible is read on the UI thread.
      HostRun.WaitFor(Function() dialog.IsDisposed OrElse Not run.OnUI(Function() dialog.Visible))
      ' The "none" defaults prove that neither key was written.
      Assert.Equal("none", run.Host.Exec.Readkey("AutoBackupProfile", "BackupPath", "none"))
      Assert.Equal("none", run.Host.Exec.Readkey("AutoBackupProfile", "SaveLast", "none"))
    End Using
  End Sub

  <Fact>
  Public Sub BackupMessageCopiesAFileOrAnswersFalse()
    Dim dir As String = Folder("ABPmsg")
    Dim source As String = Path.Combine(Folder("ABPsrc"), "machine.pro")
    File.WriteAllText(source, "[x]")
    Using run As New HostRun("abp-msg")
      run.Host.Exec.Writekey("AutoBackupProfile", "BackupPath", dir)
      run.Host.Start(Dll)
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "BACKUP:" + source))
      Assert.Single(Directory.GetFiles(dir, "machine-*.pro"))
      ' A missing source makes the plug-in show a message box that blocks the call. The call
      ' therefore runs on a task, and CloseMessageBox answers the box from here.
      Dim answer = Threading.Tasks.Task.Run(Function() run.Host.Exec.Informplugin(Dll, "BACKUP:" + source + ".missing"))
      CloseMessageBox(run)
      Assert.True(answer.Wait(5000))
      Assert.Equal(False, answer.Result)
    End Using
  End Sub

  <Fact>
  Public Sub TheSettingsDialogWritesAChangedFolderAsRelative()
    Dim dir As String = Folder("ABPcfg")
    ' The old folder must exist so the stored relative path points somewhere real.
    Folder("ABPold")
    Using run As New HostRun("abp-config")
      run.Host.Exec.Writekey("AutoBackupProfile", "BackupPath", ".\ABPold")
      run.Host.Start(Dll)
      run.Host.Command("config " + Dll)
      Dim dialog As Form = run.WaitForm("Auto backup profile")
      ' A relative stored path shows up as the relative box being checked.
      Assert.True(run.OnUI(Function() DirectCast(run.Find(dialog, "cbRelative"), CheckBox).Checked))
      run.Host.OnUI(Sub()
                 run.Find(dialog, "tbFolder").Text = dir
                 DirectCast(run.Find(dialog, "nudSaveLast"), NumericUpDown).Value = 3
                 DirectCast(run.Find(dialog, "btnOK"), Button).PerformClick()
               End Sub)
      CloseMessageBox(run)
      ' An absolute folder under the startup path is stored back in relative form.
      Assert.Equal(".\ABPcfg", run.Host.Exec.Readkey("AutoBackupProfile", "BackupPath", ""))
      Assert.Equal("3", run.Host.Exec.Readkey("AutoBackupProfile", "SaveLast", ""))
    End Using
  End Sub

  <Fact>
  Public Sub PlugInMessagesAnswer()
    Using run As New HostRun("abp-messages")
      run.Host.Exec.Writekey("AutoBackupProfile", "BackupPath", Folder("ABPm"))
      run.Host.Start(Dll)
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, Nothing))
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "ISREADY"))
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "DEBUG:ON"))
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "GETDEBUG"))
      Assert.Equal(True, run.Host.Exec.Informplugin(Dll, "DEBUG:OFF"))
      Assert.Equal(False, run.Host.Exec.Informplugin(Dll, "GETDEBUG"))
      ' Any other argument to DEBUG yields Nothing rather than a Boolean.
      Assert.Null(run.Host.Exec.Informplugin(Dll, "DEBUG:MAYBE"))
    End Using
  End Sub

  <Fact>
  Public Sub IniReaderRules()
    Dim file As String = Path.Combine(Folder("ABPini"), "t.ini")
    Dim ini As New IniReader(file)
    ' A file that does not exist yet returns the given default, or an empty string when none is
    ' given.
    Assert.Equal("dflt", ini.ReadString("A", "k", "dflt"))
    Assert.Equal("", ini.ReadString("A", "k"))
    ini.Write("A", "k", """x"",""y""")
    ini.Write("B", "n", "1")
    ini.Write("a", "K2", "2")
    ' Sections and keys match without regard to case. Rewriting a key replaces its whole line, so
    ' the key takes the new spelling "K" while the section keeps "[A]".
    ini.Write("A", "K", "replaced")
    Assert.Equal("replaced", ini.ReadString("a", "K"))
    Assert.Equal("2", ini.ReadString("A", "k2"))
    Assert.Equal("1", ini.ReadString("b", "N", "dflt"))
    Assert.Equal({"[A]", "K=replaced", "K2=2", "[B]", "n=1"}, IO.File.ReadAllLines(file))
    ' With an empty file name, reads fall back to the default.
    ini.Filename = ""
    Assert.Equal("dflt", ini.ReadString("A", "k", "dflt"))
  End Sub
End Class
