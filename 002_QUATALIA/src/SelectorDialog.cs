/*
 * A modal list picker: the caller fills lb_list, shows the form, and reads selectedindex once the
 * dialog returns OK. The OK button stays disabled until the list has a selection. A double-click
 * on a selected item presses OK. OK's click handler copies the list's current index into
 * selectedindex, and the dialog then closes with the OK result.
 */
using System.Drawing;
using System.Windows.Forms;

namespace QUATALIA
{
    // Picks one item of lb_list; after OK selectedindex is its index.
    internal class SelectorDialog : Form
    {
        internal ListBox lb_list = new ListBox();
        /// <summary>
        /// Stays -1 when the dialog is cancelled or closed without OK, because only the OK click
        /// handler assigns it.
        /// </summary>
        internal int selectedindex = -1;

        internal SelectorDialog()
        {
            Button btn_ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Enabled = false, Size = new Size(75, 23), Location = new Point(116, 6), Anchor = AnchorStyles.Top | AnchorStyles.Right };
            Button btn_cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, Size = new Size(75, 23), Location = new Point(197, 6), Anchor = AnchorStyles.Top | AnchorStyles.Right };
            Panel p_buttons = new Panel { Dock = DockStyle.Bottom, Size = new Size(284, 35) };
            p_buttons.Controls.Add(btn_ok);
            p_buttons.Controls.Add(btn_cancel);
            lb_list.Dock = DockStyle.Fill;
            lb_list.SelectedIndexChanged += (s, e) => btn_ok.Enabled = lb_list.SelectedIndex != -1;
            lb_list.DoubleClick += (s, e) => { if (lb_list.SelectedIndex != -1) btn_ok.PerformClick(); };
            btn_ok.Click += (s, e) => selectedindex = lb_list.SelectedIndex;
            Controls.Add(lb_list);
            Controls.Add(p_buttons);
            AcceptButton = btn_ok;
            CancelButton = btn_cancel;
            ClientSize = new Size(284, 261);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = ConstantClass.AppName;
        }
    }
}
