using System;
using System.Linq;
using System.Windows.Forms;

namespace Plugins
{
    public partial class Grabfunction : Form
    {
        /// <summary>
        /// The dialog writes its result into the main form's grabbedkey, so the plugin's form must
        /// exist before either button is clicked.
        /// </summary>
        private UCCNCplugin Pluginmain;
        public int originalkey = 0;
        private bool founditem = false;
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
                listView1.Items[rownum].Selected = true;
                this.listView1.Select();
                this.listView1.EnsureVisible(rownum);
                this.listView1.Select();
            }
            else
            {
                // With no match, the first row is selected instead. This needs at least one row,
                // so an empty function list throws here.
                listView1.Items[0].Selected = true;
                this.listView1.Select();
                this.listView1.EnsureVisible(0);
                this.listView1.Select();
            }
        }

        public void Fillwithfunctions()
        {
            for (int i = 0; i < Pluginmain.buttonsdetails.Count; i++)
            {
                string[] row = new string[] { Convert.ToString(Pluginmain.buttonsdetails[i].functioncode), Pluginmain.buttonsdetails[i].functionname, Pluginmain.buttonsdetails[i].functiondescription };
                ListViewItem item = new ListViewItem(row);
                try { 
                listView1.Items.Add(item); 
                }
                catch(Exception){}
            }
        }

        /// <summary>
        /// Call after Fillwithfunctions. The code passed in is also kept as originalkey, so Cancel
        /// can restore it.
        /// </summary>
        public void Selectfunctionrowbycodenumber(int functionnumber)
        {
            originalkey = functionnumber;
            string keycodestr = Convert.ToString(functionnumber);
            rownum = 0;
            founditem = false;                  
            foreach (ListViewItem item in listView1.Items)
            {
                ListViewItem.ListViewSubItem temp = item.SubItems[0];
                // The first column holds the code as a decimal string, built with the same
                // Convert.ToString as in Fillwithfunctions.
                if (temp.Text == keycodestr)
                {
                    founditem = true;
                    break;
                }
                rownum++;                
            }
        }

        public int Getselectedfunctioncode()
        {
            try
            {
                // With no selection or non-numeric text, the result is 0.
                return Convert.ToInt32(listView1.SelectedItems[0].Text.ToString());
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
            // Cancel writes back the code held when the dialog opened, so grabbedkey ends
            // unchanged.
            Pluginmain.myform.grabbedkey = originalkey;
            Close();
        }
    }
}
