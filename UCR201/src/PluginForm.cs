/*
 * Builds the UCR201 settings window and holds the single UCR201 device that DisplayData reaches
 * through the UCR201* wrappers. Numeric rows work as in the UCR200 window: each change writes a
 * DisplayData field through its delegate and raises LCD.PLoad. A combo box selects the host's
 * handwheel mode and presses host button 226 or 228 when the user picks a new mode. The handle is
 * created in the constructor, so it exists even if the window is never shown. Closing by the user
 * only hides the window, and Closeform stops the loop before really closing.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace Plugins
{
    /// <summary>
    /// The pendant's window: its settings (an edit goes to LCD and is sent to the pendant again),
    /// the host's handwheel mode and the link state. It also holds the one UCR201 device. A user's
    /// close only hides it: the loop runs through its handle, so the pendant keeps its service.
    /// </summary>
    public class PluginForm : Form
    {
        private UCCNCplugin Pluginmain;
        /// <summary>
        /// Every open, close, settings and status call goes through this one instance.
        /// </summary>
        private UCR201 Device = new UCR201();
        private bool mustclose = false;
        private Label lblLink = new Label();
        private ComboBox cbMPGmode = new ComboBox();
        /// <summary>
        /// The current handwheel mode (0, 1 or 2); the combo handler compares against it to detect
        /// a real change.
        /// </summary>
        private byte mpgmode;
        private int row = 0;

        public PluginForm(UCCNCplugin Pluginmain)
        {
            this.Pluginmain = Pluginmain;
            DisplayData LCD = Pluginmain.LCD;
            Text = "UCR201 Plugin " + Pluginmain.Ver;
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            lblLink.Name = "lblLink";
            lblLink.SetBounds(12, 10, 300, 20);
            Controls.Add(lblLink);
            // The boolean settings are edited as 0 or 1 and mapped back with v == 1.
            Add("WAOT", "WAOT mode", 0, 1, 0, LCD.WAOT ? 1 : 0, v => LCD.WAOT = v == 1);
            Add("PowerTime", "Power off time", 0, 23, 0, LCD.LCDido, v => LCD.LCDido = (int)v);
            Add("BackgroundBrightness", "Background brightness", 0, 10, 0, LCD.LEDfeny, v => LCD.LEDfeny = (int)v);
            Add("NumberOfDecimalPlace", "Decimal places", 0, 4, 0, LCD.Tizedes, v => LCD.Tizedes = (int)v);
            // Channels 0 to 7 are allowed here.
            Add("RFChannel", "RF channel", 0, 7, 0, LCD.RFCH, v => LCD.RFCH = (int)v);
            Add("Region", "Region", 0, 1, 0, LCD.Region, v => LCD.Region = (int)v);
            Add("Filter", "Handwheel filter", 0, 25, 0, LCD.MPGFilter, v => LCD.MPGFilter = (int)v);
            Add("SpeedMultiplier", "Speed multiplier", 0.001m, 10000, 3, LCD.MPGSpeedMultiplier, v => LCD.MPGSpeedMultiplier = (double)v);
            Add("SafetyButtonMode", "Safety button mode", 0, 3, 0, LCD.SafetyButtonMode, v => LCD.SafetyButtonMode = (int)v);
            Add("SafetyButtonAction", "Safety button action", 0, 2, 0, LCD.SafetyButtonAction, v => LCD.SafetyButtonAction = (int)v);
            // The range starts at -1, meaning no LED, and ends at the host's highest LED number.
            Add("SafetyButtonLED", "Safety button LED (-1 none)", -1, Pluginmain.UC.GetMaxLED(), 0, LCD.SafetyButtonLED, v => LCD.SafetyButtonLED = (int)v);
            Add("F1Macro", "F1 macro", 0, 99999, 0, LCD.F1Macro, v => LCD.F1Macro = (int)v);
            Add("F2Macro", "F2 macro", 0, 99999, 0, LCD.F2Macro, v => LCD.F2Macro = (int)v);
            Add("F3Macro", "F3 macro", 0, 99999, 0, LCD.F3Macro, v => LCD.F3Macro = (int)v);
            Add("F4Macro", "F4 macro", 0, 99999, 0, LCD.F4Macro, v => LCD.F4Macro = (int)v);
            Add("F5Macro", "F5 macro", 0, 99999, 0, LCD.F5Macro, v => LCD.F5Macro = (int)v);
            Add("EnableStopRewind", "Stop rewind", 0, 1, 0, LCD.EnableStopRewind ? 1 : 0, v => LCD.EnableStopRewind = v == 1);
            Add("ProbeButtonMode", "Probe button mode", 0, 99, 0, LCD.ProbeButtonMode, v => LCD.ProbeButtonMode = (int)v);
            Add("AxisButtonMode", "Axis button mode", 0, 1, 0, LCD.AxisButtonMode, v => LCD.AxisButtonMode = (int)v);
            Add("MPGButtonMode", "MPG button mode", 0, 2, 0, LCD.MPGButtonMode, v => LCD.MPGButtonMode = (int)v);
            // Placed in the row after the twenty numeric rows, at y 38 + 20*28 = 598, without
            // advancing row.
            int y = 38 + row * 28;
            Controls.Add(new Label { Text = "Handwheel mode", Location = new Point(12, y + 3), Size = new Size(170, 20) });
            cbMPGmode.Name = "MPGmode";
            cbMPGmode.SetBounds(190, y, 110, 20);
            cbMPGmode.DropDownStyle = ComboBoxStyle.DropDownList;
            // Item indices 0, 1 and 2 equal the mode numbers.
            cbMPGmode.Items.AddRange(new object[] { "Off", "Mode 1 (226)", "Mode 2 (228)" });
            cbMPGmode.SelectedIndexChanged += (s, e) =>
            {
                if (cbMPGmode.SelectedIndex == mpgmode) return;
                mpgmode = (byte)cbMPGmode.SelectedIndex;
                // Choosing Off presses no button.
                if (mpgmode == 1) Pluginmain.UC.Callbutton(226);
                else if (mpgmode == 2) Pluginmain.UC.Callbutton(228);
            };
            // Takes the mode from Pluginmain.myform when it already refers to a window; otherwise
            // it uses the loaded value.
            mpgmode = Pluginmain.myform != null ? Pluginmain.myform.MPGmode : Pluginmain.MPGmodeLoad;
            // A stored mode above 2 makes this assignment throw ArgumentOutOfRangeException.
            cbMPGmode.SelectedIndex = mpgmode;
            Controls.Add(cbMPGmode);
            ClientSize = new Size(320, y + 40);
            FormClosing += PluginForm_FormClosing;
            // Creating the handle here gives the window a handle even when it is never shown.
            CreateHandle();
        }

        private void Add(string name, string text, decimal min, decimal max, int decimals, double value, Action<decimal> set)
        {
            int y = 38 + row++ * 28;
            Controls.Add(new Label { Text = text, Location = new Point(12, y + 3), Size = new Size(170, 20) });
            NumericUpDown n = new NumericUpDown { Name = name, Location = new Point(190, y), Size = new Size(110, 20), Minimum = min, Maximum = max, DecimalPlaces = decimals };
            n.Value = Math.Max(min, Math.Min(max, (decimal)value));
            n.ValueChanged += (s, e) => { set(n.Value); Pluginmain.LCD.PLoad = true; };
            Controls.Add(n);
        }

        /// <summary>The host's handwheel mode the plug-in keeps (0 none, 1 button 226, 2 button 228).</summary>
        public byte MPGmode
        {
            get { return mpgmode; }
            // The field is set first, so the combo handler sees no change and presses no button.
            set { mpgmode = value; cbMPGmode.SelectedIndex = value; }
        }

        /// <summary>
        /// These wrappers return the device's int result unchanged; DisplayData treats a nonzero
        /// status result as a lost link.
        /// </summary>
        public int UCR201Open() { return Device.UCR201Open(); }

        public int UCR201Close() { return Device.UCR201Close(); }

        public int UCR201Settings(int LEDTime, int LCDTime, int LCDBrightness, int RFCh, int Region) { return Device.UCR201Settings(LEDTime, LCDTime, LCDBrightness, RFCh, Region); }

        public int UCR201Status(ref int Keyboard, ref int MPG, ref bool RFConnect, ref int RFSignal) { return Device.UCR201Status(ref Keyboard, ref MPG, ref RFConnect, ref RFSignal); }

        /// <summary>Shows the link state (the loop runs on this form's thread).</summary>
        public void PluginformUpdate()
        {
            DisplayData LCD = Pluginmain.LCD;
            // Calls are not marshalled here; the caller must already be on this window's thread.
            lblLink.Text = LCD.USBState == 1 ? "Connected" + (LCD.RFConnected ? ", RF signal " + LCD.RFSignal : "") : "Connecting... " + LCD.OpenCounter;
        }

        private void PluginForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!mustclose)
            {
                // Cancelling keeps the window and its handle alive, so the pendant's loop keeps
                // running.
                e.Cancel = true;
                Hide();
            }
        }

        /// <summary>Stops the loop, waits until it is out, then really closes.</summary>
        public void Closeform()
        {
            // Waits until the loop reports it has stopped, since it works through this window,
            // before the handle is destroyed.
            Pluginmain.loopstop = true;
            while (Pluginmain.loopworking)
                Thread.Sleep(10);
            mustclose = true;
            Close();
        }
    }
}
