/*
 * Shows a dialog that lists every host function from Pluginmain.buttonsdetails with its code, name
 * and description, and lets the user pick one. The caller fills the list with Fillwithfunctions
 * and can preselect a code with Selectfunctionrowbycodenumber, which also remembers that code in
 * originalkey. On Load the matching row is found again and selected, or the first row if none
 * matches. OK writes the selected code to Pluginmain.myform.grabbedkey, and Cancel writes back
 * originalkey, so the main form always receives a code when the dialog closes.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace Plugins
{
    public partial class Grabfunction : Form
    {
        private UCCNCplugin Pluginmain;
        /// <summary>
        /// Code the dialog was opened for; Cancel restores it into grabbedkey, and OK replaces it
        /// with the chosen code.
        /// </summary>
        public int originalkey = 0;
        private bool founditem = false;
        /// <summary>
        /// Index of the matching row after a search, or the item count when nothing matched.
        /// </summary>
        private int rownum = 0;

        public Grabfunction(UCCNCplugin Pluginmain)
        {
            this.Pluginmain = Pluginmain;
            InitializeComponent();
        }

        private void Grabfunction_Load(object sender, EventArgs e)
        {
            // The list sorts its rows once it is shown, so the row of the code is counted again here,
            // in the order that Items[rownum] reads.
            Selectfunctionrowbycodenumber(originalkey);
            if (founditem)
            {
                lvFunctions.Items[rownum].Selected = true;
                this.lvFunctions.Select();
                this.lvFunctions.EnsureVisible(rownum);
                this.lvFunctions.Select();
            }
            else
            {
                lvFunctions.Items[0].Selected = true;
                this.lvFunctions.Select();
                this.lvFunctions.EnsureVisible(0);
                this.lvFunctions.Select();
            }
        }

        public void Fillwithfunctions()
        {
            for (int i = 0; i < Pluginmain.buttonsdetails.Count; i++)
            {
                string[] row = new string[] { Convert.ToString(Pluginmain.buttonsdetails[i].functioncode), Pluginmain.buttonsdetails[i].functionname, Pluginmain.buttonsdetails[i].functiondescription };
                ListViewItem item = new ListViewItem(row);
                try { 
                lvFunctions.Items.Add(item); 
                }
                catch(Exception){}
            }
        }

        /// <summary>
        /// Linear scan comparing the Code column text with the decimal string of the number; for
        /// 130 it stops on the row reading "130". With no match, founditem stays false and rownum
        /// ends at the item count, so Load falls back to row 0.
        /// </summary>
        public void Selectfunctionrowbycodenumber(int functionnumber)
        {
            originalkey = functionnumber;
            string keycodestr = Convert.ToString(functionnumber);
            rownum = 0;
            founditem = false;                  
            foreach (ListViewItem item in lvFunctions.Items)
            {
                if (item.SubItems[0].Text == keycodestr)
                {
                    founditem = true;
                    break;
                }
                rownum++;                
            }
        }

        /// <summary>
        /// Parses the Code column of the selected row; with no selection or non-numeric text the
        /// exception is caught and 0 is returned.
        /// </summary>
        public int Getselectedfunctioncode()
        {
            try
            {
                return Convert.ToInt32(lvFunctions.SelectedItems[0].Text);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        private void OKbutton_Click(object sender, EventArgs e)
        {
            Pluginmain.myform.grabbedkey = Getselectedfunctioncode();
            originalkey = Pluginmain.myform.grabbedkey;
            Close();
        }

        private void Cancelbutton_Click(object sender, EventArgs e)
        {
            Pluginmain.myform.grabbedkey = originalkey;
            Close();
        }
    }
}
