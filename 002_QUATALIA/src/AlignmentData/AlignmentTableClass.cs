/*
 * Holds the settings and column layout of an alignment report, and computes curve data for points
 * of intersection (PIs). AlignmentTableClass copies a checked AlignmentControl into one report
 * definition. Its columns are AlignmentColumnClass objects, each read from a DataGridView column
 * by fixed row positions that depend on the report type. AlignmentPIClass works out, for an arc
 * with an optional spiral on either side, the tangent lengths T1 and T2, the external distance B,
 * the excess D of the tangents over the curve length, and the PI station. AlignmentPointClass
 * pairs a station with a type label.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;

namespace QUATALIA.AlignmentData
{
    internal class AlignmentTableClass
    {
        /// <summary>
        /// Starts as an empty list, so a table whose control check fails still has a non-null
        /// Columns.
        /// </summary>
        private List<AlignmentColumnClass> p_columns = new List<AlignmentColumnClass>();

        internal AlignmentTableClass() { }

        internal AlignmentTableClass(AlignmentControl _control, string _reportname)
        {
            // Correct stays false, and every other property keeps its default, when
            // _control.Check() fails; callers read Correct to tell a filled table from an empty
            // one.
            Correct = false;

            if (!_control.Check()) return;

            p_columns = _control.GetColumns();
            ReportName = _reportname;
            StationRange = _control.stationrange;
            StartStation = _control.startstation;
            EndStation = _control.endstation;
            ReportType = _control.reporttype;
            St = _control.st;
            Align = _control.align;
            Output = _control.output;
            Step = _control.interval;
            Geometry = _control.geometry;

            Correct = true;
        }
        internal string ReportName { get; set; }
        internal int StationRange { get; set; }
        internal double StartStation { get; set; }
        internal double EndStation { get; set; }
        internal List<AlignmentColumnClass> Columns { get { return p_columns; } set { p_columns = value; } }
        internal AlignmentReportTypeEnum ReportType { get; set; }
        internal Site St { get; set; } = null;
        internal Alignment Align { get; set; } = null;
        internal OutputTypeEnum Output { get; set; }
        internal double Step { get; set; }
        internal bool Geometry { get; set; }
        internal bool Correct { get; set; }
    }

    internal class AlignmentColumnClass
    {
        /// <summary>
        /// Gives a column built with the parameterless constructor a Prop without a lookup.
        /// </summary>
        private AlignmentPropertyClass p_prop = new AlignmentPropertyClass(false, false);

        internal AlignmentColumnClass() { }

        /// <summary>
        /// Each report type reads the column's cells by fixed row index. Row 0 is the name and row
        /// 1 the property name, followed by precision and width. ByPoints inserts optional
        /// alignment and profile rows at 2 and 3, so its precision and width sit at 4 and 5.
        /// </summary>
        internal AlignmentColumnClass(DataGridViewColumn _col, AlignmentReportTypeEnum _reporttype, CivilDocument _doc)
        {
            switch (_reporttype)
            {
                case AlignmentReportTypeEnum.ByElements:
                    // A null value in any required cell makes ToString throw a
                    // NullReferenceException.
                    Name = _col.DataGridView.Rows[0].Cells[_col.Index].Value.ToString();
                    Prop = AlignmentPropertiesClass.GetPropertyByName(_col.DataGridView.Rows[1].Cells[_col.Index].Value.ToString(), _reporttype);
                    Precision = _col.DataGridView.Rows[2].Cells[_col.Index].Value.ToString();
                    Width = Convert.ToDouble(_col.DataGridView.Rows[3].Cells[_col.Index].Value.ToString());
                    break;
                case AlignmentReportTypeEnum.ByPoints:
                    Name = _col.DataGridView.Rows[0].Cells[_col.Index].Value.ToString();
                    Prop = AlignmentPropertiesClass.GetPropertyByName(_col.DataGridView.Rows[1].Cells[_col.Index].Value.ToString(), _reporttype);
                    // The alignment and profile cells may be empty; a null cell leaves Align2 or
                    // Prof null instead of throwing.
                    if (_col.DataGridView.Rows[2].Cells[_col.Index].Value != null) Align2 = GeneralClass.GetAlignmentByName(_doc, _col.DataGridView.Rows[2].Cells[_col.Index].Value.ToString());
                    if (_col.DataGridView.Rows[3].Cells[_col.Index].Value != null) Prof = GeneralClass.GetProfileByName(_doc, _col.DataGridView.Rows[3].Cells[_col.Index].Value.ToString());
                    Precision = _col.DataGridView.Rows[4].Cells[_col.Index].Value.ToString();
                    Width = Convert.ToDouble(_col.DataGridView.Rows[5].Cells[_col.Index].Value.ToString());
                    break;
                case AlignmentReportTypeEnum.ByPIs:
                    Name = _col.DataGridView.Rows[0].Cells[_col.Index].Value.ToString();
                    Prop = AlignmentPropertiesClass.GetPropertyByName(_col.DataGridView.Rows[1].Cells[_col.Index].Value.ToString(), _reporttype);
                    Precision = _col.DataGridView.Rows[2].Cells[_col.Index].Value.ToString();
                    Width = Convert.ToDouble(_col.DataGridView.Rows[3].Cells[_col.Index].Value.ToString());
                    break;
            }
        }
        internal string Name { get; set; }
        internal AlignmentPropertyClass Prop { get { return p_prop; } set { p_prop = value; } }
        internal Alignment Align2 { get; set; }
        internal Profile Prof { get; set; }
        internal string Precision { get; set; }
        internal double Width { get; set; }
    }

    internal class AlignmentPointClass
    {
        internal AlignmentPointClass() { }
        internal AlignmentPointClass(double _station, string _type)
        {
            Station = _station;
            Type = _type;
        }
        internal double Station { get; set; }
        internal string Type { get; set; }

        /// <summary>
        /// Station uses the current culture's number format; for example, station 120 with type "X"
        /// gives "120 [X]".
        /// </summary>
        public override string ToString()
        {
            return Station.ToString() + " [" + Type + "]";
        }
    }

    internal enum AlignmentPIEnum
    {
        AlignmentStartEnd,
        Curve,
        Lines
    }

    internal class AlignmentPIClass
    {
        internal AlignmentPIClass()
        {
        }

        /// <summary>
        /// Used for the alignment's start or end point, which has a station but no curve data.
        /// </summary>
        internal AlignmentPIClass(double _station)
        {
            Station = _station;
            PIType = AlignmentPIEnum.AlignmentStartEnd;
        }

        /// <summary>
        /// Two lines meet with no curve between them, so the PI lies where the first line ends.
        /// </summary>
        internal AlignmentPIClass(AlignmentSubEntityLine _line1, AlignmentSubEntityLine _line2)
        {
            Line1 = _line1;
            Line2 = _line2;
            Station = _line1.EndStation;
            PIType = AlignmentPIEnum.Lines;
        }

        /// <summary>
        /// Finds _arc in _subents by matching start station and takes each neighbouring subentity
        /// as an entry or exit spiral when it is a spiral. The index bounds skip an arc that is
        /// first or last in the list, so such an arc gets no spirals and Number stays 2.
        /// </summary>
        internal AlignmentPIClass(AlignmentSubEntityArc _arc, Alignment _align, List<AlignmentSubEntity> _subents)
        {
            // Number is 2 by default and becomes 3 only when the arc is found with neighbours on
            // both sides.
            int number = 2;
            double L2, delta, L1, Rc, Lc, A1, A2, aL1, aL2, T11, T21, P11, T22, P12, dD;
            Arc = _arc;
            PIType = AlignmentPIEnum.Curve;
            Spiral1 = null;
            Spiral2 = null;
            for (int i = 0; i < _subents.Count(); i++)
            {
                AlignmentSubEntity _subent = _subents[i];
                if (_subent.SubEntityType == AlignmentSubEntityType.Arc && _subent.StartStation == _arc.StartStation && i > 0 && i < _subents.Count() - 1)
                {
                    AlignmentSubEntity _subent1 = _subents[i - 1];
                    AlignmentSubEntity _subent2 = _subents[i + 1];
                    if (_subent1.SubEntityType == AlignmentSubEntityType.Spiral) Spiral1 = (AlignmentSubEntitySpiral)_subent1;
                    if (_subent2.SubEntityType == AlignmentSubEntityType.Spiral) Spiral2 = (AlignmentSubEntitySpiral)_subent2;
                    // GetAlignmentPIs numbers the PIs in station order afterwards.
                    number++;
                    break;
                }
            }
            Number = number;
            Rc = Arc.Radius;
            Lc = Arc.Length;
            delta = Arc.Delta;
            // The total deflection delta is the arc's Delta plus the Delta of each spiral present.
            // A missing spiral gets a length of 1e-8 rather than zero, which keeps the divisions
            // by L1 below finite.
            if (Spiral1 != null)
            {
                L1 = Spiral1.Length;
                delta = delta + Spiral1.Delta;
            }
            else L1 = 0.00000001;
            if (Spiral2 != null)
            {
                L2 = Spiral2.Length;
                delta = delta + Spiral2.Delta;
            }
            else L2 = 0.00000001;

            // The spiral formulas run when either spiral is longer than 0.1; a curve without
            // spirals uses the plain circular formulas below.
            if (L1 > 0.1 || L2 > 0.1)
            {
                // Since A1 = Lc/L1, aL1 reduces to L1/(2*Rc), the spiral's deflection angle; for
                // example, L1 = 60 and Rc = 300 give aL1 = 0.1 rad. aL2 likewise reduces to
                // L2/(2*Rc).
                A1 = Lc / L1;
                A2 = L2 / L1;
                aL1 = Lc / (2.0 * A1 * Rc);
                aL2 = A2 * aL1;

                T11 = 2.0 * A1 * aL1;
                // T21 and P11 are series for the clothoid end point. Its x coordinate minus
                // Rc·sin(aL1) gives the tangent offset of the shifted circle, and its y coordinate
                // minus Rc·(1 − cos(aL1)) gives the shift. T22 and P12 do the same for the second
                // spiral.
                T21 = Rc * ((2.0 * aL1) - ((Math.Pow(aL1, 3)) / 5.0) + ((Math.Pow(aL1, 5)) / 108.0) - Math.Sin(aL1));
                P11 = Rc * ((2.0 / 3.0 * Math.Pow(aL1, 2)) - ((Math.Pow(aL1, 4)) / 21.0) + ((Math.Pow(aL1, 6)) / 660.0) + Math.Cos(aL1) - 1);

                T22 = Rc * ((2.0 * aL2) - ((Math.Pow(aL2, 3)) / 5.0) + ((Math.Pow(aL2, 5)) / 108.0) - Math.Sin(aL2));
                P12 = Rc * ((2.0 / 3.0 * Math.Pow(aL2, 2)) - ((Math.Pow(aL2, 4)) / 21.0) + ((Math.Pow(aL2, 6)) / 660.0) + Math.Cos(aL2) - 1);

                // T1 and T2 combine the offsets and shifts into tangent lengths from the PI. The
                // shift difference (P12 - P11) enters T1 over sin(delta) and T2 over tan(delta)
                // with opposite signs. D is how much the two tangents exceed the curve length, and
                // B is the distance from the PI to the shifted circle minus Rc.
                T1 = (Rc + P11) * Math.Tan(delta / 2.0) + (P12 - P11) / (Math.Sin(delta)) + T21;
                T2 = (Rc + P11) * Math.Tan(delta / 2.0) - (P12 - P11) / (Math.Tan(delta)) + T22;
                D = T1 + T2 - Lc - L1 - L2;
                B = Math.Sqrt(Math.Pow((T1 - T21), 2) + Math.Pow((Rc + P11), 2)) - Rc;
            }
            else
            {
                // Plain circular curve: Rc = 100 and delta = π/2 give T1 = T2 = 100, an arc length
                // dD ≈ 157.08, B ≈ 41.42 and D ≈ 42.92.
                T1 = Rc * Math.Tan(delta / 2.0);
                T2 = Rc * Math.Tan(delta / 2.0);
                dD = Rc * delta;
                B = Rc / Math.Cos(delta / 2.0) - Rc;
                D = (2.0 * T1) - dD;
            }

            // The PI station lies T1 past the start of the curve's first element, which is the
            // entry spiral if there is one and otherwise the arc.
            if (Spiral1 != null) Station = Spiral1.StartStation + T1;
            else Station = Arc.StartStation + T1;
        }
        /// <summary>
        /// T1, T2, D and B stay zero for start/end and line-line PIs, whose constructors set only
        /// Station, PIType and, for lines, Line1 and Line2.
        /// </summary>
        internal double T1 { get; set; }
        internal double T2 { get; set; }
        internal double D { get; set; }
        internal double B { get; set; }
        internal AlignmentSubEntityLine Line1 { get; set; }
        internal AlignmentSubEntityLine Line2 { get; set; }
        internal AlignmentSubEntityArc Arc { get; set; }
        internal AlignmentSubEntitySpiral Spiral1 { get; set; }
        internal AlignmentSubEntitySpiral Spiral2 { get; set; }
        internal int Number { get; set; }
        internal double Station { get; set; }
        internal AlignmentPIEnum PIType { get; set; }
    }
}
