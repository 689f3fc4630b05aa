/*
 * Drives the UCR200 and UCR201 pendant plugins through a HostRun harness. Each test writes profile
 * keys before Start, reads the plugin's LCD fields and form controls by reflection, and checks the
 * keys written back after Quit. The settings tests use two HostRun blocks with the same name. The
 * first block changes values and saves them at Quit, and the second, built with false, starts the
 * plugin again and expects those values to come back. The link tests wait for USBState to reach 1
 * and the link label to read Connected, and they press host buttons to check their effect on LCD
 * fields.
 */
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
    public class PendantTests
    {
        /// <summary>
        /// Reads a public field of the plugin's LCD object by reflection and returns it boxed, so
        /// Assert.Equal compares through object equality and callers must pass a literal of the
        /// same type, int or double.
        /// </summary>
        static object LCD(HostRun run, string dll, string field)
        {
            object lcd = run.PluginField(dll, "LCD");
            return lcd.GetType().GetField(field).GetValue(lcd);
        }

        /// <summary>
        /// The IsDisposed check comes first, so a form that was closed and disposed counts as
        /// hidden rather than having its Visible property read; the read goes through run.OnUI.
        /// </summary>
        static bool Visible(HostRun run, string dll)
        {
            Form f = (Form)run.PluginField(dll, "myform");
            return run.OnUI(() => !f.IsDisposed && f.Visible);
        }

        [Fact]
        public void UCR200LoadsClampsSavesAndReadsBackItsSettings()
        {
            using (var run = new HostRun("ucr200-settings"))
            {
                // Out-of-range values are written before Start so the load path must clamp them:
                // 30 is expected as 23 and 0 as 0.001.
                run.Host.Exec.Writekey("UCR200", "BackgroundTime", "30");
                run.Host.Exec.Writekey("UCR200", "SpeedMultiplier", "0");
                run.Host.Start("UCR200.dll");
                Assert.Equal(23, LCD(run, "UCR200.dll", "LEDido"));
                Assert.Equal(0.001, LCD(run, "UCR200.dll", "MPGSpeedMultiplier"));
                Form f = (Form)run.PluginField("UCR200.dll", "myform");
                // Changing the RFChannel control must update the LCD's RFCH at once, with no save
                // step in between.
                run.OnUI(() => ((NumericUpDown)run.Find(f, "RFChannel")).Value = 2);
                Assert.Equal(2, LCD(run, "UCR200.dll", "RFCH"));
                // The test waits for the form to be disposed before reading the profile, and
                // expects the clamped 23, not the written 30, to have been saved.
                run.Host.Quit();
                HostRun.WaitFor(() => f.IsDisposed);
                Assert.Equal("23", run.Host.Exec.Readkey("UCR200", "BackgroundTime", ""));
            }
            // A second run with the same name and false starts the plugin again; RFCH must come
            // back as 2, the value set through the form in the first run.
            using (var run = new HostRun("ucr200-settings", false))
            {
                run.Host.Start("UCR200.dll");
                Assert.Equal(2, LCD(run, "UCR200.dll", "RFCH"));
            }
        }

        [Fact]
        public void UCR200ConnectsShowsTheLinkAndItsDisplayLinesAndTracksButtons()
        {
            using (var run = new HostRun("ucr200-link"))
            {
                run.Host.Exec.Writekey("UCR200", "NumberOfDecimalPlace", "3");
                run.Host.Exec.machpos[0] = 1.23456;
                run.Host.Start("UCR200.dll");
                Assert.True(Visible(run, "UCR200.dll"));
                HostRun.WaitFor(() => (int)LCD(run, "UCR200.dll", "USBState") == 1);
                Form f = (Form)run.PluginField("UCR200.dll", "myform");
                HostRun.WaitFor(() => run.OnUI(() => run.Find(f, "lblLink").Text) == "Connected");
                object lcd = run.PluginField("UCR200.dll", "LCD");
                // DisplayLines is invoked by reflection with no arguments; with three decimal
                // places, machpos[0] of 1.23456 must show after X as 1.235, rounded in the last
                // place.
                string[] lines = (string[])lcd.GetType().GetMethod("DisplayLines").Invoke(lcd, null);
                Assert.Equal("X      1.235", lines[0]);

                // MPGsumma is set to 40 before each press so that its reset to 0 can be seen;
                // button 101 must also leave KeyTime at 0.
                lcd.GetType().GetField("MPGsumma").SetValue(lcd, 40);
                run.Host.PressButton(101, true);
                Assert.Equal(0, LCD(run, "UCR200.dll", "MPGsumma"));
                Assert.Equal(0, LCD(run, "UCR200.dll", "KeyTime"));
                lcd.GetType().GetField("MPGsumma").SetValue(lcd, 40);
                // Button 226 must also clear MPGsumma, but it is expected to set KeyTime to a
                // value from 1 to 3.
                run.Host.PressButton(226, true);
                Assert.Equal(0, LCD(run, "UCR200.dll", "MPGsumma"));
                Assert.InRange((int)LCD(run, "UCR200.dll", "KeyTime"), 1, 3);

                // A close from the form itself must only hide it, since the host's show command
                // afterwards makes it visible again; WaitFor polls until it is.
                run.OnUI(() => { f.Close(); return 0; });
                Assert.False(Visible(run, "UCR200.dll"));
                run.Host.Command("show UCR200.dll");
                HostRun.WaitFor(() => Visible(run, "UCR200.dll"));
            }
        }

        [Fact]
        public void UCR201LoadsClampsAndSavesItsSettingsAndRestoresTheHandwheelMode()
        {
            using (var run = new HostRun("ucr201-settings"))
            {
                // RFChannel 9 is expected to be clamped to 7 and SafetyButtonLED 5000 to be
                // replaced by -1, while MPGmode 2 is kept and written back at Quit.
                run.Host.Exec.Writekey("UCR201", "RFChannel", "9");
                run.Host.Exec.Writekey("UCR201", "SafetyButtonLED", "5000");
                run.Host.Exec.Writekey("UCR201", "MPGmode", "2");
                run.Host.Start("UCR201.dll");
                Assert.Equal(7, LCD(run, "UCR201.dll", "RFCH"));
                Assert.Equal(-1, LCD(run, "UCR201.dll", "SafetyButtonLED"));
                // The restored handwheel mode is checked through the host output, which must
                // contain CALLBUTTON: 228.
                Assert.Contains("CALLBUTTON: 228", run.Output);
                Form f = (Form)run.PluginField("UCR201.dll", "myform");
                // 300 is set through the form, saved at Quit and must then be loaded by the second
                // run.
                run.OnUI(() => ((NumericUpDown)run.Find(f, "SafetyButtonLED")).Value = 300);
                run.Host.Quit();
                HostRun.WaitFor(() => f.IsDisposed);
                Assert.Equal("300", run.Host.Exec.Readkey("UCR201", "SafetyButtonLED", ""));
                Assert.Equal("2", run.Host.Exec.Readkey("UCR201", "MPGmode", ""));
            }
            using (var run = new HostRun("ucr201-settings", false))
            {
                run.Host.Start("UCR201.dll");
                Assert.Equal(300, LCD(run, "UCR201.dll", "SafetyButtonLED"));
            }
        }

        [Fact]
        public void UCR201ConnectsAndSelectsTheJogAxisFromTheHostButtons()
        {
            using (var run = new HostRun("ucr201-link"))
            {
                run.Host.Start("UCR201.dll");
                Assert.True(Visible(run, "UCR201.dll"));
                HostRun.WaitFor(() => (int)LCD(run, "UCR201.dll", "USBState") == 1);
                // The first press of button 221 leaves EncJogAxis at 0; after the host command
                // check 10 1, the same button selects axis 1.
                run.Host.PressButton(221, true);
                Assert.Equal(0, LCD(run, "UCR201.dll", "EncJogAxis"));
                run.Host.Command("check 10 1");
                run.Host.PressButton(221, true);
                Assert.Equal(1, LCD(run, "UCR201.dll", "EncJogAxis"));
                Form f = (Form)run.PluginField("UCR201.dll", "myform");
                HostRun.WaitFor(() => run.OnUI(() => run.Find(f, "lblLink").Text) == "Connected");
            }
        }
    }
}
