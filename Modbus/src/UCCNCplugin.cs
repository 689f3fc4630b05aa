/*
 * Connects the Modbus master to the host. On init it creates the form, loads the stored
 * connections into it and starts the polling loop of each enabled connection. On shutdown it stops
 * every loop before saving and closing the form. Settings are stored as string keys in the
 * "Modbus" profile section and are found by reflection over public fields of simple types, so
 * adding such a field to a connection, its TCP or serial details, or a function makes it persist
 * with no further code.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Plugininterface;

namespace Modbus
{
    /// <summary>
    /// The Modbus master plug-in: keeps the connections and their functions in the profile, runs a
    /// polling loop for each enabled connection and shows the configuration window.
    /// </summary>
    public class UCCNCplugin
    {
        internal const string Section = "Modbus";
        public Entry UC;
        public ModbusForm myform;

        /// <summary>
        /// The form must exist before LoadConfig, which reads myform.Modbus and creates connections
        /// through myform.
        /// </summary>
        public void Init_event(Entry UC)
        {
            this.UC = UC;
            myform = new ModbusForm(this);
            LoadConfig();
            foreach (MyModbus.ModbusConnection c in myform.Modbus.conns)
                if (c.Enabled) c.Modloopinst.Start();
        }

        public Entry.Pluginproperties Getproperties_event(Entry.Pluginproperties Properties)
        {
            Properties.author = "Modbus plug-in";
            Properties.pluginname = "Modbus";
            Properties.pluginversion = "1.0";
            return Properties;
        }

        public void Configure_event() { Showup_event(); }

        public void Startup_event() { }

        public void Showup_event()
        {
            myform.Show();
            myform.BringToFront();
        }

        public void Shutdown_event()
        {
            // Stop joins each loop thread, so no loop still touches the connections or the host
            // during saving and closing.
            foreach (MyModbus.ModbusConnection c in myform.Modbus.conns)
                c.Modloopinst.Stop();
            SaveConfig();
            myform.Closeform();
        }

        public void Loop_event() { }

        public object Informplugin_event(object Message) { return null; }

        public void Buttonpress_event(int buttonnumber, bool onscreen) { }

        /// <summary>The settings of an object: its public fields of plain types.</summary>
        internal static FieldInfo[] Settings(object o)
        {
            // Keeps string, int, bool, byte and enum fields; nested objects such as TCPdetails are
            // skipped here and saved under their own prefix, and Connectionnumber is never stored.
            return o.GetType().GetFields().Where(f => f.FieldType == typeof(string) || f.FieldType == typeof(int) || f.FieldType == typeof(bool)
                || f.FieldType == typeof(byte) || f.FieldType.IsEnum).Where(f => f.Name != "Connectionnumber").ToArray();
        }

        internal static void Set(object o, FieldInfo f, string text)
        {
            // Enums are parsed by name, matching the Convert.ToString output used in Save; other
            // types use Convert.ChangeType, which throws on text that does not fit the field type.
            f.SetValue(o, f.FieldType.IsEnum ? Enum.Parse(f.FieldType, text) : Convert.ChangeType(text, f.FieldType));
        }

        private void Save(string prefix, object o)
        {
            // Keys look like "C0.TCP.Portnumber" or "C1.F2.Slaveaddress".
            foreach (FieldInfo f in Settings(o)) UC.Writekey(Section, prefix + f.Name, Convert.ToString(f.GetValue(o)));
        }

        private void Load(string prefix, object o)
        {
            foreach (FieldInfo f in Settings(o))
            {
                string text = UC.Readkey(Section, prefix + f.Name, "");
                // A missing or empty key leaves the field at the default of the freshly created
                // object.
                if (text != "") Set(o, f, text);
            }
        }

        /// <summary>Connections count, then per connection C{i}.field (TCP., Serial.) and its functions C{i}.F{j}.field.</summary>
        public void SaveConfig()
        {
            MyModbus m = myform.Modbus;
            // The counts are written so LoadConfig knows how many C{i} and F{j} prefixes to read
            // back.
            UC.Writekey(Section, "Connections", m.conns.Count.ToString());
            for (int i = 0; i < m.conns.Count; i++)
            {
                MyModbus.ModbusConnection c = m.conns[i];
                Save("C" + i + ".", c);
                Save("C" + i + ".TCP.", c.TCPdetails);
                Save("C" + i + ".Serial.", c.Serialdetails);
                UC.Writekey(Section, "C" + i + ".Functions", c.Functions.Count.ToString());
                for (int j = 0; j < c.Functions.Count; j++) Save("C" + i + ".F" + j + ".", c.Functions[j]);
            }
        }

        public void LoadConfig()
        {
            MyModbus m = myform.Modbus;
            int count;
            // Unparsable text leaves count at 0, so no connections are loaded.
            int.TryParse(UC.Readkey(Section, "Connections", "0"), out count);
            for (int i = 0; i < count; i++)
            {
                // Fields without stored keys keep the defaults this fresh connection gets from the
                // form.
                MyModbus.ModbusConnection c = myform.NewConnection("");
                Load("C" + i + ".", c);
                Load("C" + i + ".TCP.", c.TCPdetails);
                Load("C" + i + ".Serial.", c.Serialdetails);
                int functions;
                int.TryParse(UC.Readkey(Section, "C" + i + ".Functions", "0"), out functions);
                for (int j = 0; j < functions; j++)
                {
                    MyModbus.ModbusConnection.ModbusFunction f = new MyModbus.ModbusConnection.ModbusFunction("");
                    Load("C" + i + ".F" + j + ".", f);
                    c.Functions.Add(f);
                }
            }
        }
    }
}
