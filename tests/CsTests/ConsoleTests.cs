using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
    public class ConsoleTests
    {
        const string Dll = "Console.dll";

        /// <summary>
        /// The plug-in answers null here once it has disabled itself, as the first test expects.
        /// </summary>
        static List<string> Lines(HostRun run) { return (List<string>)run.Host.Exec.Informplugin(Dll, "GetAllConsoleLines"); }

        static Form Window(HostRun run) { return (Form)run.PluginField(Dll, "consoleForm"); }

        static bool Visible(HostRun run) { Form f = Window(run); return f != null && run.OnUI(() => f.Visible); }

        [Fact]
        public void AnOlderHostDisablesThePlugIn()
        {
            using (var run = new HostRun("con-old"))
            {
                run.Host.Mainform.AS3.Setfieldtext("Software version: 1.2101", 902);
                run.Host.Start(Dll);
                Assert.Equal(false, run.Host.Exec.Informplugin(Dll, "IsPluginEnabled"));
                Assert.Null(Lines(run));
                Assert.Contains("STATUS: *** This version of Console plugin", run.Output);
                object plugin = ((Plugininterface.Entry)run.Host.Find(Dll).Entry).Plugproperties.plugininstance;
                // Invoked on the plug-in instance itself, past Entry; the test passes only if a
                // macro error reaching the disabled plug-in does not throw.
                plugin.GetType().GetMethod("Macroerrormessage_event").Invoke(plugin, new object[] { new[] { "M1000.txt", "bad line" } });
            }
        }

        [Fact]
        public void EveryConsoleLineOfTheProcessAppearsOnceAfterTheBanner()
        {
            using (var run = new HostRun("con-lines"))
            {
                run.Host.Mainform.AS3.Setfieldtext("Licensed to: Somebody", 901);
                run.Host.Start(Dll);
                // A Write without a newline must join the following WriteLine into one captured
                // line.
                Console.Write("part one, ");
                Console.WriteLine("part two");
                // Written from another thread; the assertions run only after this line has
                // arrived.
                new System.Threading.Thread(() => Console.WriteLine("from a thread")).Start();
                HostRun.WaitFor(() => Lines(run).Contains("from a thread"));
                List<string> lines = Lines(run);
                // Exactly one entry equals the joined text, so nothing was captured twice or in
                // pieces.
                Assert.Single(lines, "part one, part two");
                Assert.Contains(lines, l => l.Trim() == "Software version: 1.2115");
                Assert.Contains(lines, l => l.Trim() == "Device: UC100 - Mode: Demo");
                Assert.Contains(lines, l => l.Trim() == "Profile:  con-lines");
                Assert.Contains(lines, l => l.Trim() == "Licensed to: Somebody");
                Assert.Contains(lines, l => l.Trim() == "Max. #var: 9999 - Max. LED: 1999");
            }
            using (var run = new HostRun("con-lines2"))
            {
                run.Host.Start(Dll);
                Assert.DoesNotContain(Lines(run), l => l.Contains("Licensed to:"));
            }
        }

        [Fact]
        public void StartsHiddenOrShownPerTheProfileAndShowsOnShow()
        {
            using (var run = new HostRun("con-hidden"))
            {
                run.Host.Start(Dll);
                Assert.False(Visible(run));
                // show queues Showup_event with BeginInvoke, so the test waits for the window
                // instead of checking at once.
                run.Host.Command("show " + Dll);
                HostRun.WaitFor(() => Visible(run));
            }
            using (var run = new HostRun("con-shown"))
            {
                // True under Plugins_callstartup for this file, written before Start, makes the
                // window visible as soon as Start returns.
                run.Host.Exec.Writekey("Plugins_callstartup", Dll, "True");
                run.Host.Start(Dll);
                Assert.True(Visible(run));
            }
        }

        [Fact]
        public void MacroErrorsAreEchoedOnlyWhenTheCheckboxIsOn()
        {
            using (var run = new HostRun("con-macro"))
            {
                run.Host.Start(Dll);
                // Split on | this gives M1000.txt, bad line, an empty entry, a blank one and
                // second bad; the first, M1000.txt, is not echoed.
                run.Host.Command("macroerror M1000.txt|bad line||  |second bad");
                HostRun.WaitFor(() => Lines(run).Contains("<!> second bad"));
                Assert.Contains("<!> bad line", Lines(run));
                Assert.DoesNotContain("<!> M1000.txt", Lines(run));
                Form f = Window(run);
                run.OnUI(() => ((CheckBox)run.Find(f, "Macrocompileerrors")).Checked = false);
                run.Host.Command("macroerror M1000.txt|hidden line");
                // An absence cannot be waited for, so a fixed 200 ms pause comes before the check.
                System.Threading.Thread.Sleep(200);
                Assert.DoesNotContain("<!> hidden line", Lines(run));
                // Unchecking the box also stored False in the profile.
                Assert.Equal("False", run.Host.Exec.Readkey("Console", "Macrocompileerrors", ""));
            }
        }

        [Fact]
        public void ClearTopmostAndFontSettingsAreKeptAndReadBack()
        {
            using (var run = new HostRun("con-settings"))
            {
                // Written before Start so that the window, opened at startup, picks up the font.
                run.Host.Exec.Writekey("Console", "FontFamily", "DejaVu Sans");
                run.Host.Exec.Writekey("Console", "FontSize", "20");
                run.Host.Exec.Writekey("Console", "FontBold", "True");
                run.Host.Exec.Writekey("Plugins_callstartup", Dll, "True");
                run.Host.Start(Dll);
                Form f = Window(run);
                ListBox box = (ListBox)run.Find(f, "ConsoleBox");
                Assert.Equal(20f, run.OnUI(() => box.Font.Size));
                Assert.True(run.OnUI(() => box.Font.Bold));
                run.OnUI(() => { ((Button)run.Find(f, "Copytoclipbutton")).PerformClick(); return 0; });
                Assert.Contains("Software version: 1.2115", run.OnUI(() => Clipboard.GetText()));
                run.OnUI(() => { ((CheckBox)run.Find(f, "Topmost_checkbox")).Checked = false; ((Button)run.Find(f, "Clearbutton")).PerformClick(); return 0; });
                Assert.Empty(Lines(run));
                Assert.False(run.OnUI(() => f.TopMost));
            }
            // Same profile name again, with false passed as well: TopMost still off shows that the
            // unchecked box was stored.
            using (var run = new HostRun("con-settings", false))
            {
                run.Host.Start(Dll);
                Assert.False(run.OnUI(() => Window(run).TopMost));
            }
        }

        [Fact]
        public void PlugInMessagesAnswerAndShutdownClosesTheWindow()
        {
            using (var run = new HostRun("con-messages"))
            {
                run.Host.Start(Dll);
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "IsPluginEnabled"));
                Assert.Equal("1.0", run.Host.Exec.Informplugin(Dll, "GetVersion"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "Debug: ON"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "GetDebug"));
                Assert.Contains((List<string>)run.Host.Exec.Informplugin(Dll, "GetBugReport"), l => l.Contains("Debug ON"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "AdvancedMode: ON"));
                // A value it does not take gives null, not false.
                Assert.Null(run.Host.Exec.Informplugin(Dll, "AdvancedMode: maybe"));
                Form f = Window(run);
                run.Host.Quit();
                HostRun.WaitFor(() => f.IsDisposed);
                // Writing to the console after the shutdown must not throw; no assertion follows.
                Console.WriteLine("after the shutdown");
            }
        }
    }
}
