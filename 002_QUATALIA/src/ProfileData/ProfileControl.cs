/*
 * Lets the user set up a profile report in Civil 3D. Cascading site, alignment and profile combos,
 * or a pick in the drawing, set the selected objects, while other controls set the report type,
 * interval, station range and output. dgv_table holds one grid column per report column, described
 * top to bottom by rows for header, property, profile (by PVIs only), precision and width. The
 * rows are built with the first column, and the selectors are locked from then on. setdata
 * rebuilds this state from an XML template, check copies the controls into the fields and
 * validates them, and GetColumns then wraps the grid columns for the caller.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.ProfileData {
    public partial class ProfileControl : UserControl {
        /// <summary>
        /// Editor, drawing database and Civil document come from the constructor. db resolves
        /// template handles in setdata, and ed is used for the interactive profile pick.
        /// </summary>
        internal Editor ed;
        internal Database db;
        internal CivilDocument civildoc;
        /// <summary>
        /// Current site, alignment and profile. The combo handlers null them and fetch them again
        /// by name, so they follow what the combos show.
        /// </summary>
        internal Site selectedsite;
        internal Alignment selectedalignment;
        internal Profile selectedprofile;
        /// <summary>
        /// Report type as last set by cb_reporttype's handler or by check. It decides the grid row
        /// layout (4 rows by elements, 5 by PVIs) and which formula list is offered.
        /// </summary>
        internal ProfileReportTypeEnum reporttype;
        /// <summary>
        /// 0 for the automatic station range, 1 for the user range; set in check.
        /// </summary>
        internal int stationrange;
        /// <summary>
        /// In auto mode, startstation and endstation hold the overlap worked out by
        /// setstationrangeauto; in manual mode, check overwrites them from the text boxes. check
        /// also parses interval from tb_interval.
        /// </summary>
        internal double startstation, endstation, interval;
        /// <summary>
        /// Copies of the two geometry check boxes, taken in check.
        /// </summary>
        internal bool geometry_profile;
        internal bool geometry_alignment;
        internal OutputTypeEnum output;
        /// <summary>
        /// Replaced by the constructor argument; the fillformulas methods below read the static
        /// MainDialog.formulas, not this field.
        /// </summary>
        internal FormulaCollectionClass formulas = new FormulaCollectionClass();
        /// <summary>
        /// A comma typed as a decimal separator is turned into a dot before double.TryParse, so
        /// "2,5" is parsed as "2.5".
        /// </summary>
        private string s1 = ",", s2 = ".";
        /// <summary>
        /// Header and width values of a column, saved when a cell edit starts so CellEndEdit can
        /// put them back after bad input.
        /// </summary>
        private Object oldwidth, oldheader;

        /// <summary>
        /// InitializeComponent runs first so the controls exist before the handlers use them; the
        /// formulas argument replaces the field's initial empty collection.
        /// </summary>
        public ProfileControl(Database _db, Editor _ed, CivilDocument _civildoc, FormulaCollectionClass _formulas) {
            InitializeComponent();
            ed = _ed;
            db = _db;
            civildoc = _civildoc;
            formulas = _formulas;
        }
        #region Helpers
        /// <summary>
        /// Removes every column; the next addcolumn then finds a column count of 1 and adds the row
        /// set again for the current report type.
        /// </summary>
        internal void ClearDGV() {
            dgv_table.Columns.Clear();
        }
        /// <summary>
        /// Wraps the grid columns with the current reporttype and civildoc in Columns collection
        /// (index) order. Users may drag columns (AllowUserToOrderColumns), but that changes only
        /// the display order, not this order.
        /// </summary>
        internal List<ProfileColumnClass> GetColumns() {
            List<ProfileColumnClass> _list = new List<ProfileColumnClass>();
            foreach (DataGridViewColumn column in dgv_table.Columns)
            {
                _list.Add(new ProfileColumnClass(column, reporttype, civildoc));
            }
            return _list;
        }
        /// <summary>
        /// Shows the profile's start and end stations in the read-only boxes. It clears them first,
        /// so they stay blank when no alignment or profile is selected.
        /// </summary>
        private void fillprofiledata() {
            tb_profile_start.Clear();
            tb_profile_end.Clear();
            if (selectedalignment != null && selectedprofile != null) {
                // Inside the alignment's range, the station is formatted with the alignment's
                // station equations. Outside it, the raw value is formatted with the literal '+'
                // pattern, so 1234.5 gives "12+34.50".
                if (selectedalignment.StartingStation <= selectedprofile.StartingStation) {
                    tb_profile_start.Text = selectedalignment.GetStationStringWithEquations(selectedprofile.StartingStation);
                }
                else {
                    tb_profile_start.Text = selectedprofile.StartingStation.ToString("0+00.00");
                }
                if (selectedalignment.EndingStation >= selectedprofile.EndingStation) {
                    tb_profile_end.Text = selectedalignment.GetStationStringWithEquations(selectedprofile.EndingStation);
                }
                else {
                    tb_profile_end.Text = selectedprofile.EndingStation.ToString("0+00.00");
                }
            }            
        }
        /// <summary>
        /// Copies the control state into the internal fields and validates it. It returns false
        /// after the first error shown to the user, and fields set before that error keep their new
        /// values.
        /// </summary>
        internal bool check() {
            // Any selection that does not cast to ByElements counts as ByPVIs.
            if ((ProfileReportTypeEnum)cb_reporttype.SelectedIndex == ProfileReportTypeEnum.ByElements) {
                reporttype = ProfileReportTypeEnum.ByElements;
            }
            else {
                reporttype = ProfileReportTypeEnum.ByPVIs;
            }
            // interval is parsed even for the by-elements report, where the points group is
            // disabled, so a bad value there still fails the check.
            if (!double.TryParse(tb_interval.Text.Replace(s1, s2), out interval)) {
                TaskDialogClass.SimpleTaskDialog("Значение интервала имеет неверный формат, введите число!", "");
                return false;
            }
            if (rb_stationauto.Checked) {
                stationrange = 0;
            }
            else {
                stationrange = 1;
            }
            // In manual mode the '+' is dropped before parsing, so "1+50,5" becomes "150.5" and
            // gives 150.5. In auto mode the boxes are not read, and the fields keep the values
            // from setstationrangeauto.
            if (stationrange == 1 && !double.TryParse(tb_startstation.Text.Replace("+", "").Replace(s1, s2), out startstation)) {
                TaskDialogClass.SimpleTaskDialog("Значение начального пикета имеет неверный формат, введите число!", "");
                return false;
            }
            if (stationrange == 1 && !double.TryParse(tb_endstation.Text.Replace("+", "").Replace(s1, s2), out endstation)) {
                TaskDialogClass.SimpleTaskDialog("Значение конечного пикета имеет неверный формат, введите число!", "");
                return false;
            }
            geometry_profile = chb_profilegeometry.Checked;
            geometry_alignment = chb_alignmentgeometry.Checked;
            if (rb_outexcel.Checked) {
                output = OutputTypeEnum.ToExcel;
            }
            else {
                output = OutputTypeEnum.ToAutoCAD;
            }
            // A report needs at least one column.
            if (dgv_table.ColumnCount == 0) {
                TaskDialogClass.SimpleTaskDialog("В таблице отсутствуют столбцы!", "");
                return false;
            }
            // For by-PVIs reports, a column whose property in row 1 has ID 12 must also have a
            // profile chosen in row 2.
            if (reporttype == ProfileReportTypeEnum.ByPVIs) {
                foreach (DataGridViewColumn column in dgv_table.Columns) {
                    ProfilePropertyClass _property = new ProfilePropertyClass();
                    if (ProfilePropertiesClass.GetPropertyByName(column.DataGridView.Rows[1].Cells[column.Index].Value.ToString(), ProfileReportTypeEnum.ByPVIs).ID == 12 && column.DataGridView.Rows[2].Cells[column.Index].Value == null) {
                        TaskDialogClass.SimpleTaskDialog("Для одного из столбцов не выбран Профиль!", "");
                        return false;
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Removes the column holding the first selected cell, if any, then scrolls to the last
        /// remaining column. With MultiSelect off and cell selection, at most one cell is selected.
        /// </summary>
        private void deletecolumn() {
            if (dgv_table.SelectedCells.Count > 0) {
                dgv_table.Columns.RemoveAt(dgv_table.SelectedCells[0].ColumnIndex);
            }
            if (dgv_table.ColumnCount > 0) {
                dgv_table.FirstDisplayedScrollingColumnIndex = dgv_table.ColumnCount - 1;
            }
        }
        /// <summary>
        /// Appends a column named by its index (the first is "0") with empty header text, no
        /// sorting and width 120. It creates the rows if this is the first column, fills the new
        /// column's cells and scrolls to it. cb_properties must have a selected item, since
        /// fillcolumndata reads it.
        /// </summary>
        private void addcolumn() {
            int _col = dgv_table.ColumnCount;
            dgv_table.Columns.Add(_col.ToString(), "");
            dgv_table.Columns[_col].SortMode = DataGridViewColumnSortMode.NotSortable;
            dgv_table.Columns[_col].Width = 120;
            createinitrows();
            fillcolumndata(_col);
            if (dgv_table.ColumnCount > 0) {
                dgv_table.FirstDisplayedScrollingColumnIndex = dgv_table.ColumnCount - 1;
            }
        }
        /// <summary>
        /// Rows are built only when the grid has exactly one column, that is, right after the first
        /// column is added; later columns reuse them. By elements gets header, property, precision
        /// and width in rows 0–3. By PVIs inserts a profile row at index 2, so precision and width
        /// sit at 3 and 4. Adding these rows raises RowsAdded.
        /// </summary>
        private void createinitrows() {
            switch (dgv_table.ColumnCount)
            {
                case 0:
                    dgv_table.Rows.Clear();
                    break;
                case 1:
                    switch (reporttype)
                    {
                        case ProfileReportTypeEnum.ByElements:
                            dgv_table.Rows.Add(createdgvrow("Заголовок", true));
                            dgv_table.Rows.Add(createdgvrow("Свойство"));
                            dgv_table.Rows.Add(createdgvrow("Точность"));
                            dgv_table.Rows.Add(createdgvrow("Ширина"));
                            break;
                        case ProfileReportTypeEnum.ByPVIs:
                            dgv_table.Rows.Add(createdgvrow("Заголовок", true));
                            dgv_table.Rows.Add(createdgvrow("Свойство"));
                            dgv_table.Rows.Add(createdgvrow("Профиль"));
                            dgv_table.Rows.Add(createdgvrow("Точность"));
                            dgv_table.Rows.Add(createdgvrow("Ширина"));
                            break;
                    }
                    break;
            }
        }
        /// <summary>
        /// Builds one layout row with its label in the row header. The header row is twice the
        /// normal 18-pixel height and wraps its text, the others do not wrap, and the user cannot
        /// resize any of them.
        /// </summary>
        private DataGridViewRow createdgvrow(string _name, bool _isheader = false) {
            DataGridViewRow _row = new DataGridViewRow();

            _row.HeaderCell.Value = _name;
            _row.ReadOnly = false;
            _row.Resizable = DataGridViewTriState.False;
            if (_isheader)
            {
                _row.Height = 36;
                _row.DefaultCellStyle.WrapMode = DataGridViewTriState.True;
            }
            else {
                _row.Height = 18;
                _row.DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            }
            return _row;
        }
        /// <summary>
        /// Fills the cells of one column. The property list comes from ProfilePropertiesClass for
        /// reporttype and the property chosen in cb_properties, followed by the formula names for
        /// that report type. The precision list comes from GeneralClass. DisplayStyle Nothing draws
        /// the combo cells without a drop-down button.
        /// </summary>
        private void fillcolumndata(int _colindex) {
            DataGridViewComboBoxCell _props = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell _prec = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell _profile = new DataGridViewComboBoxCell();

            _props.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            _prec.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            _profile.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;

            ProfilePropertiesClass.FillProperties(ref _props, reporttype, cb_properties.SelectedItem.ToString());
            fillformulas(ref _props);
            GeneralClass.FillPrecisions(ref _prec);

            switch (reporttype) {
                case ProfileReportTypeEnum.ByElements:
                    fillcolumnbyelement(_colindex, _props, _prec);
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    ProfilePropertyClass _ppc = new ProfilePropertyClass();
                    // For a by-PVIs property with ID 12, the profile cell lists the profiles of
                    // selectedalignment; for any other property it stays an empty combo cell.
                    if (ProfilePropertiesClass.GetPropertyByName(cb_properties.SelectedItem.ToString(), ProfileReportTypeEnum.ByPVIs).ID == 12) {
                        GeneralClass.FillProfiles(ref _profile, civildoc, selectedalignment);
                    }
                    fillcolumnbypoints(_colindex, _props, _prec, _profile);
                    break;
            }
            // Every cell of every column is re-marked by dgvcellreadonly, which overrides the
            // ReadOnly set in the fill methods. Any cell whose value is null or empty becomes
            // read-only, including a combo cell that has no value yet. Only the new column is
            // centred.
            foreach (DataGridViewRow _row in dgv_table.Rows)
            {
                foreach (DataGridViewColumn _column in dgv_table.Columns) {
                    dgvcellreadonly(_row.Index, _column.Index);
                }
                dgv_table.Rows[_row.Index].Cells[_colindex].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            }
        }
        /// <summary>
        /// By-elements layout: the header defaults to the name chosen in cb_properties and row 1
        /// gets the property combo. Row 2 gets the precision combo, or an empty read-only cell when
        /// no precisions exist, and row 3 gets the default width 20.
        /// </summary>
        private void fillcolumnbyelement(int _colindex, DataGridViewComboBoxCell _props, DataGridViewComboBoxCell _prec) {
            dgv_table.Rows[0].Cells[_colindex].Value = cb_properties.SelectedItem.ToString();
            dgv_table.Rows[1].Cells[_colindex] = _props;
            if (_prec.Items.Count > 0) {
                dgv_table.Rows[2].Cells[_colindex] = _prec;
                dgv_table.Rows[2].Cells[_colindex].ReadOnly = false;
            }
            else {
                dgv_table.Rows[2].Cells[_colindex].Value = "";
                dgv_table.Rows[2].Cells[_colindex].ReadOnly = true;
            }
            dgv_table.Rows[3].Cells[_colindex].Value = 20;
        }
        /// <summary>
        /// By-PVIs layout: the profile combo goes in row 2, so precision moves to row 3 and the
        /// default width 20 to row 4.
        /// </summary>
        private void fillcolumnbypoints(int _colindex, DataGridViewComboBoxCell _props, DataGridViewComboBoxCell _prec, DataGridViewComboBoxCell _profiles) {
            dgv_table.Rows[0].Cells[_colindex].Value = cb_properties.SelectedItem.ToString();
            dgv_table.Rows[1].Cells[_colindex] = _props;
            dgv_table.Rows[2].Cells[_colindex] = _profiles;
            if (_prec.Items.Count > 0) {
                dgv_table.Rows[3].Cells[_colindex] = _prec;
                dgv_table.Rows[3].Cells[_colindex].ReadOnly = false;
            }
            else {
                dgv_table.Rows[3].Cells[_colindex].Value = "";
                dgv_table.Rows[3].Cells[_colindex].ReadOnly = true;
            }
            dgv_table.Rows[4].Cells[_colindex].Value = 20;
        }
        /// <summary>
        /// A cell is editable only while it holds a non-empty value. A header cleared to "" would
        /// therefore become read-only, which is why CellEndEdit restores an empty header and
        /// returns before this runs.
        /// </summary>
        private void dgvcellreadonly(int _row, int _col) {
            if (dgv_table.Rows[_row].Cells[_col].Value == null || dgv_table.Rows[_row].Cells[_col].Value.ToString() == "") {
                dgv_table.Rows[_row].Cells[_col].ReadOnly = true;
            }
            else {
                dgv_table.Rows[_row].Cells[_col].ReadOnly = false;
            }
        }
        /// <summary>
        /// Fills startstation and endstation with the stretch covered by both objects and shows
        /// them with station equations. Without both objects, it only clears the boxes, and the
        /// fields keep their old values.
        /// </summary>
        private void setstationrangeauto() {
            tb_startstation.Clear();
            tb_endstation.Clear();
            if (selectedalignment != null && selectedprofile != null) {
                // The range is where both run: the start is the larger of the two starting
                // stations and the end is the smaller of the two ending stations. For example,
                // alignment 0–1000 and profile 50–900 give 50 and 900.
                if (selectedalignment.StartingStation > selectedprofile.StartingStation) {
                    startstation = selectedalignment.StartingStation;
                }
                else {
                    startstation = selectedprofile.StartingStation;
                }
                if (selectedalignment.EndingStation < selectedprofile.EndingStation) {
                    endstation = selectedalignment.EndingStation;
                }
                else {
                    endstation = selectedprofile.EndingStation;
                }
                tb_startstation.Text = selectedalignment.GetStationStringWithEquations(startstation);
                tb_endstation.Text = selectedalignment.GetStationStringWithEquations(endstation);
            }
        }
        /// <summary>
        /// Restores the control from an XML template by resolving the stored handles to site,
        /// alignment and profile, where a handle of 0 means none was stored. When the alignment or
        /// profile is not found in this drawing, the user picks one from a list. Cancelling either
        /// list returns before any control is changed.
        /// </summary>
        internal void setdata(XMLProfileClass _xml) {
            selectedsite = null;
            Autodesk.AutoCAD.DatabaseServices.ObjectId _id;
            Handle _handle;
            if (_xml.SiteHandle != 0) {
                _handle = new Handle(_xml.SiteHandle);
                // TryGetObjectId fails for a handle absent from this drawing, leaving the object
                // null.
                if (db.TryGetObjectId(_handle, out _id)) {
                    selectedsite = (Site)_id.GetObject(OpenMode.ForRead);
                }
            }
            selectedalignment = null;
            if (_xml.AlignmentHandle != 0) {
                _handle = new Handle(_xml.AlignmentHandle);
                if (db.TryGetObjectId(_handle, out _id)) {
                    selectedalignment = (Alignment)_id.GetObject(OpenMode.ForRead);
                }
            }
            if (selectedalignment == null) {
                System.Windows.Forms.MessageBox.Show("Трасса, указанная в шаблоне XML не найдена в текущем чертеже!\n\nВыберите трассу из списка.",
                    ConstantClass.AppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                // The dialog's selectedindex is used as an index into the list returned for
                // ConstantClass.SiteNone, in the order the names were added.
                SelectorDialog _dialog = new SelectorDialog();
                List<Alignment> _alignments = new List<Alignment>();
                _alignments = GeneralClass.GetAlignmentList(civildoc, ConstantClass.SiteNone);
                foreach (Alignment _alignment in _alignments)
                {
                    _dialog.lb_list.Items.Add(_alignment.Name);
                }
                if (_dialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    return;
                }
                else
                {
                    selectedalignment = _alignments[_dialog.selectedindex];
                }
            }
            selectedprofile = null;
            if (_xml.ProfileHandle != 0) {
                _handle = new Handle(_xml.ProfileHandle);
                if (db.TryGetObjectId(_handle, out _id)) {
                    selectedprofile = (Profile)_id.GetObject(OpenMode.ForRead);
                }
            }
            if (selectedprofile == null) {
                System.Windows.Forms.MessageBox.Show("Профиль, указанный в шаблоне XML не найден в текущем чертеже!\n\nВыберите профиль из списка.",
                    ConstantClass.AppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                // The profiles offered are those of the restored or chosen alignment.
                SelectorDialog _dialog = new SelectorDialog();
                List<Profile> _profiles = new List<Profile>();
                _profiles = GeneralClass.GetProfiles(selectedalignment);
                foreach (Profile _profile in _profiles)
                {
                    _dialog.lb_list.Items.Add(_profile.Name);
                }
                if (_dialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    return;
                }
                else
                {
                    selectedprofile = _profiles[_dialog.selectedindex];
                }
            }
            // Setting the combo selections below fires their SelectedIndexChanged handlers, which
            // null and then re-fetch selectedsite, selectedalignment and selectedprofile by name
            // and reload the dependent lists. Site must be set before alignment, and alignment
            // before profile. If a combo already shows that item, its handler does not fire. The
            // handlers select the first alignment and profile, so the restored ones are kept here.
            Alignment _restoredalignment = selectedalignment;
            Profile _restoredprofile = selectedprofile;
            if (selectedsite != null) {
                cb_site.SelectedItem = selectedsite.Name;
            }
            else {
                // Without a stored site, the first entry of cb_site is selected.
                cb_site.SelectedIndex= 0;
            }
            if (selectedalignment != null) {
                cb_alignment.SelectedItem = _restoredalignment.Name;
            }
            if (selectedprofile != null) {
                cb_profile.SelectedItem = _restoredprofile.Name;
            }
            // Setting the index fires cb_reporttype's handler, which updates reporttype and
            // refills cb_properties before the columns below are added. A ReportType matching
            // neither case leaves the combo as it is.
            switch (_xml.ReportType) {
                case (int)ProfileReportTypeEnum.ByElements:
                    cb_reporttype.SelectedIndex = 0;
                    break;
                case (int)ProfileReportTypeEnum.ByPVIs:
                    cb_reporttype.SelectedIndex = 1;
                    break;
            }
            // The interval is shown with one decimal place, so 20 becomes "20.0" in a dot culture.
            tb_interval.Text = _xml.Interval.ToString("0.0");
            chb_alignmentgeometry.Checked = _xml.AlignmentGeometry;
            chb_profilegeometry.Checked = _xml.ProfileGeometry;
            // rb_stationauto_CheckedChanged runs whenever that button changes, including when
            // selecting manual unchecks it, and it clears the station boxes. The stored stations
            // are written after that, formatted like "12+34.50".
            if (_xml.StationRange == 1) {
                rb_stationmanual.Checked = true;
                tb_startstation.Text = _xml.StartStation.ToString("0+00.00");
                tb_endstation.Text = _xml.EndStation.ToString("0+00.00");
            }
            else {
                rb_stationauto.Checked = true;
            }
            if (_xml.OutputType == (int)OutputTypeEnum.ToExcel) {
                rb_outexcel.Checked = true;
            }
            else {
                rb_outacad.Checked = true;
            }
            bool _isError = false;
            // Each template column is added through addcolumn, so cb_properties must have a
            // selected item. Its cells are then overwritten with the stored header, property name,
            // precision and width, in rows chosen by the report type now in cb_reporttype.
            foreach (XMLProfileColumnClass _col in _xml.Columns) {
                ProfilePropertyClass _prop = new ProfilePropertyClass();
                _prop = ProfilePropertiesClass.GetPropertyByID(_col.PropertyID, (ProfileReportTypeEnum)cb_reporttype.SelectedIndex);
                this.addcolumn();
                if ((ProfileReportTypeEnum)cb_reporttype.SelectedIndex == ProfileReportTypeEnum.ByPVIs) {
                    dgv_table.Rows[0].Cells[dgv_table.Columns.Count - 1].Value = _col.Name;
                    dgv_table.Rows[1].Cells[dgv_table.Columns.Count - 1].Value = _prop.Name;
                    // A stored second profile gets a fresh combo of the alignment's profiles, set
                    // to the first entry and then to that profile's name if its handle resolves.
                    // Otherwise only a flag is set, and one message is shown after all columns.
                    if (_col.Profile2Handle != 0) {
                        DataGridViewComboBoxCell _profile = new DataGridViewComboBoxCell();
                        _profile.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                        _profile.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
                        GeneralClass.FillProfiles(ref _profile, this.civildoc, this.selectedalignment);
                        dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1] = _profile;
                        dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1].Value = _profile.Items[0];
                        _handle = new Handle(_col.Profile2Handle);
                        if (db.TryGetObjectId(_handle, out _id)) {
                            Profile _checkprofile = (Profile)_id.GetObject(OpenMode.ForRead);
                            dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1].Value = _checkprofile.Name;
                        }
                        else {
                            _isError = true;
                        }
                    }
                    dgv_table.Rows[3].Cells[dgv_table.Columns.Count - 1].Value = _col.Precision;
                    dgv_table.Rows[4].Cells[dgv_table.Columns.Count - 1].Value = _col.Width;
                }
                else {
                    dgv_table.Rows[0].Cells[dgv_table.Columns.Count - 1].Value = _col.Name;
                    dgv_table.Rows[1].Cells[dgv_table.Columns.Count - 1].Value = _prop.Name;
                    dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1].Value = _col.Precision;
                    dgv_table.Rows[3].Cells[dgv_table.Columns.Count - 1].Value = _col.Width;
                }
            }
            if (_isError) {
                System.Windows.Forms.MessageBox.Show("Для одного или нескольких столбцов не найдены дополнительная трасса или профиль, указанные в шаблоне XML!\n\nПроверьте данные столбцов таблицы!.",
                    ConstantClass.AppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Appends the formula names for the current reporttype from MainDialog.formulas after the
        /// built-in properties. The cell overload below does the same for a grid combo cell.
        /// </summary>
        internal void fillformulas(ref System.Windows.Forms.ComboBox _cb) {
            switch (reporttype) {
                case ProfileReportTypeEnum.ByElements:
                    foreach (FormulaClass _formula in MainDialog.formulas.Profiles.ByElements) {
                        _cb.Items.Add(_formula.Name);
                    }
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    foreach (FormulaClass _formula in MainDialog.formulas.Profiles.ByPVIs) {
                        _cb.Items.Add(_formula.Name);
                    }
                    break;
            }
        }
        internal void fillformulas(ref DataGridViewComboBoxCell _cb) {
            switch (reporttype) {
                case ProfileReportTypeEnum.ByElements:
                    foreach (FormulaClass _formula in MainDialog.formulas.Profiles.ByElements) {
                        _cb.Items.Add(_formula.Name);
                    }
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    foreach (FormulaClass _formula in MainDialog.formulas.Profiles.ByPVIs) {
                        _cb.Items.Add(_formula.Name);
                    }
                    break;
            }
        }
        #endregion
        #region UI events
        /// <summary>
        /// Fills the site names, then selects the first report type, whose handler fills
        /// cb_properties.
        /// </summary>
        private void ProfileControl_Load(object sender, EventArgs e) {
            GeneralClass.FillSiteNames(ref cb_site, civildoc);
            cb_reporttype.SelectedIndex = 0;
        }
        /// <summary>
        /// Clears all three selections, finds the site by the chosen name, refills the alignment
        /// names for it and refreshes the station boxes.
        /// </summary>
        private void cb_site_SelectedIndexChanged(object sender, EventArgs e) {
            selectedsite = null;
            selectedalignment = null;
            selectedprofile = null;
            selectedsite = GeneralClass.GetSiteByName(civildoc, cb_site.SelectedItem.ToString());
            GeneralClass.FillAlignmentNames(ref cb_alignment, civildoc, cb_site.SelectedItem.ToString());
            fillprofiledata();
        }
        /// <summary>
        /// The alignment is looked up by both the site name and the alignment name, and the profile
        /// list is then rebuilt from it.
        /// </summary>
        private void cb_alignment_SelectedIndexChanged(object sender, EventArgs e) {
            selectedalignment = null;
            selectedprofile = null;
            selectedalignment = GeneralClass.GetAlignmentByName(civildoc, cb_site.SelectedItem.ToString(), cb_alignment.SelectedItem.ToString());
            GeneralClass.FillProfiles(ref cb_profile, civildoc, selectedalignment);
            fillprofiledata();
        }
        /// <summary>
        /// Also recomputes the automatic range, which overwrites startstation and endstation even
        /// when the manual range is chosen.
        /// </summary>
        private void cb_profile_SelectedIndexChanged(object sender, EventArgs e) {
            selectedprofile = null;
            selectedprofile = GeneralClass.GetProfileByName(selectedalignment, cb_profile.SelectedItem.ToString());
            fillprofiledata();
            setstationrangeauto();
        }
        /// <summary>
        /// The control is hidden while the user picks a profile in the drawing and is shown again
        /// whether or not the pick succeeds. A picked profile drives the combos in site, alignment,
        /// profile order.
        /// </summary>
        private void button_pickprofile_Click(object sender, EventArgs e)
        {
            this.Hide();
            Profile _profile;
            if (GeneralClass.PickProfile(out _profile, ed))
            {
                this.selectedalignment = (Alignment)_profile.AlignmentId.GetObject(OpenMode.ForRead);
                // A siteless alignment selects the first entry of cb_site; otherwise its own site
                // is selected by name.
                if (this.selectedalignment.IsSiteless)
                {
                    cb_site.SelectedIndex = 0;
                }
                else {
                    this.selectedsite = (Site)this.selectedalignment.SiteId.GetObject(OpenMode.ForRead);
                    cb_site.SelectedItem = selectedsite.Name;
                }
                // Fetched again because changing cb_site runs its handler, which sets
                // selectedalignment to null.
                this.selectedalignment = (Alignment)_profile.AlignmentId.GetObject(OpenMode.ForRead);
                cb_alignment.SelectedItem = selectedalignment.Name;
                selectedprofile = _profile;
                cb_profile.SelectedItem = selectedprofile.Name;
            }
            this.Show();
        }
        /// <summary>
        /// ByPVIs enables the profile points group (interval and geometry), and by elements
        /// disables it. The property list is rebuilt with the formula names appended. An index
        /// matching neither case leaves reporttype unchanged.
        /// </summary>
        private void cb_reporttype_SelectedIndexChanged(object sender, EventArgs e) {
            switch ((ProfileReportTypeEnum)cb_reporttype.SelectedIndex) {
                case ProfileReportTypeEnum.ByElements:
                    reporttype = ProfileReportTypeEnum.ByElements;
                    gb_profilepoints.Enabled = false;
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    reporttype = ProfileReportTypeEnum.ByPVIs;
                    gb_profilepoints.Enabled = true;
                    break;
            }
            ProfilePropertiesClass.FillProperties(ref cb_properties, reporttype);
            fillformulas(ref cb_properties);
        }
        private void cb_properties_SelectedIndexChanged(object sender, EventArgs e) {

        }
        /// <summary>
        /// Runs on both check and uncheck; it disables the manual boxes and refills them with the
        /// automatic range.
        /// </summary>
        private void rb_stationauto_CheckedChanged(object sender, EventArgs e) {
            label_startstation.Enabled = false;
            label_endstation.Enabled = false;
            tb_startstation.Enabled = false;
            tb_endstation.Enabled = false;
            setstationrangeauto();
        }
        /// <summary>
        /// Runs on both check and uncheck, and only enables the boxes.
        /// </summary>
        private void rb_stationmanual_CheckedChanged(object sender, EventArgs e) {
            label_startstation.Enabled = true;
            label_endstation.Enabled = true;
            tb_startstation.Enabled = true;
            tb_endstation.Enabled = true;
        }
        /// <summary>
        /// Drops the '+' for editing, so "1+50.00" becomes "150.00".
        /// </summary>
        private void tb_startstation_Enter(object sender, EventArgs e) {
            tb_startstation.Text = tb_startstation.Text.Replace("+", "");
        }
        /// <summary>
        /// A parsed value is accepted only when it is not below the current startstation, and it is
        /// then shown with station equations. Each accepted value becomes the new bound: with an
        /// automatic start of 50, typing 100 is accepted, but typing 70 afterwards is not. A
        /// rejected or unparsable entry stays as typed.
        /// </summary>
        private void tb_startstation_Leave(object sender, EventArgs e) {
            double _station;
            if (selectedalignment != null && double.TryParse(tb_startstation.Text.Replace("+",""), out _station)) {
                if (_station >= startstation) {
                    startstation = _station;
                    tb_startstation.Text = selectedalignment.GetStationStringWithEquations(startstation);
                }
            }
        }
        private void tb_endstation_Enter(object sender, EventArgs e) {
            tb_endstation.Text = tb_endstation.Text.Replace("+", "");
        }
        /// <summary>
        /// Mirrors the start box: a value is accepted only when it is not above the current
        /// endstation, so the end can only move back.
        /// </summary>
        private void tb_endstation_Leave(object sender, EventArgs e) {
            double _station;
            if (selectedalignment != null && double.TryParse(tb_endstation.Text.Replace("+", ""), out _station)) {
                if (_station <= endstation) {
                    endstation = _station;
                    tb_endstation.Text = selectedalignment.GetStationStringWithEquations(endstation);
                }
            }
        }
        private void button_add_Click(object sender, EventArgs e) {
            addcolumn();
        }
        private void button_delete_Click(object sender, EventArgs e) {
            deletecolumn();
        }
        /// <summary>
        /// Saves the column's header and width before any of its cells is edited; the width sits in
        /// row 3 by elements and row 4 by PVIs.
        /// </summary>
        private void dgv_table_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            oldheader = dgv_table.Rows[0].Cells[e.ColumnIndex].Value;
            switch (reporttype) {
                case ProfileReportTypeEnum.ByElements:
                    oldwidth = dgv_table.Rows[3].Cells[e.ColumnIndex].Value;
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    oldwidth = dgv_table.Rows[4].Cells[e.ColumnIndex].Value;
                    break;
            }
        }
        /// <summary>
        /// Validates after any cell edit. An empty header is replaced by the saved one. A changed
        /// by-PVIs property gets a new row-2 profile cell, which lists the alignment's profiles
        /// when the property ID is 12 and is empty otherwise, so any earlier profile choice is
        /// dropped.
        /// </summary>
        private void dgv_table_CellEndEdit(object sender, DataGridViewCellEventArgs e) {
            object _prop = dgv_table.Rows[1].Cells[e.ColumnIndex].Value;
            double _val;
            DataGridViewComboBoxCell _units = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell _profile = new DataGridViewComboBoxCell();
            _units.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            _profile.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            switch (e.RowIndex) {
                case 0: //header
                    if (dgv_table.Rows[0].Cells[e.ColumnIndex].Value == null || dgv_table.Rows[0].Cells[e.ColumnIndex].Value.ToString() == "")
                    {
                        TaskDialogClass.SimpleTaskDialog("Заголовок не может быть пустым!", "");
                        dgv_table.Rows[0].Cells[e.ColumnIndex].Value = oldheader;
                        return;
                    }
                    break;
                case 1: //property
                    switch (reporttype) {
                        case ProfileReportTypeEnum.ByElements:

                            break;
                        case ProfileReportTypeEnum.ByPVIs:
                            DataGridViewComboBoxCell _c = new DataGridViewComboBoxCell();
                            _c.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                            ProfilePropertyClass _ppc = new ProfilePropertyClass();
                            if (ProfilePropertiesClass.GetPropertyByName(dgv_table.Rows[1].Cells[e.ColumnIndex].Value.ToString(), ProfileReportTypeEnum.ByPVIs).ID == 12) {
                                GeneralClass.FillProfiles(ref _c, civildoc, selectedalignment);
                            }
                            dgv_table.Rows[2].Cells[e.ColumnIndex] = new DataGridViewComboBoxCell();
                            dgv_table.Rows[2].Cells[e.ColumnIndex] = _c;
                            break;
                    }
                    break;
            }
            // The width cell is checked after every edit, not only edits to the width row, and an
            // unparsable value is reset to the saved width. Either early return skips the
            // read-only pass below.
            switch (reporttype) {
                case ProfileReportTypeEnum.ByElements:
                    if (!double.TryParse(dgv_table.Rows[3].Cells[e.ColumnIndex].Value.ToString().Replace(s1, s2), out _val)) {
                        TaskDialogClass.SimpleTaskDialog("Значение ширины должно быть числом!", "");
                        dgv_table.Rows[3].Cells[e.ColumnIndex].Value = oldwidth;
                        return;
                    }
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    if (!double.TryParse(dgv_table.Rows[4].Cells[e.ColumnIndex].Value.ToString().Replace(s1, s2), out _val)) {
                        TaskDialogClass.SimpleTaskDialog("Значение ширины должно быть числом!", "");
                        dgv_table.Rows[4].Cells[e.ColumnIndex].Value = oldwidth;
                        return;
                    }
                    break;
            }
            // Re-marks all cells, so a new empty profile cell becomes read-only, and centres the
            // edited column.
            foreach (DataGridViewRow _row in dgv_table.Rows) {
                foreach (DataGridViewColumn _column in dgv_table.Columns)
                {
                    dgvcellreadonly(_row.Index, _column.Index);
                }
                _row.Cells[e.ColumnIndex].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            }
        }
        /// <summary>
        /// Rows are added only with the first column, so at that point site, alignment, profile and
        /// report type are locked. The row layout and profile lists built from them then stay
        /// matched while columns exist.
        /// </summary>
        private void dgv_table_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e) {
            if (dgv_table.ColumnCount == 1) {
                cb_site.Enabled = false;
                cb_alignment.Enabled = false;
                cb_profile.Enabled = false;
                cb_reporttype.Enabled = false;
            }
        }
        /// <summary>
        /// Re-enables the selectors that RowsAdded locked, when rows are removed with the last
        /// column: the column count is then 1 or already 0.
        /// </summary>
        private void dgv_table_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            if (dgv_table.ColumnCount <= 1)
            {
                cb_site.Enabled = true;
                cb_alignment.Enabled = true;
                cb_profile.Enabled = true;
                cb_reporttype.Enabled = true;
            }
        }
        #endregion
    }
}
