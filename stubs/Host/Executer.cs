// Stand-in for the CNC control host program, which is not ours: the host-side types that
// Plugininterface.Entry calls (namespaces UCCNC and Datatypes), in their plainest working form.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace UCCNC
{
    public struct Functionproperties
    {
        public int functioncode;
        public string functionname;
        public string functiondescription;
    }

    public struct Tooltablestruct
    {
        public double Dia;
    }

    public static class UC100
    {
        public struct LaserPictureData
        {
            public int LaserMode;
            public double StartPosX, StartPosY, Feed, PointXsize, PointYsize;
            public int ArrayXsize, ArrayYsize;
        }
        public static int SetPictureData(LaserPictureData data, byte[][] brightness) { return 0; }
        public static void GetDebugData(ref double D1, ref double D2, ref double D3, ref double D4, ref double D5, ref double D6, ref double D7, ref double D8, ref double D9, ref double D10) { }
        public static int MPGJogOff(int MPG) { return 0; }
    }

    /// <summary>The host's profile file: an ini file that Readkey/Writekey work on.</summary>
    public class Profile
    {
        readonly string path;
        readonly List<string> lines = new List<string>();

        public Profile(string path)
        {
            this.path = path;
            if (File.Exists(path)) lines.AddRange(File.ReadAllLines(path));
        }
        public string Getprofilename() { return path; }

        int Find(string section, string key, out int sectionEnd)
        {
            sectionEnd = -1;
            bool inside = false;
            for (int i = 0; i < lines.Count; i++)
            {
                string l = lines[i].Trim();
                if (l.StartsWith("["))
                {
                    if (inside) return -1;
                    inside = string.Equals(l.Trim('[', ']'), section, StringComparison.OrdinalIgnoreCase);
                    if (inside) sectionEnd = i + 1;
                }
                else if (inside)
                {
                    if (l.Length > 0) sectionEnd = i + 1;
                    int eq = l.IndexOf('=');
                    if (eq > 0 && string.Equals(l.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase)) return i;
                }
            }
            return -1;
        }

        public string Readkey(string section, string key, string defaultvalue)
        {
            lock (lines)
            {
                int i = Find(section, key, out _);
                return i < 0 ? defaultvalue : lines[i].Substring(lines[i].IndexOf('=') + 1);
            }
        }

        public void Writekey(string section, string key, string value)
        {
            lock (lines)
            {
                int i = Find(section, key, out int end);
                if (i >= 0) lines[i] = key + "=" + value;
                else if (end >= 0) lines.Insert(end, key + "=" + value);
                else { lines.Add("[" + section + "]"); lines.Add(key + "=" + value); }
                Directory.CreateDirectory(Path.GetDirectoryName(path));
                File.WriteAllLines(path, lines);
            }
        }
    }

    /// <summary>One screen (AS3 or AS3jog): field texts, buttons, checkboxes, combo boxes, lists.</summary>
    public class UCScreen
    {
        public int screensizeX = 1024, screensizeY = 768;
        public readonly Dictionary<int, string> fields = new Dictionary<int, string>();
        public readonly Dictionary<int, bool> buttons = new Dictionary<int, bool>();
        public readonly Dictionary<int, bool> checkboxes = new Dictionary<int, bool>();
        public readonly Dictionary<int, List<string>> lists = new Dictionary<int, List<string>>();
        public readonly Dictionary<int, int> selections = new Dictionary<int, int>();
        readonly Dictionary<int, int> colors = new Dictionary<int, int>();
        readonly List<string> mdihistory = new List<string>();

        static T Get<T>(Dictionary<int, T> d, int n, T dflt) { lock (d) return d.TryGetValue(n, out T v) ? v : dflt; }
        static void Put<T>(Dictionary<int, T> d, int n, T v) { lock (d) d[n] = v; }
        List<string> List(int n) { lock (lists) { if (!lists.ContainsKey(n)) lists[n] = new List<string>(); return lists[n]; } }

        public string Getfield(int n) { return Get(fields, n, ""); }
        public void Setfield(double val, int n) { Put(fields, n, val.ToString()); }
        public void Setfieldtext(string val, int n) { Put(fields, n, val); }
        public int Getfieldint(int n) { int.TryParse(Getfield(n), out int v); return v; }
        public double Getfielddouble(int n) { double.TryParse(Getfield(n), out double v); return v; }
        public void Validatefield(int n) { }
        public void Filterfieldtext(string val, int n) { }
        public void Focusoutoffield() { }
        public bool Getbutton(int n) { return Get(buttons, n, false); }
        public bool Getbuttonstate(int n) { return Get(buttons, n, false); }
        public void Switchbutton(bool on, int n) { Put(buttons, n, on); }
        public void Sendallbuttonsup() { lock (buttons) buttons.Clear(); }
        public bool Getcheckboxstate(int n) { return Get(checkboxes, n, false); }
        public void Setcheckboxstate(bool on, int n) { Put(checkboxes, n, on); }
        public void Addcomboboxitem(string val, int n) { lock (lists) List(n).Add(val); }
        public void Clearcomboboxitems(int n) { Clearlist(n); }
        public void Validatenewcomboboxitems(int n) { }
        public string Getcomboboxselection(int n) { lock (lists) { var l = List(n); int i = Get(selections, n, 0); return i >= 0 && i < l.Count ? l[i] : ""; } }
        public void Updatecomboboxselection(int index, int n) { Put(selections, n, index); }
        public List<string> Getlist(int n) { lock (lists) return new List<string>(List(n)); }
        public void Additemtolist(string val, int n) { lock (lists) List(n).Add(val); }
        public void Additemtolistbeginning(string val, int n) { lock (lists) List(n).Insert(0, val); }
        public void Clearlist(int n) { lock (lists) List(n).Clear(); }
        public int Getselectedindexinlist(int n) { return Get(selections, n, -1); }
        public int Setselectedindexinlist(int n, int index) { Put(selections, n, index); return index; }
        public List<string> GetMDIhistory() { lock (mdihistory) return new List<string>(mdihistory); }
        public void ClearMDIhistory() { lock (mdihistory) mdihistory.Clear(); }
        public void Setslider(int value, int n) { }
        public void Setcolorpickercolor(int color, int n) { Put(colors, n, color); }
        public int Getcolorpickercolor(int n) { return Get(colors, n, 0); }
        public void selectlayer(int n) { }
        public void Sendimageview(Image img, int n) { }
        public void Addlist(string font, string align, int size, int color, int x, int y, int w, int h, int n, int layer) { }
        public void Addbutton(double x, double y, double w, double h, bool toggle, bool blink, int picture, int n, int layer) { }
        public void Addcolorpick(double x, double y, double w, double h, int n, int layer) { }
        public void Addled(double x, double y, double w, double h, bool blink, int picture, int n, int layer) { }
        public void Addbackground(double x, double y, double w, double h, int picture, int n, int layer) { }
        public void Addfill(int color, int x, int y, int w, int h, double transparency, int n, int layer) { }
        public void AddUCCAM(int color, int x, int y, int w, int h, int n, int layer) { }
        public void Addcombobox(int x, int y, int w, int size, int color, int axes, int n, int layer) { }
        public void Addlabel(string text, string font, string align, int size, int color, int x, int y, int layer) { }
        public void Addcodeview(string text, string font, string align, int size, int color, int x, int y, int w, int h, int layer) { }
        public void Addcheckbox(string text, string font, int size, int color, int x, int y, int n, int layer) { }
        public void Addtab(string text, string font, string align, int size, int color, int x, int y, int w, int h, int picture, int n, int parent) { }
        public void Addfield(string text, string font, string align, int size, int color, double x, double y, int w, string type, double min, double max, int n, int parent) { }
        public void Addimageview(double x, double y, double w, double h, int n, int layer) { }
        public void Addmdi(string text, string font, string align, int size, int color, int x, int y, int w, int n, int parent) { }
        public void Addtoolpath(int x, int y, int w, int h, int layer) { }
        public void Addslider(int x, int y, int length, int c1, int c2, int min, int max, bool vertical, int n, int layer) { }
    }

    /// <summary>The host's main window: the two screens, the profile (LS) and the MDI.</summary>
    public class Mainform : Form
    {
        public UCScreen AS3 = new UCScreen();
        public UCScreen AS3jog = new UCScreen();
        public Profile LS;
        internal Executer exec;

        public void SendMDI(string code, bool wait) { exec.RunCode(code); }
    }

    /// <summary>The host's executer: machine state and the calls that act, as Entry uses them.</summary>
    public class Executer
    {
        public Mainform mainform;
        public bool[] LEDstates = new bool[2000];
        public double[] ivars = new double[10000];
        public double rotX, rotY, rotAngle;
        public ushort[] modbus = new ushort[65536];
        public double[] machpos = new double[6];
        public Tooltablestruct[] tooltable = new Tooltablestruct[97];
        public bool jogdisabled, rapidjogdisabled, guidisabled, macrostopped;
        public int currenttool, fixture = 54;
        public string gcodefile = "";
        public List<string> gcodelines = new List<string>();
        internal Host.PluginHost host;

        public Executer(Host.PluginHost host) { this.host = host; }

        void Print(string s) { host.Print(s); }

        // G-code and program
        internal void RunCode(string code)
        {
            macrostopped = false;
            Print("CODE: " + code);
            lock (machpos)
            {
                foreach (string line in code.Split('\n')) Execute(line.ToUpperInvariant());
                UpdateDRO();
            }
        }
        public void CodesyncCallfromplugin(string code) { RunCode(code); }
        public void CodelistCallfromplugin(List<string> codes) { foreach (string c in codes) RunCode(c); }
        public void Loadfile(string filename)
        {
            lock (gcodelines)
            {
                gcodelines.Clear();
                gcodelines.AddRange(File.ReadAllLines(filename));
                gcodefile = filename;
            }
            Print("LOADED: " + filename);
        }
        public bool IsLoading() { return false; }
        public string Getgcodefilename() { return gcodefile; }
        public string Getgcodelinetext(int row) { lock (gcodelines) return row >= 0 && row < gcodelines.Count ? gcodelines[row] : ""; }
        public string Getcurrgcodelinetext() { return Getgcodelinetext(0); }
        public int Getcurrentgcodelinenumber() { return 0; }
        public long Getcodetotalruntimemsec() { return 0; }
        public void RemoveRunfromhere() { }
        public void AddStatusmessage(string message) { Print("STATUS: " + message); }

        // Buttons, LEDs, variables, pins
        public void Callbutton(int n)
        {
            Print("CALLBUTTON: " + n);
            host.CallButton(n);
        }
        public bool GetLED(int n) { return n >= 0 && n < LEDstates.Length && LEDstates[n]; }
        public void SetLED(bool state, int n) { if (n >= 0 && n < LEDstates.Length) LEDstates[n] = state; }
        public double Getvar(int n) { return n >= 0 && n < ivars.Length ? ivars[n] : 0; }
        public void Setvar(double value, int n) { if (n >= 0 && n < ivars.Length) ivars[n] = value; }
        public void Setoutpin(int port, int pin) { Print("OUTPIN: " + port + " " + pin + " 1"); }
        public void Clroutpin(int port, int pin) { Print("OUTPIN: " + port + " " + pin + " 0"); }
        public bool IsValidPortPin(int port, int pin, bool isoutput) { return port >= 1 && port <= 5 && pin >= 1 && pin <= 17; }
        public int Getanaloginput(int channel) { return 0; }
        public int Getanalogoutput(int channel) { return 0; }
        public bool Isresetactive(bool show) { return GetLED(25); }
        public bool Ismacrostopped() { return macrostopped; }
        public int Ismacrorunning(int n) { return 0; }
        public void Stop() { host.StopPressed(); }
        public void StopWithDeccel() { host.StopPressed(); }
        public void Wait(int ms) { Thread.Sleep(ms); }
        public bool ShutdownApp(bool restart, bool ask) { return false; }

        public List<Functionproperties> Getbuttonsdescriptions() { return Table(Host.PluginHost.ButtonTable); }
        public List<Functionproperties> GetLEDsdescriptions() { return Table(Host.PluginHost.LEDTable); }
        static List<Functionproperties> Table(string[,] t)
        {
            var l = new List<Functionproperties>();
            for (int i = 0; i < t.GetLength(0); i++)
                l.Add(new Functionproperties { functioncode = int.Parse(t[i, 0]), functionname = t[i, 1], functiondescription = t[i, 2] });
            return l;
        }

        // Profile
        public string Readkey(string section, string key, string dflt) { return mainform.LS.Readkey(section, key, dflt); }
        public void Writekey(string section, string key, string value) { mainform.LS.Writekey(section, key, value); }

        // Other plug-ins
        public object Informplugin(string file, object message) { return host.Call(file, "Informplugin_event", message); }
        public void Informplugins(object message) { foreach (var p in host.Plugins) host.Call(p, "Informplugins_event", message); }
        public int Showplugin(string file) { return host.CallOnUI(file, "Showup_event"); }
        public void Pluginshowup(string file) { host.CallOnUI(file, "Showup_event"); }
        public int Configplugin(string file) { return host.CallOnUI(file, "Configure_event"); }

        // GUI
        public void Jogdisable(bool disable) { if (jogdisabled != disable) Print("JOGDISABLE: " + disable); jogdisabled = disable; }
        public void Jograpiddisable(bool disable) { rapidjogdisabled = disable; }
        public void DisableGUI(bool disable) { guidisabled = disable; }
        public bool IsGUIdisabled() { return guidisabled; }
        public bool Isfillshown() { return false; }
        public void Getmainwindowproperties(out Point location, out Size size) { location = mainform.Location; size = mainform.Size; }
        public List<Datatypes.Layerdatastruct> Getlayerslist(bool isAS3) { return new List<Datatypes.Layerdatastruct>(); }
        public void ChangeaxisDROvalue(int axis, string val) { }
        public void Setlaserimage(Image img, double x, double y, double w, double h, double overrun) { }

        // Machine: moves end at once; work offsets per fixture G54..G59, G92, tool offset (Z)
        public double[,] workoffsets = new double[6, 6];
        public double[] g92 = new double[6];
        public double tooloffset;
        public string motion = "G0", plane = "G17";
        /// <summary>Per axis, the machine positions where a G31 move meets a surface.</summary>
        public readonly List<double>[] surfaces = Enumerable.Range(0, 6).Select(i => new List<double>()).ToArray();

        /// <summary>Work position = machine position - offset, for fixture f (0 = G54) and axis a.</summary>
        double Offset(int f, int a) { return workoffsets[f, a] + g92[a] + (a == 2 ? tooloffset : 0); }

        /// <summary>One line: G0/G1 (G53: machine coordinates), G31, G10 L2 Pn, G4, plane and fixture; the rest is only logged.</summary>
        void Execute(string line)
        {
            var g = new List<double>();
            var axes = new Dictionary<int, double>();
            double p = 0, l = 0;
            foreach (System.Text.RegularExpressions.Match m in System.Text.RegularExpressions.Regex.Matches(line, @"([A-Z])\s*([-+]?[0-9]*\.?[0-9]+)"))
            {
                double v = double.Parse(m.Groups[2].Value, System.Globalization.CultureInfo.InvariantCulture);
                char c = m.Groups[1].Value[0];
                int axis = "XYZABC".IndexOf(c);
                if (c == 'G') g.Add(v);
                else if (c == 'P') p = v;
                else if (c == 'L') l = v;
                else if (axis >= 0) axes[axis] = v;
            }
            foreach (double code in g)
            {
                if (code == 0 || code == 1) motion = "G" + code;
                if (code >= 17 && code <= 19) plane = "G" + code;
                if (code >= 54 && code <= 59) fixture = (int)code;
            }
            if (g.Contains(10) && l == 2)
            {
                int f = p == 0 ? fixture - 54 : (int)p - 1;
                foreach (var a in axes) workoffsets[f, a.Key] = a.Value;
                return;
            }
            // A G4 line returns here without pausing, unlike standard G-code, where G4 dwells for
            // the time given by P before the next line runs.
            if (g.Contains(4) || axes.Count == 0) return;
            double[] start = (double[])machpos.Clone(), end = (double[])machpos.Clone();
            // Every axis word is taken as an absolute target, plus the active fixture's offset
            // unless G53 is present. A G91 in the line changes nothing here, unlike standard
            // G-code, where G91 makes axis words incremental distances from the current position.
            // With fixture G54 offset X=10 and machpos X=5, "G91 X2" moves to machine X=12, not 7.
            // An F word is matched by the pattern but never used, so feed rate has no effect on
            // any move.
            foreach (var a in axes) end[a.Key] = g.Contains(53) ? a.Value : a.Value + Offset(fixture - 54, a.Key);
            double t = 1;
            bool hit = false;
            if (g.Contains(31))
            {
                for (int a = 0; a < 6; a++)
                    lock (surfaces[a])
                        foreach (double s in surfaces[a])
                        {
                            if (end[a] == start[a]) continue;
                            double ts = (s - start[a]) / (end[a] - start[a]);
                            if (ts > 0 && ts <= t) { t = ts; hit = true; }
                        }
            }
            for (int a = 0; a < 6; a++) machpos[a] = start[a] + t * (end[a] - start[a]);
            if (!g.Contains(31)) return;
            for (int a = 0; a < 6; a++) ivars[5061 + a] = machpos[a] - Offset(fixture - 54, a);
            ivars[5060] = hit ? 0 : 1;
            SetLED(hit, 244);
            Print(hit ? "PROBE: contact" : "PROBE: no contact");
        }

        /// <summary>The DRO fields: machine and work positions, offsets, tool and the modal text.</summary>
        internal void UpdateDRO()
        {
            UCScreen s = mainform.AS3;
            for (int a = 0; a < 6; a++)
            {
                s.Setfield(machpos[a], 871 + a);
                s.Setfield(g92[a], 500 + a);
                for (int f = 0; f < 6; f++)
                {
                    s.Setfield(workoffsets[f, a], 133 + 6 * f + a);
                    s.Setfield(machpos[a] - Offset(f, a), 97 + 6 * f + a);
                }
            }
            s.Setfield(tooloffset, 169);
            s.Setfield(currenttool, 897);
            // The distance-mode entry in this text is always G90, because the parser never tracks
            // G91.
            s.Setfieldtext(motion + "|" + plane + "|G40|G49|G50|G" + fixture + "|G64|G69|G90|G94|G98", 877);
        }

        public bool IsMoving() { return false; }
        public double GetXmachpos() { return machpos[0]; }
        public double GetYmachpos() { return machpos[1]; }
        public double GetZmachpos() { return machpos[2]; }
        public double GetAmachpos() { return machpos[3]; }
        public double GetBmachpos() { return machpos[4]; }
        public double GetCmachpos() { return machpos[5]; }
        public double GetXpos() { return machpos[0]; }
        public double GetYpos() { return machpos[1]; }
        public double GetZpos() { return machpos[2]; }
        public double GetApos() { return machpos[3]; }
        public double GetBpos() { return machpos[4]; }
        public double GetCpos() { return machpos[5]; }
        public double GetXscale() { return 1; }
        public double GetYscale() { return 1; }
        public double GetZscale() { return 1; }
        public double GetAscale() { return 1; }
        public double GetBscale() { return 1; }
        public double GetCscale() { return 1; }
        public double getcurrentfeedrate() { return 0; }
        public double Getactualmodalcode(int group) { return 0; }
        public void Setaxishomestate(int axis, bool homed) { SetLED(homed, 56 + axis); }
        public void Disableproberadius(bool disable) { SetLED(disable, 262); }
        /// <summary>Tool diameters from the profile, [Tooltablevalues] Tooldiameter&lt;n&gt;.</summary>
        public Tooltablestruct[] Gettooltabledata()
        {
            for (int i = 1; i < tooltable.Length; i++)
                double.TryParse(Readkey("Tooltablevalues", "Tooldiameter" + i, "0"), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out tooltable[i].Dia);
            return tooltable;
        }
        public int Getcurrenttool() { return currenttool; }
        public int Getnewtool() { return currenttool; }
        public void Setcurrenttool(int n) { currenttool = n; lock (machpos) UpdateDRO(); }
        public int JogOnSpeed(int axis, bool dir, double speed) { return 0; }
        public int AddLinearMoveRel(int axis, double step, int count, double speed, bool dir) { return 0; }
        public void Swapaxis(int a1, int a2) { }
        public void Slaveaxis(int master, int slave) { }
        public void Resetswapaxis() { }
        public void Getcutdistancestatistics(out double X, out double Y, out double Z, out double A, out double B, out double C, out double CutX, out double CutY, out double CutZ, out double CutA, out double CutB, out double CutC)
        {
            X = Y = Z = A = B = C = CutX = CutY = CutZ = CutA = CutB = CutC = 0;
        }

        // Modbus registers
        public ushort[] GetAllModbusArray() { return modbus; }
        public bool SetModbusregister(int n, ushort value) { return SetModbusregisters(n, new[] { value }); }
        public bool SetModbusregisters(int start, ushort[] values)
        {
            if (start < 0 || start + values.Length > modbus.Length) return false;
            lock (modbus) Array.Copy(values, 0, modbus, start, values.Length);
            return true;
        }
        public bool GetModbusregister(int n, out ushort value)
        {
            bool ok = GetModbusregisters(n, 1, out ushort[] v);
            value = ok ? v[0] : (ushort)0;
            return ok;
        }
        public bool GetModbusregisters(int start, int count, out ushort[] values)
        {
            values = new ushort[Math.Max(count, 0)];
            if (start < 0 || count < 0 || start + count > modbus.Length) return false;
            lock (modbus) Array.Copy(modbus, start, values, 0, count);
            return true;
        }
    }
}

namespace Datatypes
{
    public struct Layerdatastruct
    {
        public int layernumber;
    }
}
