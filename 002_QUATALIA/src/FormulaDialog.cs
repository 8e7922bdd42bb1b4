/*
 * Lets the user view, add and remove the formulas held in fcol, filtered by the object picked in
 * cb_object and the report type picked in cb_reporttype. Changing the selection sets off a chain:
 * picking an object refills the report-type choices, which reloads the matching property list and
 * then the formula names in lb_functions. Creating a formula opens FormulaComposerDialog with
 * fcol, the property lists and both selected indices, then stores the result through
 * fcol.AddFormula. Deleting removes a formula by its list-box position, so loadformulas must
 * rebuild the list box after every change to fcol.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using QUATALIA.AlignmentData;
using QUATALIA.ProfileData;
using QUATALIA.CorridorData;

namespace QUATALIA
{
    public class FormulaDialog : Form
    {
        #region Private members

        private System.ComponentModel.IContainer components;

        private Button btn_ok;
        private Button btn_cancel;
        private Label label_object;
        private ListBox lb_functions;
        private ComboBox cb_object;
        private Label label_reporttype;
        private ComboBox cb_reporttype;
        private Button button_create;
        private Button button_delete;
        private Label label_functions;

        /// <summary>
        /// The formula store this dialog edits in place; the create and delete handlers change it
        /// directly, and the composer dialog receives the same reference.
        /// </summary>
        internal FormulaCollectionClass fcol = new FormulaCollectionClass();

        /// <summary>
        /// Source of the corridor properties; loadcorridorprops copies its Items into props3.
        /// </summary>
        CorridorStationsClass props_corridor = new CorridorStationsClass();

        /// <summary>
        /// Property lists for the current selection, one per object kind, handed to the composer
        /// dialog when a formula is created; each is refilled from scratch by its load method.
        /// </summary>
        List<AlignmentPropertyClass> props1 = new List<AlignmentPropertyClass>();
        List<ProfilePropertyClass> props2 = new List<ProfilePropertyClass>();
        List<CorridorPropertyClass> props3 = new List<CorridorPropertyClass>();

        /// <summary>
        /// Clears props1 and refills it from the static AlignmentPropertiesClass set for the given
        /// report type (0, 1 or 2). A value of -1, or any other value, leaves props1 empty.
        /// </summary>
        private void loadalignmentprops(int _reporttype)
        {
            props1.Clear();
            switch (_reporttype)
            {
                case 0: //По элементам

                    foreach (AlignmentPropertyClass p1 in AlignmentPropertiesClass.ByElements)
                    {
                        props1.Add(p1);
                    }

                    break;

                case 1: //По пикетам

                    foreach (AlignmentPropertyClass p1 in AlignmentPropertiesClass.ByPoints)
                    {
                        props1.Add(p1);
                    }

                    break;

                case 2: //По вершинам

                    foreach (AlignmentPropertyClass p1 in AlignmentPropertiesClass.ByPIs)
                    {
                        props1.Add(p1);
                    }

                    break;
            }
        }

        /// <summary>
        /// Same pattern as loadalignmentprops for profiles, where only report types 0 and 1 exist;
        /// any other value leaves props2 empty.
        /// </summary>
        private void loadprofileprops(int _reporttype)
        {
            props2.Clear();
            switch (_reporttype)
            {
                case 0: //По элементам

                    foreach (ProfilePropertyClass p2 in ProfilePropertiesClass.ByElements)
                    {
                        props2.Add(p2);
                    }

                    break;

                case 1: //По вершинам

                    foreach (ProfilePropertyClass p2 in ProfilePropertiesClass.ByPVIs)
                    {
                        props2.Add(p2);
                    }

                    break;
            }
        }

        /// <summary>
        /// Corridors have a single report type, so this takes no argument and is called from the
        /// object handler rather than the report-type handler.
        /// </summary>
        private void loadcorridorprops()
        {
            props3.Clear();
            foreach (CorridorPropertyClass p3 in props_corridor.Items)
            {
                props3.Add(p3);
            }
        }

        /// <summary>
        /// Rebuilds lb_functions with the names of the fcol list picked by the two combo boxes.
        /// Names are added in list order, so row i of the list box stands for element i of that
        /// list, which button_delete_Click depends on.
        /// </summary>
        private void loadformulas()
        {
            switch (cb_object.SelectedIndex)
            {
                case 0: //Trassa

                    // Clearing happens inside each object case, so an unmatched object index
                    // leaves the old names in place.
                    lb_functions.Items.Clear();
                    switch ( cb_reporttype.SelectedIndex)
                    {
                        case 0:  //По элементам

                            foreach (FormulaClass f in fcol.Alignments.ByElements)
                            {
                                lb_functions.Items.Add(f.Name);
                            }

                            break;

                        case 1:  //По пикетам

                            foreach (FormulaClass f in fcol.Alignments.ByPoints)
                            {
                                lb_functions.Items.Add(f.Name);
                            }

                            break;

                        case 2: //По вершинам

                            foreach (FormulaClass f in fcol.Alignments.ByPIs)
                            {
                                lb_functions.Items.Add(f.Name);
                            }

                            break;

                    }

                    break;

                case 1:  //Profil

                    lb_functions.Items.Clear();
                    switch (cb_reporttype.SelectedIndex)
                    {
                        case 0:  //По элементам

                            foreach (FormulaClass f in fcol.Profiles.ByElements)
                            {
                                lb_functions.Items.Add(f.Name);
                            }

                            break;

                        case 1:  //По вершинам

                            foreach (FormulaClass f in fcol.Profiles.ByPVIs)
                            {
                                lb_functions.Items.Add(f.Name);
                            }
                            break;

                    }

                    break;

                case 2:  //Corridor

                    lb_functions.Items.Clear();
                    foreach (FormulaClass f in fcol.Corridors.ByStations)
                    {
                        lb_functions.Items.Add(f.Name);
                    }

                    break;
            }
        }

        #endregion

        #region Constructors

        public FormulaDialog()
        {
            InitializeComponent();
        }

        #endregion

        #region Button event handlers

        /// <summary>
        /// Opens the composer with the shared fcol, the current property lists and both selected
        /// indices. On OK it files dlg.formula under the Elements and Points pair chosen for the
        /// current object and report type.
        /// </summary>
        private void button_create_Click(object sender, EventArgs e)
        {
            FormulaComposerDialog dlg = new FormulaComposerDialog();
            dlg.fcol = fcol;
            dlg.props1 = props1;
            dlg.props2 = props2;
            dlg.props3 = props3;
            dlg.objecttype = cb_object.SelectedIndex;
            dlg.reporttype = cb_reporttype.SelectedIndex;
            // On Cancel nothing is added and the list box is left as it was.
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                switch (cb_object.SelectedIndex)
                {
                    case 0:
                        switch (cb_reporttype.SelectedIndex)
                        {
                            case 0:
                                fcol.AddFormula(dlg.formula, Elements.Alignment, Points.Elements);
                                break;
                            case 1:
                                fcol.AddFormula(dlg.formula, Elements.Alignment, Points.BreakPoints);
                                break;
                            case 2:
                                fcol.AddFormula(dlg.formula, Elements.Alignment, Points.Integer);
                                break;
                        }
                    break;
                    case 1:
                        switch (cb_reporttype.SelectedIndex)
                        {
                            case 0:
                                fcol.AddFormula(dlg.formula, Elements.Profile, Points.Elements);
                                break;
                            case 1:
                                fcol.AddFormula(dlg.formula, Elements.Profile, Points.BreakPoints);
                                break;
                        }
                        break;
                    case 2:
                        fcol.AddFormula(dlg.formula, Elements.Corridor, Points.Elements);
                        break;
                }
                // Refreshes the list so the new formula shows up and rows stay lined up with fcol
                // for later deletes.
                loadformulas();
            }
        }

        /// <summary>
        /// Removes the selected formula from the fcol list behind the current combo selections,
        /// using the list-box row as the index. This is only correct because loadformulas fills
        /// rows in the same order as that list.
        /// </summary>
        private void button_delete_Click(object sender, EventArgs e)
        {
            // With no row selected (-1), RemoveAt would throw, so this returns early.
            if (lb_functions.SelectedIndex == -1) return;
            switch (cb_object.SelectedIndex)
            {
                case 0:
                    switch (cb_reporttype.SelectedIndex)
                    {
                        case 0:
                            fcol.Alignments.ByElements.RemoveAt(lb_functions.SelectedIndex);
                            break;
                        case 1:
                            fcol.Alignments.ByPoints.RemoveAt(lb_functions.SelectedIndex);
                            break;
                        case 2:
                            fcol.Alignments.ByPIs.RemoveAt(lb_functions.SelectedIndex);
                            break;
                    }
                    break;
                case 1:
                    switch (cb_reporttype.SelectedIndex)
                    {
                        case 0:
                            fcol.Profiles.ByElements.RemoveAt(lb_functions.SelectedIndex);
                            break;
                        case 1:
                            fcol.Profiles.ByPVIs.RemoveAt(lb_functions.SelectedIndex);
                            break;
                    }
                    break;
                case 2:
                    fcol.Corridors.ByStations.RemoveAt(lb_functions.SelectedIndex);
                    break;
            }
            // Rebuilds the list so later row indices match the shortened formula list again.
            loadformulas();
        }

        /// <summary>
        /// Setting DialogResult on a form shown modally closes it and returns OK to the caller;
        /// fcol already holds every change made.
        /// </summary>
        private void btn_ok_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// btn_cancel also has DialogResult.Cancel set in the designer and is the form's
        /// CancelButton, so Escape closes the dialog in the same way.
        /// </summary>
        private void btn_cancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        #endregion       

        /// <summary>
        /// Selecting the first object raises cb_object_SelectedIndexChanged, which sets up the
        /// report types, property lists and formula list before the form is first shown.
        /// </summary>
        private void FormulaDialog_Load(object sender, EventArgs e)
        {
            cb_object.SelectedIndex = 0;
        }

        /// <summary>
        /// Refills the report-type choices for the new object and turns the report-type controls on
        /// or off. For corridors it loads props3 here, because there is no report type to select.
        /// </summary>
        private void cb_object_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Clearing the items resets the report-type selection, so setting it to 0 below raises
            // cb_reporttype_SelectedIndexChanged even if 0 was selected before.
            cb_reporttype.Items.Clear();
            switch (cb_object.SelectedIndex)
            {
                case 0: //Trassa
                    cb_reporttype.Items.Add("по элементам");
                    cb_reporttype.Items.Add("по пикетам");
                    cb_reporttype.Items.Add("по вершинам");
                    label_reporttype.Enabled = true;
                    cb_reporttype.Enabled = true;
                    break;
                case 1: //Profil
                    cb_reporttype.Items.Add("по элементам");
                    cb_reporttype.Items.Add("по точкам перелома");
                    label_reporttype.Enabled = true;
                    cb_reporttype.Enabled = true;
                    break;
                case 2: //Corridor
                    label_reporttype.Enabled = false;
                    cb_reporttype.Enabled = false;
                    loadcorridorprops();
                    break;
            }
            // Only objects that have report types get a selection; that change in turn runs
            // loadalignmentprops or loadprofileprops.
            if (cb_reporttype.Items.Count > 0)
            {
                cb_reporttype.SelectedIndex = 0;
            }
            // Called even when the report-type handler has just run, so the corridor case, which
            // has no report-type change, still gets its list filled.
            loadformulas();
        }

        /// <summary>
        /// Reloads the property list for the current object and report type, then the formula
        /// names; the corridor object is not handled here because its properties do not depend on a
        /// report type.
        /// </summary>
        private void cb_reporttype_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (cb_object.SelectedIndex)
            {
                case 0:
                    loadalignmentprops(cb_reporttype.SelectedIndex);
                    break;
                case 1:
                    loadprofileprops(cb_reporttype.SelectedIndex);
                    break;
            }
            loadformulas();
        }

        /// <summary>
        /// Disposes the designer component container, if any, before the base form releases its
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Код, автоматически созданный конструктором форм Windows

        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            btn_ok = new Button();
            btn_cancel = new Button();
            lb_functions = new ListBox();
            cb_object = new ComboBox();
            label_object = new Label();
            label_reporttype = new Label();
            cb_reporttype = new ComboBox();
            button_create = new Button();
            button_delete = new Button();
            label_functions = new Label();
            SuspendLayout();
            // 
            // btn_ok
            // 
            btn_ok.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            btn_ok.Location = new Point(97, 332);
            btn_ok.Name = "btn_ok";
            btn_ok.Size = new Size(75, 23);
            btn_ok.TabIndex = 2;
            btn_ok.Text = "OK";
            btn_ok.UseVisualStyleBackColor = true;
            btn_ok.Click += btn_ok_Click;
            // 
            // btn_cancel
            // 
            btn_cancel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            btn_cancel.DialogResult = DialogResult.Cancel;
            btn_cancel.Location = new Point(178, 332);
            btn_cancel.Name = "btn_cancel";
            btn_cancel.Size = new Size(75, 23);
            btn_cancel.TabIndex = 3;
            btn_cancel.Text = "Отмена";
            btn_cancel.UseVisualStyleBackColor = true;
            btn_cancel.Click += btn_cancel_Click;
            // 
            // lb_functions
            // 
            lb_functions.FormattingEnabled = true;
            lb_functions.Location = new Point(12, 114);
            lb_functions.Name = "lb_functions";
            lb_functions.Size = new Size(160, 212);
            lb_functions.TabIndex = 0;
            // 
            // cb_object
            // 
            cb_object.DropDownStyle = ComboBoxStyle.DropDownList;
            cb_object.FormattingEnabled = true;
            cb_object.Items.AddRange(new object[] {
            "Трасса",
            "Профиль"});
            cb_object.Location = new Point(12, 28);
            cb_object.Name = "cb_object";
            cb_object.Size = new Size(241, 21);
            cb_object.TabIndex = 1;
            cb_object.SelectedIndexChanged += cb_object_SelectedIndexChanged;
            // 
            // label_object
            // 
            label_object.AutoSize = true;
            label_object.Location = new Point(12, 12);
            label_object.Margin = new Padding(3, 3, 3, 0);
            label_object.Name = "label_object";
            label_object.Size = new Size(48, 13);
            label_object.TabIndex = 2;
            label_object.Text = "Объект:";
            // 
            // label_reporttype
            // 
            label_reporttype.AutoSize = true;
            label_reporttype.Location = new Point(12, 55);
            label_reporttype.Margin = new Padding(3, 3, 3, 0);
            label_reporttype.Name = "label_reporttype";
            label_reporttype.Size = new Size(65, 13);
            label_reporttype.TabIndex = 5;
            label_reporttype.Text = "Тип отчета:";
            // 
            // cb_reporttype
            // 
            cb_reporttype.DropDownStyle = ComboBoxStyle.DropDownList;
            cb_reporttype.FormattingEnabled = true;
            cb_reporttype.Location = new Point(12, 71);
            cb_reporttype.Name = "cb_reporttype";
            cb_reporttype.Size = new Size(241, 21);
            cb_reporttype.TabIndex = 4;
            cb_reporttype.SelectedIndexChanged += cb_reporttype_SelectedIndexChanged;
            // 
            // button_create
            // 
            button_create.Location = new Point(178, 114);
            button_create.Name = "button_create";
            button_create.Size = new Size(75, 23);
            button_create.TabIndex = 6;
            button_create.Text = "Создать";
            button_create.UseVisualStyleBackColor = true;
            button_create.Click += button_create_Click;
            // 
            // button_delete
            // 
            button_delete.Location = new Point(178, 143);
            button_delete.Name = "button_delete";
            button_delete.Size = new Size(75, 23);
            button_delete.TabIndex = 7;
            button_delete.Text = "Удалить";
            button_delete.UseVisualStyleBackColor = true;
            button_delete.Click += button_delete_Click;
            // 
            // label_functions
            // 
            label_functions.AutoSize = true;
            label_functions.Location = new Point(12, 98);
            label_functions.Margin = new Padding(3, 3, 3, 0);
            label_functions.Name = "label_functions";
            label_functions.Size = new Size(69, 13);
            label_functions.TabIndex = 8;
            label_functions.Text = "Выражения:";
            // 
            // FormulaDialog
            // 
            AcceptButton = btn_ok;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = btn_cancel;
            ClientSize = new Size(265, 367);
            Controls.Add(button_delete);
            Controls.Add(button_create);
            Controls.Add(cb_reporttype);
            Controls.Add(btn_ok);
            Controls.Add(cb_object);
            Controls.Add(btn_cancel);
            Controls.Add(lb_functions);
            Controls.Add(label_reporttype);
            Controls.Add(label_object);
            Controls.Add(label_functions);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormulaDialog";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Редактор пользовательских выражений";
            Load += FormulaDialog_Load;
            ResumeLayout(false);
            PerformLayout();

        }
        #endregion
    }
}
