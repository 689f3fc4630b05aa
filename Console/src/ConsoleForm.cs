/*
 * Shows a debug console window that collects text, written from any thread, into a list box with
 * one item per line. Write and WriteLine move each call onto the UI thread and keep extending the
 * last item until a line is ended. When the form loads, a ConsoleWriter is started with it. The
 * font, Topmost and macro-error settings are read from and saved to the "Console" settings section
 * through UC. A 50 ms timer turns jog off while the window has focus. Closing by the user only
 * hides the form, while Closeform stops the plugin loop first and then closes it for good.
 */
namespace Plugins
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Threading;
    using System.Windows.Forms;
    using Plugininterface;

    public class ConsoleForm : Form
    {
        /// <summary>
        /// Kept so that Closeform can use the plugin's loopstop and loopworking flags.
        /// </summary>
        private UCCNCplugin Pluginmain;
        private IContainer components = null;
        public ListBox ConsoleBox;
        private ConsoleWriter ConsoleWrite = new ConsoleWriter();
        private Button Clearbutton;
        private Button Fontbutton;
        private FontDialog fontDialog1;
        private System.Windows.Forms.Timer timer1;
        private Entry UC;
        private Button Copytoclipbutton;
        /// <summary>
        /// Focus state seen on the previous timer tick, so Disablejog is called only when focus
        /// changes.
        /// </summary>
        private bool activeform = false;
        public CheckBox Macrocompileerrors;
        /// <summary>
        /// Stays false until Closeform runs, so every earlier close request is turned into a hide.
        /// </summary>
        private bool mustclose = false;
        private CheckBox Topmost_checkbox;

        public ConsoleForm(UCCNCplugin Pluginmain)
        {
            // UC comes from the plugin and is used for all settings reads and writes and for the
            // jog calls.
            this.UC = Pluginmain.UC;
            this.Pluginmain = Pluginmain;
            this.InitializeComponent();
        }

        private void Clearbutton_Click(object sender, EventArgs e)
        {
            this.ConsoleBox.Items.Clear();
        }

        public void Closeform()
        {
            // Asks the plugin loop to stop, then blocks the calling thread, checking every 10 ms,
            // until loopworking reports false; if the loop never clears it, this never returns.
            this.Pluginmain.loopstop = true;
            while (this.Pluginmain.loopworking)
            {
                Thread.Sleep(10);
            }
            // Must be set before Close so the form can tell a real close from the user closing the
            // window.
            this.mustclose = true;
            this.Close();
        }

        private void Copytoclipbutton_Click(object sender, EventArgs e)
        {
            // Each item is followed by a newline, so three items give three lines, each ending in
            // Environment.NewLine.
            string text = "";
            try
            {
                foreach (object item in this.ConsoleBox.Items)
                {
                    text = text + item.ToString() + Environment.NewLine;
                }
            }
            catch (Exception)
            {
            }
            // Clipboard.SetText rejects an empty string, so an empty console clears the clipboard
            // instead; any exception while enumerating is swallowed and leaves only the part built
            // so far.
            if (text == "")
            {
                Clipboard.Clear();
            }
            else
            {
                Clipboard.SetText(text);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void Font_Click(object sender, EventArgs e)
        {
            // Only the bold flag is kept from the chosen style, and the dialog's Size number is
            // reused as a pixel size; the three values are saved so ReadFont restores the same
            // font next time.
            if (this.fontDialog1.ShowDialog() == DialogResult.OK)
            {
                FontStyle style;
                if (this.fontDialog1.Font.Bold)
                {
                    style = FontStyle.Bold;
                }
                else
                {
                    style = FontStyle.Regular;
                }
                Font font = new Font(this.fontDialog1.Font.FontFamily.Name, this.fontDialog1.Font.Size, style, GraphicsUnit.Pixel);
                this.ConsoleBox.Font = font;
                this.UC.Writekey("Console", "FontFamily", font.FontFamily.Name);
                this.UC.Writekey("Console", "FontSize", font.Size.ToString());
                this.UC.Writekey("Console", "FontBold", font.Bold.ToString());
            }
        }

        /// <summary>
        /// Builds the controls with a fixed 555 by 256 layout that ResizeForm later corrects. The
        /// timer is enabled here, so it runs from construction on, and the window starts as
        /// topmost.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager manager = new ComponentResourceManager(typeof(ConsoleForm));
            this.ConsoleBox = new ListBox();
            this.Topmost_checkbox = new CheckBox();
            this.Clearbutton = new Button();
            this.fontDialog1 = new FontDialog();
            this.Fontbutton = new Button();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.Copytoclipbutton = new Button();
            this.Macrocompileerrors = new CheckBox();
            base.SuspendLayout();
            this.ConsoleBox.BackColor = Color.Black;
            this.ConsoleBox.Font = new Font("Courier New", 12f, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.ConsoleBox.ForeColor = Color.White;
            this.ConsoleBox.FormattingEnabled = true;
            this.ConsoleBox.ItemHeight = 18;
            this.ConsoleBox.Location = new Point(0, 0);
            this.ConsoleBox.Name = "ConsoleBox";
            this.ConsoleBox.Size = new Size(554, 220);
            this.ConsoleBox.TabIndex = 0;
            this.Topmost_checkbox.AutoSize = true;
            this.Topmost_checkbox.Checked = true;
            this.Topmost_checkbox.CheckState = CheckState.Checked;
            this.Topmost_checkbox.Location = new Point(5, 235);
            this.Topmost_checkbox.Name = "Topmost_checkbox";
            this.Topmost_checkbox.Size = new Size(67, 17);
            this.Topmost_checkbox.TabIndex = 1;
            this.Topmost_checkbox.Text = "Topmost";
            this.Topmost_checkbox.UseVisualStyleBackColor = true;
            this.Topmost_checkbox.CheckStateChanged += new EventHandler(this.Topmost_CheckStateChanged);
            this.Topmost_checkbox.CheckedChanged += new EventHandler(this.Topmost_CheckedChanged);
            this.Clearbutton.Location = new Point(479, 231);
            this.Clearbutton.Name = "Clearbutton";
            this.Clearbutton.Size = new Size(75, 23);
            this.Clearbutton.TabIndex = 2;
            this.Clearbutton.Text = "Clear";
            this.Clearbutton.UseVisualStyleBackColor = true;
            this.Clearbutton.Click += new EventHandler(this.Clearbutton_Click);
            this.Fontbutton.Location = new Point(392, 231);
            this.Fontbutton.Name = "Fontbutton";
            this.Fontbutton.Size = new Size(75, 23);
            this.Fontbutton.TabIndex = 3;
            this.Fontbutton.Text = "Font";
            this.Fontbutton.UseVisualStyleBackColor = true;
            this.Fontbutton.Click += new EventHandler(this.Font_Click);
            this.timer1.Enabled = true;
            this.timer1.Interval = 50;
            this.timer1.Tick += new EventHandler(this.timer1_Tick);
            this.Copytoclipbutton.Location = new Point(272, 231);
            this.Copytoclipbutton.Name = "Copytoclipbutton";
            this.Copytoclipbutton.Size = new Size(108, 23);
            this.Copytoclipbutton.TabIndex = 5;
            this.Copytoclipbutton.Text = "Copy to clipboard";
            this.Copytoclipbutton.UseVisualStyleBackColor = true;
            this.Copytoclipbutton.Click += new EventHandler(this.Copytoclipbutton_Click);
            this.Macrocompileerrors.AutoSize = true;
            this.Macrocompileerrors.Location = new Point(78, 234);
            this.Macrocompileerrors.Name = "Macrocompileerrors";
            this.Macrocompileerrors.Size = new Size(164, 17);
            this.Macrocompileerrors.TabIndex = 6;
            this.Macrocompileerrors.Text = "Show macro compile error file";
            this.Macrocompileerrors.UseVisualStyleBackColor = true;
            this.Macrocompileerrors.CheckedChanged += new EventHandler(this.Macrocompileerrors_CheckedChanged);
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(555, 256);
            base.Controls.Add(this.Macrocompileerrors);
            base.Controls.Add(this.Copytoclipbutton);
            base.Controls.Add(this.Fontbutton);
            base.Controls.Add(this.Clearbutton);
            base.Controls.Add(this.Topmost_checkbox);
            base.Controls.Add(this.ConsoleBox);
            base.Icon = (Icon) manager.GetObject("$this.Icon");
            base.Name = "PluginForm";
            base.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "UCCNC - Debug console";
            base.TopMost = true;
            base.FormClosing += new FormClosingEventHandler(this.PluginForm_FormClosing);
            base.Load += new EventHandler(this.PluginForm_Load);
            base.Resize += new EventHandler(this.PluginForm_Resize);
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private void Macrocompileerrors_CheckedChanged(object sender, EventArgs e)
        {
            // Saved as "True" or "False" so Readcheckboxes can parse it back with
            // Convert.ToBoolean.
            this.UC.Writekey("Console", "Macrocompileerrors", this.Macrocompileerrors.Checked.ToString());
        }

        private void PluginForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Closing by the user only hides the window, so the form and its writer stay alive and
            // can be shown again. Jog is re-enabled here because the timer stops running once the
            // window is hidden. Closeform sets mustclose, and then the form really closes.
            if (this.mustclose) return;
            // Disablejog(false) is needed here because a hidden form is not the active form, and
            // the timer only calls Disablejog when focus changes.
            base.Hide();
            this.UC.Disablejog(false);
            e.Cancel = true;
        }

        private void PluginForm_Load(object sender, EventArgs e)
        {
            // The load code can run twice, once from SetVisibleCore while hidden and once from the
            // real Load event, so this guard keeps the writer from being started a second time.
            if (this.loaded) return;
            this.loaded = true;
            // Turns off the cross-thread check for every control in the process, not only this
            // form. The writer itself hands text from other threads to this form's thread (Write).
            Control.CheckForIllegalCrossThreadCalls = false;
            // Replaces the writer created by the field initializer, and the new one is given this
            // form through Start.
            this.ConsoleWrite = new ConsoleWriter();
            this.ConsoleBox.Location = new Point(0, 0);
            this.ConsoleBox.Size = new Size(base.ClientSize.Width, base.ClientSize.Height);
            this.ConsoleWrite.Start(this);
            this.ConsoleBox.Location = new Point(0, 0);
            this.ConsoleBox.Size = new Size(base.ClientSize.Width, base.ClientSize.Height - (this.Clearbutton.Height + 3));
            this.Clearbutton.Location = new Point(base.ClientSize.Width - (this.Clearbutton.Width + 3), base.ClientSize.Height - (this.Clearbutton.Height + 3));
            this.Topmost_checkbox.Location = new Point(5, base.ClientSize.Height - this.Clearbutton.Height);
            // Setting the checkboxes here fires their CheckedChanged handlers, which write the
            // values back and apply Topmost.
            this.Readkeys();
            // Anything added to the list before this point, for example by Write before the handle
            // existed, is removed and replaced by the banner.
            this.ConsoleBox.Items.Clear();
            this.ConsoleBox.Items.Add("UCCNC - Debug console");
            this.ConsoleBox.Items.Add("The Console can be used for macros and plugins debugging.");
            this.ConsoleBox.Items.Add("It shows strings written using the Console.Write and Console.Writeline commands.");
            this.ConsoleBox.Items.Add("-----------------------------------------------------------------------------------------------------------------------------------");
        }

        /// <summary>
        /// Tracks whether the last list item is still open for more text from Write.
        /// </summary>
        private bool loaded = false;
        private bool lineopen = false;

        /// <summary>
        /// Set before Show(). When false the form loads, so the output is captured, but stays hidden.
        /// </summary>
        public bool ShowConsole { get; set; } = true;

        /// <summary>
        /// A plain settable flag that nothing in this form reads.
        /// </summary>
        public bool AdvancedMode { get; set; }

        public bool ShowMacroErrorMessages
        {
            get { return this.Macrocompileerrors.Checked; }
        }

        public List<string> AllConsoleLines
        {
            get
            {
                // Invoke runs this same getter on the UI thread and waits for its result, so
                // callers on other threads get a snapshot copy of the items.
                if (base.InvokeRequired) return (List<string>)base.Invoke(new Func<List<string>>(() => this.AllConsoleLines));
                List<string> lines = new List<string>();
                foreach (object item in this.ConsoleBox.Items) lines.Add(item.ToString());
                return lines;
            }
        }

        protected override void SetVisibleCore(bool value)
        {
            if (value && !this.ShowConsole)
            {
                // The handle is created so that InvokeRequired and BeginInvoke work for Write
                // calls while the window is never shown, and the load code runs by hand because
                // Load does not fire for a hidden form.
                if (!base.IsHandleCreated) base.CreateHandle();
                this.PluginForm_Load(this, EventArgs.Empty);
                value = false;
            }
            base.SetVisibleCore(value);
        }

        /// <summary>Appends to the open last line, from any thread.</summary>
        public void Write(string text)
        {
            // Text written after the form is disposed is dropped.
            if (base.IsDisposed) return;
            if (base.InvokeRequired)
            {
                // BeginInvoke queues the call without waiting, and calls from one thread keep
                // their order, so text from Write and WriteLine stays in sequence.
                base.BeginInvoke(new Action<string>(this.Write), text);
                return;
            }
            // Write("a"), Write("b"), WriteLine("c") give a single item "abc", and the next Write
            // starts a new item. The count check makes a Write after Clear add an item instead of
            // indexing an empty list.
            if (this.lineopen && this.ConsoleBox.Items.Count > 0)
                this.ConsoleBox.Items[this.ConsoleBox.Items.Count - 1] += text;
            else
                this.ConsoleBox.Items.Add(text);
            this.lineopen = true;
        }

        /// <summary>Ends the open last line with the text, from any thread.</summary>
        public void WriteLine(string text)
        {
            if (base.IsDisposed) return;
            if (base.InvokeRequired)
            {
                base.BeginInvoke(new Action<string>(this.WriteLine), text);
                return;
            }
            // Write runs directly here because this line is already on the UI thread, and then the
            // line is closed.
            this.Write(text);
            this.lineopen = false;
        }

        private void PluginForm_Resize(object sender, EventArgs e)
        {
            this.ResizeForm();
        }

        private void ReadFont()
        {
            try
            {
                string familyName = this.UC.Readkey("Console", "FontFamily", "Courier");
                float emSize = (float) Convert.ToDouble(this.UC.Readkey("Console", "FontSize", "12"));
                // On any parse or font error a message box is shown and the fonts stay as they
                // were. The dialog font is 1.3 times larger, so a saved size of 12 shows as 15.6
                // px in the dialog.
                if (Convert.ToBoolean(this.UC.Readkey("Console", "FontBold", "False")))
                {
                    this.ConsoleBox.Font = new Font(familyName, emSize, FontStyle.Bold, GraphicsUnit.Pixel);
                    this.fontDialog1.Font = new Font(familyName, emSize * 1.3f, FontStyle.Bold, GraphicsUnit.Pixel);
                }
                else
                {
                    this.ConsoleBox.Font = new Font(familyName, emSize, FontStyle.Regular, GraphicsUnit.Pixel);
                    this.fontDialog1.Font = new Font(familyName, emSize * 1.3f, FontStyle.Regular, GraphicsUnit.Pixel);
                }
            }
            catch (Exception exception)
            {
                MessageBox.Show("Error reading Font settings: " + exception.Message);
            }
        }

        private void Readcheckboxes()
        {
            // Both options default to checked when no key is stored.
            this.Topmost_checkbox.Checked = Convert.ToBoolean(this.UC.Readkey("Console", "TopMost", "True"));
            this.Macrocompileerrors.Checked = Convert.ToBoolean(this.UC.Readkey("Console", "Macrocompileerrors", "True"));
        }

        private void Readkeys()
        {
            this.ReadFont();
            this.Readcheckboxes();
        }

        private void ResizeForm()
        {
            // With ClientSize 555 by 256 and 75 by 23 buttons, the list is 555 by 230, Clear sits
            // at x 477, Font at 392 and Copy at 274, all at y 230, and the checkboxes at y 233.
            this.ConsoleBox.Location = new Point(0, 0);
            this.ConsoleBox.Size = new Size(base.ClientSize.Width, base.ClientSize.Height - (this.Clearbutton.Height + 3));
            this.Clearbutton.Location = new Point(base.ClientSize.Width - (this.Clearbutton.Width + 3), base.ClientSize.Height - (this.Clearbutton.Height + 3));
            // Buttons are laid out right to left from the Clear button, with 13 px and then 23 px of
            // accumulated gaps.
            this.Fontbutton.Location = new Point(base.ClientSize.Width - ((this.Clearbutton.Width + this.Fontbutton.Width) + 13), base.ClientSize.Height - (this.Fontbutton.Height + 3));
            this.Topmost_checkbox.Location = new Point(5, base.ClientSize.Height - this.Clearbutton.Height);
            this.Macrocompileerrors.Location = new Point(78, base.ClientSize.Height - this.Clearbutton.Height);
            this.Copytoclipbutton.Location = new Point(base.ClientSize.Width - (((this.Clearbutton.Width + this.Fontbutton.Width) + this.Copytoclipbutton.Width) + 23), base.ClientSize.Height - (this.Copytoclipbutton.Height + 3));
        }

        private void timer1_Tick(object sender, EventArgs e)
        {
            // Runs every 50 ms and switches jog off when this window gains focus and back on when
            // it loses focus, comparing against activeform so each change is reported once.
            if (Form.ActiveForm == this)
            {
                if (!this.activeform)
                {
                    this.UC.Disablejog(true);
                }
                this.activeform = true;
            }
            else
            {
                if (this.activeform)
                {
                    this.UC.Disablejog(false);
                }
                this.activeform = false;
            }
        }

        private void Topmost_CheckedChanged(object sender, EventArgs e)
        {
            if (this.Topmost_checkbox.Checked)
            {
                base.TopMost = true;
            }
            else
            {
                base.TopMost = false;
            }
            // Saved as "True" or "False" and read back by Readcheckboxes.
            this.UC.Writekey("Console", "TopMost", base.TopMost.ToString());
        }

        private void Topmost_CheckStateChanged(object sender, EventArgs e)
        {
        }
    }
}
