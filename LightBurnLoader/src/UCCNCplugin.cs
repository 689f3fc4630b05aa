/*
 * Acts as a UCCNC plugin that the host drives through its *_event methods. Every host call goes
 * through the Entry object that Init_event stores. PluginEnabled is set once, at init, by the host
 * version check, and most handlers do nothing while it is false. On each loop pass the plugin
 * checks the loaded G-code file, and any new file whose first line starts with "; LightBurn" is
 * rewritten by LoadGCode into a sibling "_UCCNC" file, which the host then loads. Settings go to
 * and from the host profile, and debug output is kept in an internal log that GETBUGREPORT
 * returns.
 */
using System;
using System.Drawing;
using Plugininterface;
using System.Diagnostics;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using System.Collections.Generic;
using System.Globalization;

namespace Plugins
{
	public class UCCNCplugin
	{
		/// <summary>
		/// CheckUCCNCVersion compares the version number it parses from host field 902 against this
		/// value, and below it the plugin stays disabled.
		/// </summary>
		const double MinimumVersion = 1.2113;
		internal const bool _beta = false;
		internal const string _author = "John Doe";
		internal const string _pluginname = "LightBurn Loader";
		internal const string _debugname = "LightBurnLoader";

		internal const bool AS3 = true;
		internal const bool AS3Jog = false;

		internal const string csCrLf = "\r\n";

		private const string _section = "LightBurnLoader";

		/// <summary>
		/// The progress bar advances once per pbStep input lines; for a 250-line file the maximum
		/// is 250/100+1 = 3 and steps happen at rows 0, 100 and 200.
		/// </summary>
		private const int pbStep = 100;

		/// <summary>
		/// Set by Init_event, so nothing that calls the host may run before that event.
		/// </summary>
		internal Entry UC;

		private PluginForm pluginForm;

		/// <summary>
		/// Cleared by FirstLoop only when the plugin is enabled, so a disabled plugin keeps
		/// entering FirstLoop, which returns at once.
		/// </summary>
		private bool firstrun = true;

		#region Plugin properties

		internal string _verstr = "0.0";

		#endregion

		#region ThreadInterface

		/// <summary>
		/// loopworking is raised for the length of one Loop_event pass so an overlapping call
		/// returns instead of running twice; while loopstop is true every pass is skipped.
		/// </summary>
		internal bool loopstop = false;
		internal bool loopworking = false;
		/// <summary>
		/// Written by the helper thread in CheckIsMoving and read by IsMoving only after that
		/// thread has ended.
		/// </summary>
		private bool IsMovingFlag = false;

		#endregion

		#region Debug

		internal bool _debug = false;
		private bool _debugtofile = false;
		private string _debugfile = "";

		/// <summary>
		/// Every line that goes through SplitLines is added here, whatever the debug flags say;
		/// nothing in this class removes entries.
		/// </summary>
		private List<string> _internal_log = new List<string>();
		/// <summary>
		/// Counts entries that share the same timestamp string, so lines logged within one clock
		/// tick keep their order.
		/// </summary>
		private int atilCnt = 0;
		private string atilLastDTStr = "";

		#endregion

		#region Settings

		internal bool PluginEnabled = false;

		internal bool enableAutoConvert = true;

		internal bool setMinimumPower = false;
		/// <summary>
		/// Only a starting value: LoadSettings replaces it from the profile, or with 0 when parsing
		/// fails.
		/// </summary>
		internal double minimumPower = 20;
		internal bool enableScalePower = false;
		internal double scaleMin = 0;
		/// <summary>
		/// The range that GetM10M11 maps the 0..255 S value onto when enableScalePower is set.
		/// </summary>
		internal double scaleMax = 255;

		internal bool enablePluginButton = false;
		internal int pluginButtonNumber = 0;

		internal Point windowPos = new Point(0, 0);

		#endregion

		/// <summary>
		/// SetPluginStrings runs outside the try, so only failures in Constructor are caught and
		/// logged.
		/// </summary>
		public UCCNCplugin()
		{
			SetPluginStrings();
			try {
				Constructor();
			} catch (Exception ex) {
				DebugTry(ex.Message);
				DebugTry(ex.StackTrace);
			}
		}

