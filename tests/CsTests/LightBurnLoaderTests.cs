/*
 * Drives the LightBurn Loader plug-in inside a HostRun and checks it from outside: its version
 * gate, its message answers, the profile keys its settings form loads and saves, when its window
 * shows, and how it rewrites a LightBurn G-code file before the host loads it. Each test uses its
 * own profile, which HostRun deletes first, so keys written before Start are the only settings the
 * plug-in sees.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
    public class LightBurnLoaderTests
    {
        const string Dll = "LightBurnLoader.dll";

        /// <summary>
        /// True only when the window exists and is shown; a missing form counts as hidden rather
        /// than throwing, so WaitFor can poll this while the window is being created or after it
        /// has closed.
        /// </summary>
        static bool Visible(HostRun run)
        {
            Form f = run.FindForm("LightBurn Loader");
            return f != null && run.OnUI(() => f.Visible);
        }

        /// <summary>
        /// Expects the window to exist; it hides rather than closes it, so the same form can be
        /// shown again by the show command or the plug-in button.
        /// </summary>
        static void Hide(HostRun run) { Form f = run.FindForm("LightBurn Loader"); run.OnUI(() => { f.Hide(); return 0; }); }

        [Fact]
        public void AnOlderHostDisablesThePlugIn()
        {
            using (var run = new HostRun("lb-old"))
            {
                // Field 902 gets a version text older than the plug-in accepts before Start, so
                // the check made while starting finds the host too old.
                run.Host.Mainform.AS3.Setfieldtext("Software version: 1.2000", 902);
                run.Host.Start(Dll);
                Assert.Equal(false, run.Host.Exec.Informplugin(Dll, "ISPLUGINENABLED"));
                Assert.Contains("STATUS: *** requires UCCNC 1.2113 or later", run.Output);
                Assert.Contains("STATUS: *** This version of LightBurn Loader plugin", run.Output);
                Assert.False(Visible(run));
            }
        }

        [Fact]
        public void MessagesAnswer()
        {
            using (var run = new HostRun("lb-msg"))
            {
                run.Host.Start(Dll);
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "ISPLUGINENABLED"));
                Assert.Equal("1.0", run.Host.Exec.Informplugin(Dll, "GETVERSION"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "DEBUG:ON"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "GETDEBUG"));
                Assert.Null(run.Host.Exec.Informplugin(Dll, "NOSUCH"));
            }
        }

        [Fact]
        public void SettingsLoadAndSaveTheNineKeys()
        {
            using (var run = new HostRun("lb-settings"))
            {
                // Written before Start so the plug-in reads them while it initialises; the form
                // checks below show they reached its controls.
                run.Host.Exec.Writekey("LightBurnLoader", "AutoConvert", "True");
                run.Host.Exec.Writekey("LightBurnLoader", "MinimumPower", "12");
                run.Host.Exec.Writekey("LightBurnLoader", "SetMinimumPower", "True");
                run.Host.Start(Dll);
                Form f = run.FindForm("LightBurn Loader");
                Assert.True(run.OnUI(() => ((CheckBox)run.Find(f, "cbAutoConvert")).Checked));
                Assert.Equal(12m, run.OnUI(() => ((NumericUpDown)run.Find(f, "nudMinimumPower")).Value));
                run.OnUI(() => { ((CheckBox)run.Find(f, "cbScalePower")).Checked = true; ((Button)run.Find(f, "btnSaveSettings")).PerformClick(); return 0; });
                // Only three keys were written, yet saving must store all nine; the ticked scale
                // box is stored as "True".
                string[] keys = { "AutoConvert", "SetMinimumPower", "MinimumPower", "EnableScalePower", "ScaleMin", "ScaleMax", "EnablePluginButton", "PluginButtonNumber", "WindowPos" };
                Assert.All(keys, k => Assert.NotEqual("missing", run.Host.Exec.Readkey("LightBurnLoader", k, "missing")));
                Assert.Equal("True", run.Host.Exec.Readkey("LightBurnLoader", "EnableScalePower", ""));
            }
        }

        [Fact]
        public void TheWindowOpensAtStartupOnShowAndOnThePlugInButtonAndClosesAtShutdown()
        {
            using (var run = new HostRun("lb-window"))
            {
                run.Host.Exec.Writekey("LightBurnLoader", "EnablePluginButton", "True");
                run.Host.Exec.Writekey("LightBurnLoader", "PluginButtonNumber", "20100");
                run.Host.Start(Dll);
                Assert.True(Visible(run));
                Hide(run);
                run.Host.Command("show " + Dll);
                HostRun.WaitFor(() => Visible(run));
                Hide(run);
                run.Host.Command("button 20099");
                // A button the plug-in ignores raises nothing to wait for, so a fixed pause gives
                // the host time to act before checking that the window stayed hidden.
                System.Threading.Thread.Sleep(300);
                Assert.False(Visible(run));
                run.Host.Command("button 20100");
                HostRun.WaitFor(() => Visible(run));
                run.Host.Quit();
                HostRun.WaitFor(() => run.FindForm("LightBurn Loader") == null);
            }
        }

        [Fact]
        public void ALightBurnFileIsConvertedAndLoaded()
        {
            string dir = Path.Combine(Path.GetTempPath(), "lbtest");
            Directory.CreateDirectory(dir);
            string src = Path.Combine(dir, "job.nc"), plain = Path.Combine(dir, "plain.nc");
            // The first line marks the file as LightBurn output; plain.nc lacks it and must be
            // loaded without a converted copy.
            File.WriteAllLines(src, new[] { "; LightBurn 1.0", "; (note)", "M3", "G1 X2 S127.5 F300", "G1 X3 S10", "M5", "M2" });
            File.WriteAllLines(plain, new[] { "G0 X1", "M2" });
            // Removes output from an earlier run so the check below cannot pass on a stale file.
            File.Delete(Path.Combine(dir, "plain_UCCNC.nc"));
            using (var run = new HostRun("lb-convert"))
            {
                foreach (var kv in new[] { "AutoConvert=True", "EnableScalePower=True", "ScaleMin=0", "ScaleMax=100", "SetMinimumPower=True", "MinimumPower=10" })
                    run.Host.Exec.Writekey("LightBurnLoader", kv.Split('=')[0], kv.Split('=')[1]);
                run.Host.Start(Dll);
                run.Host.Command("load " + plain);
                System.Threading.Thread.Sleep(300);
                Assert.False(File.Exists(Path.Combine(dir, "plain_UCCNC.nc")));
                run.Host.Command("load " + src);
                run.WaitOutput("job_UCCNC.nc");
                string[] outLines = File.ReadAllLines(Path.Combine(dir, "job_UCCNC.nc"));
                // Comments become parenthesised, with inner parentheses turned to brackets; each S
                // word is cut from its move and an M10 Q line placed before it, S127.5 giving Q50
                // and S10 raised to the MinimumPower of 10; the trailing space in "G1 X3 " is
                // where the S word stood, and M11 appears twice before M5.
                Assert.Equal(new[] { "( LightBurn 1.0 )", "( [note] )", "M3", "M10 Q50", "G1 X2 F300", "M10 Q10", "G1 X3 ", "M11", "M11", "M5", "M2" }, outLines);
                HostRun.WaitFor(() => run.Host.Exec.Getgcodefilename().EndsWith("job_UCCNC.nc"));
                Assert.Contains("STATUS: OK: job_UCCNC.nc", run.Output);

                // the spindle turned on in the same line as a power word
                string both = Path.Combine(dir, "both.nc"), bothOut = Path.Combine(dir, "both_UCCNC.nc");
                File.WriteAllLines(both, new[] { "; LightBurn 1.0", "M3 S255", "G1 X2 S127.5", "M5", "M2" });
                File.Delete(bothOut);
                run.Host.Command("load " + both);
                HostRun.WaitFor(() => run.Host.Exec.Getgcodefilename().EndsWith("both_UCCNC.nc"));
                // The S word on the M3 line is dropped without an M10 line of its own, while the
                // following move still gets M10 Q50.
                Assert.Equal(new[] { "( LightBurn 1.0 )", "M3 ", "M10 Q50", "G1 X2 ", "M11", "M11", "M5", "M2" }, File.ReadAllLines(bothOut));
            }
        }
    }
}
