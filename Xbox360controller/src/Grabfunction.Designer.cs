namespace Plugins
{
    partial class Grabfunction
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Grabfunction));
            this.lvFunctions = new System.Windows.Forms.ListView();
            this.columnfunctioncode = new System.Windows.Forms.ColumnHeader();
            this.columnfunctionname = new System.Windows.Forms.ColumnHeader();
            this.columnfunctiondescription = new System.Windows.Forms.ColumnHeader();
            this.Cancelbutton = new System.Windows.Forms.Button();
            this.OKbutton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lvFunctions
            // 
            this.lvFunctions.AllowColumnReorder = true;
            this.lvFunctions.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnfunctioncode,
            this.columnfunctionname,
            this.columnfunctiondescription});
            this.lvFunctions.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lvFunctions.FullRowSelect = true;
            this.lvFunctions.GridLines = true;
            this.lvFunctions.HideSelection = false;
            this.lvFunctions.Location = new System.Drawing.Point(0, 0);
            this.lvFunctions.MultiSelect = false;
            this.lvFunctions.Name = "lvFunctions";
            this.lvFunctions.Size = new System.Drawing.Size(570, 203);
            this.lvFunctions.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvFunctions.TabIndex = 1;
            this.lvFunctions.UseCompatibleStateImageBehavior = false;
            this.lvFunctions.View = System.Windows.Forms.View.Details;
            // 
            // columnfunctioncode
            // 
            this.columnfunctioncode.Text = "Code";
            this.columnfunctioncode.Width = 50;
            // 
            // columnfunctionname
            // 
            this.columnfunctionname.Text = "Function name";
            this.columnfunctionname.Width = 125;
            // 
            // columnfunctiondescription
            // 
            this.columnfunctiondescription.Text = "Function description";
            this.columnfunctiondescription.Width = 372;
            // 
            // Cancelbutton
            // 
            this.Cancelbutton.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Cancelbutton.Location = new System.Drawing.Point(81, 214);
            this.Cancelbutton.Name = "Cancelbutton";
            this.Cancelbutton.Size = new System.Drawing.Size(130, 36);
            this.Cancelbutton.TabIndex = 4;
            this.Cancelbutton.Text = "Cancel";
            this.Cancelbutton.UseVisualStyleBackColor = true;
            this.Cancelbutton.Click += new System.EventHandler(this.Cancelbutton_Click);
            // 
            // OKbutton
            // 
            this.OKbutton.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.OKbutton.Location = new System.Drawing.Point(362, 214);
            this.OKbutton.Name = "OKbutton";
            this.OKbutton.Size = new System.Drawing.Size(130, 36);
            this.OKbutton.TabIndex = 3;
            this.OKbutton.Text = "OK";
            this.OKbutton.UseVisualStyleBackColor = true;
            this.OKbutton.Click += new System.EventHandler(this.OKbutton_Click);
            // 
            // Grabfunction
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(570, 262);
            this.Controls.Add(this.Cancelbutton);
            this.Controls.Add(this.OKbutton);
            this.Controls.Add(this.lvFunctions);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "Grabfunction";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Grabfunction";
            this.Load += new System.EventHandler(this.Grabfunction_Load);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ListView lvFunctions;
        private System.Windows.Forms.ColumnHeader columnfunctioncode;
        private System.Windows.Forms.ColumnHeader columnfunctionname;
        private System.Windows.Forms.ColumnHeader columnfunctiondescription;
        private System.Windows.Forms.Button Cancelbutton;
        private System.Windows.Forms.Button OKbutton;
    }
}
