using System;

namespace Plugins
{
    /// <summary>
    /// The UCR201 pendant: its settings, the state of the USB/RF link and the work with the device
    /// through the plug-in's window (settings, status, keys and handwheel, display lines).
    /// </summary>
    public class DisplayData
    {
        // The pendant's key codes as its status reports them.
        public const int KeyNone = 0, KeyF1 = 1, KeyF2 = 2, KeyF3 = 3, KeyF4 = 4, KeyF5 = 5, KeySafety = 6, KeyStop = 7;
        // Host buttons that the keys press.
        private const int ButtonCyclestop = 130, ButtonResetset = 512, ButtonResettoggle = 144;
        private static readonly int[] SafetyActionButtons = { ButtonCyclestop, ButtonResetset, ButtonResettoggle };

        private UCCNCplugin Pluginmain;

        // Settings (see LoadParam)
        public bool WAOT, EnableStopRewind;
        public int LCDido, LEDfeny, Tizedes, RFCH, Region, MPGFilter;
        public double MPGSpeedMultiplier;
        public int SafetyButtonMode, SafetyButtonAction, SafetyButtonLED = -1;
        public int F1Macro, F2Macro, F3Macro, F4Macro, F5Macro;
        public int ProbeButtonMode, AxisButtonMode, MPGButtonMode;

        // Link state
        public bool PLoad;
        public int USBState, OpenCounter;
        public bool RFConnected;
        public int RFSignal;
        private int lastkey = KeyNone;

        // Handwheel: KeyTime ticks pass after a host button before the count is taken again.
        public int KeyTime;
        public int MPGsumma;
        public int EncJogAxis;

        /// <summary>Keeps the plug-in; runs after LoadParam, so the settings stay as loaded.</summary>
        public void InitializeComponent(UCCNCplugin Pluginmain)
        {
            this.Pluginmain = Pluginmain;
        }

        /// <summary>Sends the settings to the pendant.</summary>
        public void DisplaySetting()
        {
            Pluginmain.myform.UCR201Settings(LCDido, LCDido, LEDfeny, RFCH, Region);
        }

        /// <summary>Reads the pendant's status and acts on its keys and handwheel; true means the link is lost.</summary>
        public bool GetDisplayStatus()
        {
            int keyboard = 0, mpg = 0, rfsignal = 0;
            bool rfconnect = false;
            if (Pluginmain.myform.UCR201Status(ref keyboard, ref mpg, ref rfconnect, ref rfsignal) != 0)
                return true;
            RFConnected = rfconnect;
            RFSignal = rfsignal;
            if (keyboard != lastkey)
                Key(keyboard, lastkey);
            lastkey = keyboard;
            if (KeyTime > 0)
                KeyTime--;
            else
                Handwheel(mpg);
            return false;
        }

        private void Key(int pressed, int released)
        {
            Plugininterface.Entry UC = Pluginmain.UC;
            int[] macros = { F1Macro, F2Macro, F3Macro, F4Macro, F5Macro };
            if (pressed >= KeyF1 && pressed <= KeyF5 && macros[pressed - KeyF1] > 0)
                UC.Code("M" + macros[pressed - KeyF1]);
            if (pressed == KeyStop)
                UC.Callbutton(ButtonCyclestop);
            if (SafetyButtonMode > 0 && (pressed == KeySafety || released == KeySafety))
            {
                if (SafetyButtonLED >= 0)
                    UC.SetLED(pressed == KeySafety, SafetyButtonLED);
                if (pressed == KeySafety)
                    UC.Callbutton(SafetyActionButtons[SafetyButtonAction]);
            }
        }

        /// <summary>
        /// Adds the count to the total; once it passes the filter, the selected axis is jogged by the
        /// total, one thousandth of a unit times the speed multiplier a count.
        /// </summary>
        private void Handwheel(int count)
        {
            MPGsumma += count;
            if (Math.Abs(MPGsumma) <= MPGFilter || MPGsumma == 0)
                return;
            Pluginmain.UC.AddLinearMoveRel(EncJogAxis, 0.001 * MPGSpeedMultiplier, Math.Abs(MPGsumma), 1000, MPGsumma > 0);
            MPGsumma = 0;
        }
    }
}
