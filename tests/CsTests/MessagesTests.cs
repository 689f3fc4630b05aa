/*
 * Exercises the Messages plug-in's modal dialogs through a HostRun. A dialog request does not
 * return from Informplugin until it is answered, so Ask issues it on a pool thread, WaitForm picks
 * up the dialog, the test answers it by clicking, by a host button number or by reset changes, and
 * Result collects the DialogResult. Dialog controls are read by position: Controls[1] holds the
 * message text and Controls[2] the panel of buttons.
 */
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
    public class MessagesTests
    {
        const string Dll = "Messages.dll";

        /// <summary>
        /// Runs off the test thread because the call blocks until the dialog closes, and the test
        /// thread must stay free to answer it.
        /// </summary>
        static Task<object> Ask(HostRun run, string message)
        {
            return Task.Run(() => run.Host.Exec.Informplugin(Dll, message));
        }

        static object Result(Task<object> answer)
        {
            // Five seconds without an answer fails the test with a message instead of hanging it.
            Assert.True(answer.Wait(5000), "the dialog was not answered");
            return answer.Result;
        }

        /// <summary>
        /// Searches nested controls and takes the first match, so the named button must exist.
        /// </summary>
        static string Caption(Form f, string button) { return HostRun.On(f, () => f.Controls.Find(button, true)[0].Text); }

        /// <summary>
        /// Relies on the message text being the dialog's second control.
        /// </summary>
        static string Shown(Form f) { return HostRun.On(f, () => f.Controls[1].Text); }

        /// <summary>Every button of the set lies whole inside the dialog's client area.</summary>
        static void ButtonsInside(Form f)
        {
            // The panel is the dialog's third control; each button's bounds are shifted by the
            // panel's offset into the form's client coordinates, so a button at 10,5 in a panel at
            // 0,80 is tested at 10,85.
            Control panel = HostRun.On(f, () => f.Controls[2]);
            foreach (Control b in HostRun.On(f, () => panel.Controls.Cast<Control>().ToArray()))
                Assert.True(HostRun.On(f, () => f.ClientRectangle.Contains(new Rectangle(panel.Left + b.Left, panel.Top + b.Top, b.Width, b.Height))), b.Name + " lies outside the dialog");
        }

        [Fact]
        public void AnOlderHostDisablesThePlugIn()
        {
            using (var run = new HostRun("msg-old"))
            {
                // This version text is one build below the minimum the plug-in reports in its
                // status line.
                run.Host.Mainform.AS3.Setfieldtext("Software version: 1.2113", 902);
                run.Host.Start(Dll);
                Assert.Equal(false, run.Host.Exec.Informplugin(Dll, "ISPLUGINENABLED"));
                // A disabled plug-in opens no dialog and answers null, so this call returns at
                // once.
                Assert.Null(run.Host.Exec.Informplugin(Dll, "OK:hello"));
                Assert.Contains("STATUS: *** requires UCCNC 1.2114 or later", run.Output);
                Assert.Contains("STATUS: *** This version of Messages plugin", run.Output);
            }
        }

        [Fact]
        public void SettingsAtInitSetLanguageAndButtonNumbers()
        {
            using (var run = new HostRun("msg-settings"))
            {
                // Both keys are read at init: HU gives the Hungarian captions checked below, and
                // 901 becomes the host button that answers Yes.
                run.Host.Exec.Writekey("Messages", "Language", "HU");
                run.Host.Exec.Writekey("Messages", "YesNo_Yes", "901");
                run.Host.Start(Dll);
                var answer = Ask(run, "YESNO:Tovább?");
                Form f = run.WaitForm("Message");
                ButtonsInside(f);
                Assert.Equal("&Igen", Caption(f, "btnYes"));
                Assert.Equal("&Nem", Caption(f, "btnNo"));
                run.Host.Command("button 901");
                Assert.Equal(DialogResult.Yes, Result(answer));
            }
        }

        [Fact]
        public void DialogsShowTheirTextTypeAndAnswer()
        {
            using (var run = new HostRun("msg-dialogs"))
            {
                run.Host.Exec.Writekey("Texts", "Greeting", "Hello from the profile");
                run.Host.Start(Dll);

                // The "!" prefix gives a dialog captioned Warning, and "[Texts:Greeting]" is
                // replaced by that profile key's value; jogging is disabled while the dialog is
                // open and enabled again once it closes.
                var answer = Ask(run, "!*OK:[Texts:Greeting]");
                Form f = run.WaitForm("Warning");
                Assert.Equal("Hello from the profile", Shown(f));
                Assert.True(run.Host.Exec.jogdisabled);
                ButtonsInside(f);
                HostRun.On(f, () => { ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick(); return 0; });
                Assert.Equal(DialogResult.OK, Result(answer));
                Assert.False(run.Host.Exec.jogdisabled);

                // "#" gives an Error caption; a key that is not in the profile is shown as its
                // reference followed by "not found".
                answer = Ask(run, "#*YESNOCANCEL:[Texts:Missing]");
                f = run.WaitForm("Error");
                Assert.Equal("[Texts:Missing] not found", Shown(f));
                ButtonsInside(f);
                // Reset going to 0 and back to 1 cancels this three-button dialog.
                run.Host.Command("reset 0");
                run.Host.Command("reset 1");
                Assert.Equal(DialogResult.Cancel, Result(answer));
            }
        }

        [Fact]
        public void HostButtonsAnswerTheOpenDialogAndResetLeavesAPlainOneOpen()
        {
            using (var run = new HostRun("msg-buttons"))
            {
                run.Host.Start(Dll);
                // A set takes exactly as many numbers as it has buttons; one number for OKCANCEL
                // or three for YESNO is refused with null.
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "BUTTONNUMBER:OKCANCEL,700,701"));
                Assert.Null(run.Host.Exec.Informplugin(Dll, "BUTTONNUMBER:OKCANCEL,700"));
                Assert.Null(run.Host.Exec.Informplugin(Dll, "BUTTONNUMBER:YESNO,1,2,3"));

                var answer = Ask(run, "OK:Plain");
                run.WaitForm("Message");
                // Neither reset nor the OKCANCEL number 700 closes a plain OK dialog; host button
                // 782, not configured in this test, answers it with OK.
                run.Host.Command("reset 1");
                run.Host.Command("button 700");
                Thread.Sleep(300);
                Assert.False(answer.IsCompleted);
                run.Host.Command("button 782");
                Assert.Equal(DialogResult.OK, Result(answer));

                answer = Ask(run, "OKCANCEL:Two");
                run.WaitForm("Message");
                // 701 is the second number of the OKCANCEL set and answers Cancel.
                run.Host.Command("button 701");
                Assert.Equal(DialogResult.Cancel, Result(answer));
            }
        }

        [Fact]
        public void SetLanguageChangesTheCaptions()
        {
            using (var run = new HostRun("msg-language"))
            {
                run.Host.Start(Dll);
                // The language changes for dialogs opened afterwards, not only at init.
                run.Host.Exec.Informplugin(Dll, "SETLANGUAGE:HU");
                var answer = Ask(run, "OKCANCEL:Biztos?");
                Form f = run.WaitForm("Message");
                ButtonsInside(f);
                Assert.Equal("&Mégse", Caption(f, "btnCancel"));
                HostRun.On(f, () => { ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick(); return 0; });
                Assert.Equal(DialogResult.OK, Result(answer));
                run.Host.Exec.Informplugin(Dll, "SETLANGUAGE:EN");
                answer = Ask(run, "OKCANCEL:Sure?");
                f = run.WaitForm("Message");
                Assert.Equal("&Cancel", Caption(f, "btnCancel"));
                HostRun.On(f, () => { ((Button)f.Controls.Find("btnCancel", true)[0]).PerformClick(); return 0; });
                Assert.Equal(DialogResult.Cancel, Result(answer));
            }
        }

        [Fact]
        public void PlugInMessagesAnswer()
        {
            using (var run = new HostRun("msg-messages"))
            {
                // the host's version text keeps its '.' under a culture with a ',' decimal
                run.Host.OnUI(() => { Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("fr-FR"); run.Host.Start(Dll); });
                // A null message is answered with true.
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, null));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "ISPLUGINENABLED"));
                Assert.Equal("1.0", run.Host.Exec.Informplugin(Dll, "GETVERSION"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "DEBUG:ON"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "GETDEBUG"));
                Assert.Equal(true, run.Host.Exec.Informplugin(Dll, "DEBUG:OFF"));
                Assert.Equal(false, run.Host.Exec.Informplugin(Dll, "GETDEBUG"));
                // The bug report comes back as a list of log lines that records the earlier
                // DEBUG:ON.
                var log = (System.Collections.Generic.List<string>)run.Host.Exec.Informplugin(Dll, "GETBUGREPORT");
                Assert.Contains(log, l => l.Contains("Debug ON"));
            }
        }
    }
}
