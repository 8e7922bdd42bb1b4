/*
 * Shows a simple message dialog titled with the application name, offering one Close button and a
 * caller-chosen icon and width.
 */
using System;
using Autodesk.Windows;

namespace QUATALIA
{
    internal class TaskDialogClass
    {
        /// <summary>
        /// This function will open a Dialog like a "Message Box".
        /// </summary>
        internal static void SimpleTaskDialog(string _instruction,
                                              string _content,
                                              TaskDialogIcon _icon = TaskDialogIcon.Warning,
                                              int _width = 200)
        {
            TaskDialog td = new TaskDialog();
            td.WindowTitle          = ConstantClass.AppName;
            td.MainInstruction      = _instruction;
            td.ContentText          = _content;
            td.CommonButtons        = TaskDialogCommonButtons.Close ;
            // Convert.ToUInt32 throws an OverflowException for a negative width, so callers must
            // pass zero or more.
            td.Width                = Convert.ToUInt32(_width);
            td.EnableHyperlinks     = true;
            // Lets Escape or the window's close box dismiss the dialog even though Close is its
            // only button.
            td.AllowDialogCancellation = true;
            td.MainIcon             = _icon;
            td.Show();
        } // SimpleTaskDialog
    }
}
