/*
 * An editor for the Modbus setup. Root tree nodes are connections and their children are
 * functions; node indexes map straight onto conns and each connection's Functions. Selecting a
 * node rebuilds an input for every setting field of the selected objects, and Apply writes the
 * values back through reflection. Any structural change or Apply goes through Changed, which
 * redraws, saves and restarts the loops. A half-second UI timer keeps the error box current, and
 * closing by the user only hides the window until Closeform is called.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

namespace Modbus
{
    /// <summary>
    /// The configuration window: the tree of connections and functions, an editor for every field
    /// of the selected one, and the errors of the selected connection. A user's close only hides it.
    /// </summary>
    public class ModbusForm : Form
    {
        public MyModbus Modbus;
        private UCCNCplugin Pluginmain;
        private Modbusinterface intface = new Modbusinterface();
        private bool mustclose = false;
        private TreeView tree = new TreeView { Name = "tree" };
        private FlowLayoutPanel editor = new FlowLayoutPanel { Name = "editor", FlowDirection = FlowDirection.TopDown, WrapContents = false, AutoScroll = true };
        private TextBox errors = new TextBox { Name = "errors", Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };
        /// <summary>
        /// This is the Windows Forms timer, so Tick, and with it ShowErrors, runs on the UI thread.
        /// </summary>
        private Timer timer = new Timer { Interval = 500 };
        /// <summary>
        /// Each entry ties an input to the field and the owning object it edits, so that Apply can
        /// write the value back to the right object.
        /// </summary>
        private List<Tuple<object, FieldInfo, Control>> inputs = new List<Tuple<object, FieldInfo, Control>>();

        public ModbusForm(UCCNCplugin Pluginmain)
        {
            this.Pluginmain = Pluginmain;
            Modbus = new MyModbus(this);
            Text = "Modbus";
            ClientSize = new Size(640, 480);
            tree.SetBounds(8, 8, 240, 400);
            tree.HideSelection = false;
            tree.AfterSelect += (s, e) => ShowEditor();
            editor.SetBounds(256, 8, 376, 330);
            errors.SetBounds(256, 344, 376, 64);
            Controls.AddRange(new Control[] { tree, editor, errors });
            AddButton("btnAddConnection", "Add connection", 8, (s, e) => { NewConnection("Connection"); Changed(); });
            AddButton("btnAddFunction", "Add function", 90, (s, e) => AddFunction());
            AddButton("btnRemove", "Remove", 172, (s, e) => Remove());
            AddButton("btnApply", "Apply", 554, (s, e) => Apply());
            timer.Tick += (s, e) => ShowErrors();
            timer.Start();
            // A close is cancelled and turned into a hide unless Closeform has set mustclose.
            FormClosing += (s, e) => { if (!mustclose) { e.Cancel = true; Hide(); } };
            VisibleChanged += (s, e) => { if (Visible) Modbus.GenerateTree(tree); };
            CreateHandle();
        }

        private void AddButton(string name, string text, int x, EventHandler click)
        {
            Button b = new Button { Name = name, Text = text, Location = new Point(x, 416), Size = new Size(78, 56) };
            b.Click += click;
            Controls.Add(b);
        }

        public MyModbus.ModbusConnection NewConnection(string description)
        {
            MyModbus.ModbusConnection c = new MyModbus.ModbusConnection(description, intface, Pluginmain.UC);
            // The number is the count before the add, so the first connection gets 0.
            c.Setconnectionnumber(Modbus.conns.Count);
            Modbus.AddConnection(c);
            return c;
        }

        /// <summary>
        /// A root node gives its own index and a function node gives its parent's. No selection
        /// gives -1.
        /// </summary>
        private int Connection() { TreeNode n = tree.SelectedNode; return n == null ? -1 : n.Parent == null ? n.Index : n.Parent.Index; }

        private void AddFunction()
        {
            int c = Connection();
            if (c < 0) return;
            Modbus.AddFunction(c, new MyModbus.ModbusConnection.ModbusFunction("Function"));
            Changed();
        }

        private void Remove()
        {
            TreeNode n = tree.SelectedNode;
            if (n == null) return;
            // A node with a parent is a function; one without is a connection.
            if (n.Parent != null)
                Modbus.RemoveFunction(n.Parent.Index, n.Index);
            else
                RemoveConnection(n.Index);
            Changed();
        }

        /// <summary>Stops the connection's loop, removes it and renumbers the later connections.</summary>
        public void RemoveConnection(int i)
        {
            // The loop is stopped before the connection leaves the list.
            Modbus.conns[i].Modloopinst.Stop();
            Modbus.RemoveConnection(i);
            // This keeps numbers equal to indexes. Removing 1 from 0..3 renumbers the old 2 and 3
            // as 1 and 2.
            for (int k = i; k < Modbus.conns.Count; k++) Modbus.conns[k].Setconnectionnumber(k);
        }

        /// <summary>Redraws the tree, saves the configuration and runs the enabled connections anew, with their edited details.</summary>
        private void Changed()
        {
            Modbus.GenerateTree(tree);
            Pluginmain.SaveConfig();
            foreach (MyModbus.ModbusConnection c in Modbus.conns)
            {
                // Every loop is stopped and then restarted only if enabled, so running loops pick
                // up edits and disabled ones stay stopped.
                c.Modloopinst.Stop();
                if (c.Enabled) c.Modloopinst.Start();
            }
        }

        /// <summary>The objects whose fields the selected node edits.</summary>
        private object[] Selected()
        {
            TreeNode n = tree.SelectedNode;
            if (n == null) return new object[0];
            if (n.Parent != null) return new object[] { Modbus.conns[n.Parent.Index].Functions[n.Index] };
            MyModbus.ModbusConnection c = Modbus.conns[n.Index];
            // A connection node edits three objects, so their fields are listed one after another.
            return new object[] { c, c.TCPdetails, c.Serialdetails };
        }

        private void ShowEditor()
        {
            editor.Controls.Clear();
            inputs.Clear();
            foreach (object o in Selected())
                foreach (FieldInfo f in UCCNCplugin.Settings(o))
                {
                    Control input;
                    // A bool gets a checkbox captioned with the field name. An enum gets a fixed
                    // list of its names, and anything else a text box.
                    if (f.FieldType == typeof(bool))
                        input = new CheckBox { Checked = (bool)f.GetValue(o), Text = f.Name };
                    else if (f.FieldType.IsEnum)
                    {
                        ComboBox cb = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 200 };
                        cb.Items.AddRange(Enum.GetNames(f.FieldType));
                        cb.SelectedItem = f.GetValue(o).ToString();
                        input = cb;
                    }
                    else
                        input = new TextBox { Text = Convert.ToString(f.GetValue(o)), Width = 200 };
                    input.Name = f.Name;
                    inputs.Add(Tuple.Create(o, f, input));
                    // Checkboxes carry their own caption, so only the other inputs get a label.
                    if (f.FieldType != typeof(bool)) editor.Controls.Add(new Label { Text = f.Name, AutoSize = true });
                    editor.Controls.Add(input);
                }
            ShowErrors();
        }

        /// <summary>Takes the edited values; one that does not fit its field is shown again as it was.</summary>
        private void Apply()
        {
            foreach (Tuple<object, FieldInfo, Control> t in inputs)
            {
                try
                {
                    // Every value reaches Set as text; a checkbox passes "True" or "False", and a
                    // combo box passes its selected name.
                    UCCNCplugin.Set(t.Item1, t.Item2, t.Item3 is CheckBox ? ((CheckBox)t.Item3).Checked.ToString() : t.Item3.Text);
                }
                catch (Exception)
                {
                    // Checkboxes are left as they are.
                    if (!(t.Item3 is CheckBox)) t.Item3.Text = Convert.ToString(t.Item2.GetValue(t.Item1));
                }
            }
            TreeNode n = tree.SelectedNode;
            // The selection is remembered as indexes because Changed rebuilds every node. Function
            // 2 of connection 1 gives parent 1 and index 2; connection 0 gives parent -1 and index
            // 0.
            int parent = n == null || n.Parent == null ? -1 : n.Parent.Index, index = n == null ? -1 : n.Index;
            Changed();
            // Selecting the rebuilt node raises AfterSelect, which rebuilds the editor from the
            // applied values.
            if (index >= 0) tree.SelectedNode = parent < 0 ? tree.Nodes[index] : tree.Nodes[parent].Nodes[index];
        }

        private void ShowErrors()
        {
            int c = Connection();
            // A selection can point past the end of conns, so this case clears the box.
            if (c < 0 || c >= Modbus.conns.Count) { errors.Text = ""; return; }
            MyModbus.Modbuserror err = Modbus.conns[c].Modloopinst.Errors;
            StringBuilder sb = new StringBuilder();
            sb.AppendLine(err.Connectionerrorcode == 0 ? "Connection OK" : "Connection error: " + err.Connectionerrorstring);
            // The list is read under a lock on itself, so code that changes it must lock the same
            // list.
            lock (err.Functionerrors)
                for (int i = 0; i < err.Functionerrors.Count; i++)
                    if (err.Functionerrors[i].Functionerrorcode != 0)
                        sb.AppendLine(i.ToString("D2") + " " + err.Functionerrors[i].Line1 + ": " + err.Functionerrors[i].Line2);
            errors.Text = sb.ToString();
        }

        public void Closeform()
        {
            // mustclose lets the FormClosing handler allow this close. The timer is stopped so
            // ShowErrors no longer runs.
            mustclose = true;
            timer.Stop();
            Close();
        }
    }
}
