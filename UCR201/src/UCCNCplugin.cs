/*
 * Connects the UCR201 plugin to its host. The host calls Init_event to bind the Entry, build the
 * DisplayData (LCD) and PluginForm, and load settings. It then calls Loop_event repeatedly, which
 * runs Loop_in_main on the form's UI thread to step a small connection state machine and refresh
 * the form. Settings live in the host key store under the "UCR201" section: LoadParam reads and
 * clamps them into LCD and MPGmodeLoad, and SaveParam writes them back at shutdown.
 * Buttonpress_event resets LCD's MPG counters and picks the jog axis from host button codes; every
 * handler shares LCD and myform, so Init_event must run first.
 */
using Plugininterface;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace Plugins
{
    public class UCCNCplugin
    {
        /// <summary>
        /// Host entry stored by Init_event; used for key storage, Callbutton, Getcheckboxstate and
        /// GetMaxLED.
        /// </summary>
        public Plugininterface.Entry UC;
        public DisplayData LCD;
        public PluginForm myform;
        /// <summary>
        /// True only while the body of Loop_in_main is running past the loopstop check.
        /// </summary>
        public bool loopworking;
        public int Hiba;
        /// <summary>
        /// Started on each loop entry and stopped after the state step and form refresh complete.
        /// </summary>
        private Stopwatch sw = new Stopwatch();
        /// <summary>
        /// Makes the first executed loop reset USBState and OpenCounter to 0 before the state
        /// machine runs.
        /// </summary>
        private bool firstrun = true;
        /// <summary>
        /// Stored MPG mode, 0 to 2; copied to the form in Init_event and read back from the form in
        /// SaveParam.
        /// </summary>
        public byte MPGmodeLoad;
        /// <summary>
        /// Starts true, so Loop_in_main returns at once until Init_event or a show handler clears
        /// it.
        /// </summary>
        public bool loopstop = true;
        public bool fr = true;
        /// <summary>
        /// Reported to the host as the plugin version by Getproperties_event.
        /// </summary>
        public string Ver = "1.8 beta";

        public UCCNCplugin()
        {
            // Fixes the culture on the constructing thread to en-US, so number text such as the
            // speed multiplier is parsed and written as "0.5", not "0,5", on that thread.
            Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("en-US", false);
            Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US", false);
        }

        public void Init_event(Entry UC)
        {
            this.UC = UC;
            LCD = new DisplayData();
            // LCD must exist before this call because LoadParam writes its fields; the form is
            // built afterwards with the loaded values in place.
            LoadParam();
            myform = new PluginForm(this);

            // Replays the saved MPG mode to the host: 1 sends button code 226, 2 sends 228, and 0
            // sends nothing.
            if (MPGmodeLoad == 1)
            {
                UC.Callbutton(226);
            }
            else if (MPGmodeLoad == 2)
            {
                UC.Callbutton(228);
            }

            myform.MPGmode = MPGmodeLoad;
            LCD.InitializeComponent(this);
            // Only now may the loop run; PLoad asks state 1 of the loop to push display settings
            // once.
            loopstop = false;
            LCD.PLoad = true;
        }

        public Entry.Pluginproperties Getproperties_event(Entry.Pluginproperties Properties)
        {
            // Fills the host's property record with author, name and Ver, then returns the same
            // record.
            Properties.author = "ValbeFen Kft.";
            Properties.pluginname = "UCR201 Plugin";
            Properties.pluginversion = Ver;
            return Properties;
        }

        public void Configure_event()
        {
            Showup_event();
        }

        public void Startup_event()
        {
            // A closed form is disposed and cannot be shown again, so a fresh one is built.
            if (myform.IsDisposed)
            {
                myform = new PluginForm(this);
            }

            // Pauses 20 ms before the form is shown.
            Thread.Sleep(20);

            loopstop = false;
            
            myform.Show();
            loopstop = false;
        }

        public void Showup_event()
        {
            if (myform.IsDisposed)
            {
                myform = new PluginForm(this);
            }

            loopstop = false;
            
            myform.Show();

            if (!myform.Visible)
            {
                myform.Visible = true;
            }

            myform.BringToFront();
            // Requests that the display settings be sent again on the next loop in state 1.
            LCD.PLoad = true;
        }

        public void Shutdown_event()
        {
            // Runs before the form closes because SaveParam reads myform.MPGmode; any exception
            // from Closeform is swallowed so shutdown continues.
            SaveParam();
            try
            {
                myform.Closeform();
            }
            catch (Exception)
            {
            }
        }

        public void Loop_event()
        {
            if (myform != null && !myform.IsDisposed)
            {
                // Invoke is synchronous: the host's calling thread waits until Loop_in_main
                // finishes on the form's UI thread. Nothing runs when the form is missing or
                // disposed.
                myform.Invoke((MethodInvoker)delegate
                {
                    Loop_in_main();
                });
            }
        }

        public void Loop_in_main()
        {
            // This raises the priority of the UI thread that runs the loop, not the host's thread.
            Thread.CurrentThread.Priority = ThreadPriority.Highest;
            
            sw.Start();

            if (loopstop) return;

            loopworking = true;

            if (myform != null && !myform.IsDisposed)
            {
                        try
                        {
                                if (firstrun)
                                {
                                    firstrun = false;
                                    LCD.USBState = 0;
                                    LCD.OpenCounter = 0;
                                }
                                
                                // State 0 counts loop calls. At 10 it sends display settings, and
                                // at 12 it opens the device; a nonzero result closes it and
                                // restarts the count. From 14 on, a true GetDisplayStatus restarts
                                // state 0, and false moves to state 1. A good open therefore
                                // reaches state 1 after 14 calls, while a failing open repeats
                                // every 12 calls.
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
                                            int openstate = myform.UCR201Open();

                                            if (openstate != 0)
                                            {
                                                myform.UCR201Close();

                                                LCD.USBState = 0;
                                                LCD.OpenCounter = 0;
                                            }
                                        }
                                        else if (LCD.OpenCounter >= 14)
                                        {
                                            if (LCD.GetDisplayStatus())
                                            {
                                                LCD.USBState = 0;
                                                LCD.OpenCounter = 0;
                                            }
                                            else
                                            {
                                                LCD.USBState = 1;
                                                LCD.OpenCounter = 0;
                                            }
                                        }
                                        break;
                                    case 1:
                                            // In state 1 the settings are resent once per PLoad
                                            // request, and a true status drops back to state 0 to
                                            // reopen.
                                            if (LCD.PLoad)
                                            {
                                                LCD.DisplaySetting();
                                                LCD.PLoad = false;
                                            }

                                            if (LCD.GetDisplayStatus())
                                            {
                                                LCD.USBState = 0;
                                                LCD.OpenCounter = 0;
                                            }
                                        break;
                                    // States 2 and 3 do nothing.
                                    case 2:
                                        break;
                                    case 3:
                                        break;
                                }

                                // The form refreshes after each state step, whatever the state.
                                if (myform != null && !myform.IsDisposed)
                                {
                                    myform.PluginformUpdate();
                                }

                                // An exception anywhere above skips this and the form refresh; the
                                // empty catch lets loopworking still be cleared below.
                                sw.Stop();
                           }
                        catch (Exception)
                        {
                        }
                }

            loopworking = false;
        }

        public void Buttonpress_event(int buttonnumber, bool onscreen)
        {
            // These button codes give a KeyTime of 3 and clear the accumulated MPG count.
            if (buttonnumber == 226 || buttonnumber == 227 || buttonnumber == 228 ||  
                buttonnumber == 220 || buttonnumber == 221 || buttonnumber == 222 || buttonnumber == 223 ||
                buttonnumber == 224 || buttonnumber == 225 || buttonnumber == 159 || buttonnumber == 160 ||
                buttonnumber == 167 || buttonnumber == 168)
            {
                LCD.KeyTime = 3;
                LCD.MPGsumma = 0;
            }

            // Codes 100 to 105 clear only the accumulated MPG count and leave KeyTime unchanged.
            if (buttonnumber == 100 || buttonnumber == 101 || buttonnumber == 102 || buttonnumber == 103 || buttonnumber == 104 || buttonnumber == 105)
            {
                LCD.MPGsumma = 0;
            }

            // Codes 220 to 225 select jog axes 0 to 5, but only when the matching host checkbox,
            // numbered 1 plus 9 per axis (1, 10, 19, 28, 37, 46), is set. For example, 222 with
            // checkbox 19 set selects axis 2.
            if (buttonnumber == 220 && UC.Getcheckboxstate(true, 1))
            {
                LCD.EncJogAxis = 0;
            }

            if (buttonnumber == 221 && UC.Getcheckboxstate(true, 10))
            {
                LCD.EncJogAxis = 1;
            }

            if (buttonnumber == 222 && UC.Getcheckboxstate(true, 19))
            {
                LCD.EncJogAxis = 2;
            }

            if (buttonnumber == 223 && UC.Getcheckboxstate(true, 28))
            {
                LCD.EncJogAxis = 3;
            }

            if (buttonnumber == 224 && UC.Getcheckboxstate(true, 37))
            {
                LCD.EncJogAxis = 4;
            }

            if (buttonnumber == 225 && UC.Getcheckboxstate(true, 46))
            {
                LCD.EncJogAxis = 5;
            }
        }

        public void LoadParam()
        {
            // Each key is read as text with a default used when absent. Convert throws on
            // malformed text, which stops the loads that follow it.
            string tmp;

            /*WAOT mód beállítása*/
            tmp = UC.Readkey("UCR201", "WAOT", "false");
            LCD.WAOT = Convert.ToBoolean(tmp);

            /** LCD **/

            /* Képernyő kikapcsolása*/
            tmp = UC.Readkey("UCR201", "PowerTime", "1");
            LCD.LCDido = Convert.ToInt32(tmp);

            /* Háttérvilágítás erség */
            tmp = UC.Readkey("UCR201", "BackgroundBrightness", "10");
            LCD.LEDfeny = Convert.ToInt32(tmp);

            /* Tizedesjegyek száma */
            tmp = UC.Readkey("UCR201", "NumberOfDecimalPlace", "2");
            LCD.Tizedes = Convert.ToInt32(tmp);
            
            /** RF **/
            /* RF csatorna */
            tmp = UC.Readkey("UCR201", "RFChannel", "0");
            LCD.RFCH = Convert.ToInt32(tmp);

            /* RF munkavégzési régió */
            tmp = UC.Readkey("UCR201", "Region", "0");
            LCD.Region = Convert.ToInt32(tmp);
            
            /** MPG **/
            /* MPG filter */
            tmp = UC.Readkey("UCR201", "Filter", "5");
            LCD.MPGFilter = Convert.ToInt32(tmp);

            /* MPG Speed Multiplier */
            tmp = UC.Readkey("UCR201", "SpeedMultiplier", "20");
            LCD.MPGSpeedMultiplier = Convert.ToDouble(tmp);

            /** Safety Button **/
            tmp = UC.Readkey("UCR201", "SafetyButtonMode", "0");
            LCD.SafetyButtonMode = Convert.ToInt32(tmp);

            tmp = UC.Readkey("UCR201", "SafetyButtonAction", "0");
            LCD.SafetyButtonAction = Convert.ToInt32(tmp);

            tmp = UC.Readkey("UCR201", "SafetyButtonLED", "-1");
            LCD.SafetyButtonLED = Convert.ToInt32(tmp);


            /** Function Button **/
            tmp = UC.Readkey("UCR201", "F1Macro", "0");
            LCD.F1Macro = Convert.ToInt32(tmp);

            tmp = UC.Readkey("UCR201", "F2Macro", "0");
            LCD.F2Macro = Convert.ToInt32(tmp);

            tmp = UC.Readkey("UCR201", "F3Macro", "0");
            LCD.F3Macro = Convert.ToInt32(tmp);

            tmp = UC.Readkey("UCR201", "F4Macro", "0");
            LCD.F4Macro = Convert.ToInt32(tmp);

            tmp = UC.Readkey("UCR201", "F5Macro", "0");
            LCD.F5Macro = Convert.ToInt32(tmp);

            /** Stop Rewind **/
            tmp = UC.Readkey("UCR201", "EnableStopRewind", "false");
            LCD.EnableStopRewind = Convert.ToBoolean(tmp);

            /** Probe jack **/
            tmp = UC.Readkey("UCR201", "ProbeButtonMode", "0");
            LCD.ProbeButtonMode = Convert.ToInt32(tmp);

            /** Axis button mode **/
            tmp = UC.Readkey("UCR201", "AxisButtonMode", "0");
            LCD.AxisButtonMode = Convert.ToInt32(tmp);


            /** MPG button mode **/
            tmp = UC.Readkey("UCR201", "MPGButtonMode", "0");
            LCD.MPGButtonMode = Convert.ToInt32(tmp);


            /** Range Check **/

            if (LCD.AxisButtonMode < 0) LCD.AxisButtonMode = 0;
            if (LCD.AxisButtonMode > 1) LCD.AxisButtonMode = 1;

            if (LCD.MPGButtonMode < 0) LCD.MPGButtonMode = 0;
            if (LCD.MPGButtonMode > 2) LCD.MPGButtonMode = 2;

            if (LCD.LCDido < 0) LCD.LCDido = 0;
            if (LCD.LCDido > 23) LCD.LCDido = 23;

            if (LCD.LEDfeny < 0) LCD.LEDfeny = 0;
            if (LCD.LEDfeny > 10) LCD.LEDfeny = 10;


            if (LCD.Tizedes < 0) LCD.Tizedes = 0;
            if (LCD.Tizedes > 4) LCD.Tizedes = 4;

            if (LCD.RFCH < 0) LCD.RFCH = 0;
            if (LCD.RFCH > 7) LCD.RFCH = 7;

            if (LCD.Region < 0) LCD.Region = 0;
            if (LCD.Region > 1) LCD.Region = 1;


            if (LCD.MPGFilter < 0) LCD.MPGFilter = 0;
            if (LCD.MPGFilter > 25) LCD.MPGFilter = 25;

            // The multiplier is kept between 0.001 and 10000, so a stored 0 becomes 0.001.
            if (LCD.MPGSpeedMultiplier < 0.001) LCD.MPGSpeedMultiplier = 0.001;
            if (LCD.MPGSpeedMultiplier > 10000) LCD.MPGSpeedMultiplier = 10000;

            if (LCD.SafetyButtonAction > 2) LCD.SafetyButtonAction = 2;
            if (LCD.SafetyButtonAction < 0) LCD.SafetyButtonAction = 0;

            if (LCD.SafetyButtonMode > 3) LCD.SafetyButtonMode = 3;
            if (LCD.SafetyButtonMode < 0) LCD.SafetyButtonMode = 0;

            // An LED number below 0 or above the host's GetMaxLED falls to -1 rather than to a
            // bound.
            if (LCD.SafetyButtonLED < 0) LCD.SafetyButtonLED = -1;
            if (LCD.SafetyButtonLED > UC.GetMaxLED()) LCD.SafetyButtonLED = -1;


            // Macro numbers only get a lower bound of 0; large values pass through.
            if (LCD.F1Macro < 0) LCD.F1Macro = 0;
            if (LCD.F2Macro < 0) LCD.F2Macro = 0;
            if (LCD.F3Macro < 0) LCD.F3Macro = 0;
            if (LCD.F4Macro < 0) LCD.F4Macro = 0;
            if (LCD.F5Macro < 0) LCD.F5Macro = 0;

            /* UCCNC MPG mode állapot */
            tmp = UC.Readkey("UCR201", "MPGmode", "0");
            // Convert.ToByte throws for negative text or text above 255; values 3 to 255 fall back
            // to 0.
            MPGmodeLoad = Convert.ToByte(tmp);
            if (MPGmodeLoad < 0 || MPGmodeLoad > 2) MPGmodeLoad = 0;

        }
        /*********************************************************************************/
        /*                                PARAM KIIRAS                                   */
        /*********************************************************************************/

        public void SaveParam()
        {
            // Values are written as ToString text, so bools become "True" or "False", which
            // Convert.ToBoolean reads back in LoadParam.
            string tmp;

            tmp = LCD.WAOT.ToString();
            UC.Writekey("UCR201", "WAOT", tmp);

            //LCD//
            tmp = LCD.LCDido.ToString();
            UC.Writekey("UCR201", "PowerTime", tmp);

            tmp = LCD.LEDfeny.ToString();
            UC.Writekey("UCR201", "BackgroundBrightness", tmp);

            tmp = LCD.Tizedes.ToString();
            UC.Writekey("UCR201", "NumberOfDecimalPlace", tmp);

            //RF//
            tmp = LCD.RFCH.ToString();
            UC.Writekey("UCR201", "RFChannel", tmp);

            tmp = LCD.Region.ToString();
            UC.Writekey("UCR201", "Region", tmp);

            //MPG//
            tmp = LCD.MPGFilter.ToString();
            UC.Writekey("UCR201", "Filter", tmp);

            tmp = LCD.MPGSpeedMultiplier.ToString();
            UC.Writekey("UCR201", "SpeedMultiplier", tmp);

            //Safety Button//
            tmp = LCD.SafetyButtonAction.ToString();
            UC.Writekey("UCR201", "SafetyButtonAction", tmp);

            tmp = LCD.SafetyButtonMode.ToString();
            UC.Writekey("UCR201", "SafetyButtonMode", tmp);

            //Function Button//
            tmp = LCD.F1Macro.ToString();
            UC.Writekey("UCR201", "F1Macro", tmp);

            tmp = LCD.F2Macro.ToString();
            UC.Writekey("UCR201", "F2Macro", tmp);

            tmp = LCD.F3Macro.ToString();
            UC.Writekey("UCR201", "F3Macro", tmp);

            tmp = LCD.F4Macro.ToString();
            UC.Writekey("UCR201", "F4Macro", tmp);

            tmp = LCD.F5Macro.ToString();
            UC.Writekey("UCR201", "F5Macro", tmp);

            tmp = LCD.SafetyButtonLED.ToString();
            UC.Writekey("UCR201", "SafetyButtonLED", tmp);

            /* MPG mode status */
            MPGmodeLoad = myform.MPGmode;
            tmp = MPGmodeLoad.ToString();
            UC.Writekey("UCR201", "MPGmode", tmp);

            /* STOP Rewind */
            tmp = LCD.EnableStopRewind.ToString();
            UC.Writekey("UCR201", "EnableStopRewind", tmp);

            /* Probe jack */
            tmp = LCD.ProbeButtonMode.ToString();
            UC.Writekey("UCR201", "ProbeButtonMode", tmp);

            /* Axis button mode */
            tmp = LCD.AxisButtonMode.ToString();
            UC.Writekey("UCR201", "AxisButtonMode", tmp);

            /* MPG button mode */
            tmp = LCD.MPGButtonMode.ToString();
            UC.Writekey("UCR201", "MPGButtonMode", tmp);

        }
    }
}
