using System;
using System.Globalization;

namespace Plugins
{
    /// <summary>
    /// The UCR200 pendant: its settings, the state of the USB/RF link and the work with the device
    /// (settings, status with the handwheel count, and the display lines).
    /// </summary>
    public class DisplayData
    {
        private UCCNCplugin Pluginmain;

        // Settings (see LoadParam)
        public int LEDido, LCDido, LEDfeny, Tizedes, RFCH, Region, MPGFilter;
        public double MPGSpeedMultiplier;

        // Link state
        public bool PLoad;
        public int USBState, OpenCounter, VillogasCounter;
        public bool Villogas;
        public bool RFConnected;
        public int RFSignal;

        // Handwheel: KeyTime ticks pass after a host button before the count is taken again.
        public int KeyTime;
        public int MPGsumma;

        public void InitializeComponent(UCCNCplugin Pluginmain)
        {
            this.Pluginmain = Pluginmain;
        }

        /// <summary>Sends the settings to the pendant.</summary>
        public void DisplaySetting()
        {
            UCR200Plugin.UCR200Settings(LEDido, LCDido, LEDfeny, RFCH, Region);
        }

        /// <summary>Reads the pendant's status; true means the link is lost.</summary>
        public bool GetDisplayStatus()
        {
            int keyboard = 0, mpg = 0, rfsignal = 0;
            bool rfconnect = false;
            if (UCR200Plugin.UCR200Status(ref keyboard, ref mpg, ref rfconnect, ref rfsignal) != 0)
                return true;
            RFConnected = rfconnect;
            RFSignal = rfsignal;
            if (KeyTime > 0)
                KeyTime--;
            else
                MPGsumma += mpg;
            return false;
        }

        /// <summary>The display lines: the X, Y and Z positions with Tizedes decimals.</summary>
        public string[] DisplayLines()
        {
            Plugininterface.Entry UC = Pluginmain.UC;
            string f = "F" + Tizedes;
            return new string[] {
                "X" + UC.GetXpos().ToString(f, CultureInfo.InvariantCulture).PadLeft(11),
                "Y" + UC.GetYpos().ToString(f, CultureInfo.InvariantCulture).PadLeft(11),
                "Z" + UC.GetZpos().ToString(f, CultureInfo.InvariantCulture).PadLeft(11),
                (RFConnected || Villogas ? "RF " : "   ") + RFSignal };
        }

        /// <summary>Sends the display lines; true on failure.</summary>
        public bool SendDisplayData()
        {
            string[] lines = DisplayLines();
            for (int i = 0; i < lines.Length; i++)
                if (UCR200Plugin.UCR200Display(i, lines[i].ToCharArray(), 0, 0) != 0)
                    return true;
            return false;
        }
    }
}
