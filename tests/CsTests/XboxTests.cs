/*
 * Drives the Xbox360controller plugin through HostRun, finding its windows by title with WaitForm
 * and its controls by name with Find. One test checks that the status window reports no gamepad,
 * reopens on a show command and is disposed at Quit. The other picks a function in the
 * Grabfunction dialog and checks that the choice lands in the Callcodesdown array and the profile
 * and is loaded again by a second run of the same name.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
    public class XboxTests
    {
        const string Dll = "Xbox360controller.dll";

        /// <summary>
        /// Each call reads the field anew, so WaitFor loops see later changes; index 3 pairs with
        /// the Setdown3 and Setup3 buttons and the keys ending in 3.
        /// </summary>
        static int[] Codes(HostRun run, string field) { return (int[])run.PluginField(Dll, field); }

        [Fact]
        public void TheWindowShowsThatNoGamepadIsConnectedAndClosesAtShutdown()
        {
            using (var run = new HostRun("xbox-window"))
            {
                run.Host.Start(Dll);
                Form f = run.WaitForm("Xbox360 controller");
                HostRun.WaitFor(() => run.OnUI(() => run.Find(f, "lblConnection").Text) == "Gamepad is not connected");
                // With no gamepad, loopworking is expected to turn false before the window is
                // closed and shown again.
                HostRun.WaitFor(() => !(bool)run.PluginField(Dll, "loopworking"));
                run.OnUI(() => { f.Close(); return 0; });
                run.Host.Command("show " + Dll);
                f = run.WaitForm("Xbox360 controller");
                run.Host.Quit();
                HostRun.WaitFor(() => f.IsDisposed);
            }
        }

        [Fact]
        public void AFunctionIsPickedFromTheHostListAndKeptInTheProfile()
        {
            using (var run = new HostRun("xbox-grab"))
            {
                run.Host.Exec.Writekey("Xbox360controller", "Callcodesdown3", "513");
                run.Host.Start(Dll);
                Assert.Equal(513, Codes(run, "Callcodesdown")[3]);
                Form f = run.WaitForm("Xbox360 controller");
                // BeginInvoke queues the click without waiting for it, so the test can go on to
                // WaitForm for the dialog the click opens.
                f.BeginInvoke(new Action(() => ((Button)run.Find(f, "Setdown3")).PerformClick()));
                Form grab = run.WaitForm("Grabfunction");
                ListView list = (ListView)run.Find(grab, "lvFunctions");
                // The dialog must list every host button description and preselect the code
                // already stored for slot 3, here 513.
                Assert.Equal(run.Host.Exec.Getbuttonsdescriptions().Count, run.OnUI(() => list.Items.Count));
                Assert.Equal("513", run.OnUI(() => list.SelectedItems[0].Text));
                run.OnUI(() =>
                {
                    // The old selection is cleared first so that 512 is the only selected item
                    // when OK is pressed.
                    list.SelectedItems[0].Selected = false;
                    list.Items.Cast<ListViewItem>().First(i => i.Text == "512").Selected = true;
                    ((Button)run.Find(grab, "OKbutton")).PerformClick();
                    return 0;
                });
                HostRun.WaitFor(() => Codes(run, "Callcodesdown")[3] == 512);
                Assert.Equal("512", run.Host.Exec.Readkey("Xbox360controller", "Callcodesdown3", ""));

                f.BeginInvoke(new Action(() => ((Button)run.Find(f, "Setup3")).PerformClick()));
                grab = run.WaitForm("Grabfunction");
                // Cancel must leave the up code for slot 3 at 0 and write no Callcodesup3 key, so
                // the default none is read back.
                run.OnUI(() => { ((Button)run.Find(grab, "Cancelbutton")).PerformClick(); return 0; });
                HostRun.WaitFor(() => grab.IsDisposed || !grab.Visible);
                Assert.Equal(0, Codes(run, "Callcodesup")[3]);
                Assert.Equal("none", run.Host.Exec.Readkey("Xbox360controller", "Callcodesup3", "none"));
            }
            // The second run must load 512 for slot 3 from the profile saved by the first.
            using (var run = new HostRun("xbox-grab", false))
            {
                run.Host.Start(Dll);
                Assert.Equal(512, Codes(run, "Callcodesdown")[3]);
            }
        }
    }
}