		private void SetPluginStrings()
		{
			_verstr = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

			while (_verstr.Length > 1 && _verstr.Substring(_verstr.Length - 2) == ".0")
				_verstr = _verstr.Substring(0, _verstr.Length - 2);

			if (_verstr.IndexOf(".") < 0)
				_verstr += ".0";
		}

		/// <summary>
		/// UC is stored before InitEvent because the version check and LoadSettings both call the
		/// host through it.
		/// </summary>
		public void Init_event(Entry UC)
		{
			this.UC = UC;

			try {
				InitEvent();
			} catch (Exception ex) {
				DebugTry(ex.Message);
				DebugTry(ex.StackTrace);
			}
		}

		public Entry.Pluginproperties Getproperties_event(Entry.Pluginproperties Properties)
		{
			Properties.author = _author;

			Properties.pluginname = _pluginname;
			Properties.pluginversion = _verstr;
			return Properties;
		}

		public void Configure_event()
		{
			if(PluginEnabled)
				return;
		}

		/// <summary>
		/// pluginForm is created in InitEvent, so this relies on Init_event having run; a form the
		/// user has closed is disposed and is rebuilt here.
		/// </summary>
		public void Startup_event()
		{
			if (!PluginEnabled)
				return;

			if(pluginForm.IsDisposed)
				pluginForm = new PluginForm(this);
			pluginForm.Show();
		}

		/// <summary>
		/// Like Startup_event, but it also restores a minimized form and brings it to the front.
		/// </summary>
		public void Showup_event()
		{
			if (!PluginEnabled)
				return;

			if(pluginForm.IsDisposed)
				pluginForm = new PluginForm(this);
			pluginForm.Show();
			if (pluginForm.WindowState == FormWindowState.Minimized)
				pluginForm.WindowState = FormWindowState.Normal;
			pluginForm.BringToFront();
		}

		public void Shutdown_event()
		{
			if (!PluginEnabled)
				return;

			// Any exception from closing the form is swallowed so shutdown continues.
			try {
				pluginForm.Close();
			} catch (Exception) { }
		}

		/// <summary>
		/// Exceptions from LoopEvent are swallowed so that loopworking is reset and later passes
		/// still run.
		/// </summary>
		public void Loop_event()
		{
			if (loopstop)
	            return;

			if (loopworking)
				return;

			loopworking = true;
			if (firstrun)
				FirstLoop();
			try {
				LoopEvent();
			} catch (Exception) {}
			loopworking = false;
		}

		/// <summary>
		/// A null message answers true, a string goes to the command parser in PluginMessage, and
		/// any other object goes to InformPluginNotMessageEvent, which returns null.
		/// </summary>
		public object Informplugin_event(object Message)
		{
			if(Message is null)
				return true;

			if(Message is string message)
				return PluginMessage(message);
			return InformPluginNotMessageEvent(Message);
		}

		public void Informplugins_event(object Message)
		{
			// Not implemented
		}

		public void Buttonpress_event(int ButtonNumber, bool OnScreen)
		{
			try {
				ButtonPressedEvent(ButtonNumber, OnScreen);
			} catch (Exception ex) {
				DebugTry(ex.Message);
				DebugTry(ex.StackTrace);
			}
		}

		public void Textfieldclick_event(int LabelNumber, bool IsMainscreen)
		{
			// Not implemented
		}

		public void Textfieldtexttyped_event(int LabelNumber, bool IsMainscreen, string text)
		{
			// Not implemented
		}

		public void Cyclethreadstart_event()
		{
			// Not implemented
		}

		public void Cyclethreadfinish_event()
		{
			// Not implemented
		}

		public void Toolpathclick_event(double X, double Y, bool IsTopView)
		{
			// Not implemented
		}

		public void Macroerrormessage_event(string[] MessageLines)
		{
			// Not implemented
		}

		public void Imageviewclick_event(MouseEventArgs e, int LabelNumber, bool IsMainscreen)
		{
			// Not implemented
		}

		public void Fixturechanged_event(int FixtureNumber)
		{
			// Not implemented
		}

