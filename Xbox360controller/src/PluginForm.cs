/*
 * Builds a window with one row per input slot: an indicator panel, labels for the press and
 * release codes, and buttons that open a function picker. The constructor loads both code arrays
 * on the plugin object from the profile before building controls, so ShowCodes prints stored
 * values. A picked code is written back only when it changed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Plugins
{
    /// <summary>
    /// The gamepad window: a row per input (12 buttons and the 4 stick directions) with its LED,
    /// the host function called on press and on release, and buttons that pick them from the
    /// host's function list. The codes are kept in the profile.
    /// </summary>
    public class PluginForm : Form
    {
        private const string Section = "Xbox360controller";
        private static readonly string[] InputNames = {
            "Button 0", "Button 1", "Button 2", "Button 3", "Button 4", "Button 5",
            "Button 6", "Button 7", "Button 8", "Button 9", "Button 10", "Button 11",
            "Stick left", "Stick right", "Stick up", "Stick down" };

        private UCCNCplugin Pluginmain;
        public int grabbedkey = 0;
        public Label lblConnection;
        public Panel LED0, LED1, LED2, LED3, LED4, LED5, LED6, LED7, LED8, LED9, LED10, LED11, LED12, LED13, LED14, LED15;
        private Label[] downlabels = new Label[16];
        private Label[] uplabels = new Label[16];

        public PluginForm(UCCNCplugin Pluginmain)
        {
            this.Pluginmain = Pluginmain;
            for (int i = 0; i < 16; i++)
            {
                // TryParse leaves 0 when the stored text is not a number, so a bad key becomes
                // code 0 instead of throwing.
                int.TryParse(Pluginmain.UC.Readkey(Section, "Callcodesdown" + i, "0"), out Pluginmain.Callcodesdown[i]);
                int.TryParse(Pluginmain.UC.Readkey(Section, "Callcodesup" + i, "0"), out Pluginmain.Callcodesup[i]);
            }
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.Text = "Xbox360 controller";
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.ClientSize = new Size(520, 40 + 16 * 26);
            this.lblConnection = new Label();
            this.lblConnection.Name = "lblConnection";
            this.lblConnection.Location = new Point(12, 10);
            this.lblConnection.Size = new Size(300, 20);
            this.Controls.Add(this.lblConnection);
            Panel[] leds = new Panel[16];
            for (int i = 0; i < 16; i++)
            {
                int y = 38 + i * 26;
                int input = i;
                leds[i] = new Panel { Name = "LED" + i, Location = new Point(12, y + 2), Size = new Size(16, 16), BackColor = Color.Black };
                Label name = new Label { Text = InputNames[i], Location = new Point(36, y + 3), Size = new Size(90, 18) };
                downlabels[i] = new Label { Name = "Down" + i, Location = new Point(130, y + 3), Size = new Size(110, 18) };
                Button down = new Button { Name = "Setdown" + i, Text = "Press...", Location = new Point(245, y), Size = new Size(70, 22) };
                uplabels[i] = new Label { Name = "Up" + i, Location = new Point(325, y + 3), Size = new Size(110, 18) };
                Button up = new Button { Name = "Setup" + i, Text = "Release...", Location = new Point(440, y), Size = new Size(70, 22) };
                down.Click += (s, e) => Pluginmain.Callcodesdown[input] = Grab(Pluginmain.Callcodesdown[input], "Callcodesdown" + input);
                up.Click += (s, e) => Pluginmain.Callcodesup[input] = Grab(Pluginmain.Callcodesup[input], "Callcodesup" + input);
                this.Controls.AddRange(new Control[] { leds[i], name, downlabels[i], down, uplabels[i], up });
            }
            LED0 = leds[0]; LED1 = leds[1]; LED2 = leds[2]; LED3 = leds[3]; LED4 = leds[4]; LED5 = leds[5];
            LED6 = leds[6]; LED7 = leds[7]; LED8 = leds[8]; LED9 = leds[9]; LED10 = leds[10]; LED11 = leds[11];
            LED12 = leds[12]; LED13 = leds[13]; LED14 = leds[14]; LED15 = leds[15];
            ShowCodes();
        }

        /// <summary>Opens the function list on the current code and keeps the code it gives back.</summary>
        private int Grab(int code, string key)
        {
            Grabfunction grab = new Grabfunction(Pluginmain);
            grab.Fillwithfunctions();
            grab.Selectfunctionrowbycodenumber(code);
            // Preset to the current code, so if it is unchanged when the dialog closes, nothing is
            // written.
            grabbedkey = code;
            grab.ShowDialog(this);
            if (grabbedkey != code)
                Pluginmain.UC.Writekey(Section, key, grabbedkey.ToString());
            code = grabbedkey;
            // BeginInvoke queues the refresh until after the click handler stores the returned
            // code in the array. Calling ShowCodes directly here would still print the old code.
            BeginInvoke(new Action(ShowCodes));
            return code;
        }

        private void ShowCodes()
        {
            for (int i = 0; i < 16; i++)
            {
                downlabels[i].Text = "Press: " + Pluginmain.Callcodesdown[i];
                uplabels[i].Text = "Release: " + Pluginmain.Callcodesup[i];
            }
        }
    }
}
