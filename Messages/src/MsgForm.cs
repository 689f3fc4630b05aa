/*
 * A message dialog built entirely in code: a 32-pixel icon at the top left, a wrapping text label
 * beside it, and a right-aligned row of buttons below. A caller sets the type, text and buttons,
 * and either a button or ClickButton closes it with a DialogResult. SetTextParams and SetButtons
 * both end with Fit, so the size always matches the last text and button set, in whichever order
 * they are called. Button captions come from the plugin's BtnText, which is read once when the
 * dialog is built.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Plugins
{
    /// <summary>
    /// The modal message dialog of the Messages plug-in: an icon, the text and the buttons of one
    /// MessageBoxButtons set, with captions in the plug-in's language.
    /// </summary>
    public class MsgForm : Form
    {
        public enum MessageType { Info, Warning, Error }

        private readonly UCCNCplugin.ButtonText BtnText;
        private readonly PictureBox picIcon = new PictureBox();
        private readonly Label lblText = new Label();
        private readonly FlowLayoutPanel pnlButtons = new FlowLayoutPanel();

        internal MsgForm(UCCNCplugin Pluginmain)
        {
            // Captions are taken once here, so a later change to the plugin's BtnText does not
            // reach an existing dialog.
            BtnText = Pluginmain.BtnText;

            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            TopMost = true;
            StartPosition = FormStartPosition.CenterScreen;

            picIcon.Location = new Point(12, 12);
            picIcon.Size = new Size(32, 32);
            // The x of 56 is the icon's 12 margin plus its 32 width plus another 12 gap.
            lblText.Location = new Point(56, 12);
            lblText.AutoSize = true;
            // A height of 0 means no height limit, so text wider than 600 pixels wraps onto more
            // lines instead of widening the dialog.
            lblText.MaximumSize = new Size(600, 0);
            // With right-to-left flow the first control added sits at the right edge, which
            // AddButtons relies on.
            pnlButtons.FlowDirection = FlowDirection.RightToLeft;
            pnlButtons.AutoSize = true;
            pnlButtons.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            Controls.Add(picIcon);
            Controls.Add(lblText);
            Controls.Add(pnlButtons);
        }

        /// <summary>Icon, colour and title of the message type.</summary>
        public void SetForm(MessageType type)
        {
            switch (type)
            {
                case MessageType.Warning:
                    picIcon.Image = SystemIcons.Warning.ToBitmap();
                    BackColor = Color.LightYellow;
                    Text = "Warning";
                    break;
                case MessageType.Error:
                    picIcon.Image = SystemIcons.Error.ToBitmap();
                    BackColor = Color.MistyRose;
                    Text = "Error";
                    break;
                default:
                    picIcon.Image = SystemIcons.Information.ToBitmap();
                    BackColor = SystemColors.Control;
                    Text = "Message";
                    break;
            }
        }

        /// <summary>Shows the text (it may hold line breaks) and sizes the dialog to fit it.</summary>
        public void SetTextParams(string text)
        {
            lblText.Text = text;
            Fit();
        }

        public void SetButtons(MessageBoxButtons buttons)
        {
            // Clearing first keeps repeated calls from piling up buttons from earlier sets.
            pnlButtons.Controls.Clear();
            switch (buttons)
            {
                case MessageBoxButtons.OKCancel:
                    AddButtons(DialogResult.OK, BtnText.OK, DialogResult.Cancel, BtnText.Cancel);
                    break;
                case MessageBoxButtons.YesNo:
                    AddButtons(DialogResult.Yes, BtnText.Yes, DialogResult.No, BtnText.No);
                    break;
                case MessageBoxButtons.YesNoCancel:
                    AddButtons(DialogResult.Yes, BtnText.Yes, DialogResult.No, BtnText.No, DialogResult.Cancel, BtnText.Cancel);
                    break;
                default:
                    AddButtons(DialogResult.OK, BtnText.OK);
                    break;
            }
            Fit();
        }

        /// <summary>Pairs of result and caption; the first is the Accept button, the last the Cancel button.</summary>
        private void AddButtons(params object[] pairs)
        {
            // Pairs are added last to first so that, with right-to-left flow, the buttons read in
            // argument order from left to right. For YesNoCancel, i runs 4, 2, 0: Cancel is added
            // first and ends up rightmost, and Yes is added last and ends up leftmost.
            for (int i = pairs.Length - 2; i >= 0; i -= 2)
            {
                Button b = new Button();
                b.DialogResult = (DialogResult)pairs[i];
                b.Text = (string)pairs[i + 1];
                // This gives names such as "btnOK" or "btnCancel".
                b.Name = "btn" + b.DialogResult;
                pnlButtons.Controls.Add(b);
                if (i == 0) AcceptButton = b;
                // With a single OK pair, i is 0 on the only pass, so that button is both Accept
                // and Cancel, and Escape returns OK.
                if (i == pairs.Length - 2) CancelButton = b;
            }
        }

        private void Fit()
        {
            Size text = lblText.GetPreferredSize(new Size(600, 0));
            Size buttons = pnlButtons.GetPreferredSize(Size.Empty);
            // Example: text 200×16 and buttons 170×29 give w = max(256, 170) + 12 = 268 and h =
            // max(16, 32) + 24 = 56.
            int w = Math.Max(56 + text.Width, buttons.Width) + 12;
            int h = Math.Max(text.Height, 32) + 24;
            // The buttons sit 6 pixels in from the right edge, just below the taller of the text
            // and the icon. For the example that is (92, 56), with a client size of 268×91.
            pnlButtons.Location = new Point(w - buttons.Width - 6, h);
            ClientSize = new Size(w, h + buttons.Height + 6);
        }

        /// <summary>
        /// Answers the dialog from any thread, also with a result that no button carries.
        /// </summary>
        public void ClickButton(DialogResult result)
        {
            // Setting DialogResult is what closes a modal form. From another thread the assignment
            // is queued on the UI thread, and the call returns without waiting for it.
            if (InvokeRequired)
                BeginInvoke(new Action(() => DialogResult = result));
            else
                DialogResult = result;
        }
    }
}
