/*
 * Shows a Windows Forms panel for choosing a Civil 3D corridor, one of its baselines and some of
 * its regions, and for building a table in which each column describes one value to report per
 * station: header, assembly, subassembly, property or formula, code, precision and width. Choices
 * cascade through the SelectedIndexChanged and ItemCheck handlers. A corridor fills the baselines;
 * a baseline fills regions, alignment, profile and the station lists; checked regions fill
 * assemblies; an assembly fills subassemblies; and property plus subassembly fill codes. Adding
 * the first column disables the corridor, baseline and region controls until the last column is
 * removed, so selectedregions cannot change through the panel while columns exist. setdata
 * rebuilds the panel from an XMLCorridorClass template, and Check copies the range and output
 * choices into the internal fields for the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using ADB = Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    public partial class CorridorControl : UserControl
    {
        /// <summary>
        /// Maps a property selection, given as a name or an ID, to a CorridorPropertyClass whose
        /// Element and CodeType drive the code lists; fillcolumndata, loadcodes, setdata and
        /// CellEndEdit all use it.
        /// </summary>
        CorridorStationsClass props = new CorridorStationsClass();
        internal Editor ed;
        internal ADB.Database db;
        internal CivilDocument civildoc;
        /// <summary>
        /// Set by Check from the output radio buttons.
        /// </summary>
        internal OutputTypeEnum output;
        /// <summary>
        /// 0 means automatic range and 1 means manual, the same encoding setdata reads from
        /// _xml.StationRange.
        /// </summary>
        internal int stationrange;
        /// <summary>
        /// Indexes into the station combo boxes; index i there is the formatted form of
        /// stations[i].
        /// </summary>
        internal int startstation;
        internal int endstation;
        /// <summary>
        /// Numeric stations parsed by Check from the selected station strings.
        /// </summary>
        internal double startstation_d;
        internal double endstation_d;
        internal Corridor selectedcorridor;
        internal Baseline selectedbaseline;
        /// <summary>
        /// Set by getalignment from the baseline; fillstations needs it to format station strings.
        /// </summary>
        internal Alignment selectedalignment;
        internal Profile selectedprofile;
        /// <summary>
        /// Rebuilt in list order on every region check change; the assembly, subassembly and code
        /// lookups for every column read it. cleardata does not empty it.
        /// </summary>
        internal List<BaselineRegion> selectedregions = new List<BaselineRegion>();
        /// <summary>
        /// Filled by FillSubassembly together with cb_subassembly, so item i of that combo box
        /// matches element i here; loadcodes depends on this.
        /// </summary>
        internal List<AppliedSubassembly> subassemblies = new List<AppliedSubassembly>();
        internal FormulaCollectionClass formulas = new FormulaCollectionClass();
        /// <summary>
        /// Sorted station values of the selected baseline, in the same order as the entries of both
        /// station combo boxes.
        /// </summary>
        internal double[] stations;

        /// <summary>
        /// Only stores the drawing's database, editor, Civil document and formula collection; the
        /// combo box lists are filled later by the Load handler.
        /// </summary>
        public CorridorControl(ADB.Database _db, Editor _ed, CivilDocument _doc, FormulaCollectionClass _formulas)
        {
            InitializeComponent();
            ed = _ed;
            db = _db;
            civildoc = _doc;
            formulas = _formulas;
        }

        /// <summary>
        /// Removing every column also empties the rows, which raises RowsRemoved and enables the
        /// corridor, baseline and region controls again.
        /// </summary>
        internal void ClearDGV()
        {
            dgv_table.Columns.Clear();
        }

        #region Table manipulation
        // Добавление столбца
        private void addcolumn()
        {
            // Each missing choice shows a message and returns before anything is added, checked in
            // this order: corridor, baseline, at least one region, assembly, subassembly.
            if (cb_corridors.SelectedItem == null)
            {
                TaskDialogClass.SimpleTaskDialog("Коридор не определен!", "");
                return;
            }
            if (cb_baselines.SelectedItem == null)
            {
                TaskDialogClass.SimpleTaskDialog("Базовая линия не определена!", "");
                return;
            }
            if (chlb_regions.CheckedItems.Count == 0)
            {
                TaskDialogClass.SimpleTaskDialog("Область не определена!", "");
                return;
            }
            if (cb_assembly.SelectedItem == null)
            {
                TaskDialogClass.SimpleTaskDialog("Конструкция не определена!", "");
                return;
            }
            if (cb_subassembly.SelectedItem == null)
            {
                TaskDialogClass.SimpleTaskDialog("Элемент конструкции не определена!", "");
                return;
            }
            CorridorStationsClass ps = new CorridorStationsClass();
            // A code is required only for properties whose CodeType is not None.
            if (ps.GetProperty(cb_property.SelectedItem).CodeType != CodeTypeEnum.None && cb_code.SelectedItem == null)
            {
                TaskDialogClass.SimpleTaskDialog("Код не определен!", "");
                return;
            }
            // The new column's index equals the count before adding; with two columns, the new one
            // gets index 2 and is also named "2".
            int colnum = dgv_table.ColumnCount;
            dgv_table.Columns.Add(colnum.ToString(), "");
            dgv_table.Columns[colnum].SortMode = DataGridViewColumnSortMode.NotSortable;
            dgv_table.Columns[colnum].Width = 120;
            // Rows exist only after the first column does; later columns get cells in the existing
            // seven rows automatically.
            createinitrows();
            fillcolumndata(colnum);
            if (dgv_table.ColumnCount > 0)
            {
                // Scrolls so the newly added last column is in view.
                dgv_table.FirstDisplayedScrollingColumnIndex = dgv_table.ColumnCount - 1;
            }
        }

        // Удаление столбца
        private void deletecolumn()
        {
            // Removes the column of the first selected cell; with no selection nothing is removed,
            // but the grid still scrolls to its last column.
            if (dgv_table.SelectedCells.Count > 0)
            {
                dgv_table.Columns.RemoveAt(dgv_table.SelectedCells[0].ColumnIndex);
            }
            if (dgv_table.ColumnCount > 0)
            {
                dgv_table.FirstDisplayedScrollingColumnIndex = dgv_table.ColumnCount - 1;
            }
        }
        #endregion

        /// <summary>
        /// Copies the panel's choices into the internal fields and returns false, after a message,
        /// when the table has no columns. The station fields are read in both modes: in automatic
        /// mode they hold whatever the disabled combo boxes show, by default the full range set by
        /// fillstations.
        /// </summary>
        internal bool Check()
        {
            if (rb_stationauto.Checked)
            {
                stationrange = 0;
            }
            else
            {
                stationrange = 1;
            }
            if (rb_outexcel.Checked)
            {
                output = OutputTypeEnum.ToExcel;
            }
            else
            {
                output = OutputTypeEnum.ToAutoCAD;
            }
            // stationrange and output are already updated even when this returns false.
            if (dgv_table.ColumnCount == 0)
            {
                TaskDialogClass.SimpleTaskDialog("В таблице отсутствуют столбцы!", "");
                return false;
            }
            // Indexes count from the first baseline station; with five stations the defaults are 0
            // and 4.
            startstation = cb_startstation.SelectedIndex;
            endstation = cb_endstation.SelectedIndex;
            // The station strings use the alignment's station format, with a decimal point in any
            // culture. For example, "1+250.00" becomes "1250.00" once the "+" is dropped, which
            // converts to 1250.0.
            startstation_d = Convert.ToDouble(cb_startstation.SelectedItem.ToString().Replace("+", ""), System.Globalization.CultureInfo.InvariantCulture);
            endstation_d = Convert.ToDouble(cb_endstation.SelectedItem.ToString().Replace("+", ""), System.Globalization.CultureInfo.InvariantCulture);
            if (rb_outexcel.Checked)
            {
                output = OutputTypeEnum.ToExcel;
            }
            else
            {
                output = OutputTypeEnum.ToAutoCAD;
            }
            return true;
        }

        #region DGV functions
        /// <summary>
        /// Resets every list that depends on the corridor or baseline. Pass true when the baseline
        /// combo itself changed, because clearing its items would drop the item just selected. The
        /// property list does not depend on the corridor and is kept.
        /// </summary>
        private void cleardata(bool _keepbaselines = false)
        {
            if (!_keepbaselines)
            {
                cb_baselines.Items.Clear();
            }
            chlb_regions.Items.Clear();
            cb_assembly.Items.Clear();
            cb_subassembly.Items.Clear();
            cb_code.Items.Clear();
            cb_startstation.Items.Clear();
            cb_endstation.Items.Clear();
            selectedbaseline = null;
            selectedalignment = null;
            selectedprofile = null;
        }
        /// <summary>
        /// The name goes into the row header. Header rows are 36 px high with wrapping, twice the
        /// 18 px of ordinary rows, which do not wrap; users cannot resize either kind.
        /// </summary>
        private DataGridViewRow createdgvrow(string _name, bool _isheader = false)
        {
            DataGridViewRow dgr = new DataGridViewRow();
            dgr.HeaderCell.Value = _name;
            dgr.ReadOnly = false;
            dgr.Resizable = DataGridViewTriState.False;
            if (_isheader)
            {
                dgr.Height = 36;
                dgr.DefaultCellStyle.WrapMode = DataGridViewTriState.True;
            }
            else
            {
                dgr.Height = 18;
                dgr.DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            }
            return dgr;
        }
        /// <summary>
        /// Runs right after a column is added, so ColumnCount is at least 1 here. The seven rows
        /// are created once, together with the first column, and their order fixes the row indices
        /// 0 to 6 used by fillcolumndata, setdata and CellEndEdit: header, assembly, subassembly,
        /// property, code, precision, width.
        /// </summary>
        private void createinitrows()
        {
            switch (dgv_table.ColumnCount)
            {
                case 0:
                    dgv_table.Rows.Clear();
                    break;
                case 1:
                    dgv_table.Rows.Add(createdgvrow("Заголовок", true));
                    dgv_table.Rows.Add(createdgvrow("Конструкция"));
                    dgv_table.Rows.Add(createdgvrow("Эл. конструкции"));
                    dgv_table.Rows.Add(createdgvrow("Свойство"));
                    dgv_table.Rows.Add(createdgvrow("Кодировка"));
                    dgv_table.Rows.Add(createdgvrow("Точность"));
                    dgv_table.Rows.Add(createdgvrow("Ширина"));
                    break;
                default:
                    break;
            }
        }
        /// <summary>
        /// A cell with a null or empty value becomes read-only and any other cell editable; a code
        /// cell left without a value therefore cannot be opened. Callers sweep every cell after
        /// changing values.
        /// </summary>
        private void dgvcellreadonly(int _row, int _col)
        {
            if (dgv_table.Rows[_row].Cells[_col].Value == null || dgv_table.Rows[_row].Cells[_col].Value.ToString() is "")
            {
                dgv_table.Rows[_row].Cells[_col].ReadOnly = true;
                return;
            }
            dgv_table.Rows[_row].Cells[_col].ReadOnly = false;
        }
        /// <summary>
        /// Fills column _colindex from the panel's current choices. The header gets the property
        /// name, rows 1 to 5 get combo box cells listing the choices for assembly, subassembly,
        /// property, code and precision, and the width starts at 20.
        /// </summary>
        private void fillcolumndata(int _colindex)
        {
            CorridorPropertyClass targetclass = new CorridorPropertyClass(false, false);
            targetclass = props.GetProperty(cb_property.SelectedItem);
            AppliedSubassembly asubassembly = GeneralAutoCADClass.GetAppliedSubassembly(selectedregions, cb_assembly.SelectedItem, cb_subassembly.SelectedItem);
            DataGridViewComboBoxCell cellassemblies = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cellelements = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cellproperties = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cellcodes = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cellpresicions = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cellrounds = new DataGridViewComboBoxCell();
            // With DisplayStyle Nothing the cells are drawn as plain text, with no drop-down
            // button, until they are edited.
            cellassemblies.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cellelements.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cellproperties.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cellcodes.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cellpresicions.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cellrounds.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            GeneralClass.FillAssemblyNames(ref cellassemblies, selectedregions, cb_assembly.SelectedItem);
            GeneralClass.FillSubassembly(ref cellelements, selectedregions, cb_assembly.SelectedItem, cb_subassembly.SelectedItem);
            GeneralClass.FillProperties(ref cellproperties, cb_property.SelectedItem);
            // The property cell lists the built-in properties followed by the formula names, the
            // same order cb_property uses.
            fillformulas(ref cellproperties);
            // Codes depend on the property's element type and on the one applied subassembly found
            // by assembly and subassembly name in selectedregions.
            GeneralClass.FillCodes(ref cellcodes, targetclass.Element, asubassembly, cb_code.SelectedItem);
            GeneralClass.FillPrecisions(ref cellpresicions);

            dgv_table.Rows[0].Cells[_colindex].Value = cb_property.SelectedItem;
            dgv_table.Rows[1].Cells[_colindex] = cellassemblies;
            dgv_table.Rows[2].Cells[_colindex] = cellelements;
            dgv_table.Rows[3].Cells[_colindex] = cellproperties;
            dgv_table.Rows[4].Cells[_colindex] = cellcodes;
            dgv_table.Rows[5].Cells[_colindex] = cellpresicions;
            dgv_table.Rows[6].Cells[_colindex].Value = 20;
            // The read-only sweep covers every cell in the grid; only the cells of this column are
            // centred.
            foreach (DataGridViewRow row in dgv_table.Rows)
            {
                foreach (DataGridViewColumn col in dgv_table.Columns)
                {
                    dgvcellreadonly(row.Index, col.Index);
                }
                dgv_table.Rows[row.Index].Cells[_colindex].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            }
        }
        #endregion

        /// <summary>
        /// Needs selectedbaseline and selectedalignment to be set. Both combo boxes list the same
        /// station strings, with station equations applied, in the order of stations, and start on
        /// the full range: the first entry as start and the last as end.
        /// </summary>
        private void fillstations()
        {
            stations = selectedbaseline.SortedStations();
            cb_startstation.Items.Clear();
            cb_endstation.Items.Clear();
            string sta;
            foreach (double item in stations)
            {
                sta = selectedalignment.GetStationStringWithEquations(item);
                cb_startstation.Items.Add(sta);
                cb_endstation.Items.Add(sta);
            }
            if (cb_startstation.Items.Count > 0)
            {
                cb_startstation.SelectedIndex = 0;
            }
            if (cb_endstation.Items.Count > 0)
            {
                cb_endstation.SelectedIndex = cb_endstation.Items.Count - 1;
            }
        }
        /// <summary>
        /// Opens the baseline's alignment and profile read-only. ObjectId.GetObject works through
        /// the database's top transaction, so one must be active when this runs.
        /// </summary>
        private void getalignment()
        {
            if (selectedbaseline is null)
            {
                selectedalignment = null;
                selectedprofile = null;
            }
            selectedalignment = (Alignment)selectedbaseline.AlignmentId.GetObject(OpenMode.ForRead);
            selectedprofile = (Profile)selectedbaseline.ProfileId.GetObject(OpenMode.ForRead);

        }
        /// <summary>
        /// Lists again the assembly names found in the regions now in selectedregions;
        /// getcheckedregion must run first.
        /// </summary>
        private void getassembliesforregions()
        {
            cb_assembly.Items.Clear();
            GeneralClass.FillAssemblyNames(ref cb_assembly, selectedregions);
        }
        /// <summary>
        /// ItemCheck fires before the check state changes, so the changing item uses e.NewValue and
        /// every other item uses its current state. With items A, B, C and B checked, checking C
        /// gives [B, C]; unchecking B then gives [C].
        /// </summary>
        private void getcheckedregion(ItemCheckEventArgs e)
        {
            selectedregions = new List<BaselineRegion>();
            BaselineRegion sregion;
            for (int i = 0; i < chlb_regions.Items.Count; i++)
            {
                if (e.Index == i & e.NewValue == CheckState.Checked)
                {
                    sregion = GeneralAutoCADClass.GetRegion(chlb_regions.Items[i].ToString(), selectedbaseline);
                    selectedregions.Add(sregion);
                }
                else if (e.Index != i & chlb_regions.GetItemChecked(i))
                {
                    sregion = GeneralAutoCADClass.GetRegion(chlb_regions.Items[i].ToString(), selectedbaseline);
                    selectedregions.Add(sregion);
                }
            }
        }
        /// <summary>
        /// The code list is emptied first and stays empty when no subassembly is chosen or the
        /// property is not found.
        /// </summary>
        private void loadcodes()
        {
            cb_code.Items.Clear();
            if (cb_subassembly.SelectedIndex == -1)
            {
                return;
            }
            CorridorPropertyClass targetclass = new CorridorPropertyClass(false, false);
            targetclass = props.GetProperty(cb_property.SelectedItem);
            if (targetclass != null)
            {
                // The position in cb_subassembly indexes subassemblies, which is filled in step
                // with that combo box.
                AppliedSubassembly cursubassembly = subassemblies[cb_subassembly.SelectedIndex];
                GeneralClass.FillCodes(ref cb_code, targetclass.Element, cursubassembly);
            }
        }
        /// <summary>
        /// Appends the name of each corridor formula by stations, read from MainDialog.formulas,
        /// after the items already present. The grid-cell overload below does the same for a table
        /// cell.
        /// </summary>
        internal void fillformulas(ref ComboBox _cb)
        {
            foreach (FormulaClass formula in MainDialog.formulas.Corridors.ByStations)
            {
                _cb.Items.Add(formula.Name);
            }
        }
        internal void fillformulas(ref DataGridViewComboBoxCell _cb)
        {
            foreach (FormulaClass formula in MainDialog.formulas.Corridors.ByStations)
            {
                _cb.Items.Add(formula.Name);
            }
        }

        /// <summary>
        /// Runs from the Load handler. The control is hidden while the corridor list is filled and
        /// the property list gets its properties and then the formula names, and it is shown again
        /// afterwards.
        /// </summary>
        private void loaddialog()
        {
            Visible = false;
            GeneralClass.FillCorridors(ref cb_corridors, civildoc);
            GeneralClass.FillProperties(ref cb_property);
            fillformulas(ref cb_property);
            Visible = true;
        }
        /// <summary>
        /// The station combo boxes are enabled only in manual mode; their labels keep the state set
        /// in the designer.
        /// </summary>
        private void checkstationrangeenabled()
        {
            if (rb_stationauto.Checked)
            {
                cb_startstation.Enabled = false;
                cb_endstation.Enabled = false;
            }
            else
            {
                cb_startstation.Enabled = true;
                cb_endstation.Enabled = true;
            }
        }

        #region Set GUI data
        /// <summary>
        /// Rebuilds the panel from a template. When the template's corridor or baseline is missing,
        /// the user picks one in a SelectorDialog. Each column's assembly, subassembly and code
        /// falls back to the first available item when the saved name is absent, and a single
        /// warning follows the loop.
        /// </summary>
        internal void setdata(XMLCorridorClass _xml)
        {
            selectedcorridor = null;
            // Corridor
            ObjectId id;
            Handle h;
            // A zero handle counts as no corridor and goes straight to the selector.
            if (_xml.CorridorHandle != 0)
            {
                h = new Handle(_xml.CorridorHandle);
                if (db.TryGetObjectId(h, out id))
                {
                    selectedcorridor = (Corridor)id.GetObject(OpenMode.ForRead);
                }
            }
            if (selectedcorridor == null)
            {
                MessageBox.Show("Коридор, указанный в шаблоне XML не найден в текущем чертеже!\n\nВыберите коридор из списка.", ConstantClass.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                SelectorDialog cdialog = new SelectorDialog();
                List<Corridor> corridors = new List<Corridor>();
                corridors = GeneralClass.GetCorridors(civildoc);
                foreach (Corridor item in corridors)
                {
                    cdialog.lb_list.Items.Add(item.Name);
                }
                // Cancelling leaves the corridor unset and returns before any column is added.
                if (cdialog.ShowDialog() != DialogResult.OK)
                {
                    return;
                }
                // The list box items were added in the order of corridors, so selectedindex points
                // to the same corridor.
                selectedcorridor = corridors[cdialog.selectedindex];
            }
            // The corridor is shown first, so the baseline is looked up among its own baselines
            cb_corridors.SelectedItem = selectedcorridor.Name;
            // Baseline
            if (cb_baselines.Items.Contains(_xml.BaselineName))
            {
                // Selecting the name raises cb_baselines_SelectedIndexChanged, which sets
                // selectedbaseline and fills the regions, alignment and stations.
                cb_baselines.SelectedItem = _xml.BaselineName;
            }
            else
            {
                MessageBox.Show("Базовая линия, указанная в шаблоне XML не найдена в текущем чертеже!\n\nВыберите базовую линию из списка.", ConstantClass.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                SelectorDialog bdialog = new SelectorDialog();
                List<Baseline> baselines = new List<Baseline>();
                baselines = GeneralClass.GetBaseLines(selectedcorridor);
                foreach (Baseline item in baselines)
                {
                    bdialog.lb_list.Items.Add(item.Name);
                }
                if (bdialog.ShowDialog() != DialogResult.OK)
                {
                    return;
                }
                // Only this local choice is made here; selecting its name next raises the baseline
                // handler, which looks the baseline up again by name and fills the regions and
                // stations.
                selectedbaseline = baselines[bdialog.selectedindex];
            }

            cb_baselines.SelectedItem = selectedbaseline.Name;
            // Regions are listed but none is checked here, so the assembly lists built for the
            // columns come from selectedregions as it already stands.
            GeneralClass.FillRegions(ref chlb_regions, selectedbaseline);
            // Stations
            if (_xml.StationRange == 1)
            {
                // Checking manual raises the radio handlers, which enable the station combo boxes;
                // the saved indices then apply to the lists fillstations has just filled.
                rb_stationmanual.Checked = true;
                cb_startstation.SelectedIndex = _xml.StartStation;
                cb_endstation.SelectedIndex = _xml.EndStation;
            }
            else
            {
                rb_stationauto.Checked = true;
            }
            // Output
            if (_xml.OutputType == (int)OutputTypeEnum.ToExcel)
            {
                // Any saved output value other than ToExcel selects AutoCAD output.
                rb_outexcel.Checked = true;
            }
            else
            {
                rb_outacad.Checked = true;
            }
            // Set by any fallback below; one warning covers all columns.
            bool iserr = false;
            foreach (XMLCorridorColumnClass column in _xml.Columns)
            {
                DataGridViewComboBoxCell cbassembly = new DataGridViewComboBoxCell();
                DataGridViewComboBoxCell cbsubassembly = new DataGridViewComboBoxCell();
                DataGridViewComboBoxCell cbcode = new DataGridViewComboBoxCell();
                cbassembly.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                cbassembly.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
                GeneralClass.FillAssemblyNames(ref cbassembly, selectedregions, null);
                // If the template names assembly "X" and the list holds only "A" and "B", the cell
                // shows "A" and iserr is set.
                if (cbassembly.Items.Contains(column.AssamblyName))
                {
                    cbassembly.Value = column.AssamblyName;
                }
                else
                {
                    if (cbassembly.Items.Count > 0)
                    {
                        cbassembly.Value = cbassembly.Items[0];
                    }
                    iserr = true;
                }
                // The subassembly cell is filled only when an assembly value exists, and the code
                // cell below needs a subassembly value in turn.
                if (cbassembly.Value != null)
                {
                    cbsubassembly.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                    cbsubassembly.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    GeneralClass.FillSubassembly(ref cbsubassembly, selectedregions, cbassembly.Value, null);
                    if (cbsubassembly.Items.Contains(column.SubassemblyName))
                    {
                        cbsubassembly.Value = column.SubassemblyName;
                    }
                    else
                    {
                        if (cbsubassembly.Items.Count > 0)
                        {
                            cbsubassembly.Value = cbsubassembly.Items[0];
                        }
                        iserr = true;
                    }
                }
                CorridorPropertyClass tmpproperty;
                // A column saved with an empty code gets no code cell; the code row keeps what
                // addcolumn put there.
                if (column.Code != "")
                {
                    CorridorPropertyClass cprop = new CorridorPropertyClass(false, false);
                    cprop = props.GetProperty(column.PropertyID);
                    if (cbsubassembly.Value != null)
                    {
                        cbcode.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                        cbcode.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
                        AppliedSubassembly asubassembly = GeneralAutoCADClass.GetAppliedSubassembly(selectedregions, cbassembly.Value, cbsubassembly.Value);
                        GeneralClass.FillCodes(ref cbcode, cprop.Element, asubassembly, cb_code.SelectedItem);
                        if (cbcode.Items.Contains(column.Code))
                        {
                            cbcode.Value = column.Code;
                        }
                        else
                        {
                            if (cbcode.Items.Count > 0)
                            {
                                cbcode.Value = cbcode.Items[0];
                            }
                            iserr = true;
                        }
                    }
                }
                // addcolumn applies the same checks and fills as the Add button, using the panel's
                // current combo box choices; the template values then overwrite the cells of the
                // new last column.
                addcolumn();
                CorridorStationsClass pr = new CorridorStationsClass();
                tmpproperty = pr.GetProperty(column.PropertyID);
                dgv_table.Rows[0].Cells[dgv_table.Columns.Count - 1].Value = column.Name;
                dgv_table.Rows[1].Cells[dgv_table.Columns.Count - 1] = cbassembly;
                dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1] = cbsubassembly;
                // The property row shows the name of the property found by the column's saved ID.
                dgv_table.Rows[3].Cells[dgv_table.Columns.Count - 1].Value = tmpproperty.Name;
                if (column.Code != "")
                {
                    dgv_table.Rows[4].Cells[dgv_table.Columns.Count - 1] = cbcode;
                }
                dgv_table.Rows[5].Cells[dgv_table.Columns.Count - 1].Value = column.Precision;
                dgv_table.Rows[6].Cells[dgv_table.Columns.Count - 1].Value = column.Width;
            }
            if (iserr)
            {
                MessageBox.Show("Для одного или нескольких столбцов не найдены конструкция, элемент конструкции или кодировка указанные в шаблоне XML!\n\nПроверьте данные столбцов таблицы!.", ConstantClass.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        #endregion

        #region DropDown
        /// <summary>
        /// Each DropDown handler passes its combo box to GeneralClass.DropDownWidth.
        /// </summary>
        private void cb_corridors_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        private void cb_baselines_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        private void cb_assembly_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        private void cb_subassembly_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        private void cb_property_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        private void cb_code_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        private void cb_startstation_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        private void cb_endstation_DropDown(object sender, EventArgs e)
        {
            GeneralClass.DropDownWidth(ref sender);
        }
        #endregion

        #region GUI events
        private void CorridorControl_Load(object sender, EventArgs e)
        {
            loaddialog();
        }

        /// <summary>
        /// Also raised when setdata or the pick button selects a corridor name. The full clear
        /// empties the baseline list first, so it lists only the new corridor's baselines.
        /// </summary>
        private void cb_corridors_SelectedIndexChanged(object sender, EventArgs e)
        {
            cleardata();
            selectedcorridor = GeneralAutoCADClass.GetCorridor(civildoc, cb_corridors.SelectedItem.ToString());
            GeneralClass.FillBaseLines(ref cb_baselines, selectedcorridor);
        }

        /// <summary>
        /// Keeps the baseline list while it reloads everything below it. getalignment must run
        /// before fillstations, which formats stations with selectedalignment.
        /// </summary>
        private void cb_baselines_SelectedIndexChanged(object sender, EventArgs e)
        {
            cleardata(true);
            selectedbaseline = GeneralAutoCADClass.GetBaseline(cb_baselines.SelectedItem.ToString(), selectedcorridor);
            GeneralClass.FillRegions(ref chlb_regions, selectedbaseline);
            getalignment();
            fillstations();
        }

        /// <summary>
        /// Regions are rebuilt first because the assembly list is read from selectedregions.
        /// </summary>
        private void chlb_regions_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            getcheckedregion(e);
            getassembliesforregions();
        }

        /// <summary>
        /// The control is hidden while the user picks a corridor in the drawing and shown again
        /// whatever the result. A successful pick selects the name, which raises
        /// cb_corridors_SelectedIndexChanged.
        /// </summary>
        private void button_pickcorridor_Click(object sender, EventArgs e)
        {
            Hide();
            if (GeneralClass.PickCorridor(out selectedcorridor, ed))
            {
                cb_corridors.SelectedItem = selectedcorridor.Name;
            }
            Show();
        }

        private void cb_assembly_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Fills cb_subassembly and, through ref, the subassemblies list that loadcodes indexes
            // by the same positions.
            GeneralClass.FillSubassembly(ref cb_subassembly, selectedregions, cb_assembly.SelectedItem.ToString(), ref subassemblies);
        }

        private void cb_subassembly_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Codes depend on both the subassembly and the property, so either change reloads
            // them.
            loadcodes();
        }
        private void cb_property_SelectedIndexChanged(object sender, EventArgs e)
        {
            loadcodes();
        }

        private void cb_code_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        private void rb_stationauto_CheckedChanged(object sender, EventArgs e)
        {
            // Switching mode raises CheckedChanged on both buttons; each call reads rb_stationauto
            // only, so the result is the same.
            checkstationrangeenabled();
        }

        private void rb_stationmanual_CheckedChanged(object sender, EventArgs e)
        {
            checkstationrangeenabled();
        }

        private void button_add_Click(object sender, EventArgs e)
        {
            addcolumn();
        }

        private void button_delete_Click(object sender, EventArgs e)
        {
            deletecolumn();
        }

        /// <summary>
        /// Value a width cell in row 6 held when its edit began.
        /// </summary>
        object oldwidth;
        /// <summary>
        /// Header text saved when a header edit begins; CellEndEdit puts it back if the new header
        /// is empty.
        /// </summary>
        object oldheader;
        /// <summary>
        /// Handles edits to a table cell. Rows 1 to 3 rebuild the cells that depend on them with
        /// fresh combo box cells: an assembly change rebuilds the subassembly cell, a subassembly
        /// change the code cell, and a property change both the code and precision cells. The
        /// read-only sweep runs after the rebuilt cells are in place.
        /// </summary>
        private void dgv_table_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            DataGridViewComboBoxCell cbassembly = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cbsubassembly = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cbprecision = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell cbcode = new DataGridViewComboBoxCell();
            cbassembly.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cbsubassembly.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cbprecision.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            cbcode.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
            switch (e.RowIndex)
            {
                // An empty header is undone by restoring oldheader, and the method returns before
                // the read-only sweep.
                case 0:
                    object header = dgv_table.Rows[0].Cells[e.ColumnIndex].Value;
                    if (header == null || header.ToString() == "")
                    {
                        TaskDialogClass.SimpleTaskDialog("Заголовок столбца не может быть пустым!", "");
                        dgv_table.Rows[0].Cells[e.ColumnIndex].Value = oldheader;
                        return;
                    }
                    break;
                case 1:
                    {//Изменение элемента конструкции
                        // The new subassembly cell lists only the subassemblies of the chosen
                        // assembly, with none preselected.
                        object cur_assembly = dgv_table.Rows[1].Cells[e.ColumnIndex].Value;
                        GeneralClass.FillSubassembly(ref cbsubassembly, selectedregions, cur_assembly, null);
                        dgv_table.Rows[2].Cells[e.ColumnIndex] = new DataGridViewComboBoxCell();
                        dgv_table.Rows[2].Cells[e.ColumnIndex] = cbsubassembly;
                    }
                    break;
                case 2:
                    {//Изменение кода
                        object cur_assembly = dgv_table.Rows[1].Cells[e.ColumnIndex].Value;
                        object cur_subassembly = dgv_table.Rows[2].Cells[e.ColumnIndex].Value;
                        object cur_property = dgv_table.Rows[3].Cells[e.ColumnIndex].Value;
                        // The property's element and the chosen applied subassembly decide which
                        // codes are offered.
                        CorridorPropertyClass targetclass = props.GetProperty(cur_property);
                        AppliedSubassembly asubassembly = GeneralAutoCADClass.GetAppliedSubassembly(selectedregions, cur_assembly, cur_subassembly);
                        GeneralClass.FillCodes(ref cbcode, targetclass.Element, asubassembly, null);
                        dgv_table.Rows[4].Cells[e.ColumnIndex] = new DataGridViewComboBoxCell();
                        dgv_table.Rows[4].Cells[e.ColumnIndex] = cbcode;
                    }
                    break;
                case 3:
                    {//Изменение кода
                        object cur_assembly = dgv_table.Rows[1].Cells[e.ColumnIndex].Value;
                        object cur_subassembly = dgv_table.Rows[2].Cells[e.ColumnIndex].Value;
                        object cur_property = dgv_table.Rows[3].Cells[e.ColumnIndex].Value;
                        CorridorPropertyClass targetclass = props.GetProperty(cur_property);
                        AppliedSubassembly asubassembly = GeneralAutoCADClass.GetAppliedSubassembly(selectedregions, cur_assembly, cur_subassembly);
                        GeneralClass.FillCodes(ref cbcode, targetclass.Element, asubassembly, null);
                        // Precision choices depend on the property, so only a property change
                        // rebuilds the precision cell.
                        GeneralClass.FillPrecisions(ref cbprecision, targetclass);
                        dgv_table.Rows[4].Cells[e.ColumnIndex] = new DataGridViewComboBoxCell();
                        dgv_table.Rows[4].Cells[e.ColumnIndex] = cbcode;
                        dgv_table.Rows[5].Cells[e.ColumnIndex] = cbprecision;
                    }
                    break;
                case 4:
                    break;
                case 5:
                    break;
                case 6:
                    break;
                default:
                    break;
            }
            // The sweep covers every cell of the grid; alignment is reset only on the cells of the
            // edited column.
            foreach (DataGridViewRow irrow in dgv_table.Rows)
            {
                foreach (DataGridViewColumn iccol in dgv_table.Columns)
                {
                    dgvcellreadonly(irrow.Index, iccol.Index);
                }
                irrow.Cells[e.ColumnIndex].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            }
        }

        /// <summary>
        /// Saves the old value of a header (row 0) or width (row 6) cell before the user edits it.
        /// </summary>
        private void dgv_table_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (e.RowIndex == 0)
            {
                oldheader = dgv_table.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            }
            if (e.RowIndex == 6)
            {
                oldwidth = dgv_table.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            }
        }

        /// <summary>
        /// Rows are added only when the first column is created, seven times in a row; each call
        /// disables the corridor, baseline and region controls while that column exists.
        /// </summary>
        private void dgv_table_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            if (dgv_table.ColumnCount == 1)
            {
                cb_corridors.Enabled = false;
                cb_baselines.Enabled = false;
                chlb_regions.Enabled = false;
            }
        }

        private void dgv_table_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            // The rows go with the last column, which may already be gone.
            if (dgv_table.ColumnCount <= 1)
            {
                cb_corridors.Enabled = true;
                cb_baselines.Enabled = true;
                chlb_regions.Enabled = true;
            }
        }
        #endregion
    }
}