		/// <summary>
		/// Runs the host's IsMoving query on a new thread that copies the caller's culture, then
		/// spins until that thread ends, so the caller blocks until the result is in IsMovingFlag.
		/// </summary>
		internal bool IsMoving()
		{
			Thread threadIsMoving = new Thread(new ThreadStart(CheckIsMoving));
			threadIsMoving.CurrentCulture = Thread.CurrentThread.CurrentCulture;
			threadIsMoving.Start();
			// Wait for the thread to finish
			do { } while (threadIsMoving.IsAlive);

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

		/// <summary>
		/// Takes host field 902, trims it, drops its first 18 characters and parses the rest with
		/// the invariant culture. If parsing fails the value is 0, which is below MinimumVersion,
		/// so the result is false; a field shorter than 18 characters throws and leads to a message
		/// box and false.
		/// </summary>
		internal bool CheckUCCNCVersion()
		{
			double UCCNCVersion;
			string vstr;

			try {
				vstr = UC.Getfield(true, 902).Trim().Substring(18);
				double.TryParse(vstr, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out UCCNCVersion);
				if (UCCNCVersion < MinimumVersion) {
					DebugInfoStat("*** requires UCCNC " + MinimumVersion.ToString() + " or later");
					DebugInfoStat("*** This version of LightBurn Loader plugin");
					return false;
				}
				return true;
			} catch (Exception ex) {
				DebugTry(ex.Message);
				DebugTry(ex.StackTrace);
				MessageBox.Show(_pluginname + " - CheckUCCNCVersion: " + ex.Message);
			}
			return false;
		}

		#region Debug

		/// <summary>
		/// Shows the text in the host status area and then passes it to DebugInfo.
		/// </summary>
		internal void DebugInfoStat(string str)
		{
			UC.AddStatusmessage(str);
			DebugInfo(str);
		}

		/// <summary>
		/// The header names the calling method, read from stack frame 1. Unlike DebugInfo, this
		/// writes to the console even when _debug is off.
		/// </summary>
		internal void DebugTry(string str)
		{
			StackTrace stackTrace = new StackTrace();
			string func = stackTrace.GetFrame(1).GetMethod().Name;
			string header = "<" + _debugname + "> [" + func + "] ";

			string logstr = SplitLines(header, str) + csCrLf;

			if (_debugtofile)
				File.AppendAllText(_debugfile, logstr);

			WriteLines(header, str);
		}

		/// <summary>
		/// Always adds the text to the internal log through SplitLines, appends it to the debug
		/// file when _debugtofile is set, and echoes it to the console only when _debug is on.
		/// </summary>
		internal void DebugInfo(string str)
		{
			StackTrace stackTrace = new StackTrace();
			string func = stackTrace.GetFrame(1).GetMethod().Name;
			string header = "<" + _debugname + "> [" + func + "] ";

			string logstr = SplitLines(header, str) + csCrLf;

			if (_debugtofile)
				File.AppendAllText(_debugfile, logstr);

			if (_debug)
				WriteLines(header, str);
		}

		/// <summary>
		/// Logs a "CodeSync" line and then the given text quoted and indented, to the same places
		/// DebugInfo uses.
		/// </summary>
		internal void DebugCodeSync(string str)
		{
			StackTrace stackTrace = new StackTrace();
			string func = stackTrace.GetFrame(1).GetMethod().Name;
			string header = "<" + _debugname + "> [" + func + "] ";

			string logstr = SplitLines(header, "CodeSync") + csCrLf
				+ SplitLines(header, "  '" + str + "'") + csCrLf;

			if (_debugtofile)
				File.AppendAllText(_debugfile, logstr);

			if (_debug) {
				WriteLines(header, "CodeSync");
				WriteLines(header, "  '" + str + "'");
			}
		}

		/// <summary>
		/// The header line is written first, then one quoted and indented line for each code in
		/// list order.
		/// </summary>
		internal void DebugCodeListSync(List<string> codelist)
		{
			StackTrace stackTrace = new StackTrace();
			string func = stackTrace.GetFrame(1).GetMethod().Name;
			string header = "<" + _debugname + "> [" + func + "] ";

			string logstr = SplitLines(header, "CodeListSync") + csCrLf;

			foreach (string str in codelist) {
				logstr += SplitLines(header, "  '" + str + "'") + csCrLf;
			}

			if (_debugtofile)
				File.AppendAllText(_debugfile, logstr);

			if (_debug) {
				WriteLines(header, "CodeListSync");
				foreach (string str in codelist) {
					WriteLines(header, "  '" + str + "'");
				}
			}
		}

		/// <summary>
		/// After line endings are normalised and one trailing CRLF is dropped, each line is printed
		/// with the header: "a\nb\n" becomes "a\r\nb" and prints "&lt;hdr&gt;a" and "&lt;hdr&gt;b".
		/// </summary>
		private void WriteLines(string header, string str)
		{
			CrLf(ref str);
			if (str.Length > 1 && str.Substring(str.Length - 2) == csCrLf)
				str = str.Substring(0, str.Length - 2);
			for (int vpos = str.IndexOf(csCrLf); vpos >= 0; vpos = str.IndexOf(csCrLf)) {
				Console.WriteLine(header + str.Substring(0, vpos));
				str = str.Substring(vpos + 2);
			}
			Console.WriteLine(header + str);
		}

		/// <summary>
		/// Splits lines the same way as WriteLines, but returns them header-prefixed and joined by
		/// CRLF with no trailing break, and adds each line on its own to the internal log.
		/// </summary>
		private string SplitLines(string header, string str)
		{
			CrLf(ref str);
			if (str.Length > 1 && str.Substring(str.Length - 2) == csCrLf)
				str = str.Substring(0, str.Length - 2);
			string strout = "";
			for (int vpos = str.IndexOf(csCrLf); vpos >= 0; vpos = str.IndexOf(csCrLf)) {
				AppendToInternalLog(header + str.Substring(0, vpos));
				strout += header + str.Substring(0, vpos + 2);
				str = str.Substring(vpos + 2);
			}
			AppendToInternalLog(header + str);
			strout += header + str;
			return strout;
		}

		/// <summary>
		/// The order matters: CRLF pairs become LF first so they do not turn into two breaks, then
		/// lone CRs become LF, then every LF becomes CRLF.
		/// </summary>
		internal void CrLf(ref string str)
		{
			str = str
				.Replace(csCrLf, "\n")
				.Replace("\r", "\n")
				.Replace("\n", csCrLf);
		}

		private void AppendToInternalLog(string str)
		{
			// The timestamp runs down to 100-nanosecond units and ends in a space; three entries
			// made within one tick get the suffixes 00, 01 and 02 in hex.
			string dtstr = DateTime.Now.ToString("yyyyMMddHHmmssfffffff ");
			if (dtstr == atilLastDTStr)
				atilCnt += 1;
			else
				atilCnt = 0;
			_internal_log.Add(dtstr + atilCnt.ToString("X2") + " " + str);
			atilLastDTStr = dtstr;
		}

		#endregion

		#region PluginMessage

		/// <summary>
		/// Splits the message at the first colon: "Debug: on" gives func "Debug", paramStr "on" and
		/// paramArr ["on"], and with no colon the whole trimmed text is the function. Built-in
		/// commands are matched case-insensitively and work even while the plugin is disabled.
		/// Anything else goes to PluginMessageEvent, and exceptions give null.
		/// </summary>
		private object PluginMessage(string msg)
		{
			int n;
			string func, paramStr;
			string[] paramArr;
			bool hasParam;

			try {
				n = msg.IndexOf(":");
				func = "";
				paramStr = "";
				paramArr = new string[0];
				hasParam = (n >= 0);
				if (hasParam) {
					func = msg.Substring(0, n).Trim();
					paramStr = msg.Substring(n + 1).Trim();
					paramArr = paramStr.Split(new char[] { ',' });
				}
				else {
					func = msg.Trim();
				}

				switch (func.ToUpper()) {
					case "DEBUG":
						switch(paramStr.ToUpper()) {
							case "ON":
								_debug = true;
								// _debug is set before logging on ON and cleared after logging on
								// OFF, so both notices reach the console.
								DebugInfo("Debug ON, version " + _verstr);
								return true;
							case "OFF":
								DebugInfo("Debug OFF");
								_debug = false;
								return true;
							default:
								DebugInfo("? Function: '" + func + "', parameter: '" + paramStr + "'");
								break;
						}
						break;
					case "ISPLUGINENABLED":
						return PluginEnabled;
					case "GETVERSION":
						return _verstr;
					case "GETDEBUG":
						return _debug;
					case "GETBUGREPORT":
						return _internal_log;
					default:
						return PluginMessageEvent(msg, func, hasParam, paramStr, paramArr);
				}
			} catch (Exception ex) {
				DebugTry(ex.Message);
				DebugTry(ex.StackTrace);
			}
			return null;
		}

		#endregion


		private void Constructor()
		{
		}

		/// <summary>
		/// The version check decides PluginEnabled, and the form is created and the settings loaded
		/// whether or not the check passed.
		/// </summary>
		private void InitEvent()
		{
			PluginEnabled = CheckUCCNCVersion();

			pluginForm = new PluginForm(this);

			LoadSettings();
		}

		private void FirstLoop()
		{
			if (!PluginEnabled)
				return;

			firstrun = false;
		}

		#region Implementation for events

		/// <summary>
		/// Name of the last G-code file LoopEvent has dealt with; it starts empty so the first
		/// loaded file is examined.
		/// </summary>
		private string lastFileName = "";

		/// <summary>
		/// lastFileName is updated only once the host reports loading is finished, so a file that
		/// is still loading, or one whose check threw, is examined again on the next pass. The
		/// converted file then shows up here under its new name, but its first line has become "(
		/// LightBurn ... )", so it is not converted again.
		/// </summary>
		private void LoopEvent()
		{
			if (!PluginEnabled)
				return;

			string currFileName = UC.Getgcodefilename();
			if( enableAutoConvert && currFileName != lastFileName )
			{
				try {
					if( !UC.IsLoading() ) {
						DebugInfo("New file loaded: " + currFileName);
						string currLine0 = UC.Getgcodelinetext(0);
						// The length test guarantees the 11 characters that Substring needs.
						if( currLine0.Length > 10 && currLine0.Substring(0, 11) == "; LightBurn" ) {
							DebugInfo("LightBurn file detected");
							LoadGCode(currFileName);
						}
						lastFileName = currFileName;
					}
				}
				catch (Exception ex) {
					DebugTry(ex.Message);
					DebugTry(ex.StackTrace);
				}
			}
		}

		/// <summary>
		/// Opens the plugin window only when the button option is enabled and the pressed number
		/// matches the configured one.
		/// </summary>
		private void ButtonPressedEvent(int ButtonNumber, bool OnScreen)
		{
			if (!PluginEnabled)
				return;

			if( enablePluginButton && ButtonNumber == pluginButtonNumber )
				UC.Pluginshowup("LightBurnLoader.dll");
		}

		/// <summary>
		/// GETPLUGINPROFILE gives null even before the enabled check; SWITCH ON and SWITCH OFF only
		/// log and return true.
		/// </summary>
		private object PluginMessageEvent(string Message, string Function, bool HasParam, string ParamStr, string[] Params)
		{
			if (Function.ToUpper() == "GETPLUGINPROFILE")
				return null;

			if (!PluginEnabled)
				return null;

			switch (Function.ToUpper()) {
				case "SWITCH":
					switch (ParamStr.ToUpper()) {
						case "ON":
							DebugInfo("Switch ON");
							return true;
						case "OFF":
							DebugInfo("Switch OFF");
							return true;
					}
					DebugInfo("Function: '"+Function+"', ? parameter: '"+ParamStr+"'");
					break;
				default:
					DebugInfo("? Function: '"+Function+"', parameter: '"+ParamStr+"'");
					break;
			}

			return null;
		}

		private object InformPluginNotMessageEvent(object Message)
		{
			if (!PluginEnabled)
				return null;

			return null;
		}

		/// <summary>
		/// Each group of settings falls back as a whole if any of its keys fails to parse: an
		/// unreadable ScaleMax turns scaling off and resets the range to 0..255.
		/// </summary>
		private void LoadSettings()
		{
			if( !bool.TryParse(UC.Readkey(_section, "AutoConvert", false.ToString()), out enableAutoConvert) )
				enableAutoConvert = false;
			if( !bool.TryParse(UC.Readkey(_section, "SetMinimumPower", false.ToString()), out setMinimumPower)
				|| !double.TryParse(UC.Readkey(_section, "MinimumPower", "0.0"), out minimumPower)) {
				setMinimumPower = false;
				minimumPower = 0;
			}
			if( !bool.TryParse(UC.Readkey(_section, "EnableScalePower", false.ToString()), out enableScalePower)
				|| !double.TryParse(UC.Readkey(_section, "ScaleMin", "0.0"), out scaleMin)
				|| !double.TryParse(UC.Readkey(_section, "ScaleMax", "0.0"), out scaleMax)) {
				enableScalePower = false;
				scaleMin = 0;
				scaleMax = 255;
			}
			if( !bool.TryParse(UC.Readkey(_section, "EnablePluginButton", false.ToString()), out enablePluginButton)
				|| !int.TryParse(UC.Readkey(_section, "PluginButtonNumber", pluginButtonNumber.ToString()), out pluginButtonNumber) ) {
				enablePluginButton = false;
				pluginButtonNumber = 0;
			}

			string str;
			int x, y;
			// The default "0" splits into one part, so windowPos keeps its current value.
			str = UC.Readkey(_section, "WindowPos", "0");
			string[] wpos = str.Split(new char[] { ',' });
			if (wpos.Length == 2
				&& int.TryParse(wpos[0], out x)
				&& int.TryParse(wpos[1], out y))
				windowPos = new Point(x, y);
		}

		internal void SaveSettings()
		{
			UC.Writekey(_section, "AutoConvert", enableAutoConvert.ToString());
			UC.Writekey(_section, "SetMinimumPower", setMinimumPower.ToString());
			UC.Writekey(_section, "MinimumPower", minimumPower.ToString());
			UC.Writekey(_section, "EnableScalePower", enableScalePower.ToString());
			UC.Writekey(_section, "ScaleMin", scaleMin.ToString());
			UC.Writekey(_section, "ScaleMax", scaleMax.ToString());
			UC.Writekey(_section, "EnablePluginButton", enablePluginButton.ToString());
			UC.Writekey(_section, "PluginButtonNumber", pluginButtonNumber.ToString());
			UC.Writekey(_section, "WindowPos", windowPos.X.ToString() + "," + windowPos.Y.ToString());
		}
		
		/// <summary>
		/// Any result other than Cancel starts a conversion, and errors from it are logged, not
		/// raised.
		/// </summary>
		internal void BrowseAndLoadGCode()
		{
			OpenFileDialog loadFileDialog = new OpenFileDialog();
			loadFileDialog.Title = "LightBurn Loader v" + _verstr + " - Select LightBurn file";

			if (loadFileDialog.ShowDialog() != DialogResult.Cancel) {
				try {
					LoadGCode(loadFileDialog.FileName);
				} catch (Exception ex) {
					DebugTry(ex.Message);
					DebugTry(ex.StackTrace);
				}
			}
		}

		/// <summary>
		/// Writes its output next to the input with "_UCCNC" before the extension, so part.gc
		/// becomes part_UCCNC.gc, and then loads that file into the host. The input file must
		/// exist, or nothing happens.
		/// </summary>
		private void LoadGCode(string fileName)
		{
			if( !File.Exists(fileName) )
				return;

			string filePath = Path.GetDirectoryName(fileName);
			string newFileName = Path.GetFileNameWithoutExtension(fileName) + "_UCCNC" + Path.GetExtension(fileName);

			DebugInfo("Converting file " + Path.GetFileName(fileName) + " to " + newFileName);

			// A backslash is added if missing, because the output path is built by plain
			// concatenation.
			if (filePath[filePath.Length - 1] != '\\')
				filePath += "\\";
			string[] fileLines = File.ReadAllLines(fileName);

			bool hasProgressbar = (pluginForm != null && !pluginForm.IsDisposed);
			if( hasProgressbar )
				pluginForm.ProgressMaxValue = fileLines.Length/pbStep+1;

			double power = 0;
			int cpos;
			bool repeat;
			string laserPower;
			// spindleState becomes true at the first M3, and power words before it are stripped
			// without output. laserSwitchedOff marks an M5 turned into M11 so the next M3 becomes
			// a power command. laserTurnedOn records whether the last command written was M10, for
			// the end-of-program cleanup.
			bool spindleState = false;
			bool laserSwitchedOff = false;
			bool laserTurnedOn = false;

			StreamWriter outFile = File.CreateText(filePath + newFileName);

			try {
				for (int row = 0; row < fileLines.Length; row++) {
					if (hasProgressbar && (row%pbStep)==0) {
						pluginForm.StepProgress();
					}
					string gl = fileLines[row].Trim();
					if( gl != "" ) {
						// Semicolon comments become parenthesised comments, and inner parentheses
						// become brackets so they cannot end the comment early: "; Cut (outer)"
						// becomes "( Cut [outer] )".
						if( gl[0] == ';' ) {
							gl = gl.Replace("(", "[");
							gl = gl.Replace(")", "]");
							gl = "( " + gl.Substring(1).Trim() + " )";
						}
						else {
							// Convert G-Code from LightBurn to UCCNC
							gl = gl.ToUpper();
							// Replace power/Spindle speed command
							cpos = gl.IndexOf('S');
							// Collects 'S' and every following non-letter character: "G1 X10
							// S128.5 F600" yields "S128.5 ", which is removed to leave "G1 X10
							// F600". NumberStyles.Float allows the trailing space, so power is
							// 128.5, and once the spindle is on an M10/M11 line is written before
							// the motion line.
							if (cpos != -1) {
								repeat = true;
								laserPower = "";
								while (repeat) {
									laserPower += gl[cpos++];
									repeat = ((cpos < gl.Length) && !char.IsLetter(gl[cpos]));
								}
								gl = gl.Replace(laserPower, "");
								if (double.TryParse(laserPower.Substring(1), NumberStyles.Float, CultureInfo.InvariantCulture, out power)) {
									if (spindleState) {
										laserPower = GetM10M11(power);
										outFile.WriteLine(laserPower);
										laserTurnedOn = (laserPower != "M11");
									}
								}
								else {
									// A failed parse also leaves power at 0, which a later M3 then
									// uses.
									outFile.WriteLine("( !!! Invalid '" + laserPower + "' parameter !!! )");
								}
							}
							// Replace Spindle on/off, also on a line that held a power word
							if (gl.IndexOf("M5") != -1 || gl.IndexOf("M05") != -1) {
								if (spindleState) {
									gl = gl.Replace("M5", "M11").Replace("M05", "M11");
									laserSwitchedOff = true;
								}
							}
							else if ((gl.IndexOf("M3") != -1 || gl.IndexOf("M03") != -1) && gl.IndexOf("M30") == -1) {
								if (spindleState && laserSwitchedOff) {
									laserPower = GetM10M11(power);
									gl = gl.Replace("M3", laserPower).Replace("M03", laserPower);
									laserSwitchedOff = false;
									laserTurnedOn = (laserPower != "M11");
								}
								else
									spindleState = true;
							}
							// End of program, clear laser
							else if (gl.IndexOf("M2") != -1 || gl.IndexOf("M02") != -1
								|| gl.IndexOf("M30") != -1 || gl.IndexOf("M47") != -1) {
								// M11 goes out only if the laser was last turned on, and M5 always
								// follows, both ahead of the end line itself.
								if (laserTurnedOn)
									outFile.WriteLine("M11");
								outFile.WriteLine("M5");
							}
						}
					}
					// Every line is written, blank, comment and converted ones alike.
					outFile.WriteLine(gl);
				}
				outFile.Close();
			}
			finally {
				if (outFile != null)
					outFile.Dispose();
			}

			UC.AddStatusmessage("OK: " + newFileName);
			DebugInfo("Loading file " + newFileName);
			UC.Loadfile(filePath + newFileName);
		}

		/// <summary>
		/// Scaling maps 0..255 onto scaleMin..scaleMax, so S128 with a range of 0..100 gives about
		/// 50.2. The floor applies after scaling and also to zero: with a minimum of 20, S0 gives
		/// "M10 Q20" and not M11.
		/// </summary>
		private string GetM10M11(double power)
		{
			if(enableScalePower) {
				power = scaleMin + (scaleMax-scaleMin)*(power/255.0);
			}

			if(setMinimumPower && power < minimumPower) {
				power = minimumPower;
			}

			// Exactly zero turns the laser off. Any other value is written as the Q parameter
			// with a '.' decimal point, as G-code needs.
			if (power == 0)
				return "M11";

			return "M10 Q" + power.ToString(CultureInfo.InvariantCulture);
		}
		#endregion
	}
}
