// Stand-in for the TaskDialog of Autodesk.Windows, shown as a small modal WinForms message form.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.Windows
{
    /// <summary>
    /// Builds the dialog as a modal WinForms form: an icon, a bold main instruction and optional
    /// content text, then one button for each chosen common flag, with OK used when none are
    /// chosen. A click stores that button's id as the result. Closing the form any other way
    /// returns 2.
    /// </summary>
    public enum TaskDialogIcon { Warning = 65535, Error = 65534, Information = 65533, Shield = 65532 }

    [Flags]
    public enum TaskDialogCommonButtons { None = 0, Ok = 1, Yes = 2, No = 4, Cancel = 8, Retry = 16, Close = 32 }

    public class TaskDialog
    {
        public string WindowTitle { get; set; }
        public string MainInstruction { get; set; }
        public string ContentText { get; set; }
        public TaskDialogCommonButtons CommonButtons { get; set; }
        public uint Width { get; set; }
        /// <summary>
        /// This stub ignores the value. The Windows task dialog renders hyperlinks in the content
        /// text when it is set.
        /// </summary>
        public bool EnableHyperlinks { get; set; }
        public bool AllowDialogCancellation { get; set; }
        public TaskDialogIcon MainIcon { get; set; }

        // Shows the dialog modally; returns the chosen button's id (1 OK, 2 Cancel, 4 Retry, 6 Yes, 7 No, 8 Close).
        public int Show()
        {
            var buttons = new[] { (TaskDialogCommonButtons.Ok, "OK", 1), (TaskDialogCommonButtons.Yes, "Yes", 6), (TaskDialogCommonButtons.No, "No", 7),
                (TaskDialogCommonButtons.Retry, "Retry", 4), (TaskDialogCommonButtons.Cancel, "Cancel", 2), (TaskDialogCommonButtons.Close, "Close", 8) };
            int result = 2;
            using (var form = new Form { Text = WindowTitle ?? "", FormBorderStyle = FormBorderStyle.FixedDialog, MinimizeBox = false, MaximizeBox = false,
                StartPosition = FormStartPosition.CenterScreen, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, KeyPreview = true })
            {
                var width = Math.Max(300, (int)Width * 3 / 2);
                var table = new TableLayoutPanel { ColumnCount = 2, AutoSize = true, Padding = new Padding(10) };
                var icon = MainIcon == TaskDialogIcon.Warning ? SystemIcons.Warning : MainIcon == TaskDialogIcon.Error ? SystemIcons.Error
                    : MainIcon == TaskDialogIcon.Information ? SystemIcons.Information : MainIcon == TaskDialogIcon.Shield ? SystemIcons.Shield : null;
                table.Controls.Add(new PictureBox { Image = icon?.ToBitmap(), Size = new Size(36, 36) }, 0, 0);
                var text = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true };
                text.Controls.Add(new Label { Text = MainInstruction ?? "", AutoSize = true, MaximumSize = new Size(width, 0), Font = new Font(form.Font, FontStyle.Bold) });
                if (!string.IsNullOrEmpty(ContentText)) text.Controls.Add(new Label { Text = ContentText, AutoSize = true, MaximumSize = new Size(width, 0) });
                table.Controls.Add(text, 1, 0);
                var row = new FlowLayoutPanel { FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Dock = DockStyle.Fill };
                var common = CommonButtons == TaskDialogCommonButtons.None ? TaskDialogCommonButtons.Ok : CommonButtons;
                for (int i = buttons.Length - 1; i >= 0; i--)
                {
                    var (flag, caption, id) = buttons[i];
                    if ((common & flag) == 0) continue;
                    var b = new Button { Text = caption };
                    b.Click += (s, e) => { result = id; form.Close(); };
                    row.Controls.Add(b);
                    if (form.AcceptButton == null) form.AcceptButton = b;
                }
                table.Controls.Add(row, 0, 1);
                table.SetColumnSpan(row, 2);
                form.Controls.Add(table);
                form.KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape && AllowDialogCancellation) { result = 2; form.Close(); } };
                form.ShowDialog();
            }
            return result;
        }
    }
}
