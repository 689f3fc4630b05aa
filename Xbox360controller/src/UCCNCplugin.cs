/*
 * Polls the first gamepad through OpenTK each time the host calls Loop_event and turns its state
 * into sixteen on/off inputs: twelve buttons and four stick directions. Each input's state is
 * compared with the previous poll, and a press or release edge calls the host with the matching
 * code from Callcodesdown or Callcodesup. Changes to the plugin form (LED colours and the
 * connection label) go through myform.Invoke, so they run on the form's UI thread rather than the
 * polling thread. Init_event must run before the other events, because it stores the host entry,
 * loads the function list and creates the form the loop reads.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Globalization;

namespace Plugins
{
    public class UCCNCplugin
    {
        /// <summary>
        /// Fixes the length of every per-input array: indexes 0 to 11 are Button0 to Button11, and
        /// 12 to 15 are stick directions.
        /// </summary>
        private static int buttonnumbers = 16;        
        /// <summary>
        /// Host function list loaded in Init_event; Grabfunction shows it for picking codes.
        /// </summary>
        public List<Plugininterface.Entry.Functionproperties> buttonsdetails;
        public Plugininterface.Entry UC;
        public PluginForm myform;
        /// <summary>
        /// Current state of each input from the latest connected poll.
        /// </summary>
        private bool[] Buttonsstaticstates = new bool[buttonnumbers];
        /// <summary>
        /// State from the previous poll, compared with the current state to find edges.
        /// </summary>
        private bool[] Buttonsprevstaticstates = new bool[buttonnumbers];
        private int[] Buttonspressedge = new int[buttonnumbers];
        private int[] Buttonsreleaseedge = new int[buttonnumbers];
        /// <summary>
        /// Index i holds the code sent to UC.Callbutton when input i goes down; Callcodesup holds
        /// the code for release. Both start as 0.
        /// </summary>
        public int[] Callcodesdown = new int[buttonnumbers];
        public int[] Callcodesup = new int[buttonnumbers];
        /// <summary>
        /// Makes the first connected poll copy its states into the previous states, so inputs
        /// already held at that moment raise no press edge.
        /// </summary>
        private bool firstrun = true;
        public bool loopstop = false;
        /// <summary>
        /// Set on entry to Loop_event and cleared after the poll when myform is not null.
        /// </summary>
        public bool loopworking = false;
        private Color oncolor = Color.GreenYellow;
        private Color offcolor = Color.Black;

        /// <summary>
        /// Used with Control.Invoke so the form updates run on the thread that owns the form.
        /// </summary>
        public delegate void LEDsupdatedelegate();
        public delegate void LabelupdateOFFdelegate();
        public delegate void LabelupdateONdelegate();

        /// <summary>
        /// Culture-dependent formatting and parsing on the constructing thread follow en-US.
        /// </summary>
        public UCCNCplugin()
        {            
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US", false);
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US", false);
        }

        /// <summary>
        /// Stores the host entry used for Callbutton, loads the function list and creates the form;
        /// the other events assume this has run.
        /// </summary>
        public void Init_event(Plugininterface.Entry UC)
        {
            this.UC = UC;
            buttonsdetails = UC.Getbuttonsdescriptions();
            myform = new PluginForm(this);
            loopstop = false;
        }

        public Plugininterface.Entry.Pluginproperties Getproperties_event(Plugininterface.Entry.Pluginproperties Properties)
        {
            Properties.author = "Sample Motion Ltd.";
            Properties.pluginname = "Xbox360 controller";
            Properties.pluginversion = "1.0003";
            return Properties;
        }

        /// <summary>
        /// The culture is set again because this call may come on a different thread. A disposed
        /// form cannot be shown again, so a new one is created first.
        /// </summary>
        public void Startup_event()
        {
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US", false);
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US", false);
            if (myform.IsDisposed)
            {
                myform = new PluginForm(this);
            }
            loopstop = false;
            myform.Show();
        }

        /// <summary>
        /// Same recreation as Startup_event, and also raises the form above other windows.
        /// </summary>
        public void Showup_event()
        {
            if (myform.IsDisposed)
            {
                myform = new PluginForm(this);
            }
            loopstop = false;
            myform.Show();
            myform.BringToFront();
        }

        /// <summary>
        /// Any exception from closing the form is ignored during shutdown.
        /// </summary>
        public void Shutdown_event()
        {
            try
            {
                myform.Close();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// One poll per host call; every exception inside the poll is swallowed, so a bad poll
        /// never stops later calls.
        /// </summary>
        public void Loop_event()
        {
            loopworking = true;
            if(myform != null)
            {            
                try
                {
                    // Reads joystick slot 0 only.
                    var gamepad = OpenTK.Input.Joystick.GetState(0);
                    if (gamepad.IsConnected == true)
                    {
                        Buttonsstaticstates[0] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button0);
                        Buttonsstaticstates[1] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button1);
                        Buttonsstaticstates[2] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button2);
                        Buttonsstaticstates[3] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button3);
                        Buttonsstaticstates[4] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button4);
                        Buttonsstaticstates[5] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button5);
                        Buttonsstaticstates[6] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button6);
                        Buttonsstaticstates[7] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button7);
                        Buttonsstaticstates[8] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button8);
                        Buttonsstaticstates[9] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button9);
                        Buttonsstaticstates[10] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button10);
                        Buttonsstaticstates[11] = gamepad.IsButtonDown(OpenTK.Input.JoystickButton.Button11);

                        // Axes run from -1 to 1, and each direction is on only beyond 0.5. For
                        // example, X = -0.8 sets index 12, and X = 0.3 sets neither 12 nor 13,
                        // which leaves a dead band around the centre.
                        float X = gamepad.GetAxis(OpenTK.Input.JoystickAxis.Axis0);
                        float Y = gamepad.GetAxis(OpenTK.Input.JoystickAxis.Axis1);
                        if(X < -0.5)
                        {
                            Buttonsstaticstates[12] = true;
                        }
                        else
                        {
                            Buttonsstaticstates[12] = false;
                        }

                        if (X > 0.5)
                        {
                            Buttonsstaticstates[13] = true;
                        }
                        else
                        {
                            Buttonsstaticstates[13] = false;
                        }

                        if (Y < -0.5)
                        {
                            Buttonsstaticstates[14] = true;
                        }
                        else
                        {
                            Buttonsstaticstates[14] = false;
                        }

                        if (Y > 0.5)
                        {
                            Buttonsstaticstates[15] = true;
                        }
                        else
                        {
                            Buttonsstaticstates[15] = false;
                        }
                        if (firstrun)
                        {
                            for (int i = 0; i < Buttonsstaticstates.Length; i++)
                            {
                                Buttonsprevstaticstates[i] = Buttonsstaticstates[i];
                            }
                            firstrun = false;
                        }

                        try
                        {
                            // Updates the LEDs before the edge pass; a failed Invoke is ignored so
                            // that button calls still happen.
                            myform.Invoke(new LEDsupdatedelegate(LEDsupdate));
                        }
                        catch (Exception)
                        {
                        }
                        // Previous false and now true gives a press edge, previous true and now
                        // false gives a release edge, and a held or idle input gives neither.
                        // Copying the current state afterwards makes each edge fire on one poll
                        // only.
                        for (int i = 0; i < Buttonsstaticstates.Length; i++)
                        {
                            if (Buttonsstaticstates[i] == true && Buttonsprevstaticstates[i] == false)
                            {
                                Buttonspressedge[i] = 1;
                            }
                            else
                            {
                                Buttonspressedge[i] = 0;
                            }
                            if (Buttonsstaticstates[i] == false && Buttonsprevstaticstates[i] == true)
                            {
                                Buttonsreleaseedge[i] = 1;
                            }
                            else
                            {
                                Buttonsreleaseedge[i] = 0;
                            }
                            Buttonsprevstaticstates[i] = Buttonsstaticstates[i];
                        }
                        try
                        {

                            // The try around each input means one failing host call does not block
                            // the rest.
                            for (int i = 0; i < buttonnumbers; i++)
                            {
                                try
                                {
                                    if (Buttonspressedge[i] == 1)
                                    {
                                        UC.Callbutton(Callcodesdown[i]);
                                    }
                                    if (Buttonsreleaseedge[i] == 1)
                                    {
                                        UC.Callbutton(Callcodesup[i]);
                                    }
                                }
                                catch (Exception) { }
                            }
                        }
                        catch (Exception){ }
                        myform.Invoke(new LabelupdateONdelegate(LabelupdateON));
                    }
                    else
                    {
                        // When no gamepad is connected, only the label changes; the stored states
                        // stay as they were, so edges resume from them on reconnect.
                        myform.Invoke(new LabelupdateOFFdelegate(LabelupdateOFF));
                    }
                    
                }
                catch (Exception)
                {
                }
                loopworking = false;
            }
        }

        /// <summary>
        /// Runs on the UI thread through Invoke; the null and disposed checks skip a form that has
        /// been closed meanwhile.
        /// </summary>
        private void LabelupdateOFF()
        {
            try
            {
                if (myform != null)
                {
                    if (!myform.IsDisposed)
                    {
                        myform.lblConnection.ForeColor = Color.Red;
                        myform.lblConnection.Text = "Gamepad is not connected";
                    }
                }
            }
            catch (Exception) { }
        }
        
        private void LabelupdateON()
        {
            try
            {
                if (myform != null)
                {
                    if (!myform.IsDisposed)
                    {
                        myform.lblConnection.ForeColor = Color.Green;
                        myform.lblConnection.Text = "Gamepad is connected";
                    }
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Maps input i to LEDi, green-yellow when on and black when off, using the states from the
        /// current poll.
        /// </summary>
        private void LEDsupdate()
        {            
            if (!((myform == null) || (myform.IsDisposed)))
            {
                if(Buttonsstaticstates[0] == true)
                {
                    myform.LED0.BackColor = oncolor;
                }
                else
                {
                    myform.LED0.BackColor = offcolor;
                }

                if (Buttonsstaticstates[1] == true)
                {
                    myform.LED1.BackColor = oncolor;
                }
                else
                {
                    myform.LED1.BackColor = offcolor;
                }

                if (Buttonsstaticstates[2] == true)
                {
                    myform.LED2.BackColor = oncolor;
                }
                else
                {
                    myform.LED2.BackColor = offcolor;
                }

                if (Buttonsstaticstates[3] == true)
                {
                    myform.LED3.BackColor = oncolor;
                }
                else
                {
                    myform.LED3.BackColor = offcolor;
                }

                if (Buttonsstaticstates[4] == true)
                {
                    myform.LED4.BackColor = oncolor;
                }
                else
                {
                    myform.LED4.BackColor = offcolor;
                }

                if (Buttonsstaticstates[5] == true)
                {
                    myform.LED5.BackColor = oncolor;
                }
                else
                {
                    myform.LED5.BackColor = offcolor;
                }

                if (Buttonsstaticstates[6] == true)
                {
                    myform.LED6.BackColor = oncolor;
                }
                else
                {
                    myform.LED6.BackColor = offcolor;
                }

                if (Buttonsstaticstates[7] == true)
                {
                    myform.LED7.BackColor = oncolor;
                }
                else
                {
                    myform.LED7.BackColor = offcolor;
                }

                if (Buttonsstaticstates[8] == true)
                {
                    myform.LED8.BackColor = oncolor;
                }
                else
                {
                    myform.LED8.BackColor = offcolor;
                }

                if (Buttonsstaticstates[9] == true)
                {
                    myform.LED9.BackColor = oncolor;
                }
                else
                {
                    myform.LED9.BackColor = offcolor;
                }

                if (Buttonsstaticstates[10] == true)
                {
                    myform.LED10.BackColor = oncolor;
                }
                else
                {
                    myform.LED10.BackColor = offcolor;
                }

                if (Buttonsstaticstates[11] == true)
                {
                    myform.LED11.BackColor = oncolor;
                }
                else
                {
                    myform.LED11.BackColor = offcolor;
                }

                if (Buttonsstaticstates[12] == true)
                {
                    myform.LED12.BackColor = oncolor;
                }
                else
                {
                    myform.LED12.BackColor = offcolor;
                }

                if (Buttonsstaticstates[13] == true)
                {
                    myform.LED13.BackColor = oncolor;
                }
                else
                {
                    myform.LED13.BackColor = offcolor;
                }

                if (Buttonsstaticstates[14] == true)
                {
                    myform.LED14.BackColor = oncolor;
                }
                else
                {
                    myform.LED14.BackColor = offcolor;
                }

                if (Buttonsstaticstates[15] == true)
                {
                    myform.LED15.BackColor = oncolor;
                }
                else
                {
                    myform.LED15.BackColor = offcolor;
                }
            }
        }

        /// <summary>
        /// Host notification that this plugin does not act on.
        /// </summary>
        public void Buttonpress_event(int buttonnumber, bool onscreen)
        {
        }

        public void Cyclethreadstart_event()
        {
        }
        
        public void Cyclethreadfinish_event()
        {            
        }
    }
}
