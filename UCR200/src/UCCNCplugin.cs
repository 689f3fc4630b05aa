/*
 * Drives a device through UCR200Plugin calls and a DisplayData object in LCD, and keeps a
 * PluginForm updated. Init_event must run first: it stores the host entry, builds LCD, loads
 * clamped settings into it, creates the form, and clears loopstop. Each Loop_event tick then
 * advances a small state machine held in LCD.USBState and LCD.OpenCounter, refreshes the form and
 * toggles LCD.Villogas. Button events reset LCD counters, and Shutdown_event writes the settings
 * back under the same keys LoadParam reads.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Globalization;
using System.Resources;
using System.Threading;
namespace Plugins
{
    public class UCCNCplugin
    {
        public Plugininterface.Entry UC;
        public DisplayData LCD;
        public PluginForm myform;

        /// <summary>
        /// True only while the body of Loop_event is running; the catch there means it is reset
        /// even when a step throws.
        /// </summary>
        public Boolean loopworking = false;
        private Boolean firstrun = true;
        /// <summary>
        /// Starts true, so Loop_event returns at once until Init_event, Startup_event or
        /// Showup_event sets it to false.
        /// </summary>
        public Boolean loopstop = true; //Ha igaz, akkor a loop kikerul
        public int Hiba;
        public Boolean fr = true;       // first run

        public String Ver = "Beta 1.5";

        private System.Diagnostics.Stopwatch sw = new System.Diagnostics.Stopwatch();

        public UCCNCplugin()
        {
            // Both cultures are set on the constructing thread, so number parsing and ToString on
            // that thread use a dot as the decimal separator.
            System.Threading.Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US", false);
            System.Threading.Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US", false);

        }


        public void Init_event(Plugininterface.Entry UC)
        {
            // UC must be set before LoadParam, which reads through it, and LCD must exist before
            // LoadParam, which writes into its fields.
            this.UC = UC;
            LCD = new DisplayData();
            LCD.InitializeComponent(this);

            LoadParam();
            myform = new PluginForm(this);    //indítja a normál userportál formot

            loopstop = false;
            LCD.PLoad = true;

        }


        public Plugininterface.Entry.Pluginproperties Getproperties_event(Plugininterface.Entry.Pluginproperties Properties) //Plugin adatok
        {

            Properties.author = "Example Ltd.";
            Properties.pluginname = "UCR200 Plugin";
            Properties.pluginversion = Ver;

            return Properties;
        }

        public void Configure_event() //Config gomb
        {
            Showup_event();
        }

        public void Startup_event() // program bindulasakor aktivalodik
        {
            // Only a disposed form is rebuilt; if Init_event has not run, myform is null and this
            // line throws.
            if (myform.IsDisposed)
            {
                myform = new PluginForm(this);
            }
            Thread.Sleep(20);
            loopstop = false;
            myform.Show();
            loopstop = false;
        }

        public void Showup_event() //pluginek menubol kiindulasakor aktivalodik
        {
            if (myform.IsDisposed)
            {
                myform = new PluginForm(this);
            }
            loopstop = false;
            myform.Show(); //need to have a form for plugins
            if (!myform.Visible)
            {
                myform.Visible = true;
            }
            myform.BringToFront();
            // Setting PLoad makes the next state-1 tick call DisplaySetting once more.
            LCD.PLoad = true;
        }

        public void Shutdown_event() // program bezarasakor aktivalodik
        {
            // Settings are saved before the form closes, and any exception from Closeform is
            // swallowed so shutdown carries on.
            SaveParam();
            try
            {
                myform.Closeform();
            }
            catch (Exception) { }
        }

        public void Loop_event() // plugin loop
        {
            if (loopstop) { return; }
            loopworking = true;
            try
            {


                // On the very first tick only, the machine is forced into state 0 with a zero
                // counter.
                if (firstrun)
                {
                    firstrun = false;
                    LCD.USBState = 0;
                    LCD.OpenCounter = 0;

                }


                // In state 0 the counter climbs once per tick: at 10 DisplaySetting runs, at 12
                // the device is opened, and at 14 the status decides the next state. If the open
                // returns nonzero, the counter goes back to 0 and the whole 14-tick wait starts
                // over. Ticks 11 and 13 do nothing. Cases 2, 3 and any other value do nothing, so
                // the machine stays there.
                switch (LCD.USBState)
                {
                    case 0:
                        LCD.OpenCounter++;

                        if (LCD.OpenCounter == 10)
                        {
                            LCD.DisplaySetting();
                        }
                        else if (LCD.OpenCounter == 12)
                        {
                            Int32 y = UCR200Plugin.UCR200Open();
                            if (y != 0)
                            {
                                UCR200Plugin.UCR200Close();
                                LCD.USBState = 0;
                                LCD.OpenCounter = 0;
                            }
                        }
                        else if (LCD.OpenCounter >= 14)
                        {
                            // A true status sends the machine back to the start of state 0; false
                            // moves it to state 1.
                            if (LCD.GetDisplayStatus() == true) { LCD.USBState = 0; LCD.OpenCounter = 0; }
                            else

                            { LCD.USBState = 1; LCD.OpenCounter = 0; }
                        }
                        break;
                    case 1:                                 //Display Cycle
                        if (LCD.PLoad == true) { LCD.DisplaySetting(); LCD.PLoad = false; }
                        // A true result from GetDisplayStatus or from SendDisplayData returns to
                        // state 0 and restarts the open sequence. SendDisplayData is skipped
                        // whenever the status is already true.
                        if (LCD.GetDisplayStatus()) { LCD.USBState = 0; LCD.OpenCounter = 0; }
                        else if (LCD.SendDisplayData() == true) { LCD.OpenCounter = 0; LCD.USBState = 0; }
                        break;
                    case 2:
                        break;
                    case 3:
                        break;
                }
                if (myform != null && !myform.IsDisposed)
                {

                    myform.PluginformUpdate();
                }

                // The counter runs 1 to 6, and on reaching 6 it resets and Villogas flips, so the
                // flag changes once every six ticks.
                LCD.VillogasCounter++;
                if (LCD.VillogasCounter > 5)
                {
                    LCD.VillogasCounter = 0;
                    LCD.Villogas = !LCD.Villogas;
                }
            }
            catch (Exception)
            { }


            loopworking = false;
        }


        public void Buttonpress_event(Int32 buttonnumber, Boolean onscreen)       // amikor egy gombot megnyomnak az UCCNC-ben, ez az event lefutt....
        {
            // These button numbers set KeyTime to 3 and clear MPGsumma; the G-code buttons below
            // clear only MPGsumma. The onscreen argument does not change the result.
            if (buttonnumber == 226  //Button51         Jog_UP
                || buttonnumber == 227  //Button52      Jog_DN
                || buttonnumber == 228  //Button53      Jog_Enable
                || buttonnumber == 220  //Button47      jog_X+
                || buttonnumber == 221  //Button48      jog_X-
                || buttonnumber == 222  //Button49      jog_Y+
                || buttonnumber == 223  //Button50      jog_Y-
                || buttonnumber == 224  //Button63      pgUp
                || buttonnumber == 225  //Button64      pgDn
                || buttonnumber == 159  //Button57      MPG Speed Multiply
                || buttonnumber == 160  //Button54      Speed Multiplier
                || buttonnumber == 167  //          AxisSelectX
                || buttonnumber == 168)  //        AxisSelectY
            {
                LCD.KeyTime = 3;
                LCD.MPGsumma = 0;
            }
            if (buttonnumber == 100  //Button123      G0
                || buttonnumber == 101  //Button124      G1
                || buttonnumber == 102  //Button125      G2
                || buttonnumber == 103  //Button126      G3
                || buttonnumber == 104  //Button127      G4
                || buttonnumber == 105) //Button128      G5
            {
                LCD.MPGsumma = 0;
            }
        }

        public void LoadParam() //Parameterek betoltese.
        {
            String val;
            // Convert.ToInt32 throws on a non-numeric stored string, and nothing in LoadParam
            // catches it, so Init_event would stop before the form is created.
            val = UC.Readkey("UCR200", "BackgroundTime", "1");
            LCD.LEDido = Convert.ToInt32(val);
            val = UC.Readkey("UCR200", "PowerTime", "1");
            LCD.LCDido = Convert.ToInt32(val);
            val = UC.Readkey("UCR200", "BackgroundBrightness", "10");
            LCD.LEDfeny = Convert.ToInt32(val);
            val = UC.Readkey("UCR200", "NumberOfDecimalPlace", "2");
            LCD.Tizedes = Convert.ToInt32(val);
            val = UC.Readkey("UCR200", "RFChannel", "0");
            LCD.RFCH = Convert.ToInt32(val);
            val = UC.Readkey("UCR200", "Region", "0");
            LCD.Region = Convert.ToInt32(val);
            val = UC.Readkey("UCR200", "Filter", "5");
            LCD.MPGFilter = Convert.ToInt32(val);
            val = UC.Readkey("UCR200", "SpeedMultiplier", "20");
            // The value is parsed with the current thread culture, which matches the way SaveParam
            // formats it when both run on the same thread.
            LCD.MPGSpeedMultiplier = Convert.ToDouble(val);

            // Each value is clamped after reading, for example a stored BackgroundTime of 30
            // becomes 23 and a SpeedMultiplier of 0 becomes 0.001.
            if (LCD.LEDido < 0) { LCD.LEDido = 0; }
            if (LCD.LEDido > 23) { LCD.LEDido = 23; }
            if (LCD.LCDido < 0) { LCD.LCDido = 0; }
            if (LCD.LCDido > 23) { LCD.LCDido = 23; }
            if (LCD.LEDfeny < 0) { LCD.LEDfeny = 0; }
            if (LCD.LEDfeny > 10) { LCD.LEDfeny = 10; }
            if (LCD.Tizedes < 0) { LCD.Tizedes = 0; }
            if (LCD.Tizedes > 4) { LCD.Tizedes = 4; }
            if (LCD.RFCH < 0) { LCD.RFCH = 0; }
            if (LCD.RFCH > 3) { LCD.RFCH = 3; }
            if (LCD.Region < 0) { LCD.Region = 0; }
            if (LCD.Region > 1) { LCD.Region = 1; }
            if (LCD.MPGFilter < 0) { LCD.MPGFilter = 0; }
            if (LCD.MPGFilter > 25) { LCD.MPGFilter = 25; }
            if (LCD.MPGSpeedMultiplier < 0.001) { LCD.MPGSpeedMultiplier = 0.001; }
            if (LCD.MPGSpeedMultiplier > 10000) { LCD.MPGSpeedMultiplier = 10000; }

        }
        public void SaveParam()
        {
            String val;
            // Every value is written under the same section and key that LoadParam reads, so the
            // clamped values round-trip on the next start.
            val = LCD.LEDido.ToString();
            UC.Writekey("UCR200", "BackgroundTime", val);
            val = LCD.LCDido.ToString();
            UC.Writekey("UCR200", "PowerTime", val);
            val = LCD.LEDfeny.ToString();
            UC.Writekey("UCR200", "BackgroundBrightness", val);
            val = LCD.Tizedes.ToString();
            UC.Writekey("UCR200", "NumberOfDecimalPlace", val);
            val = LCD.RFCH.ToString();
            UC.Writekey("UCR200", "RFChannel", val);
            val = LCD.Region.ToString();
            UC.Writekey("UCR200", "Region", val);
            val = LCD.MPGFilter.ToString();
            UC.Writekey("UCR200", "Filter", val);
            val = LCD.MPGSpeedMultiplier.ToString();
            UC.Writekey("UCR200", "SpeedMultiplier", val);
        }
    }
}
