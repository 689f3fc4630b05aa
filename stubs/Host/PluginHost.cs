// Stand-in for the CNC control host program, which is not ours: it loads every plug-in from the
// Plugins folder through Plugininterface.Entry, calls their events as the host does, keeps the
// state they read and write, and takes typed commands (see the README).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using UCCNC;

namespace Host
{
    /// <summary>One loaded plug-in: its file name and its Plugininterface.Entry.</summary>
    public class Plugin
    {
        public string File;
        public object Entry;
    }

    public class PluginHost
    {
        public static readonly string[,] ButtonTable = {
            { "128", "Cyclestart", "Starts the loaded program" }, { "130", "Cyclestop", "Stops the program" },
            { "144", "Reset", "Toggles the reset" }, { "512", "Resetset", "Turns the reset on" },
            { "513", "Resetclear", "Turns the reset off" }, { "167", "Apply", "Applies the settings" },
            { "168", "Save", "Saves the settings" }, { "226", "MPGmode1", "Handwheel mode 1" },
            { "228", "MPGmode2", "Handwheel mode 2" } };
        public static readonly string[,] LEDTable = {
            { "25", "Reset", "The reset is on" }, { "54", "Cyclerunning", "The program runs" },
            { "56", "Xhomed", "X axis homed" }, { "218", "Demo", "Demo mode" }, { "244", "Probe", "Probe input" } };

        public readonly Executer Exec;
        public readonly Mainform Mainform;
        public readonly List<Plugin> Plugins = new List<Plugin>();
        public readonly string PluginsFolder;
        readonly TextWriter output;
        Thread loopThread;
        volatile bool running;

