/*
 * Builds the UCR200 settings window in code. Each row pairs a label with a NumericUpDown whose
 * change handler writes the value to a DisplayData field through a delegate and raises LCD.PLoad.
 * PluginformUpdate may be called from the plug-in's loop thread and marshals itself onto the UI
 * thread. A user close is cancelled and the window hidden, and only Closeform, after telling the
 * loop to stop and waiting for it, lets the window really close.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace Plugins
{
    /// <summary>
    /// The pendant's window: its settings (an edit goes to LCD and is sent to the pendant again)
    /// and the link state. A user's close only hides it, so the pendant keeps its service.
    /// </summary>
    public class PluginForm : Form
    {
        private UCCNCplugin Pluginmain;
        /// <summary>
        /// Stays false until Closeform, so FormClosing cancels every earlier close.
        /// </summary>
        private bool mustclose = false;
        private Label lblLink = new Label();
        /// <summary>
        /// Number of rows added so far; it sets each row's y and the window height.
        /// </summary>
        private int row = 0;

        public PluginForm(UCCNCplugin Pluginmain)
        {
            this.Pluginmain = Pluginmain;
            DisplayData LCD = Pluginmain.LCD;
            Text = "UCR200 Plugin " + Pluginmain.Ver;
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            lblLink.Name = "lblLink";
            lblLink.SetBounds(12, 10, 300, 20);
            Controls.Add(lblLink);
            Add("BackgroundTime", "Background light time", 0, 23, 0, LCD.LEDido, v => LCD.LEDido = (int)v);
            Add("PowerTime", "Power off time", 0, 23, 0, LCD.LCDido, v => LCD.LCDido = (int)v);
            Add("BackgroundBrightness", "Background brightness", 0, 10, 0, LCD.LEDfeny, v => LCD.LEDfeny = (int)v);
            Add("NumberOfDecimalPlace", "Decimal places", 0, 4, 0, LCD.Tizedes, v => LCD.Tizedes = (int)v);
            Add("RFChannel", "RF channel", 0, 3, 0, LCD.RFCH, v => LCD.RFCH = (int)v);
            Add("Region", "Region", 0, 1, 0, LCD.Region, v => LCD.Region = (int)v);
            Add("Filter", "Handwheel filter", 0, 25, 0, LCD.MPGFilter, v => LCD.MPGFilter = (int)v);
            Add("SpeedMultiplier", "Speed multiplier", 0.001m, 10000, 3, LCD.MPGSpeedMultiplier, v => LCD.MPGSpeedMultiplier = (double)v);
            // With the eight rows above the height is 40 + 8*28 = 264.
            ClientSize = new Size(320, 40 + row * 28);
            FormClosing += PluginForm_FormClosing;
        }

        private void Add(string name, string text, decimal min, decimal max, int decimals, double value, Action<decimal> set)
        {
            // Rows are 28 px apart below the link label, so the first row is at y 38 and the
            // second at 66.
            int y = 38 + row++ * 28;
            Controls.Add(new Label { Text = text, Location = new Point(12, y + 3), Size = new Size(170, 20) });
            NumericUpDown n = new NumericUpDown { Name = name, Location = new Point(190, y), Size = new Size(110, 20), Minimum = min, Maximum = max, DecimalPlaces = decimals };
            // Stored values outside the range are clamped, e.g. Tizedes 7 is shown as 4; the
            // handler is attached afterwards, so this does not raise PLoad.
            n.Value = Math.Max(min, Math.Min(max, (decimal)value));
            n.ValueChanged += (s, e) => { set(n.Value); Pluginmain.LCD.PLoad = true; };
            Controls.Add(n);
        }

        /// <summary>Shows the link state; called from the plug-in's loop thread.</summary>
        public void PluginformUpdate()
        {
            // BeginInvoke needs a live handle, so updates before the window is created or after it
            // is disposed are dropped.
            if (IsDisposed || !IsHandleCreated) return;
            if (InvokeRequired)
            {
                // BeginInvoke does not wait, so the loop thread is not held up by the UI.
                BeginInvoke(new MethodInvoker(PluginformUpdate));
                return;
            }
            DisplayData LCD = Pluginmain.LCD;
            lblLink.Text = LCD.USBState == 1 ? "Connected" + (LCD.RFConnected ? ", RF signal " + LCD.RFSignal : "") : "Connecting... " + LCD.OpenCounter;
        }

        private void PluginForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!mustclose)
            {
                e.Cancel = true;
                Hide();
            }
        }

        /// <summary>Stops the loop, waits until it is out, then really closes.</summary>
        public void Closeform()
        {
            // Waits until the loop reports it has stopped working, so it no longer uses the form
            // when it closes.
            Pluginmain.loopstop = true;
            while (Pluginmain.loopworking)
                Thread.Sleep(10);
            // Set before Close so FormClosing lets this close go through.
            mustclose = true;
            Close();
        }
    }
}
