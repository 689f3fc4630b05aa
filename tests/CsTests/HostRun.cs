using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Host;

namespace CsTests
{
    /// <summary>The host stand-in as Host.exe starts it, with its output kept for the test.</summary>
    public sealed class HostRun : IDisposable
    {
        public readonly PluginHost Host;
        readonly StringWriter log = new StringWriter();
        readonly TextWriter console = Console.Out;

        public HostRun(string profile, bool freshProfile = true)
        {
            string file = Path.Combine(Application.StartupPath, "Profiles", profile + ".pro");
            if (freshProfile && File.Exists(file)) File.Delete(file);
            Host = new PluginHost(Path.Combine(Application.StartupPath, "Plugins"), profile, log);
        }

        public string Output { get { lock (log) return log.ToString(); } }

        public static void WaitFor(Func<bool> condition, int ms = 5000)
        {
            for (int t = 0; t < ms && !condition(); t += 20) Thread.Sleep(20);
            if (!condition()) throw new TimeoutException("condition not met in " + ms + " ms");
        }

        public void WaitOutput(string text) { WaitFor(() => Output.Contains(text)); }

        public T OnUI<T>(Func<T> f)
        {
            T r = default(T);
            Host.OnUI(() => r = f());
            return r;
        }

        /// <summary>The open form whose title starts with the text, read on the UI thread.</summary>
        public Form FindForm(string title)
        {
            return OpenForms().FirstOrDefault(f => !f.IsDisposed && f.Text.StartsWith(title));
        }

        /// <summary>The open forms of every thread; taken again when another thread opens one meanwhile.</summary>
        public Form[] OpenForms()
        {
            for (int i = 0; ; i++)
            {
                try { return OnUI(() => Application.OpenForms.Cast<Form>().ToArray()); }
                catch (InvalidOperationException) when (i < 20) { Thread.Sleep(10); }
            }
        }

        public Form WaitForm(string title)
        {
            return WaitForm(f => f.IsHandleCreated && f.Text.StartsWith(title));
        }

        /// <summary>The first visible open form that matches, once there is one.</summary>
        public Form WaitForm(Func<Form, bool> match)
        {
            Form f = null;
            WaitFor(() => (f = OpenForms().FirstOrDefault(x => !x.IsDisposed && x.Visible && match(x))) != null);
            return f;
        }

        /// <summary>Runs a call on the thread of the form (or control) it reads.</summary>
        public static T On<T>(Control c, Func<T> f) { return (T)c.Invoke(f); }

        /// <summary>A field of the plug-in object that the host loaded from the file.</summary>
        public object PluginField(string file, string field)
        {
            object plugin = ((Plugininterface.Entry)Host.Find(file).Entry).Plugproperties.plugininstance;
            return plugin.GetType().GetField(field, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).GetValue(plugin);
        }

        /// <summary>A shared field of a type (a VB module) in the plug-in's assembly.</summary>
        public object PluginModule(string file, string type, string field)
        {
            Assembly plugin = ((Plugininterface.Entry)Host.Find(file).Entry).Plugproperties.plugintype.Assembly;
            Type t = plugin.GetTypes().First(x => x.Name == type);
            return t.GetField(field, BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic).GetValue(null);
        }

        public Control Find(Form f, string name) { return OnUI(() => f.Controls.Find(name, true).FirstOrDefault()); }

        /// <summary>Ends the host and closes its forms before it returns; the Console plug-in's writer is taken off the process's Console.</summary>
        public void Dispose()
        {
            Host.Quit();
            Console.SetOut(console);
            Thread.Sleep(100);
            Host.Mainform.Invoke(new Action(Application.ExitThread));
        }
    }
}