        /// <summary>Starts the UI thread and builds the main form; Load brings in the plug-ins.</summary>
        public PluginHost(string pluginsFolder, string profileName, TextWriter output)
        {
            this.output = output;
            PluginsFolder = pluginsFolder;
            CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            AppDomain.CurrentDomain.AssemblyResolve += ResolveFromPlugins;
            Exec = new Executer(this);
            var ready = new ManualResetEvent(false);
            Mainform mf = null;
            var ui = new Thread(() =>
            {
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                mf = new Mainform { Text = "Host stand-in", ShowInTaskbar = false };
                mf.CreateControl();
                IntPtr h = mf.Handle;
                ready.Set();
                // Mono's X11 driver can throw from its own message queue (InvalidOperationException,
                // NullReferenceException) when plug-ins touch controls from other threads; the
                // loop then runs on.
                while (true)
                {
                    try { Application.Run(); return; }
                    catch (Exception e) when (e is InvalidOperationException || e is NullReferenceException) { Print("UI: " + e.Message); }
                }
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.IsBackground = true;
            ui.Start();
            ready.WaitOne();
            Mainform = mf;
            Mainform.exec = Exec;
            Exec.mainform = Mainform;
            string profileFolder = Path.Combine(Application.StartupPath, "Profiles");
            Mainform.LS = new Profile(Path.Combine(profileFolder, profileName + ".pro"));
            // These status fields get fixed text here, with demo mode, an empty license name and a
            // set device, whereas the real host fills them from its own build, the loaded profile,
            // its license and the device it is connected to.
            Mainform.AS3.Setfieldtext("Software version: 1.2115", 902);
            Mainform.AS3.Setfieldtext("Profile: " + profileName, 900);
            Mainform.AS3.Setfieldtext("Licensed to: ", 901);
            Mainform.AS3.Setfieldtext("Mode: Demo", 906);
            Mainform.AS3.Setfieldtext("Device: UC100", 907);
            Mainform.AS3.Setfieldtext("4", 195);
            Exec.UpdateDRO();
        }

        Assembly ResolveFromPlugins(object sender, ResolveEventArgs args)
        {
            string f = Path.Combine(PluginsFolder, new AssemblyName(args.Name).Name + ".dll");
            return System.IO.File.Exists(f) ? Assembly.LoadFrom(f) : null;
        }

        public void Print(string s)
        {
            lock (output) { output.WriteLine(s); output.Flush(); }
        }

        /// <summary>Loads every DLL of the Plugins folder (or the named ones), then Init and Startup, then the loop.</summary>
        public void Start(params string[] only)
        {
            OnUI(() =>
            {
                Type entryType = Assembly.Load("Plugininterface").GetType("Plugininterface.Entry");
                foreach (string path in Directory.GetFiles(PluginsFolder, "*.dll").OrderBy(f => f))
                {
                    string file = Path.GetFileName(path);
                    if (only.Length > 0 && !only.Contains(file, StringComparer.OrdinalIgnoreCase)) continue;
                    object entry = Activator.CreateInstance(entryType);
                    if ((bool)Invoke(entry, "Get_event", file, Exec)) Plugins.Add(new Plugin { File = file, Entry = entry });
                    else Print("NOT LOADED: " + file);
                }
                foreach (Plugin p in Plugins.ToArray())
                {
                    try { Invoke(p.Entry, "Init_event"); }
                    catch (Exception e) { Print("INIT FAILED: " + p.File + " " + e.Message); }
                }
                foreach (Plugin p in Plugins) Invoke(p.Entry, "Startup_event");
            });
            running = true;
            loopThread = new Thread(() =>
            {
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                while (running)
                {
                    foreach (Plugin p in Plugins) Invoke(p.Entry, "Loop_event");
                    Thread.Sleep(40);
                }
            }) { IsBackground = true };
            loopThread.Start();
        }

        /// <summary>Stops the loop and sends Shutdown_event to every plug-in on the UI thread.</summary>
        public void Quit()
        {
            running = false;
            loopThread?.Join();
            OnUI(() => { foreach (Plugin p in Plugins) Invoke(p.Entry, "Shutdown_event"); });
        }

        static object Invoke(object entry, string method, params object[] args)
        {
            try { return entry.GetType().GetMethod(method).Invoke(entry, args); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        public Plugin Find(string file)
        {
            return Plugins.FirstOrDefault(p => string.Equals(p.File, file, StringComparison.OrdinalIgnoreCase));
        }

        public object Call(string file, string method, params object[] args)
        {
            Plugin p = Find(file);
            return p == null ? null : Call(p, method, args);
        }

        public object Call(Plugin p, string method, params object[] args) { return Invoke(p.Entry, method, args); }

        /// <summary>Runs a call on the UI thread and waits for it (directly when already there).</summary>
        public void OnUI(Action a)
        {
            if (Mainform.InvokeRequired) Mainform.Invoke(a); else a();
        }

        /// <summary>An event that may show a form: on the UI thread, without waiting for it when called from elsewhere.</summary>
        public int CallOnUI(string file, string method, params object[] args)
        {
            Plugin p = Find(file);
            if (p == null) return -1;
            if (!Mainform.InvokeRequired) return (int)Call(p, method, args);
            Mainform.BeginInvoke(new Action(() => Call(p, method, args)));
            return 0;
        }

        void OnUIAsync(Action a) { Mainform.BeginInvoke(a); }

        /// <summary>A press of host button n: every plug-in's Buttonpress_event.</summary>
        public void PressButton(int n, bool onscreen)
        {
            // Apply (167) and Save (168) stay down for a moment, as a press the plug-ins can see.
            bool apply = n == 167 || n == 168;
            // Apply and Save are only shown as held down and passed on to the plug-ins here; the
            // host itself neither applies nor saves any settings, unlike the real host.
            if (apply) Mainform.AS3.Switchbutton(true, n);
            foreach (Plugin p in Plugins) Call(p, "Buttonpress_event", n, onscreen);
            if (apply) { Thread.Sleep(200); Mainform.AS3.Switchbutton(false, n); }
        }

        /// <summary>Callbutton: the host's own effect for the codes it knows, then every plug-in's Buttonpress_event.</summary>
        public void CallButton(int n)
        {
            // Only these six codes have an effect of the host's own here, and they only change
            // LEDs or the reset state. Other codes reach the plug-ins' Buttonpress_event and
            // change nothing else, so Cyclestart (128), for example, starts no program, unlike in
            // the real host.
            switch (n)
            {
                case 512: SetReset(true); break;
                case 513: SetReset(false); break;
                case 144: SetReset(!Exec.GetLED(25)); break;
                case 130: StopPressed(); break;
                case 545: Exec.SetLED(true, 243); break;
                case 546: Exec.SetLED(false, 243); break;
            }
            PressButton(n, false);
        }

        public void SetReset(bool on)
        {
            bool was = Exec.GetLED(25);
            Exec.SetLED(on, 25);
            if (was != on) foreach (Plugin p in Plugins) Call(p, "Resetchanged_event", on);
        }

        /// <summary>
        /// A stop here only turns off the Cyclerunning LED (54), marks macros as stopped and raises
        /// Stoppressed_event. There is no running program or motion to halt, as the real host
        /// would.
        /// </summary>
        public void StopPressed()
        {
            Exec.SetLED(false, 54);
            Exec.macrostopped = true;
            foreach (Plugin p in Plugins) Call(p, "Stoppressed_event");
        }

        static object Field(object o, string name) { return o.GetType().GetField(name).GetValue(o); }

        static string Show(object o)
        {
            if (o == null) return "null";
            if (o is IEnumerable e && !(o is string)) return string.Join(", ", e.Cast<object>());
            return o.ToString();
        }

        /// <summary>One typed command (see the README). Returns false on quit.</summary>
        public bool Command(string line)
        {
            string[] w = line.Trim().Split(new[] { ' ' }, 4, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length == 0) return true;
            string rest2 = w.Length > 2 ? line.Trim().Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries)[2] : null;
            string rest1 = w.Length > 1 ? line.Trim().Split(new[] { ' ' }, 2, StringSplitOptions.RemoveEmptyEntries)[1] : "";
            int n = 0;
            if (w.Length > 1) int.TryParse(w[1], out n);
            UCScreen scr = Mainform.AS3;
            switch (w[0].ToLowerInvariant())
            {
                case "plugins":
                    foreach (Plugin p in Plugins)
                    {
                        object props = Field(p.Entry, "Plugproperties");
                        Print("PLUGIN: " + p.File + " | " + Field(props, "pluginname") + " | " + Field(props, "pluginversion") + " | " + Field(props, "author"));
                    }
                    break;
                case "show": CallOnUIAsync(w[1], "Showup_event"); break;
                case "config": CallOnUIAsync(w[1], "Configure_event"); break;
                case "button": new Thread(() => PressButton(n, true)) { IsBackground = true }.Start(); break;
                case "jogfield":
                    scr = Mainform.AS3jog;
                    goto case "field";
                case "field":
                    if (rest2 != null) scr.Setfieldtext(rest2, n);
                    Print("FIELD " + n + ": " + scr.Getfield(n));
                    break;
                case "click": OnUIAsync(() => { foreach (Plugin p in Plugins) Call(p, "Textfieldclick_event", n, true); }); break;
                case "type":
                    scr.Setfieldtext(rest2 ?? "", n);
                    OnUIAsync(() => { foreach (Plugin p in Plugins) Call(p, "Textfieldtexttyped_event", n, true, rest2 ?? ""); });
                    break;
                case "led":
                    if (w.Length > 2) Exec.SetLED(w[2] == "1", n);
                    Print("LED " + n + ": " + (Exec.GetLED(n) ? 1 : 0));
                    break;
                case "var":
                    if (w.Length > 2) Exec.Setvar(double.Parse(w[2], CultureInfo.InvariantCulture), n);
                    Print("VAR " + n + ": " + Exec.Getvar(n).ToString(CultureInfo.InvariantCulture));
                    break;
                case "combo":
                    if (rest2 != null)
                    {
                        if (!scr.Getlist(n).Contains(rest2)) scr.Addcomboboxitem(rest2, n);
                        scr.Updatecomboboxselection(scr.Getlist(n).IndexOf(rest2), n);
                    }
                    Print("COMBO " + n + ": " + scr.Getcomboboxselection(n));
                    break;
                case "check":
                    if (w.Length > 2) scr.Setcheckboxstate(w[2] == "1", n);
                    Print("CHECK " + n + ": " + (scr.Getcheckboxstate(n) ? 1 : 0));
                    break;
                case "key":
                    string[] k = line.Trim().Split(new[] { ' ' }, 4, StringSplitOptions.RemoveEmptyEntries);
                    if (k.Length > 3) Exec.Writekey(k[1], k[2], k[3]);
                    Print("KEY " + k[1] + " " + k[2] + ": " + Exec.Readkey(k[1], k[2], ""));
                    break;
                case "inform":
                    object msg = rest2;
                    new Thread(() => Print("RETURN: " + Show(Exec.Informplugin(w[1], msg)))) { IsBackground = true }.Start();
                    break;
                case "broadcast": Exec.Informplugins(rest1); break;
                case "fixture":
                    Exec.fixture = n;
                    lock (Exec.machpos) Exec.UpdateDRO();
                    foreach (Plugin p in Plugins) Call(p, "Fixturechanged_event", n);
                    break;
                case "reset": SetReset(n == 1); break;
                case "stop": StopPressed(); break;
                case "macroerror":
                    string[] lines = rest1.Split('|');
                    foreach (Plugin p in Plugins) Call(p, "Macroerrormessage_event", new object[] { lines });
                    break;
                case "load": Exec.Loadfile(rest1); break;
                case "code": Exec.RunCode(rest1); break;
                case "surface":
                    int axis = w.Length > 1 ? "XYZABC".IndexOf(w[1].ToUpperInvariant()) : -1;
                    if (axis < 0) { Print("SURFACE: X, Y, Z, A, B or C"); break; }
                    lock (Exec.surfaces[axis])
                    {
                        Exec.surfaces[axis].Clear();
                        foreach (string s in rest1.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Skip(1)) Exec.surfaces[axis].Add(double.Parse(s, CultureInfo.InvariantCulture));
                        Print("SURFACE " + w[1] + ": " + string.Join(" ", Exec.surfaces[axis]));
                    }
                    break;
                case "quit": Quit(); return false;
                default: Print("UNKNOWN COMMAND: " + line); break;
            }
            return true;
        }

        void CallOnUIAsync(string file, string method)
        {
            if (Find(file) == null) Print("NO PLUGIN: " + file);
            else OnUIAsync(() => Print(method + ": " + Call(file, method)));
        }
    }

    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            TextWriter stdout = Console.Out;
            var host = new PluginHost(Path.Combine(Application.StartupPath, "Plugins"), args.Length > 0 ? args[0] : "Default", stdout);
            host.Start();
            stdout.WriteLine("READY: " + host.Plugins.Count + " plug-ins");
            string line;
            while ((line = Console.In.ReadLine()) != null)
                if (!host.Command(line)) break;
            if (line == null) host.Quit();
            Thread.Sleep(500);
            stdout.WriteLine("BYE");
            Environment.Exit(0);
            return 0;
        }
    }
}
