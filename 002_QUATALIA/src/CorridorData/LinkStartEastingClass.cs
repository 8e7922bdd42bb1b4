/*
 * Gives the easting of a corridor link's start point at a station. The link's first calculated
 * point is converted from station and offset to easting by the baseline alignment. SetSelectedData
 * stores the format string used by Value, and ValueD returns the raw easting. A null subassembly
 * or link, or any exception, gives "" or NaN.
 */
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkStartEastingClass : CorridorPropertyClass
    {
        internal LinkStartEastingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {

        }

        /// <summary>
        /// Format string for double.ToString. A null value uses general format, and a malformed one
        /// makes Value return "".
        /// </summary>
        internal string Precision;

        internal void SetSelectedData(object _precision)
        {
            Precision = _precision.ToString();
        }



        internal string Value(Baseline _baseline, double _station, object _subassemblyname, object _code)
        {
            try
            {
                // The ref arguments to PointLocation require these to be assigned first. The
                // northing is computed but not returned.
                double _northing = 0;
                double _easting = 0;

                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        // First is treated as the link's start. An empty point list throws, and
                        // the catch returns "".
                        Point3d _calculatedpoint = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Alignment _alignment = (Alignment)_baseline.AlignmentId.GetObject(OpenMode.ForRead);
                        // Only the point's Y offset is used, together with the _station argument.
                        // Example: offset -2.0 at station 80 gives the easting 2.0 units to the
                        // side of the alignment at station 80.
                        _alignment.PointLocation(_station, _calculatedpoint.Y, ref _easting, ref _northing);
                        return _easting.ToString(Precision);
                    }
                }
            }
            catch
            {
                return "";
            }

            return "";
        }

        /// <summary>
        /// Unformatted counterpart of Value, to be kept in step with it. NaN replaces "".
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, object _subassemblyname, object _code)
        {
            try
            {
                double _northing = 0;
                double _easting = 0;

                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        Point3d _calculatedpoint = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Alignment _alignment = (Alignment)_baseline.AlignmentId.GetObject(OpenMode.ForRead);
                        _alignment.PointLocation(_station, _calculatedpoint.Y, ref _easting, ref _northing);
                        return _easting;
                    }
                }
            }
            catch
            {
                return double.NaN;
            }

            return double.NaN;
        }
    }
}
