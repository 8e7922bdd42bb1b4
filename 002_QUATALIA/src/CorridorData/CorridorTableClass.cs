/*
 * Copies the user's selections from a CorridorControl into one report description: the corridor,
 * baseline, regions, alignment, profile, station range, output type and station list. It also
 * builds one column descriptor per grid column. Correct is cleared first and set only after
 * everything is copied, so callers should test it before reading the other members. When the
 * control's Check fails, the references stay null, the lists stay empty, and the numeric
 * properties stay zero.
 */
using System.Collections.Generic;
using System.Linq;
using Autodesk.Civil.DatabaseServices;
using System.Windows.Forms;

namespace QUATALIA.CorridorData
{
    internal class CorridorTableClass
    {
        private Corridor p_corridor;
        private Baseline p_baseline;
        private List<BaselineRegion> p_regions = new List<BaselineRegion>();
        private List<CorridorTableDataClass> p_columns = new List<CorridorTableDataClass>();
        private Alignment p_alignment;
        private Profile p_profile;
        private double[] stations;

        internal CorridorTableClass(CorridorControl _control, string _reportname)
        {
            // Cleared up front so that any early exit leaves the object marked unusable.
            Correct = false;

            //보정체크
            if (!_control.Check())
            {
                // Nothing has been copied at this point, so Regions and Columns are still the
                // empty lists from the field initialisers, not null.
                return;
            }

            //데이터 수집
            this.p_corridor = _control.selectedcorridor;
            this.p_baseline = _control.selectedbaseline;
            this.p_regions = _control.selectedregions;
            this.StationRange = _control.stationrange;
            this.StartStation = _control.startstation;
            this.EndStation = _control.endstation;
            this.Output = _control.output;

            this.p_alignment = _control.selectedalignment;
            this.p_profile = _control.selectedprofile;

            // The grid columns are walked in display order, not index order, hidden ones too.
            // (Mono's GetFirstColumn/GetNextColumn always return null.)
            foreach (DataGridViewColumn column in _control.dgv_table.Columns.Cast<DataGridViewColumn>().OrderBy(c => c.DisplayIndex))
            {
                // A descriptor is added even when its cells could not be read; in that case its
                // own Correct is false, so consumers need to check each column as well.
                this.p_columns.Add(new CorridorTableDataClass(column));
            }

            this.ReportName = _reportname;
            this.stations = _control.stations;

            // Reached only after all the assignments, so a true value means every member was
            // filled from the control.
            Correct = true;
        }

        internal bool Correct{get; set;}
        internal int StationRange {get; set;}
        internal int StartStation {get; set;}
        internal OutputTypeEnum Output {get; set;}
        internal int EndStation { get; set; }
        internal string ReportName {get;}

        internal Corridor Corridor
        {
            get { return this.p_corridor; }
        }

        internal Baseline Baseline
        {
            get { return this.p_baseline; }
        }

        internal Alignment Align
        {
            get { return this.p_alignment; }
        }

        internal Profile Prof
        {
            get { return this.p_profile; }
        }

        internal List<BaselineRegion> Regions
        {
            get { return this.p_regions;}
        }

        internal List<CorridorTableDataClass> Columns
        {
            get { return this.p_columns; }
            // The setter replaces the whole list, and this constructor does not filter or re-sort
            // a list assigned through it.
            set { this.p_columns = value; }
        }
    }
}
