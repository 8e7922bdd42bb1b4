/*
 * Holds a profile report's settings and its column definitions, and merges point entries that
 * share a station into one list. ProfileTableClass copies the user's selections from a
 * ProfileControl, but only after the control's check() passes, and records success in Correct. Its
 * columns come from the control's GetColumns. ProfileColumnClass reads one grid column's cells by
 * fixed row index, with a row layout that depends on the report type.
 * ProfilePointClass.InsertToCollection builds a station list in which each station appears once.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;

namespace QUATALIA.ProfileData
{
    internal class ProfileTableClass
    {
        private List<ProfileColumnClass> p_columns = new List<ProfileColumnClass>();
        internal ProfileTableClass() { }
        /// <summary>
        /// Correct is false until every setting has been copied. If check() fails, the constructor
        /// returns early and leaves the other properties at their defaults, with Columns as an
        /// empty list.
        /// </summary>
        internal ProfileTableClass(ProfileControl _control, string _reportname)
        {
            Correct = false;
            if (!_control.check()) return;
            p_columns = _control.GetColumns();
            ReportName = _reportname;
            StationRange = _control.stationrange;
            StartStation = _control.startstation;
            EndStation = _control.endstation;
            ReportType = _control.reporttype;
            St = _control.selectedsite;
            Align = _control.selectedalignment;
            Prf = _control.selectedprofile;
            Output = _control.output;
            Step = _control.interval;
            Geometry_Profile = _control.geometry_profile;
            Geometry_Alignment = _control.geometry_alignment;
            Correct = true;
        }
        internal bool Correct { get; set; }
        internal string ReportName { get; set; }
        internal int StationRange { get; set; }
        internal double StartStation { get; set; }
        internal double EndStation { get; set; }
        internal List<ProfileColumnClass> Columns
        {
            get { return p_columns; }
            set { p_columns = value; }
        }
        internal ProfileReportTypeEnum ReportType { get; set; }
        internal Site St { get; set; }
        internal Alignment Align { get; set; }
        internal Profile Prf { get; set; }
        internal OutputTypeEnum Output { get; set; }
        internal double Step { get; set; }
        internal bool Geometry_Profile { get; set; }
        internal bool Geometry_Alignment { get; set; }
    }

    internal class ProfileColumnClass
    {
        /// <summary>
        /// Starting with a default object keeps Prop non-null when the column is built by the
        /// parameterless constructor or with a report type that the switch does not handle.
        /// </summary>
        private ProfilePropertyClass p_prop = new ProfilePropertyClass(false,false);
        internal ProfileColumnClass() { }
        internal ProfileColumnClass(DataGridViewColumn _col, ProfileReportTypeEnum _reporttype, CivilDocument _doc)
        {
            // The grid holds one column definition per column, read down its rows. For ByElements,
            // rows 0 to 3 hold the name, property name, precision and width. ByPVIs puts a profile
            // name at row 2, which moves precision and width to rows 3 and 4. Any other report
            // type leaves every field at its default.
            switch (_reporttype)
            {
                case ProfileReportTypeEnum.ByElements:
                    this.Name = _col.DataGridView.Rows[0].Cells[_col.Index].Value.ToString();
                    this.Prop = ProfilePropertiesClass.GetPropertyByName(_col.DataGridView.Rows[1].Cells[_col.Index].Value.ToString(), _reporttype);
                    this.Precision = _col.DataGridView.Rows[2].Cells[_col.Index].Value.ToString();
                    this.Width = Convert.ToDouble(_col.DataGridView.Rows[3].Cells[_col.Index].Value.ToString());
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    this.Name = _col.DataGridView.Rows[0].Cells[_col.Index].Value.ToString();
                    this.Prop = ProfilePropertiesClass.GetPropertyByName(_col.DataGridView.Rows[1].Cells[_col.Index].Value.ToString(), _reporttype);
                    // The profile cell may be left empty, in which case Prof stays null.
                    if(_col.DataGridView.Rows[2].Cells[_col.Index].Value != null)
                    this.Prof = GeneralClass.GetProfileByName(_doc, _col.DataGridView.Rows[2].Cells[_col.Index].Value.ToString());                   
                    this.Precision = _col.DataGridView.Rows[3].Cells[_col.Index].Value.ToString();
                    this.Width = Convert.ToDouble(_col.DataGridView.Rows[4].Cells[_col.Index].Value.ToString());
                    break;
            }
        }
        internal string Name { get; set; }
        internal ProfilePropertyClass Prop
        {
            get { return p_prop; }
            set { p_prop = value; }
        }
        internal Alignment Align2 { get; set; }
        internal Profile Prof { get; set; }   
        internal string Precision { get; set; }
        internal double Width { get; set; }        
    }

    internal class ProfilePointClass
    {
        internal ProfilePointClass() { }

        internal ProfilePointClass(double _station, string _type)
        {
            Station = _station;
            Type = _type;
        }
        internal double Station { get; set; }
        internal string Type { get; set; }

        /// <summary>
        /// Stations are matched by exact equality. For example, if the list holds 10.0 [PVI],
        /// inserting 10.0 [BVC] turns that entry's Type into "PVI/BVC" and adds nothing; with _skip
        /// true the list stays unchanged. An unmatched station is appended at the end, so the list
        /// keeps insertion order and is not sorted.
        /// </summary>
        internal void InsertToCollection(ref List<ProfilePointClass> _col, bool _skip = false)
        {
            bool exist = false;
            for (int i = 0; i < _col.Count; i++)
            {
                if (this.Station == _col[i].Station)
                {
                    exist = true;
                    // Without skipping, only the first match is extended before the loop stops;
                    // with skipping, the loop runs on and only records that the station exists.
                    if (!_skip)
                    {
                        _col[i].Type += "/" + this.Type;
                        break;
                    }
                }
            }
            if (!exist)
                _col.Add(this);
        }

        /// <summary>
        /// Gives text such as "10 [PVI/BVC]". The station is formatted with the current culture's
        /// default number format.
        /// </summary>
        public override string ToString()
        {
            return this.Station.ToString() + " [" + this.Type + "]";
        }
    }
}
