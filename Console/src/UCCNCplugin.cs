/*
 * Plugs a debug console window into the UCCNC host. The host calls the public *_event methods, and
 * most of them forward to a private handler wrapped in a try/catch that reports failures through
 * DebugTry. Init_event stores the host entry UC and checks the host version. Only if that check
 * passes does it set PluginEnabled, create the ConsoleForm and write a banner; the handlers behind
 * the later events return early while PluginEnabled is false. String messages from
 * Informplugin_event are parsed as "Function: params" and answered by PluginMessage, which falls
 * through to PluginMessageEvent for console commands. The Debug* helpers prefix each line with a
 * caller header, keep it in a timestamped in-memory log, and may append it to a file and echo it
 * through Console.WriteLine.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;

using System.IO;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Plugins
{
    public class UCCNCplugin
    {
        internal const bool _beta = false;
        internal const string _author = "Dalriria Torvomex";
        internal const string _pluginname = "Console";
        internal const string _debugname = "Console";

        /// <summary>
        /// Host entry object, assigned in Init_event. The version check, the banner, status
        /// messages and IsMoving all call through it, so none of them can run before Init_event.
        /// </summary>
        internal Plugininterface.Entry UC;

        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);
        /// <summary>
        /// Compared with the number parsed from host field 902 in CheckUCCNCVersion; a lower value
        /// leaves PluginEnabled false.
        /// </summary>
        private const double MinimumVersion = 1.2102d;

        /// <summary>
        /// Created in InitEvent only after the version check passes. ShowConsole replaces it when
        /// it has been disposed.
        /// </summary>
        internal ConsoleForm consoleForm = null;

        /// <summary>
        /// Gates the console echo in DebugInfo, DebugCodeSync and DebugCodeListSync; DebugTry
        /// echoes regardless. The DEBUG message toggles it at run time.
        /// </summary>
        internal bool _debug = false;
        /// <summary>
        /// When true, every Debug* helper appends its formatted block to _debugfile.
        /// </summary>
        private bool _debugtofile = false;
        internal string _verstr = "0.0";
        private string _debugfile = "";
        /// <summary>
        /// Receives one timestamped entry per output line from SplitLines, whatever _debug and
        /// _debugtofile are set to. GETBUGREPORT hands out this list object itself.
        /// </summary>
        private List<string> _internal_log = new List<string>();

        #region AS3

        internal const bool AS3 = true;
        internal const bool AS3Jog = false;

        internal const string csCrLf = "\r\n";

        #endregion

        /// <summary>
        /// atilCnt numbers log entries that share the same timestamp string, and atilLastDTStr
        /// holds the previous entry's timestamp it is compared against.
        /// </summary>
        private int atilCnt = 0;
        private string atilLastDTStr = "";
        /// <summary>
        /// False until InitEvent's version check passes; the event handlers use it as their
        /// early-return gate.
        /// </summary>
        internal bool PluginEnabled = false;

        public UCCNCplugin()
        {
            // Runs outside the try block, so _verstr is set even if Constructor throws.
            SetPluginStrings();
            try
            {
                Constructor();
            }
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
            }
        }
        private void SetPluginStrings()
        {
            _verstr = Assembly.GetExecutingAssembly().GetName().Version.ToString();
            while (_verstr.Length > 1 && _verstr.Substring(_verstr.Length - 2, 2) == ".0")
            {
                _verstr = _verstr.Substring(0, _verstr.Length - 2);
            }
            if (_verstr.IndexOf(".") < 0)
            {
                _verstr += ".0";
            }
        }
        public void Init_event(Plugininterface.Entry UC)
        {
            // UC must be stored before InitEvent runs, because the version check inside it reads
            // host fields through UC.
            this.UC = UC;
            try
            {
                InitEvent();
            }
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
            }
        }
        public Plugininterface.Entry.Pluginproperties Getproperties_event(Plugininterface.Entry.Pluginproperties Properties)
        {
            // Fills in the host-supplied properties object and returns that same object.
            Properties.author = UCCNCplugin._author;
            Properties.pluginname = UCCNCplugin._pluginname;
            Properties.pluginversion = _verstr;
            return Properties;
        }
        public void Configure_event()
        {
        }
        public void Startup_event()
        {
            try
            {
                StartupEvent();
            }
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
            }
        }
        public void Showup_event()
        {
            try
            {
                ShowupEvent();
            }
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
            }
        }
        public void Shutdown_event()
        {
            try
            {
                ShutdownEvent();
            }
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
            }
        }
        /// <summary>
        /// loopstop makes Loop_event do nothing, and loopworking drops a call that arrives while a
        /// previous one is still inside Loop_event.
        /// </summary>
        internal bool loopstop = false;
        internal bool loopworking = false;
        private bool firstrun = true;
        public void Loop_event()
        {
            if (loopstop) return;
            if (loopworking) { return; }
            loopworking = true;
            // firstrun is cleared inside FirstLoop only when the plugin is enabled, so a disabled
            // plugin calls FirstLoop on every tick.
            if (firstrun)
            {
                try
                {
                    FirstLoop();
                }
                catch (Exception E)
                {
                    DebugTry(E.Message);
                    DebugTry(E.StackTrace);
                }
            }

            // Exceptions from LoopEvent are swallowed without logging. Because both steps catch
            // their own exceptions, loopworking is always reset and the next tick can run.
            try
            {
                LoopEvent();
            }
            catch (Exception)
            {
            }
            loopworking = false;
        }

        public object Informplugin_event(object Message)
        {
            // A null message is answered with true. Other non-string objects get null.
            if (Message == null) return true;

            if (Message is string) { return PluginMessage((string)Message); }

            return null;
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
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
            }
        }
        public void Textfieldclick_event(int LabelNumber, bool IsMainscreen)
        {
        }
        public void Textfieldtexttyped_event(int LabelNumber, bool IsMainscreen, string text)
        {
        }
        public void Cyclethreadstart_event()
        {
        }
        public void Cyclethreadfinish_event()
        {
        }
        public void Toolpathclick_event(double X, double Y, bool IsTopView)
        {
        }
        public void Macroerrormessage_event(string[] MessageLines)
        {
            // This call has no try/catch here, so an exception from MacroErrorMessageEvent reaches
            // the caller.
            MacroErrorMessageEvent(MessageLines);
        }

        public void Imageviewclick_event(MouseEventArgs e, int LabelNumber, bool IsMainscreen)
        {
        }
        public void Fixturechanged_event(int FixtureNumber)
        {
        }

        private bool IsMovingFlag = false;
        /// <summary>
        /// Runs UC.IsMoving on a separate thread and spins on IsAlive until it ends. The result is
        /// passed back through the shared IsMovingFlag field.
        /// </summary>
        internal bool IsMoving()
        {
            Thread tCIM = new Thread(new ThreadStart(this.CheckIsMoving));
            // Copies the caller's culture so any culture-dependent formatting inside the host call
            // matches the calling thread.
            tCIM.CurrentCulture = Thread.CurrentThread.CurrentCulture;
            tCIM.Start();
            do { } while (tCIM.IsAlive);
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
            string s;
            double d;
            try
            {
                // Drops the first 18 characters of the trimmed field and parses the rest with
                // invariant culture. A field shorter than 18 characters throws here and ends in
                // the catch below, which shows a message box and returns false.
                s = UC.Getfield(true, 902).Trim().Substring(18);
                // If parsing fails, d stays 0 and the version counts as too old. For example, a
                // remainder of "1.2105" parses to 1.2105, which is at least 1.2102, so the check
                // passes.
                Double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out d);
                if (d < MinimumVersion)
                {
                    // Both lines go to the host status area and to DebugInfo.
                    DebugInfoStat("*** requires UCCNC " + MinimumVersion.ToString() + " or later");
                    DebugInfoStat("*** This version of Console plugin");
                    return false;
                }
            }
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
                MessageBox.Show(UCCNCplugin._pluginname + " - CheckUCCNCVersion: " + E.Message);
                return false;
            }
            return true;
        }
        internal void DebugInfoStat(string str)
        {
            UC.AddStatusmessage(str);
            DebugInfo(str);
        }
        internal void DebugTry(string str)
        {
            // StackFrame(1) names the method that called DebugTry. When a public wrapper catches
            // an exception, the header therefore shows the wrapper's name, for example
            // [Init_event].
            string MethodName = (new StackFrame(1)).GetMethod().Name;
            string Header = "<" + UCCNCplugin._debugname + "> [" + MethodName + "] ";
            // SplitLines is always evaluated, even when no file is written, because it is also
            // what fills _internal_log.
            string s = SplitLines(Header, str) + csCrLf;
            if (_debugtofile) { File.AppendAllText(_debugfile, s); }
            // Echoed regardless of _debug, so caught exceptions always reach the console.
            WriteLines(Header, str);
        }
        internal void DebugInfo(string str)
        {
            string MethodName = (new StackFrame(1)).GetMethod().Name;
            string Header = "<" + UCCNCplugin._debugname + "> [" + MethodName + "] ";
            string s = SplitLines(Header, str) + csCrLf;
            if (_debugtofile) { File.AppendAllText(_debugfile, s); }
            // Unlike DebugTry, DebugInfo logs silently unless _debug is on.
            if (_debug) { WriteLines(Header, str); }
        }
        internal void DebugCodeSync(string str)
        {
            string MethodName = (new StackFrame(1)).GetMethod().Name;
            string Header = "<" + UCCNCplugin._debugname + "> [" + MethodName + "] ";
            // The file and internal log get a "CodeSync" line followed by the raw text. The
            // console instead shows the text quoted and indented under "CodeSync".
            string s = SplitLines(Header, "CodeSync") + csCrLf;
            s += SplitLines(Header, str) + csCrLf;
            if (_debugtofile) { File.AppendAllText(_debugfile, s); }
            if (_debug) {
                WriteLines(Header, "CodeSync");
                WriteLines(Header, "  '" + str + "'");
            }
        }
        internal void DebugCodeListSync(List<string> codelist)
        {
            string MethodName = (new StackFrame(1)).GetMethod().Name;
            string Header = "<" + UCCNCplugin._debugname + "> [" + MethodName + "] ";
            string s = SplitLines(Header, "CodeListSync") + csCrLf;
            // Each list item becomes its own quoted, indented line in both the file text and the
            // console output.
            foreach (string str in codelist) { s += SplitLines(Header, "  '" + str + "'") + csCrLf; }
            if (_debugtofile) { File.AppendAllText(_debugfile, s); }
            if (_debug)
            {
                WriteLines(Header, "CodeListSync");
                foreach (string str in codelist) { WriteLines(Header, "  '" + str + "'"); }
            }
        }
        private void WriteLines(string header, string str)
        {
            // After normalising line breaks, one trailing CRLF is removed so it does not print an
            // extra header-only line. For example, "a\nb\n" becomes "a\r\nb" and prints header+"a"
            // and then header+"b". An empty string prints the header alone.
            CrLf(ref str);
            if (str.Length > 1 && str.Substring(str.Length - 2) == csCrLf)
            {
                str = str.Substring(0, str.Length - 2);
            }
            int i = str.IndexOf(csCrLf);
            while (i >= 0)
            {
                Console.WriteLine(header + str.Substring(0, i));
                str = str.Substring(i + 2);
                i = str.IndexOf(csCrLf);
            }
            Console.WriteLine(header + str);
        }
        /// <summary>
        /// Same splitting as WriteLines, but it returns a block with the header in front of each
        /// line and CRLF between lines, with no trailing CRLF, which callers add. Each line is also
        /// added to the internal log. For example, "a\nb" becomes header+"a\r\n"+header+"b".
        /// </summary>
        private string SplitLines(string header, string str)
        {
            CrLf(ref str);
            if (str.Length > 1 && str.Substring(str.Length - 2) == csCrLf)
            {
                str = str.Substring(0, str.Length - 2);
            }
            string s = "";
            int i = str.IndexOf(csCrLf);
            while (i >= 0)
            {
                AppendToInternalLog(header + str.Substring(0, i));
                s += header + str.Substring(0, i + 2);
                str = str.Substring(i + 2);
                i = str.IndexOf(csCrLf);
            }
            AppendToInternalLog(header + str);
            s += header + str;
            return s;
        }
        internal void CrLf(ref string str)
        {
            // The order matters: CRLF is collapsed to \n first so it is not doubled, then lone CR
            // becomes \n, then every \n becomes CRLF. For example, "a\rb\r\nc\n" becomes
            // "a\r\nb\r\nc\r\n".
            str = str.Replace(csCrLf, "\n").Replace("\r", "\n").Replace("\n", csCrLf);
        }
        private void AppendToInternalLog(string str)
        {
            // The timestamp runs down to seven fractional-second digits and ends with a space that
            // separates it from the counter.
            string newDT = DateTime.Now.ToString("yyyyMMddHHmmssfffffff ");
            if (newDT == atilLastDTStr)
            {
                // Entries with an identical timestamp get increasing hex counters, so three
                // entries in one tick read 00, 01, 02. The counter restarts at 00 as soon as the
                // timestamp differs.
                atilCnt++;
            }
            else
            {
                atilCnt = 0;
            }
            _internal_log.Add(newDT + atilCnt.ToString("X2") + " " + str);
            atilLastDTStr = newDT;
        }

        private object PluginMessage(string msg)
        {
            try
            {
                // Only the first colon splits the message. Everything after it is the parameter
                // string, and its comma-split pieces are not trimmed individually.
                int p = msg.IndexOf(":");
                string Function = "";
                string ParamStr = "";
                string[] Params = new string[] { };
                bool HasParam = false;
                if (p >= 0)
                {
                    Function = msg.Substring(0, p).Trim();
                    ParamStr = msg.Substring(p + 1).Trim();
                    Params = ParamStr.Split(',');
                    HasParam = true;
                }
                else
                {
                    Function = msg.Trim();
                }
                // Matching is case-insensitive through ToUpper, so "debug: on" turns debugging on.
                // These built-in functions are answered even while PluginEnabled is false.
                switch (Function.ToUpper())
                {
                    case "DEBUG":
                        switch (ParamStr.ToUpper())
                        {
                            case "ON":
                                _debug = true;
                                // _debug is set before logging on and cleared after logging off,
                                // so both messages reach the console.
                                DebugInfo("Debug ON, version " + _verstr);
                                return true;
                            case "OFF":
                                DebugInfo("Debug OFF");
                                _debug = false;
                                return true;
                            default:
                                DebugInfo("? Function: '" + Function + "', parameter: '" + ParamStr + "'");
                                break;
                        }
                        // An unrecognised DEBUG parameter is logged and the method returns null.
                        break;
                    case "ISPLUGINENABLED":
                        return PluginEnabled;
                    case "GETVERSION":
                        return _verstr;
                    case "GETDEBUG":
                        return _debug;
                    case "GETBUGREPORT":
                        // Returns the live list rather than a copy, so the caller sees entries
                        // added later.
                        return _internal_log;
                    default:
                        return PluginMessageEvent(msg, Function, HasParam, ParamStr, Params);
                }
            }
            catch (Exception E)
            {
                DebugTry(E.Message);
                DebugTry(E.StackTrace);
            }
            return null;
        }

        #region Program

        internal IntPtr MainWindowHandler { get; private set; }

        private void Constructor()
        {
            // Records whichever window is in the foreground when the plugin is constructed;
            // ActivateUCCNC later restores focus to it.
            MainWindowHandler = GetForegroundWindow();
        }
        private void InitEvent()
        {
            // The form is only created once the version check succeeds, which is what makes the
            // PluginEnabled gates in the other handlers enough to keep consoleForm non-null.
            PluginEnabled = CheckUCCNCVersion();
            if (!PluginEnabled) return;
            consoleForm = new ConsoleForm(this);
            StartConsole();
        }
        private void StartupEvent()
        {
            if (!PluginEnabled) return;
        }
        private void ShowupEvent()
        {
            if (!PluginEnabled) return;
            // Always shows the window, unlike startup, which uses the stored setting.
            ShowConsole();
        }
        private void ShutdownEvent()
        {
            if (!PluginEnabled) return;

            // Closes the form only if one was created.
            if (consoleForm != null) consoleForm.Closeform();
        }
        private void FirstLoop()
        {
            if (!PluginEnabled) return;
            firstrun = false;
        }
        private void LoopEvent()
        {
            if (!PluginEnabled) return;
        }
        private void ButtonPressedEvent(int ButtonNumber, bool OnScreen)
        {
            if (!PluginEnabled) return;
            switch (ButtonNumber)
            {
            }
        }
        private object PluginMessageEvent(string Message, string Function, bool HasParam, string ParamStr, string[] Params)
        {
            // ADVANCEDMODE and GETALLCONSOLELINES need the form, so they are refused with null
            // while the plugin is disabled.
            if (!PluginEnabled) return null;
            switch (Function.ToUpper())
            {
                case "ADVANCEDMODE":
                    switch (ParamStr.ToUpper())
                    {
                        case "ON":
                            consoleForm.AdvancedMode = true;
                            DebugInfo("Advanced mode ON");
                            return true;
                        case "OFF":
                            consoleForm.AdvancedMode = false;
                            DebugInfo("Advanced mode OFF");
                            return true;
                        default:
                            DebugInfo("Function: '" + Function + "', ? parameter: '" + ParamStr + "'");
                            break;
                    }
                    break;
                case "GETALLCONSOLELINES":
                    return consoleForm.AllConsoleLines;
                default:
                    DebugInfo("? Function: '" + Function + "', parameter: '" + ParamStr + "'");
                    break;
            }
            return null;
        }
        /// <summary>
        /// Index 0 is skipped, so only the second and later lines are echoed, and blank ones are
        /// dropped. consoleForm exists only after a successful InitEvent, so a disabled plugin
        /// returns first.
        /// </summary>
        private void MacroErrorMessageEvent(string[] MessageLines)
        {
            if (!PluginEnabled) return;
            if (consoleForm.ShowMacroErrorMessages && MessageLines.Length > 0)
            {
                for (int i = 1; i < MessageLines.Length; i++)
                {
                    if (MessageLines[i].Trim() != "")
                    {
                        Console.WriteLine("<!> " + MessageLines[i]);
                    }
                }
            }
        }

        private void StartConsole()
        {
            // Convert.ToBoolean throws on text other than true/false, and that exception is caught
            // and logged by Init_event's wrapper.
            bool showup = System.Convert.ToBoolean(UC.Readkey("Plugins_callstartup", "Console.dll", "False"));
            ShowConsole(showup);
            // The banner is written after the form is created and shown.
            WriteConsoleHeader();
        }

        private void ShowConsole()
        {
            ShowConsole(true);
        }
        private void ShowConsole(bool showup)
        {
            // A form that has been disposed cannot be shown again, so a fresh one is built in its
            // place.
            if (consoleForm.IsDisposed) { consoleForm = new ConsoleForm(this); }
            consoleForm.ShowConsole = showup;
            consoleForm.Show();
            // Restores a minimized window before bringing it to the front.
            if (consoleForm.WindowState == FormWindowState.Minimized) consoleForm.WindowState = FormWindowState.Normal;
            consoleForm.BringToFront();
        }
        internal void WriteConsoleHeader()
        {
            string[] rect = new string[] {
                "  #     #   #####    #####   ##    #   #####         DEBUG console",
                "  #     #  #     #  #     #  # #   #  #     #",
                "  #     #  #        #        #  #  #  #            Use Console.Write",
                "  #     #  #     #  #     #  #   # #  #     #    or  Console.WriteLine",
                "   #####    #####    #####   #    ##   #####      to display messages",
                "------------------------------------------------------------------------"};

            // The last row, the dashed rule, sets the width w used to centre the information
            // lines. It is printed once before the banner, again as the banner's last row, and
            // once after the information lines.
            int i = rect.Length - 1;
            int w = rect[i].Length;
            string versionLine = UC.Getfield(true, 902);
            string startupLine = "Startup: " + Application.ExecutablePath;

            string[] args = System.Environment.GetCommandLineArgs();
            // Index 0 is skipped because the executable path is already in the line. Arguments
            // containing spaces are quoted so the line reads like a command line.
            for (int j = 1; j < args.Length; j++)
            {
                if (args[j].IndexOf(' ') != -1) { args[j] = "\"" + args[j] + "\""; }
                startupLine += " " + args[j];
            }
            // Puts a space after each colon in the profile text.
            string profileLine = UC.Getfield(true, 900).Replace(":", ": ");

            string deviceLine = UC.Getfield(true, 907);
            string licenceLine = UC.Getfield(true, 901);
            string modeLine = UC.Getfield(true, 906);

            string macroProfile = UC.Readkey("Generalsettings", "MacroProfileName", "");
            if (macroProfile != "") { profileLine += " - Macro profile: " + macroProfile; }

            List<string> lines = new List<string>();

            lines.Add(versionLine);
            lines.Add(startupLine);
            lines.Add(deviceLine + " - " + modeLine);
            lines.Add(profileLine);
            // The licence line is left out when it holds only the "Licensed to: " label with
            // nothing after it.
            if (licenceLine != "Licensed to: ")
            {
                lines.Add(licenceLine);
            }
            lines.Add("Max. #var: " + UC.GetMaxVar().ToString() + " - Max. LED: " + UC.GetMaxLED().ToString());

            Console.WriteLine(rect[i]);
            for (int j = 0; j < rect.Length; j++)
            {
                Console.WriteLine(rect[j]);
            }
            foreach (string str in lines)
            {
                Console.WriteLine(middle(str, w));
            }
            Console.WriteLine(rect[i]);
            Console.WriteLine();
        }
        private string middle(string str, int w)
        {
            try
            {
                str = str.Trim();
                if (str.Length < w)
                {
                    // Pads on the left with half the free width, rounded down. For example, with w
                    // = 40 and a 25-character string, (40 - 25) / 2 = 7 spaces. Strings at least w
                    // long come back trimmed but unpadded.
                    return "".PadLeft((w - str.Length) / 2) + str;
                }
                else
                {
                    return str;
                }
            }
            catch (Exception E)
            {
                Console.WriteLine("!" + E.Message);
                // Returns the text framed in "!" together with the width, so a failed line is
                // still visible in the console.
                return "!" + str + "!" + w.ToString();
            }
        }

        internal void ActivateUCCNC()
        {
            SetForegroundWindow(MainWindowHandler);
        }
        #endregion

    }
}
