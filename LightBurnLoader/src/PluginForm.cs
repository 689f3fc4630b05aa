/*
 * Settings window for the LightBurn loader plugin: it shows options held on the UCCNCplugin object
 * and writes each change back there. It also offers load and save buttons and a progress bar. On
 * Load, SetFields copies the plugin's values into the controls, while the startup flag keeps the
 * change handlers from echoing them back. Closing takes two passes. The first close request is
 * cancelled and a worker thread sets loopstop, waits for loopworking to clear, sets mustclose,
 * then closes again. The second pass lets the form close and clears loopstop.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;

using Plugininterface;


namespace Plugins
{
    /// <summary>
    /// Fixed-size, topmost window whose controls mirror plugin fields one-to-one; the plugin object
    /// is the only store of the settings.
    /// </summary>
    class PluginForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// The setter also zeroes Value, so each new maximum starts an empty bar. With Step 1, a
        /// caller sets the total and then calls StepProgress once per item: a maximum of 200 after
        /// 50 steps shows a quarter.
        /// </summary>
        public int ProgressMaxValue
        {
            set { pbarProgress.Maximum = value; pbarProgress.Value = 0; }
            get { return pbarProgress.Maximum; }
        }

        private Entry UC;

        private UCCNCplugin UCP;

        /// <summary>
        /// Starts true so events raised while InitializeComponent sets control values are ignored
        /// before SetFields runs; handlers act only once it is false.
        /// </summary>
        private bool startup = true;

        /// <summary>
        /// Stays false until Closeform has seen the plugin loop stop; it decides whether
        /// FormClosing cancels or lets the close proceed.
        /// </summary>
        private bool mustclose = false;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.CheckBox cbAutoConvert;
        private System.Windows.Forms.ProgressBar pbarProgress;
        private System.Windows.Forms.CheckBox cbSetMinimumPower;
        private System.Windows.Forms.CheckBox cbScalePower;
        private System.Windows.Forms.NumericUpDown nudScaleMin;
        private System.Windows.Forms.NumericUpDown nudScaleMax;
        private System.Windows.Forms.NumericUpDown nudMinimumPower;
        private System.Windows.Forms.CheckBox cbPluginButton;
        private System.Windows.Forms.NumericUpDown nudPluginButtonNumber;
        private System.Windows.Forms.Button btnSaveSettings;
        private System.Windows.Forms.Button btnLoadFile;


        /// <summary>
        /// Only stores references; controls get their values later, in Load via SetFields, once the
        /// window exists.
        /// </summary>
        public PluginForm(UCCNCplugin Pluginmain)
        {
            // Take over reference to main Plugin class
            UC = Pluginmain.UC;
            UCP = Pluginmain;

            // Make all controls fit with font size at system text size
            InitializeComponent();
        }


        /// <summary>
        /// Occurs when Form starts to load
        /// </summary>
        private void PluginForm_Load(object sender, EventArgs e)
        {
            // Update header text with version number
            this.Text = "LightBurn Loader v" + UCP._verstr;

            // Set the minimum size to prevent smaller form ruining the form layout
            this.MinimumSize = Size;
            // Set the maximum size to prevent bigger form ruining the form layout
            this.MaximumSize = Size;

            // Setup all controls with initial values
            SetFields();
        }


        /// <summary>
        /// Occurs when user attempts to close the form
        /// </summary>
        private void PluginForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Prevent form from closing until it is told to
            if (!mustclose)
            {
                // Cancelling keeps the form alive while Closeform polls loopworking off the UI
                // thread, so the window keeps handling messages during shutdown.
                e.Cancel = true;

                // Must not close the form from the FormClosing event handler
                // Start a new thread that will close the form, not this one
                Thread cthread = new Thread(Closeform);
                cthread.Start();
            }
            else
            {
                // Second pass, reached after Closeform set mustclose: resets loopstop to false now
                // that the loop has stopped.
                UCP.loopstop = false;
            }
        }


        /// <summary>
        /// Thread that stops the Plugin loop thread then tells the form to close
        /// </summary>
        public void Closeform()
        {
            // Tell the plugin to stop looping
            UCP.loopstop = true;

            // Wait here until the plugin has actually stopped looping
            while (UCP.loopworking)
            {
                // Polls every 10 ms with no timeout, so closing waits as long as loopworking stays
                // true.
                Thread.Sleep(10);
            }

            // Tell the form it can really close now
            mustclose = true;

            // Close the form on its own thread, calls PluginForm_FormClosing again, mustclose above = true
            if (IsHandleCreated) BeginInvoke(new MethodInvoker(Close)); else Close();
        }


        /// <summary>
        /// Prepare all of the Fields on the form to be used
        /// </summary>
        private void SetFields()
        {
            // Re-raised here so SetFields can be called again without the handlers writing partial
            // values back.
            startup = true;

            cbAutoConvert.Checked = UCP.enableAutoConvert;           

            cbSetMinimumPower.Checked = UCP.setMinimumPower;
            // Assigning a NumericUpDown Value outside Minimum..Maximum throws, so out-of-range
            // plugin values are clamped and written back. A stored 200 becomes 127 in both plugin
            // and control.
            if(nudMinimumPower.Minimum > (decimal)UCP.minimumPower)
            {
                UCP.minimumPower = (double)nudMinimumPower.Minimum;
            }
            if (nudMinimumPower.Maximum < (decimal)UCP.minimumPower)
            {
                UCP.minimumPower = (double)nudMinimumPower.Maximum;
            }
            nudMinimumPower.Value = (decimal)UCP.minimumPower;

            cbScalePower.Checked = UCP.enableScalePower;
            // Scale range is 0–254 for min and 1–255 for max; min < max is not checked here
            // because the handlers are suppressed.
            if (nudScaleMin.Minimum > (decimal)UCP.scaleMin)
            {
                UCP.scaleMin = (double)nudScaleMin.Minimum;
            }
            if (nudScaleMin.Maximum < (decimal)UCP.scaleMin)
            {
                UCP.scaleMin = (double)nudScaleMin.Maximum;
            }
            nudScaleMin.Value = (decimal)UCP.scaleMin;
            if (nudScaleMax.Minimum > (decimal)UCP.scaleMax)
            {
                UCP.scaleMax = (double)nudScaleMax.Minimum;
            }
            if (nudScaleMax.Maximum < (decimal)UCP.scaleMax)
            {
                UCP.scaleMax = (double)nudScaleMax.Maximum;
            }
            nudScaleMax.Value = (decimal)UCP.scaleMax;

            cbPluginButton.Checked = UCP.enablePluginButton;
            // Range is 0–90000; the clamped value is cast back to the plugin's int field.
            if (nudPluginButtonNumber.Minimum > (decimal)UCP.pluginButtonNumber)
            {
                UCP.pluginButtonNumber = (int)nudPluginButtonNumber.Minimum;
            }
            if (nudPluginButtonNumber.Maximum < (decimal)UCP.pluginButtonNumber)
            {
                UCP.pluginButtonNumber = (int)nudPluginButtonNumber.Maximum;
            }
            nudPluginButtonNumber.Value = (decimal)UCP.pluginButtonNumber;

            // Set while startup is still true, so LocationChanged does not store it again.
            Location = new Point(UCP.windowPos.X, UCP.windowPos.Y);

            startup = false;
        }


        /// <summary>
        /// Each call advances by the bar's Step of 1.
        /// </summary>
        public void StepProgress()
        {
            // Perform a progress bar progress bar step
            pbarProgress.PerformStep();
            // Invalidate the progress bar to force a visual update
            pbarProgress.Invalidate();
        }

        #region Event handlers

        #region AutoConvert

        private void cbAutoConvert_CheckedChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                UCP.enableAutoConvert = cbAutoConvert.Checked;
            }
        }

        #endregion

        #region Set Minimum Power

        private void cbSetMinimumPower_CheckedChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                UCP.setMinimumPower = cbSetMinimumPower.Checked;
            }
        }

        private void nudMinimumPower_ValueChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                UCP.minimumPower = (double)nudMinimumPower.Value;
            }
        }

        #endregion

        #region Scale Laser Power

        private void cbScalePower_CheckedChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                UCP.enableScalePower = cbScalePower.Checked;
            }
        }

        private void nudScaleMin_ValueChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                // Keeps min at least 1 below max. With max 100, entering min 100 sets min to 99;
                // that assignment re-enters this handler, which stores 99. Since max is never
                // below 1, max − 1 never drops under min's 0 floor.
                if (nudScaleMin.Value >= nudScaleMax.Value)
                {
                    nudScaleMin.Value = nudScaleMax.Value - 1;
                }
                UCP.scaleMin = (double)nudScaleMin.Value;
            }
        }

        private void nudScaleMax_ValueChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                // Pushes max above min instead. With min 50, entering max 40 gives 51; min's
                // ceiling of 254 keeps min + 1 within max's 255.
                if (nudScaleMin.Value >= nudScaleMax.Value)
                {
                    nudScaleMax.Value = nudScaleMin.Value + 1;
                }
                UCP.scaleMax = (double)nudScaleMax.Value;
            }
        }

        #endregion

        #region Plugin Button

        private void cbPluginButton_CheckedChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                UCP.enablePluginButton = cbPluginButton.Checked;
            }
        }

        private void nudPluginButtonNumber_ValueChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                // DecimalPlaces is left at its default of 0, so the cast to int drops nothing.
                UCP.pluginButtonNumber = (int)nudPluginButtonNumber.Value;
            }
        }

        #endregion

        #region Buttons

        private void btnLoadFile_Click(object sender, EventArgs e)
        {
            // File choice, conversion and progress updates are done by the plugin; the form only
            // forwards the click.
            UCP.BrowseAndLoadGCode();
        }

        private void btnSaveSettings_Click(object sender, EventArgs e)
        {
            // Saves from the plugin fields, which the handlers above keep in step with the
            // controls.
            UCP.SaveSettings();
        }

        #endregion


        private void PluginForm_LocationChanged(object sender, EventArgs e)
        {
            if (!startup)
            {
                // Only positions in the normal state are stored, so a minimized or maximized
                // window does not overwrite the saved location.
                if (this.WindowState == FormWindowState.Normal)
                {
                    UCP.windowPos = new Point(Location.X, Location.Y);
                }
            }
        }

        #endregion

        #region Windows Form Designer generated code

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and wires every control. The NumericUpDown limits set here are the ranges
        /// SetFields clamps to.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PluginForm));
            this.cbAutoConvert = new System.Windows.Forms.CheckBox();
            this.pbarProgress = new System.Windows.Forms.ProgressBar();
            this.cbSetMinimumPower = new System.Windows.Forms.CheckBox();
            this.cbScalePower = new System.Windows.Forms.CheckBox();
            this.nudScaleMin = new System.Windows.Forms.NumericUpDown();
            this.nudScaleMax = new System.Windows.Forms.NumericUpDown();
            this.nudMinimumPower = new System.Windows.Forms.NumericUpDown();
            this.cbPluginButton = new System.Windows.Forms.CheckBox();
            this.nudPluginButtonNumber = new System.Windows.Forms.NumericUpDown();
            this.btnSaveSettings = new System.Windows.Forms.Button();
            this.btnLoadFile = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.nudScaleMin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudScaleMax)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudMinimumPower)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudPluginButtonNumber)).BeginInit();
            this.SuspendLayout();
            // 
            // cbAutoConvert
            // 
            this.cbAutoConvert.AutoSize = true;
            this.cbAutoConvert.Location = new System.Drawing.Point(12, 12);
            this.cbAutoConvert.Name = "cbAutoConvert";
            this.cbAutoConvert.Size = new System.Drawing.Size(194, 17);
            this.cbAutoConvert.TabIndex = 0;
            this.cbAutoConvert.Text = "Auto convert LightBurn files on load";
            this.cbAutoConvert.UseVisualStyleBackColor = true;
            this.cbAutoConvert.CheckedChanged += new System.EventHandler(this.cbAutoConvert_CheckedChanged);
            // 
            // pbarProgress
            // 
            this.pbarProgress.Location = new System.Drawing.Point(12, 166);
            this.pbarProgress.Name = "pbarProgress";
            this.pbarProgress.Size = new System.Drawing.Size(280, 23);
            this.pbarProgress.Step = 1;
            this.pbarProgress.TabIndex = 10;
            // 
            // cbSetMinimumPower
            // 
            this.cbSetMinimumPower.AutoSize = true;
            this.cbSetMinimumPower.Location = new System.Drawing.Point(12, 42);
            this.cbSetMinimumPower.Name = "cbSetMinimumPower";
            this.cbSetMinimumPower.Size = new System.Drawing.Size(142, 17);
            this.cbSetMinimumPower.TabIndex = 1;
            this.cbSetMinimumPower.Text = "Set minimum laser power";
            this.cbSetMinimumPower.UseVisualStyleBackColor = true;
            this.cbSetMinimumPower.CheckedChanged += new System.EventHandler(this.cbSetMinimumPower_CheckedChanged);
            // 
            // cbScalePower
            // 
            this.cbScalePower.AutoSize = true;
            this.cbScalePower.Location = new System.Drawing.Point(12, 72);
            this.cbScalePower.Name = "cbScalePower";
            this.cbScalePower.Size = new System.Drawing.Size(110, 17);
            this.cbScalePower.TabIndex = 3;
            this.cbScalePower.Text = "Scale laser power";
            this.cbScalePower.UseVisualStyleBackColor = true;
            this.cbScalePower.CheckedChanged += new System.EventHandler(this.cbScalePower_CheckedChanged);
            // 
            // nudScaleMin
            // 
            this.nudScaleMin.Location = new System.Drawing.Point(160, 71);
            this.nudScaleMin.Maximum = new decimal(new int[] { 254, 0, 0, 0 });
            this.nudScaleMin.Name = "nudScaleMin";
            this.nudScaleMin.Size = new System.Drawing.Size(60, 20);
            this.nudScaleMin.TabIndex = 4;
            this.nudScaleMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudScaleMin.ValueChanged += new System.EventHandler(this.nudScaleMin_ValueChanged);
            // 
            // nudScaleMax
            // 
            this.nudScaleMax.Location = new System.Drawing.Point(232, 71);
            this.nudScaleMax.Maximum = new decimal(new int[] { 255, 0, 0, 0 });
            this.nudScaleMax.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudScaleMax.Name = "nudScaleMax";
            this.nudScaleMax.Size = new System.Drawing.Size(60, 20);
            this.nudScaleMax.TabIndex = 5;
            this.nudScaleMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudScaleMax.Value = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudScaleMax.ValueChanged += new System.EventHandler(this.nudScaleMax_ValueChanged);
            // 
            // nudMinimumPower
            // 
            this.nudMinimumPower.Location = new System.Drawing.Point(160, 41);
            this.nudMinimumPower.Maximum = new decimal(new int[] { 127, 0, 0, 0 });
            this.nudMinimumPower.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudMinimumPower.Name = "nudMinimumPower";
            this.nudMinimumPower.Size = new System.Drawing.Size(60, 20);
            this.nudMinimumPower.TabIndex = 2;
            this.nudMinimumPower.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudMinimumPower.Value = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudMinimumPower.ValueChanged += new System.EventHandler(this.nudMinimumPower_ValueChanged);
            // 
            // cbPluginButton
            // 
            this.cbPluginButton.AutoSize = true;
            this.cbPluginButton.Location = new System.Drawing.Point(12, 102);
            this.cbPluginButton.Name = "cbPluginButton";
            this.cbPluginButton.Size = new System.Drawing.Size(126, 17);
            this.cbPluginButton.TabIndex = 6;
            this.cbPluginButton.Text = "Plugin button number";
            this.cbPluginButton.UseVisualStyleBackColor = true;
            this.cbPluginButton.CheckedChanged += new System.EventHandler(this.cbPluginButton_CheckedChanged);
            // 
            // nudPluginButtonNumber
            // 
            this.nudPluginButtonNumber.Location = new System.Drawing.Point(160, 101);
            this.nudPluginButtonNumber.Maximum = new decimal(new int[] { 90000, 0, 0, 0 });
            this.nudPluginButtonNumber.Name = "nudPluginButtonNumber";
            this.nudPluginButtonNumber.Size = new System.Drawing.Size(60, 20);
            this.nudPluginButtonNumber.TabIndex = 7;
            this.nudPluginButtonNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudPluginButtonNumber.ValueChanged += new System.EventHandler(this.nudPluginButtonNumber_ValueChanged);
            // 
            // btnSaveSettings
            // 
            this.btnSaveSettings.Location = new System.Drawing.Point(172, 131);
            this.btnSaveSettings.Name = "btnSaveSettings";
            this.btnSaveSettings.Size = new System.Drawing.Size(120, 23);
            this.btnSaveSettings.TabIndex = 9;
            this.btnSaveSettings.Text = "Save settings";
            this.btnSaveSettings.UseVisualStyleBackColor = true;
            this.btnSaveSettings.Click += new System.EventHandler(this.btnSaveSettings_Click);
            // 
            // btnLoadFile
            // 
            this.btnLoadFile.Location = new System.Drawing.Point(12, 131);
            this.btnLoadFile.Name = "btnLoadFile";
            this.btnLoadFile.Size = new System.Drawing.Size(120, 23);
            this.btnLoadFile.TabIndex = 8;
            this.btnLoadFile.Text = "Load and convert file";
            this.btnLoadFile.UseVisualStyleBackColor = true;
            this.btnLoadFile.Click += new System.EventHandler(this.btnLoadFile_Click);
            // 
            // PluginForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(304, 201);
            this.Controls.Add(this.btnLoadFile);
            this.Controls.Add(this.btnSaveSettings);
            this.Controls.Add(this.nudPluginButtonNumber);
            this.Controls.Add(this.cbPluginButton);
            this.Controls.Add(this.nudMinimumPower);
            this.Controls.Add(this.nudScaleMax);
            this.Controls.Add(this.nudScaleMin);
            this.Controls.Add(this.cbScalePower);
            this.Controls.Add(this.cbSetMinimumPower);
            this.Controls.Add(this.pbarProgress);
            this.Controls.Add(this.cbAutoConvert);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "PluginForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "PluginForm";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PluginForm_FormClosing);
            this.Load += new System.EventHandler(this.PluginForm_Load);
            this.LocationChanged += new System.EventHandler(this.PluginForm_LocationChanged);
            ((System.ComponentModel.ISupportInitialize)(this.nudScaleMin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudScaleMax)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudMinimumPower)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudPluginButtonNumber)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

    }
}
