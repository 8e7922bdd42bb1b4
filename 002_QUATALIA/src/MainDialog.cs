/*
 * Main report-builder window: the user picks a report kind (alignment, profile or corridor) from
 * the link labels, which swaps a matching settings control into cell (1,1) of tlp_dialog. OK
 * gathers Civil 3D data through GeneralClass and writes it through OutputClass, either to Excel or
 * as an AutoCAD Table placed at a picked point. Save and Open turn the current control's settings
 * into an XML template and back. Every handler finds the active settings control as the last child
 * of tlp_dialog, which holds because setpbimage removes the old control and then appends the new
 * one. The transaction, model space record and editor are not assigned here, so the code that
 * creates the dialog must set them, the editor before Load because the controls receive it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using QUATALIA.AlignmentData;
using QUATALIA.CorridorData;
using QUATALIA.ProfileData;
using QUATALIA.Properties;
using CheckBox = System.Windows.Forms.CheckBox;

namespace QUATALIA
{
    internal partial class MainDialog : Form
    {
        /// <summary>
        /// Kind of report currently shown; set only by setpbimage and read by the OK and Save
        /// handlers to choose which control type the last tlp_dialog child is cast to.
        /// </summary>
        private ReportTypeEnum reporttype;
        /// <summary>
        /// Transaction and model space record are used only when a table is written to AutoCAD;
        /// this class never assigns or commits them, so an open transaction and the matching model
        /// space must be in place before OK is pressed.
        /// </summary>
        internal Transaction trans;
        internal BlockTableRecord ms;
        /// <summary>
        /// Passed to each settings control when it is created and to PickPoint; it is already read
        /// during Load, so it has to be assigned before the form is shown.
        /// </summary>
        internal Editor ed;
        /// <summary>
        /// Insertion point filled by GeneralClass.PickPoint and copied into the new table's
        /// Position.
        /// </summary>
        private Point3d tablepoint;
        private Table t;
        /// <summary>
        /// Shared by every MainDialog instance and by the settings controls it creates; each
        /// constructor call reloads it with Read, and the formula editor reloads it after saving.
        /// </summary>
        internal static FormulaCollectionClass formulas = new FormulaCollectionClass();
        /// <summary>
        /// Both are captured once, when the dialog is constructed, from whichever document is
        /// active at that moment; switching documents while the dialog is open does not update
        /// them.
        /// </summary>
        Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
        CivilDocument civildoc = CivilApplication.ActiveDocument;

        /// <summary>
        /// Formulas are read after InitializeComponent, so they are loaded before Load builds the
        /// first settings control that receives them.
        /// </summary>
        internal MainDialog()
        {
            this.InitializeComponent();
            formulas.Read();
        }
        /// <summary>
        /// Run from Load: sets the title and opens the alignment report by default by calling the
        /// link handler directly with null arguments, which that handler never reads.
        /// </summary>
        void setinterface()
        {
            this.Text = ConstantClass.AppName;
            this.linklabel_alignment_LinkClicked(null, null);
        }
        /// <summary>
        /// Removes only the first tlp_dialog child whose Tag text is urccontrol and then stops, so
        /// at most one settings control goes per call. The designer-made children carry no Tag and
        /// are never matched. The break also avoids continuing over indices that shifted after
        /// RemoveAt.
        /// </summary>
        void deleteurccontrol()
        {
            for (int a = 0; a < this.tlp_dialog.Controls.Count; a++)
            {
                if (this.tlp_dialog.Controls[a].Tag != null && this.tlp_dialog.Controls[a].Tag.ToString() == "urccontrol")
                {
                    this.tlp_dialog.Controls.RemoveAt(a);
                    break;
                }
            }
        }
        /// <summary>
        /// Switches the dialog to a report kind: clears the report name, stores the kind, moves the
        /// arrow image next to the chosen link and replaces the settings control with a new one
        /// built from the shared db, editor, Civil document and formulas. A fresh control is
        /// created every time, so earlier settings are lost when any link is clicked again, even
        /// the same one.
        /// </summary>
        void setpbimage(ReportTypeEnum _reporttype)
        {
            // Because the name is cleared here, button_open_Click sets the report name only after
            // calling this method.
            this.tb_reportname.Clear();
            this.reporttype = _reporttype;
            switch (_reporttype)
            {
                case ReportTypeEnum.Alignment:
                    this.pb_alignment.Image = Resources.arr;
                    this.pb_profile.Image = null;
                    this.pb_corridor.Image = null;
                    this.deleteurccontrol();
                    AlignmentControl ac = new AlignmentControl(db, ed, civildoc, formulas);
                    // Added after the removal, so the new control is the last child of tlp_dialog,
                    // which the OK, Save and Open handlers rely on when they index Controls[Count
                    // - 1].
                    tlp_dialog.Controls.Add(ac, 1, 1);
                    break;
                case ReportTypeEnum.Profile:
                    this.pb_alignment.Image = null;
                    this.pb_profile.Image = Resources.arr;
                    this.pb_corridor.Image = null;
                    this.deleteurccontrol();
                    ProfileControl pc = new ProfileControl(db,ed,civildoc,formulas);
                    tlp_dialog.Controls.Add(pc, 1, 1);
                    break;
                case ReportTypeEnum.Corridor:
                    this.pb_alignment.Image = null;
                    this.pb_profile.Image = null;
                    this.pb_corridor.Image = Resources.arr;
                    this.deleteurccontrol();
                    CorridorControl cc = new CorridorControl(db,ed,civildoc,formulas);
                    tlp_dialog.Controls.Add(cc, 1, 1);
                    break;
                default:
                    break;
            }
        }

        private void MainDialog_Load(object sender, EventArgs e)
        {
            this.setinterface();
        }

        /// <summary>
        /// Builds the report for the active kind. Each branch validates its control, creates the
        /// table settings object and, for AutoCAD output, hides the form and asks for an insertion
        /// point. It then gathers data while the progress bar counts, resets the bar and writes the
        /// rows to Excel or to a new Table in model space. Every early exit restores the cursor and
        /// hides the status items; a completed run closes the form.
        /// </summary>
        private void btn_ok_Click(object sender, EventArgs e)
        {
            // Only an exactly empty name is rejected; a name made of spaces passes.
            if (this.tb_reportname.Text == "" )
            {
                TaskDialogClass.SimpleTaskDialog("Название отчета не может быть пустым!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                return;
            }
            // The previous cursor is kept so each exit path can restore it.
            Cursor c = this.Cursor;
            this.Cursor = Cursors.WaitCursor;
            this.ss_label.Visible = true;
            this.ss_label.Text = "Сбор данных...";
            this.ss_pb.Visible = true;
            this.ss_pb.Value = 0;
            // Update repaints the strip at once; otherwise the new text and bar might not be drawn
            // before the long work below starts on this thread.
            this.ss_main.Update();
            switch (reporttype)
            {
                case ReportTypeEnum.Alignment:
                        // The cast is valid only while the last tlp_dialog child is the control
                        // that setpbimage added for this report kind.
                        AlignmentControl ac = (AlignmentControl)tlp_dialog.Controls[tlp_dialog.Controls.Count - 1];
                        if (!ac.Check()) 
                        {
                            this.Cursor = c;
                            this.ss_label.Visible = false;
                            this.ss_pb.Visible = false;
                            return;
                        }
                        AlignmentTableClass atc = new AlignmentTableClass(ac, this.tb_reportname.Text);
                        // Excel output skips the point pick and leaves the form visible.
                        if (ac.output == OutputTypeEnum.ToAutoCAD)
                        {
                            // Hidden so the user can pick in the drawing; if the pick is cancelled
                            // the form is shown again and nothing is written.
                            this.Hide();
                            if(!GeneralClass.PickPoint(out tablepoint,ed))
                            {
                                this.Show();
                                this.Cursor = c;
                                this.ss_label.Visible = false;
                                this.ss_pb.Visible = false;
                                return;
                            }
                        }
                        switch (atc.ReportType)
                        {
                            case AlignmentReportTypeEnum.ByElements:
                                    // First pass: the bar's maximum is the number of alignment
                                    // entities while GeneralClass walks them. The bar is then
                                    // reset and its maximum set to the number of subentities
                                    // actually returned, for the output pass.
                                    this.ss_pb.Maximum = atc.Align.Entities.Count;
                                    List<AlignmentSubEntity> alignsubents = GeneralClass.GetAlignmentEnts(atc.Align, atc.StartStation, atc.EndStation, ref ss_pb);
                                    this.ss_label.Text = "Формирование отчета...";
                                    this.ss_pb.Value = 0;
                                    this.ss_pb.Maximum = alignsubents.Count;
                                    this.ss_main.Update();
                                    if (ac.output == OutputTypeEnum.ToExcel)
                                    {
                                        OutputClass.ExcelOutput(atc, alignsubents, ref ss_pb);
                                    }
                                    else
                                    {
                                        // The new Table is filled by AutoCADOutput, moved to the
                                        // picked point, appended to model space and registered
                                        // with the transaction; committing is left to whoever owns
                                        // trans.
                                        this.t = new Table();
                                        OutputClass.AutoCADOutput(atc, alignsubents, out t, ref ss_pb);
                                        t.Position = this.tablepoint;
                                        ms.AppendEntity(t);
                                        trans.AddNewlyCreatedDBObject(t, true);
                                    }
                                break;
                            case AlignmentReportTypeEnum.ByPoints:
                                    // The expected sample count is the station span divided by the
                                    // step, rounded by Convert.ToInt32 to the nearest integer with
                                    // ties to even: stations 0 to 105 at step 10 give 10.5, which
                                    // becomes 10. This only sizes the bar; the real number of
                                    // returned points replaces it before output.
                                    this.ss_pb.Maximum = Convert.ToInt32((atc.EndStation - atc.StartStation) / atc.Step);
                                    List<AlignmentPointClass> alignpoints = GeneralClass.GetAlignmentStations(atc.Align,atc.StartStation,atc.EndStation,atc.Step,atc.Geometry,ref ss_pb);
                                    this.ss_label.Text = "Формирование отчета...";
                                    this.ss_pb.Value = 0;
                                    this.ss_pb.Maximum = alignpoints.Count;
                                    this.ss_main.Update();
                                    if (ac.output == OutputTypeEnum.ToExcel)
                                    {
                                        OutputClass.ExcelOutput(atc, alignpoints, ref ss_pb);
                                    }
                                    else
                                    {
                                        this.t = new Table();
                                        OutputClass.AutoCADOutput(atc, alignpoints, out t, ref ss_pb);
                                        t.Position = this.tablepoint;
                                        ms.AppendEntity(t);
                                        trans.AddNewlyCreatedDBObject(t,true);
                                    }
                                break;
                            case AlignmentReportTypeEnum.ByPIs:
                                    // The bar is sized by the alignment entity count while PIs are
                                    // gathered, then resized to the number of PIs found.
                                    this.ss_pb.Maximum = atc.Align.Entities.Count;
                                    List<AlignmentPIClass> alignPIs = GeneralClass.GetAlignmentPIs(atc.Align, atc.StartStation, atc.EndStation, ref ss_pb);
                                    this.ss_label.Text = "Формирование отчета...";
                                    this.ss_pb.Value = 0;
                                    this.ss_pb.Maximum = alignPIs.Count;
                                    this.ss_main.Update();
                                    if (ac.output == OutputTypeEnum.ToExcel)
                                    {
                                        OutputClass.ExcelOutput(atc, alignPIs, ref ss_pb);
                                    }
                                    else
                                    {
                                        this.t = new Table();
                                        OutputClass.AutoCADOutput(atc, alignPIs, out t, ref ss_pb);
                                        t.Position = this.tablepoint;
                                        ms.AppendEntity(t);
                                        trans.AddNewlyCreatedDBObject(t, true);
                                    }
                                break;
                            default:
                                    break;
                        }
                    break;
                case ReportTypeEnum.Profile:
                        ProfileControl prfc = (ProfileControl)tlp_dialog.Controls[tlp_dialog.Controls.Count - 1];
                        // A failed check leaves the form open with its settings, so the user can
                        // correct them and press OK again.
                        if (!prfc.check()) 
                        {
                            this.Cursor = c;
                            this.ss_label.Visible = false;
                            this.ss_pb.Visible = false;
                            return;
                        }
                        ProfileTableClass ptc = new ProfileTableClass(prfc, this.tb_reportname.Text);
                        if (prfc.output == OutputTypeEnum.ToAutoCAD)
                        {
                            this.Hide();
                            if (!GeneralClass.PickPoint(out tablepoint,ed))
                            {
                                this.Show();
                                this.Cursor = c;
                                this.ss_label.Visible = false;
                                this.ss_pb.Visible = false;
                                return;
                            }
                        }
                        switch (ptc.ReportType)
	                    {
                            case ProfileReportTypeEnum.ByElements:
                                    // Same two-phase progress as the alignment branches: the
                                    // profile entity count while gathering, then the number of
                                    // entities returned.
                                    this.ss_pb.Maximum = ptc.Prf.Entities.Count;
                                    List<ProfileEntity> prfents = GeneralClass.GetProfileEnts(ptc.Prf, ptc.StartStation, ptc.EndStation, ref ss_pb);
                                    this.ss_label.Text = "Формирование отчета...";
                                    this.ss_pb.Value = 0;
                                    this.ss_pb.Maximum = prfents.Count;
                                    this.ss_main.Update();
                                    if (prfc.output == OutputTypeEnum.ToExcel)
                                    {
                                        OutputClass.ExcelOutput(ptc, prfents, ref ss_pb);
                                    }
                                    else 
                                    {
                                        this.t = new Table();
                                        OutputClass.AutoCADOutput(ptc, prfents, out t, ref ss_pb);
                                        t.Position = this.tablepoint;
                                        ms.AppendEntity(t);
                                        trans.AddNewlyCreatedDBObject(t,true);
                                    }
                                break;
                            case ProfileReportTypeEnum.ByPVIs:
                                    // This branch passes Step, both stations and both geometry
                                    // flags to GetProfilePoints; the bar estimate uses the same
                                    // span-over-step rounding as the alignment ByPoints case.
                                    this.ss_pb.Maximum = Convert.ToInt32((ptc.EndStation - ptc.StartStation) / ptc.Step);
                                    List<ProfilePointClass> prfpvis = GeneralClass.GetProfilePoints(ptc.Prf,ptc.Align,ptc.StartStation,ptc.EndStation,ptc.Step,ptc.Geometry_Profile,ptc.Geometry_Alignment,ref ss_pb);
                                    this.ss_label.Text = "Формирование отчета...";
                                    this.ss_pb.Value = 0;
                                    this.ss_pb.Maximum = prfpvis.Count;
                                    this.ss_main.Update();
                                    if (prfc.output == OutputTypeEnum.ToExcel)
                                    {
                                        OutputClass.ExcelOutput(ptc, prfpvis, ref ss_pb);
                                    }
                                    else
                                    {
                                        this.t = new Table();
                                        OutputClass.AutoCADOutput(ptc, prfpvis, out t, ref ss_pb);
                                        t.Position = this.tablepoint;
                                        ms.AppendEntity(t);
                                        trans.AddNewlyCreatedDBObject(t, true);
                                    }
                                break;
                            default:
                                break;
	                    }
                    break;
                case ReportTypeEnum.Corridor:
                        CorridorControl cc = (CorridorControl)tlp_dialog.Controls[tlp_dialog.Controls.Count - 1];
                        // Same pattern as the other kinds: a failed Check or a cancelled pick
                        // restores the cursor and status bar and leaves the form in its current
                        // state.
                        if (!cc.Check()) 
                        {
                            this.Cursor = c;
                            this.ss_label.Visible = false;
                            this.ss_pb.Visible = false;
                            return;
                        }
                        CorridorTableClass ctc = new CorridorTableClass(cc, this.tb_reportname.Text);
                        if (cc.output == OutputTypeEnum.ToAutoCAD)
                        {
                            this.Hide();
                            if (!GeneralClass.PickPoint(out tablepoint,ed))
                            {
                                this.Show();
                                this.Cursor = c;
                                this.ss_label.Visible = false;
                                this.ss_pb.Visible = false;
                                return;
                            }
                        }
                        // startstation and endstation are indices into the control's station
                        // array, not station values; they are turned into values here, before that
                        // array is replaced below.
                        double startsta = cc.stations[cc.startstation];
                        double endsta = cc.stations[cc.endstation];
                        List<double> stationList = new List<double>();
                        // Both bounds are inclusive. Stations are gathered region by region in the
                        // order of selectedregions; a station shared by two regions (a region
                        // boundary) is listed once.
                        foreach (BaselineRegion region in cc.selectedregions)
                        {
                            foreach (double station in region.SortedStations())
                            {
                                if (startsta <= station && station <= endsta && !stationList.Contains(station))
                                {
                                    stationList.Add(station);
                                }
                            }
                        }
                        // Overwrites the control's station array with the filtered list, which
                        // then gives both the progress bar maximum and the rows for output. For
                        // example, regions with stations 0, 10, 20 and 20, 30, with a range from
                        // 10 to 30, yield 10, 20, 30.
                        cc.stations = stationList.ToArray();
                        this.ss_label.Text = "Формирование отчета...";
                        this.ss_pb.Value = 0;
                        this.ss_pb.Maximum = cc.stations.Count();
                        this.ss_main.Update();
                        if (cc.output == OutputTypeEnum.ToExcel)
                        {
                            OutputClass.ExcelOutput(ctc, cc.stations, ref ss_pb);
                        }
                        else
                        {
                            t = new Table();
                            OutputClass.AutoCADOutput(ctc, cc.stations, out t, ref ss_pb);
                            t.Position = this.tablepoint;
                            ms.AppendEntity(t);
                            trans.AddNewlyCreatedDBObject(t, true);
                        }
                    break;
                default:
                    break;
            }
            
            // Restores the cursor and hides the status items before closing, the same as the early
            // exits.
            this.Cursor = c;
            this.ss_label.Visible = false;
            this.ss_pb.Visible = false;
            this.Close();
        }

        /// <summary>
        /// btn_cancel is also the form's CancelButton with DialogResult Cancel, so pressing Escape
        /// ends up in this same Close.
        /// </summary>
        private void btn_cancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void linklabel_alignment_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.setpbimage(ReportTypeEnum.Alignment);
        }

        private void linklabel_profile_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.setpbimage(ReportTypeEnum.Profile);
        }

        private void linklabel_corridor_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.setpbimage(ReportTypeEnum.Corridor);
        }

        /// <summary>
        /// The editor works on a clone, so cancelling discards all changes. On OK the clone is
        /// written out and the shared collection is reread from storage; the clone object itself
        /// does not replace it.
        /// </summary>
        private void linkLabel_formulas_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            FormulaDialog fd = new FormulaDialog();
            fd.fcol = formulas.Clone();
            if (fd.ShowDialog() == DialogResult.OK)
            {
                fd.fcol.Write();
                formulas.Read();
            }
        }

        /// <summary>
        /// Serialises the current settings into the XML template class for the active kind, but
        /// only when the table settings object reports Correct; otherwise nothing is written and no
        /// message is shown. Object references are stored as handle values, with 0 for a missing
        /// site, second alignment or second profile.
        /// </summary>
        private void button_save_Click(object sender, EventArgs e)
        {
            switch (this.reporttype)
            {
                case ReportTypeEnum.Alignment:
                    AlignmentControl ac =(AlignmentControl)this.tlp_dialog.Controls[this.tlp_dialog.Controls.Count - 1];
                    AlignmentTableClass atc = new AlignmentTableClass(ac, this.tb_reportname.Text);
                    if (atc.Correct)
                    {
                        XMLAlignmentClass xac = new XMLAlignmentClass();
                        xac.ReportObjectType = (int)ReportTypeEnum.Alignment;
                        xac.ReportName = atc.ReportName;
                        if (atc.St != null)
                        {
                            xac.SiteHandle = atc.St.Handle.Value;
                        }
                        else
                        {
                            xac.SiteHandle = 0;
                        }
                        xac.AlignmentHandle = atc.Align.Handle.Value;
                        xac.ReportType = (int)atc.ReportType;
                        // Interval, geometry flag and station range are saved for every report
                        // type, not only for the types that use them, so a reopened template keeps
                        // all the settings.
                        xac.Interval = atc.Step;
                        xac.AlignmentGeometry = atc.Geometry;
                        xac.StationRange = atc.StationRange;
                        xac.StartStation = atc.StartStation;
                        xac.EndStation = atc.EndStation;
                        xac.OutputType = (int)atc.Output;
                        foreach (AlignmentColumnClass ap in atc.Columns)
                        {
                            XMLAlignmentColumnClass xp = new XMLAlignmentColumnClass();
                            xp.Name =ap.Name;
                            xp.PropertyID = ap.Prop.ID;
                            if (ap.Align2 != null)
                            {
                                xp.Alignment2Handle = ap.Align2.Handle.Value;
                            }
                            else 
                            {
                                xp.Alignment2Handle = 0;
                            }
                            if (ap.Prof != null)
                            {
                                xp.Profile2Handle = ap.Prof.Handle.Value;
                            }
                            else
                            {
                                xp.Profile2Handle = 0;
                            }
                            xp.Precision = ap.Precision;
                            xp.Width = ap.Width;
                            xac.Columns.Add(xp);
                        }
                        xac.Write();
                    }
                    break;
                case ReportTypeEnum.Profile:
                    ProfileControl pc = (ProfileControl)this.tlp_dialog.Controls[this.tlp_dialog.Controls.Count - 1];
                    ProfileTableClass ptc = new ProfileTableClass(pc, this.tb_reportname.Text);
                    if (ptc.Correct) 
                    {
                        XMLProfileClass xptc = new XMLProfileClass();
                        xptc.ReportObjectType = (int)ReportTypeEnum.Profile;
                        xptc.ReportName = ptc.ReportName;
                        if (ptc.St != null)
                        {
                            xptc.SiteHandle = ptc.St.Handle.Value;
                        }
                        else
                        {
                            xptc.SiteHandle = 0;
                        }
                        xptc.AlignmentHandle = ptc.Align.Handle.Value;
                        xptc.ProfileHandle = ptc.Prf.Handle.Value;
                        xptc.ReportType = (int)ptc.ReportType;
                        xptc.Interval = ptc.Step;
                        xptc.AlignmentGeometry = ptc.Geometry_Alignment;
                        xptc.ProfileGeometry = ptc.Geometry_Profile;
                        xptc.StationRange = ptc.StationRange;
                        xptc.StartStation = ptc.StartStation;
                        xptc.EndStation = ptc.EndStation;
                        xptc.OutputType = (int)ptc.Output;
                        // Profile columns store a second profile only, with no second alignment
                        // handle.
                        foreach (ProfileColumnClass pcc in ptc.Columns)
                        {
                            XMLProfileColumnClass xptcc = new XMLProfileColumnClass();
                            xptcc.Name = pcc.Name;
                            xptcc.PropertyID = pcc.Prop.ID;
                            if (pcc.Prof != null)
                            {
                                xptcc.Profile2Handle = pcc.Prof.Handle.Value;
                            }
                            else
                            {
                                xptcc.Profile2Handle = 0;
                            }
                            xptcc.Precision = pcc.Precision;
                            xptcc.Width = pcc.Width;
                            xptc.Columns.Add(xptcc);
                        }
                        xptc.Write();
                    }
                    break;
                case ReportTypeEnum.Corridor:
                    CorridorControl cc = (CorridorControl)this.tlp_dialog.Controls[this.tlp_dialog.Controls.Count - 1];
                    CorridorTableClass ctc = new CorridorTableClass(cc,this.tb_reportname.Text);
                    if (ctc.Correct)
                    {
                        XMLCorridorClass xctc = new XMLCorridorClass();
                        xctc.ReportObjectType = (int)ReportTypeEnum.Corridor;
                        xctc.ReportName = ctc.ReportName;
                        xctc.CorridorHandle = ctc.Corridor.Handle.Value;
                        // The baseline is stored by name, while the corridor itself is stored by
                        // handle.
                        xctc.BaselineName = ctc.Baseline.Name;
                        xctc.StationRange = ctc.StationRange;
                        xctc.StartStation = ctc.StartStation;
                        xctc.EndStation = ctc.EndStation;
                        xctc.OutputType = (int)ctc.Output;
                        foreach(CorridorTableDataClass ictc in ctc.Columns)
                        {
                            // A new CorridorStationsClass is built for each column only to map the
                            // column's property name to the numeric ID kept in the template.
                            CorridorStationsClass csc = new CorridorStationsClass();
                            CorridorPropertyClass cpc = csc.GetProperty(ictc.Property.ToString());
                            XMLCorridorColumnClass xctcc = new XMLCorridorColumnClass();
                            xctcc.Name = ictc.Name;
                            xctcc.AssamblyName = ictc.Assembly.ToString();
                            xctcc.SubassemblyName = ictc.Subassembly.ToString();
                            xctcc.PropertyID = cpc.ID;
                            // A column without a code is written as an empty string.
                            if (ictc.Code != null)
                            {
                                xctcc.Code = ictc.Code.ToString();
                            }
                            else
                            {
                                xctcc.Code = "";
                            }
                            // Corridor precision is stored as text, while the alignment and
                            // profile columns store it directly.
                            xctcc.Precision = ictc.Precision.ToString();
                            xctcc.Width = ictc.Width;
                            xctc.Columns.Add(xctcc);
                        }
                        xctc.Write();
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Loads a template by trying the alignment, profile and corridor readers in that order.
        /// The first whose Read returns true switches the dialog to that kind, fills the new
        /// control from the template and then sets the report name. Exceptions from any reader are
        /// swallowed and count as a failed attempt, so the file is reported as invalid only after
        /// all three fail.
        /// </summary>
        private void button_open_Click(object sender, EventArgs e)
        {
            OpenFileDialog of = new OpenFileDialog();
            of.Title = "Открытие шаблона";
            of.Filter = "Файл XML|*.XML";
            of.FileName = "";
            of.AddExtension = true;
            bool success = false;
            if (of.ShowDialog() == DialogResult.OK)
            {
                try
                {
                    XMLAlignmentClass xac = new XMLAlignmentClass();
                    if (xac.Read(of.FileName))
                    {
                        // setpbimage replaces the control and clears the report name, so the name
                        // is set after it; ClearDGV empties the new control before setdata loads
                        // the template into it.
                        this.setpbimage(ReportTypeEnum.Alignment);
                        AlignmentControl ac = (AlignmentControl)this.tlp_dialog.Controls[this.tlp_dialog.Controls.Count-1];
                        ac.ClearDGV();
                        ac.setdata(xac);
                        this.tb_reportname.Text = xac.ReportName;
                        success = true;
                    }
                }
                catch
                {

                }
                // Tried only when the alignment reader returned false or threw.
                if (!success)
                {
                    try
                    {
                        XMLProfileClass xptc = new XMLProfileClass();
                        if (xptc.Read(of.FileName))
                        {
                            this.setpbimage(ReportTypeEnum.Profile);
                            ProfileControl pc = (ProfileControl)this.tlp_dialog.Controls[this.tlp_dialog.Controls.Count-1];
                            pc.ClearDGV();
                            pc.setdata(xptc);
                            this.tb_reportname.Text = xptc.ReportName;
                            success = true;
                        }
                    }
                    catch 
                    {
                    }
                }
                if (!success)
                {
                    try
                    {
                        XMLCorridorClass xc = new XMLCorridorClass();
                        if (xc.Read(of.FileName))
                        {
                            this.setpbimage(ReportTypeEnum.Corridor);
                            CorridorControl cc = (CorridorControl)this.tlp_dialog.Controls[this.tlp_dialog.Controls.Count - 1];
                            cc.ClearDGV();
                            cc.setdata(xc);
                            this.tb_reportname.Text = xc.ReportName;
                            success = true;
                        }
                    }
                    catch
                    {
                    }
                }
                // Cancelling the file dialog skips all of this and leaves the current settings as
                // they were.
                if (!success)
                {
                    System.Windows.Forms.MessageBox.Show("Не удалось загрузить данные из выбранного файла шаблона таблицы!"+
                        "\nФайл не является шаблоном таблицы '" + ConstantClass.AppName + "' или данные некорректные!"+
                        "\n\nВыберите другой файл.", ConstantClass.AppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
                    return;
                }
            }
        }
    }
}
