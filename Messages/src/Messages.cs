/*
 * Implements a plug-in for the UCCNC host that shows modal message dialogs on request and lets
 * machine buttons answer them. String messages of the form "Function:params" come in through
 * Informplugin_event and go to PluginMessage, which answers built-in queries itself. Everything
 * else goes to PluginMessageEvent, which reads the prefix flags and opens a MsgForm through
 * CallMessage, returning the DialogResult. While a dialog is open, msgFormState holds its button
 * set, so ButtonPressedEvent can map configured button numbers to dialog buttons and LoopEvent can
 * cancel the dialog on a reset edge. Init_event must run first: it stores UC, checks the host
 * version and reads the language and button numbers from the settings.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Plugins
{
    #region >>> class UCCNCplugin <<<
    /// <summary>
    /// The public *_event methods are the entry points the host calls. Those that do work wrap it
    /// in try/catch, so exceptions end up in the debug output rather than reaching the host.
    /// </summary>
    public class UCCNCplugin
    {
        #region >>> Semmi változtatása itt! <<<
        /// <summary>
        /// Compared with the number parsed from field 902 in CheckUCCNCVersion. A lower host
        /// version leaves PluginEnabled false, which turns off nearly every feature.
        /// </summary>
        private const double MinimumVersion = 1.2114;
        internal const bool _beta = false;
        internal const string _author = "Laszlo Minta";
        internal const string _pluginname = "Messages";
        internal const string _debugname = "Messages";
        internal const bool AS3 = true;
        internal const bool AS3Jog = false;


        /// <summary>
        /// The single line-break form that CrLf converts all debug text to before SplitLines and
        /// WriteLines cut it into lines.
        /// </summary>
        internal const string csCrLf = "\r\n";
        /// <summary>
        /// Set by Init_event before InitEvent runs. Every host call goes through this reference, so
        /// a call made before Init_event would throw a NullReferenceException.
        /// </summary>
        internal Plugininterface.Entry UC;
        /// <summary>
        /// While true, Loop_event returns at once and does nothing.
        /// </summary>
        internal bool loopstop;
        /// <summary>
        /// Re-entry guard for Loop_event: a call that arrives while an earlier one is still running
        /// returns without doing anything.
        /// </summary>
        internal bool loopworking = false;

        /// <summary>
        /// Written by CheckIsMoving on a worker thread and read by IsMoving only after that thread
        /// has ended.
        /// </summary>
        private bool IsMovingFlag = false;

        /// <summary>
        /// Switched by the DEBUG:ON and DEBUG:OFF messages. It gates console output in DebugInfo
        /// and the DebugCode* methods, while DebugTry writes to the console either way.
        /// </summary>
        internal bool _debug = false;
        /// <summary>
        /// Gates every AppendAllText to _debugfile in the debug methods.
        /// </summary>
        private bool _debugtofile = false;


        #endregion // >>> Semmi változtatása itt! <<<

        /// <summary>
        /// Cleared by FirstLoop only once the plug-in is enabled, so while it is disabled FirstLoop
        /// runs on every loop.
        /// </summary>
        private bool firstrun = true;
        /// <summary>
        /// Filled by SetPluginStrings from the assembly version and reported by Getproperties_event
        /// and GETVERSION.
        /// </summary>
        internal string _verstr = "0.0";

        private string _debugfile = "";
        /// <summary>
        /// Every line that passes through SplitLines lands here with a timestamp and counter.
        /// GETBUGREPORT returns this list object itself, not a copy.
        /// </summary>
        private List<string> _internal_log = new List<string>();
        /// <summary>
        /// atilCnt and atilLastDTStr number the log lines that share one timestamp string, so their
        /// order stays visible.
        /// </summary>
        private int atilCnt = 0;
        private string atilLastDTStr = "";


        // === Messages ===

        internal bool PluginEnabled = false;
        /// <summary>
        /// The dialog most recently created by CallMessage. ButtonPressedEvent and LoopEvent touch
        /// it only while msgFormState is not -1.
        /// </summary>
        internal MsgForm msgForm = null;

        /// <summary>
        /// -1 means no dialog is open; otherwise it holds the int value of the shown
        /// MessageBoxButtons. -1 is needed because MessageBoxButtons.OK is 0.
        /// </summary>
        internal int msgFormState = -1;
        /// <summary>
        /// Set by a '*' prefix so a reset edge cancels the dialog. It is cleared again after every
        /// message.
        /// </summary>
        private bool closeOnReset = false;

        /// <summary>
        /// Set by the '!' or '#' prefix and put back to Info after every message, so the type
        /// applies to one dialog only.
        /// </summary>
        private MsgForm.MessageType msgFormType = MsgForm.MessageType.Info;

        /// <summary>
        /// Captions for the dialog buttons, filled by SetLanguage. The '&amp;' marks the keyboard
        /// mnemonic in Windows Forms.
        /// </summary>
        internal struct ButtonText
        {
            public string Language;
            public string OK;
            public string Cancel;
            public string Yes;
            public string No;
        }

        /// <summary>
        /// A struct held in a field, so SetLanguage's assignments to BtnText members change this
        /// field in place.
        /// </summary>
        internal ButtonText BtnText = new ButtonText();

        /// <summary>
        /// Host button numbers that click the matching dialog button while a dialog of that type is
        /// open. Settings in InitEvent and BUTTONNUMBER messages overwrite these starting values.
        /// </summary>
        private int OK_OK = 782;
        private int OKCancel_OK = -1;
        private int OKCancel_Cancel = -1;
        private int YesNo_Yes = -1;
        private int YesNo_No = -1;
        private int YesNoCancel_Yes = -1;
        private int YesNoCancel_No = -1;
        private int YesNoCancel_Cancel = -1;

        /// <summary>
        /// The LED 25 state from the previous loop, kept so LoopEvent reacts only to a
        /// false-to-true change.
        /// </summary>
        private bool lastReset = false;

        /// <summary>
        /// SetPluginStrings runs outside the try, so an exception there reaches the host, while one
        /// in Constructor is only logged.
        /// </summary>
        public UCCNCplugin()
        {
            SetPluginStrings();
            try
            {
                Constructor();
            }
            catch (Exception ex)
            {
                DebugTry(ex.Message);
                DebugTry(ex.StackTrace);
            }
        }

        private void SetPluginStrings()
        {
            _verstr = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
            while (_verstr.Length > 1 && _verstr.Substring(_verstr.Length - 2, 2) == ".0")
            {
                _verstr = _verstr.Substring(0, _verstr.Length - 2);
            }
            if (_verstr.IndexOf(".") < 0) _verstr += ".0";
        }

        /// <summary>
        /// UC must be stored before InitEvent, because InitEvent reads settings and fields through
        /// it.
        /// </summary>
        public void Init_event(Plugininterface.Entry UC)
        {
            this.UC = UC;
            try
            {
                InitEvent();
            }
            catch (Exception ex)
            {
                DebugTry(ex.Message);
                DebugTry(ex.StackTrace);
            }
        }

        public Plugininterface.Entry.Pluginproperties Getproperties_event(Plugininterface.Entry.Pluginproperties Properties)
        {
            Properties.author = _author;
            Properties.pluginname = _pluginname;
            Properties.pluginversion = _verstr;
            return Properties;
        }

        public void Configure_event()
        {
        }

        public void Startup_event()
        {
        }

        public void Showup_event()
        {
        }

        public void Shutdown_event()
        {
        }

        /// <summary>
        /// The loopworking flag is set before the work and cleared after it. Exceptions from
        /// LoopEvent are swallowed without any log entry.
        /// </summary>
        public void Loop_event()
        {
            if (loopstop) { return; }
            if (loopworking) { return; }

            loopworking = true;
            if (firstrun)
            {
                FirstLoop();
            }
            try
            {
                LoopEvent();
            }
            catch (Exception) { }
            loopworking = false;
        }

        /// <summary>
        /// Null is answered with true, strings go through the message parser, and any other object
        /// goes to InformPluginNotMessageEvent, which returns null.
        /// </summary>
        public object Informplugin_event(object Message)
        {
            if (Message == null)
            {
                return true;
            }
            if (Message is string)
            {
                return (PluginMessage((string)Message));
            }
            return (InformPluginNotMessageEvent(Message));
        }

        public void Informplugins_event(object Message)
        {
        }

        public void Buttonpress_event(int ButtonNumber, bool OnScreen)
        {
            try
            {
                ButtonPressedEvent(ButtonNumber, OnScreen);
            }
            catch (Exception ex)
            {
                DebugTry(ex.Message);
                DebugTry(ex.StackTrace);
            }
        }

        public void Textfieldclick_event(int LabelNumber, bool IsMainscreen)
        {
        }

        public void Textfieldtexttyped_event(int LabelNumber, bool IsMainscreen, string text)
        {
        }

        public void Cyclethreadstart_event() { }

        public void Cyclethreadfinish_event() { }

        public void Toolpathclick_event(double X, double Y, bool IsTopView)
        {
        }

        public void Macroerrormessage_event(string[] MessageLines)
        {
        }

        public void Imageviewclick_event(MouseEventArgs e, int LabelNumber, bool IsMainscreen)
        {
        }

        public void Fixturechanged_event(int FixtureNumber)
        {
        }

        /// <summary>
        /// Runs UC.IsMoving on a new thread that copies the caller's culture. The caller then spins
        /// in an empty loop until that thread ends, so IsMovingFlag is read only after it has been
        /// written.
        /// </summary>
        internal bool IsMoving()
        {
            System.Threading.Thread thr = new System.Threading.Thread(new System.Threading.ThreadStart(CheckIsMoving));
            thr.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
            thr.Start();
            do { } while (thr.IsAlive);

            return IsMovingFlag;
        }

        private void CheckIsMoving()
        {
            IsMovingFlag = UC.IsMoving();
        }

        internal bool IsMacroStopped()
        {
            return UC.Ismacrostopped();
        }

        internal bool CheckUCCNCVersion()
        {
            double versionval;

            try
            {
                // This assumes field 902 holds a fixed-length 18-character prefix followed by the
                // version number, written with a '.' whatever the culture. A shorter text throws,
                // and the catch below reports it. If the parse fails, versionval is 0, so the
                // plug-in stays disabled.
                string guiVersionString = UC.Getfield(true, 902).Trim().Substring(18);
                // The invariant culture makes '.' the decimal separator. For example, a text of
                // "1.2115" parses to 1.2115, which is not below MinimumVersion, so the method
                // returns true.
                double.TryParse(guiVersionString, System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out versionval);
                if (versionval < MinimumVersion)
                {
                    DebugInfoStat("*** requires UCCNC " + MinimumVersion.ToString() + " or later");
                    DebugInfoStat("*** This version of "+_pluginname+" plugin");
                    return false;
                }
                else
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                DebugTry(ex.Message);
                DebugTry(ex.StackTrace);
                // Besides the debug output, a failure here shows a message box, because a failed
                // check disables the whole plug-in.
                System.Windows.Forms.MessageBox.Show(_pluginname+" - CheckUCCNCVersion: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Writes to the host's status line and then to DebugInfo. The header DebugInfo builds
        /// names DebugInfoStat, not the original caller, because it reads one frame up.
        /// </summary>
        internal void DebugInfoStat(string str)
        {
            UC.AddStatusmessage(str);
            DebugInfo(str);
        }

        /// <summary>
        /// Takes the caller's method name from the stack frame above for the header. SplitLines is
        /// called even when no file is written, so every DebugTry text also reaches _internal_log.
        /// Console output happens whatever _debug is set to.
        /// </summary>
        internal void DebugTry(string str)
        {
            string funkname = new System.Diagnostics.StackFrame(1).GetMethod().Name;
            string header = "<" + _debugname + "> [" + funkname + "] ";

            string wholestr = SplitLines(header, str) + csCrLf;
            if (_debugtofile)
            {
                System.IO.File.AppendAllText(_debugfile, wholestr);
            }
            WriteLines(header, str);
        }

        /// <summary>
        /// Like DebugTry, but the console output depends on _debug. The text still always goes into
        /// _internal_log through SplitLines.
        /// </summary>
        internal void DebugInfo(string str)
        {
            string funkname = new System.Diagnostics.StackFrame(1).GetMethod().Name;
            string header = "<" + _debugname + "> [" + funkname + "] ";

            string wholestr = SplitLines(header, str) + csCrLf;
            if (_debugtofile)
            {
                System.IO.File.AppendAllText(_debugfile, wholestr);
            }
            if (_debug)
            {
                WriteLines(header, str);
            }
        }

        /// <summary>
        /// Logs two entries, a "CodeSync" heading and the text in single quotes, each split into
        /// lines with the caller's header.
        /// </summary>
        internal void DebugCodeSync(string str)
        {
            string funkname = new System.Diagnostics.StackFrame(1).GetMethod().Name;
            string header = "<" + _debugname + "> [" + funkname + "] ";

            string wholestr = SplitLines(header, "CodeSync") + csCrLf +
            SplitLines(header, "  '" + str + "'") + csCrLf;
            if (_debugtofile)
            {
                System.IO.File.AppendAllText(_debugfile, wholestr);
            }
            if (_debug)
            {
                WriteLines(header, "CodeSync");
                WriteLines(header, "  '" + str + "'");
            }
        }

        /// <summary>
        /// Logs one "CodeListSync" heading and then one quoted entry per list element. An empty
        /// list yields only the heading.
        /// </summary>
        internal void DebugCodeListSync(List<string> codelist)
        {
            string funkname = new System.Diagnostics.StackFrame(1).GetMethod().Name;
            string header = "<" + _debugname + "> [" + funkname + "] ";

            string wholestr = SplitLines(header, "CodeListSync") + csCrLf;
            foreach (string str in codelist)
            {
                wholestr += SplitLines(header, "  '" + str + "'") + csCrLf;
            }
            if (_debugtofile)
            {
                System.IO.File.AppendAllText(_debugfile, wholestr);
            }
            if (_debug)
            {
                WriteLines(header, "CodeListSync");
                foreach (string str in codelist)
                {
                    WriteLines(header, "  '" + str + "'");
                }
            }
        }

        /// <summary>
        /// Normalizes line breaks, drops one trailing CRLF and prints each line with the header.
        /// For example, "a\nb\n" becomes "a\r\nb", which prints "&lt;hdr&gt;a" and "&lt;hdr&gt;b"
        /// with no empty last line.
        /// </summary>
        private void WriteLines(string header, string str)
        {
            CrLf(ref str);
            if (str.Length > 1 && str.Substring(str.Length - 2) == csCrLf)
            {
                str = str.Substring(0, str.Length - 2);
            }
            int pos;
            for (pos = str.IndexOf(csCrLf); pos >= 0; pos = str.IndexOf(csCrLf))
            {
                Console.WriteLine(header + str.Substring(0, pos));
                str = str.Substring(pos + 2);
            }
            Console.WriteLine(header + str);
        }

        /// <summary>
        /// Same splitting as WriteLines, but it returns the lines joined with CRLF and no break
        /// after the last one, and it adds each line to _internal_log. For example, "a\rb" gives
        /// header+"a\r\n"+header+"b".
        /// </summary>
        private string SplitLines(string header, string str)
        {
            CrLf(ref str);
            if (str.Length > 1 && str.Substring(str.Length - 2) == csCrLf)
            {
                str = str.Substring(0, str.Length - 2);
            }
            string ret = "";

            int pos;
            for (pos = str.IndexOf(csCrLf); pos >= 0; pos = str.IndexOf(csCrLf))
            {
                AppendToInternalLog(header + str.Substring(0, pos));
                ret = ret + header + str.Substring(0, pos + 2);
                str = str.Substring(pos + 2);
            }
            AppendToInternalLog(header + str);
            ret = ret + header + str;

            return ret;
        }

        internal void CrLf(ref string str)
        {
            // The order matters. CRLF is collapsed first so it is not doubled, then lone CRs
            // become LF, then every LF becomes CRLF. For example, "x\r\ny\rz\n" becomes
            // "x\r\ny\r\nz\r\n".
            str = str.Replace(csCrLf, "\n").Replace("\r", "\n").Replace("\n", csCrLf);
        }

        private void AppendToInternalLog(string str)
        {
            // The timestamp reaches the 100-nanosecond digit and ends with a space, which
            // separates it from the counter.
            string actDTStr = System.DateTime.Now.ToString("yyyyMMddHHmmssfffffff ");

            // Lines within the same tick get counters 00, 01, 02 and so on in hex. A new timestamp
            // starts the count at 00 again.
            if (actDTStr == atilLastDTStr)
            {
                atilCnt++;
            }
            else
            {
                atilCnt = 0;
            }
            
            _internal_log.Add(actDTStr + atilCnt.ToString("X2") + " " + str);
            atilLastDTStr = actDTStr;
        }

        /// <summary>
        /// Splits on the first colon only. For example, "ButtonNumber: OKCancel, 10,11" gives
        /// Function "ButtonNumber", Param "OKCancel, 10,11" and Params ["OKCancel"," 10","11"],
        /// with the pieces left untrimmed.
        /// </summary>
        private object PluginMessage(string msg)
        {
            try
            {
                int pos = msg.IndexOf(":");
                string Function = "";
                string Param = "";
                string[] Params = new string[0];
                bool HasParam = (pos >= 0);
                if (HasParam)
                {
                    Function = msg.Substring(0, pos).Trim();
                    Param = msg.Substring(pos + 1).Trim();
                    Params = Param.Split(',');
                }
                else
                {
                    Function = msg.Trim();
                }

                // These built-in functions are answered even while the plug-in is disabled. A
                // prefixed name such as "!OK" matches none of them and falls through.
                switch (Function.ToUpper())
                {
                    case "DEBUG":
                        {
                            switch (Param.ToUpper())
                            {
                                // ON sets the flag before logging and OFF logs before clearing it,
                                // so both messages reach the console.
                                case "ON":
                                    _debug = true;
                                    DebugInfo("Debug ON, version " + _verstr);
                                    return true;
                                case "OFF":
                                    DebugInfo("Debug OFF");
                                    _debug = false;
                                    return true;
                                default:
                                    DebugInfo("? Function: '" + Function + "', parameter: '" + Param + "'");
                                    return null;
                            }
                        }
                    case "ISPLUGINENABLED":
                        return PluginEnabled;
                    case "GETVERSION":
                        return _verstr;
                    case "GETDEBUG":
                        return _debug;
                    case "GETBUGREPORT":
                        // Hands out the live log list, so the caller sees entries added later.
                        return _internal_log;
                    default:
                        break;
                }
                // Passes the raw message and the parsed pieces on. Its result, usually a
                // DialogResult, true or null, goes back to the host.
                return PluginMessageEvent(msg, Function, HasParam, Param, Params);
            }
            catch (Exception ex)
            {
                DebugTry(ex.Message);
                DebugTry(ex.StackTrace);
            }

            // Reached only after an exception, which is logged through DebugTry.
            return null;
        }
        #endregion // >>> class UCCNCplugin <<<

        //################################################
        // 
        // Itt a lényeg
        //

        #region >>> init, loop <<<

        internal Form UCMainForm { get; private set; }

        private void Constructor()
        {
        }

        private void InitEvent()
        {
            // Everything below depends on the version check. If it fails, settings are not read
            // and UCMainForm stays null.
            PluginEnabled = CheckUCCNCVersion();
            if (PluginEnabled)
            {
                string _section = _pluginname;

                // Settings are read from a section named after the plug-in. Each ReadInt keeps the
                // current value when the key is missing or not a number.
                SetLanguage(UC.Readkey(_section, "Language", "EN"));
                OK_OK = ReadInt(_section, "OK_OK", OK_OK);
                OKCancel_OK = ReadInt(_section, "OKCancel_OK", OKCancel_OK);
                OKCancel_Cancel = ReadInt(_section, "OKCancel_Cancel", OKCancel_Cancel);
                YesNo_Yes = ReadInt(_section, "YesNo_Yes", YesNo_Yes);
                YesNo_No = ReadInt(_section, "YesNo_No", YesNo_No);
                YesNoCancel_Yes = ReadInt(_section, "YesNoCancel_Yes", YesNoCancel_Yes);
                YesNoCancel_No = ReadInt(_section, "YesNoCancel_No", YesNoCancel_No);
                YesNoCancel_Cancel = ReadInt(_section, "YesNoCancel_Cancel", YesNoCancel_Cancel);

                // Used as the owner of the dialogs. If it is null, CallMessage shows them without
                // an owner.
                UCMainForm = UC.Getmainform();
            }
        }

        private void FirstLoop()
        {
            if (!PluginEnabled) { return; }

            firstrun = false;
        }

        private void LoopEvent()
        {
            if (!PluginEnabled) { return; }

            // Reacts only on a rising edge. For LED readings false, true, true, Cancel is clicked
            // once, on the second reading, and only if a '*' dialog is open.
            bool ResetLED = UC.GetLED(25);

            if (!lastReset)
            {
                if (ResetLED && closeOnReset && (msgFormState != -1))
                {
                    msgForm.ClickButton(DialogResult.Cancel);
                }
            }

            // Updated on every loop, whether or not a dialog is open, so an LED already on when a
            // dialog opens does not close it.
            lastReset = ResetLED;
        }

        #endregion // init, loop

        #region >>> ButtonPressedEvent – kész, de lecseréli ha kell <<<

        /// <summary>
        /// Dispatches on the open dialog's button set. With msgFormState at -1 no case matches, so
        /// presses are ignored. If one number is configured for two buttons, the earlier else-if
        /// wins.
        /// </summary>
        private void ButtonPressedEvent(int ButtonNumber, bool OnScreen)
        {
            if (!PluginEnabled) { return; }

            switch (msgFormState)
            {
                case (int)MessageBoxButtons.OK:
                    {
                        if (ButtonNumber == OK_OK) { msgForm.ClickButton(DialogResult.OK); }
                        break;
                    }
                case (int)MessageBoxButtons.OKCancel:
                    {
                        if (ButtonNumber == OKCancel_OK) { msgForm.ClickButton(DialogResult.OK); }
                        else if (ButtonNumber == OKCancel_Cancel) { msgForm.ClickButton(DialogResult.Cancel); }
                        break;
                    }
                case (int)MessageBoxButtons.YesNo:
                    {
                        if (ButtonNumber == YesNo_Yes) { msgForm.ClickButton(DialogResult.Yes); }
                        else if (ButtonNumber == YesNo_No) { msgForm.ClickButton(DialogResult.No); }
                        break;
                    }
                case (int)MessageBoxButtons.YesNoCancel:
                    {
                        if (ButtonNumber == YesNoCancel_Yes) { msgForm.ClickButton(DialogResult.Yes); }
                        else if (ButtonNumber == YesNoCancel_No) { msgForm.ClickButton(DialogResult.No); }
                        else if (ButtonNumber == YesNoCancel_Cancel) { msgForm.ClickButton(DialogResult.Cancel); }
                        break;
                    }
            }
        }

        #endregion // ButtonPressedEvent

        #region >>> PluginMessageEvent <<<

        private object PluginMessageEvent(string Message, string Function, bool HasParam, string ParamStr, string[] Params)
        {
            // Answered with null before the enabled check, so it works even while the plug-in is
            // disabled.
            if (Function.ToUpper() == "GETPLUGINPROFILE")
            {
                return null;
            }

            if (!PluginEnabled)
            {
                return null;
            }

            // Strips leading flag characters while more than one character remains. For example,
            // "!*OK" sets Warning and closeOnReset and leaves "OK". A lone "!" is kept as the
            // function name. With "!#", the later '#' wins and sets Error.
            while (Function.Length > 1 && "!#*".IndexOf(Function[0]) != -1)
            {
                switch (Function[0])
                {
                    case '!':
                        msgFormType = MsgForm.MessageType.Warning;
                        break;
                    case '#':
                        msgFormType = MsgForm.MessageType.Error;
                        break;
                    case '*':
                        closeOnReset = true;
                        break;
                    case '"':
                        break;
                }
                Function = Function.Substring(1);
            }

            switch (Function.ToUpper())
            {
                #region >>> OK <<<
                // The dialog cases return the boxed DialogResult, and CallMessage has already
                // reset the prefix flags.
                case "OK":
                    {
                        return CallMessage(MessageBoxButtons.OK, ParamStr);
                    }
                #endregion // OK
                #region >>> OKCANCEL <<<
                case "OKCANCEL":
                    {
                        return CallMessage(MessageBoxButtons.OKCancel, ParamStr);
                    }
                #endregion // OKCANCEL
                #region >>> YESNO <<<
                case "YESNO":
                    {
                        return CallMessage(MessageBoxButtons.YesNo, ParamStr);
                    }
                #endregion // YESNO
                #region >>> YESNOCANCEL <<<
                case "YESNOCANCEL":
                    {
                        return CallMessage(MessageBoxButtons.YesNoCancel, ParamStr);
                    }
                #endregion // YESNOCANCEL
                #region >>> BUTTONNUMBER <<<
                case "BUTTONNUMBER":
                    {
                        // On success this returns true, and on any malformed input it returns
                        // null.
                        return SetHotkeys(Function, ParamStr, Params);
                    }
                #endregion // BUTTONNUMBER
                #region >>> SETLANGUAGE <<<
                case "SETLANGUAGE":
                    {
                        // The language change shows up in dialogs created after this call.
                        if (SetLanguage(ParamStr))
                            { DebugInfo("Language changed to " + BtnText.Language); }
                        else
                            { DebugInfo("Cannot change to language '" + ParamStr + "'"); }
                        break;
                    }
                #endregion // SETLANGUAGE
                #region >>> Ismeretlen Function <<<
                default:
                    {
                        DebugInfo("? Function: '" + Function + "', parameter: '" + ParamStr + "'");
                        break;
                    }
                #endregion // >>> Ismeretlen Function <<<
            }

            // Only the non-dialog paths reach here. Resetting the flags stops prefixes on such a
            // message from carrying over to the next dialog.
            closeOnReset = false;
            msgFormType = MsgForm.MessageType.Info;
            return null;
        }

        #endregion // PluginMessageEvent

        #region >>> InformPluginNotMessageEvent <<<

        private object InformPluginNotMessageEvent(object Message)
        {
            return null;
        }
        #endregion // InformPluginNotMessageEvent

        #region >>> Használati metódusok <<<

        private DialogResult CallMessage(MessageBoxButtons msgButtons, string paramStr)
        {
            // "[Section:Key]" fetches the text from the settings. For example, "[Texts:Msg1]"
            // reads key Msg1 of section Texts and falls back to "[Texts:Msg1] not found". Without
            // exactly one colon, the brackets are put back and the text is shown as written.
            if (paramStr.Length > 2 && paramStr[0] == '[' && paramStr[paramStr.Length-1] == ']')
            {
                paramStr = paramStr.Substring(1, paramStr.Length - 2);
                string[] codes = paramStr.Split(':');
                if (codes.Length == 2)
                {
                    paramStr = UC.Readkey(codes[0], codes[1], "[" + paramStr + "] not found");
                }
                else
                {
                    paramStr = "[" + paramStr + "]";
                }
            }

            // A new form is built for every call and kept in msgForm, so button and reset handling
            // act on this dialog.
            msgForm = new MsgForm(this);
            msgForm.SetForm(msgFormType);
            msgForm.SetTextParams(paramStr);
            msgForm.SetButtons(msgButtons);

            DebugInfo(paramStr.Replace("\n", "[nl]")
                    + " ["
                    + msgButtons.ToString()
                    + ", "
                    + msgFormType.ToString()
                    + (closeOnReset ? ", CloseOnReset" : "")
                    + "]"
                );

            // Jogging stays disabled while the dialog is open and is enabled again once it closes.
            UC.Disablejog(true);

            // Set before ShowDialog, which blocks until the dialog closes. That is why buttons and
            // reset can act on the dialog while it is open.
            msgFormState = (int)msgButtons;

            DialogResult res;
            if (UCMainForm == null)
            {
                res = msgForm.ShowDialog();
            }
            else
            {
                res = msgForm.ShowDialog(UCMainForm);
            }

            // The state and flags are reset only after the dialog has closed, so the next message
            // starts clean.
            msgFormState = -1;
            UC.Disablejog(false);
            closeOnReset = false;
            msgFormType = MsgForm.MessageType.Info;

            DebugInfo(paramStr.Replace("\n", "[nl]") + " -> " + res.ToString());
            return res;
        }

        /// <summary>
        /// Each dialog type needs an exact count of integers after its name. For example,
        /// "YesNo,5,6" sets Yes=5 and No=6, while "YesNo,5" is rejected. int.TryParse accepts the
        /// leading spaces left by the comma split.
        /// </summary>
        private object SetHotkeys(string Function, string ParamStr, string[] Params)
        {
            int b1, b2, b3;
            if (Params.Length > 1)
            {
                switch (Params[0].ToUpper())
                {
                    #region >>> OK <<<
                    case "OK":
                        if (Params.Length == 2 && int.TryParse(Params[1], out b1))
                        {
                            OK_OK = b1;
                            DebugInfo("OK: OK=" + OK_OK.ToString());
                            return true;
                        }
                        break;
                    #endregion // OK
                    #region >>> OKCANCEL <<<
                    case "OKCANCEL":
                        if (Params.Length == 3 && int.TryParse(Params[1], out b1) && int.TryParse(Params[2], out b2))
                        {
                            OKCancel_OK = b1;
                            OKCancel_Cancel = b2;
                            DebugInfo("OKCancel: OK=" + OKCancel_OK.ToString() + ", Cancel=" + OKCancel_Cancel.ToString());
                            return true;
                        }
                        break;
                    #endregion // OKCANCEL
                    #region >>> YESNO <<<
                    case "YESNO":
                        if (Params.Length == 3 && int.TryParse(Params[1], out b1) && int.TryParse(Params[2], out b2))
                        {
                            YesNo_Yes = b1;
                            YesNo_No = b2;
                            DebugInfo("YesNo: Yes=" + YesNo_Yes.ToString() + ", No=" + YesNo_No.ToString());
                            return true;
                        }
                        break;
                    #endregion // YESNO
                    #region >>> YESNOCANCEL <<<
                    case "YESNOCANCEL":
                        if (Params.Length == 4 && int.TryParse(Params[1], out b1) && int.TryParse(Params[2], out b2) && int.TryParse(Params[3], out b3))
                        {
                            YesNoCancel_Yes = b1;
                            YesNoCancel_No = b2;
                            YesNoCancel_Cancel = b3;
                            DebugInfo("YesNoCancel: Yes=" + YesNoCancel_Yes.ToString() + ", No=" + YesNoCancel_No.ToString() + ", Cancel=" + YesNoCancel_Cancel.ToString());
                            return true;
                        }
                        break;
                    #endregion // YESNOCANCEL
                }
            }
            // Reached for an unknown type, a wrong count or a non-numeric value. Nothing is
            // changed in those cases.
            DebugInfo("? Function: '" + Function + "', parameter: '" + ParamStr + "'");
            return null;
        }

        /// <summary>
        /// The default is passed to Readkey as text and is also returned when the stored value is
        /// not an integer.
        /// </summary>
        private int ReadInt(string _section, string _key, int _default)
        {
            int ret;
            return int.TryParse(
                    UC.Readkey(_section, _key, _default.ToString()),
                    out ret
                ) ? ret : _default;
        }

        private bool SetLanguage(string lng)
        {
            // Trimmed and upper-cased, so " hu" selects HU. An unknown code leaves BtnText
            // unchanged and returns false.
            lng = lng.Trim().ToUpper();
            switch (lng)
            {
                case "EN":
                    BtnText.Language = "EN";
                    BtnText.OK = "&OK";
                    BtnText.Cancel = "&Cancel";
                    BtnText.Yes = "&Yes";
                    BtnText.No = "&No";
                    return true;
                case "HU":
                    BtnText.Language = "HU";
                    BtnText.OK = "&OK";
                    BtnText.Cancel = "&Mégse";
                    BtnText.Yes = "&Igen";
                    BtnText.No = "&Nem";
                    return true;
            }
            return false;
        }
        #endregion // >>> Használati metódusok <<<
    }
}
