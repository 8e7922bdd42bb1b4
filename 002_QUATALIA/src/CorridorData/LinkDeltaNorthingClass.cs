/*
 * Gives the northing difference across one corridor link at a station. The link's first and last
 * calculated points are converted by the baseline alignment from station and offset to grid
 * coordinates, and the start northing is subtracted from the end northing. Precision is set
 * through SetSelectedData and controls how Value formats the result. ValueD gives the raw
 * difference, or NaN where Value would return "".
 */
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkDeltaNorthingClass : CorridorPropertyClass
    {
        internal LinkDeltaNorthingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {

        }

        /// <summary>
        /// Used as the format string for double.ToString. A null value prints in general format,
        /// and a bad pattern throws, which Value turns into "".
        /// </summary>
        internal string Precision;

        /// <summary>
        /// Callers pass the chosen precision object. A null argument throws here.
        /// </summary>
        internal void SetSelectedData(object _precision)
        {
            Precision = _precision.ToString();
        }



        internal string Value(Baseline _baseline, double _station, object _subassemblyname, object _code)
        {
            try
            {
                // Zero initialisation satisfies C#'s definite-assignment rule for the ref
                // arguments to PointLocation. The easting values are computed but not used.
                double _northingstart = 0;
                double _eastingstart = 0;
                double _northingend = 0;
                double _eastingend = 0;

                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        // The first and last calculated points are treated as the start and end of
                        // the link. Any other points in between are ignored.
                        Point3d _calculatedpointstart = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d _calculatedpointend = _calculatedlink.CalculatedPoints.Last().StationOffsetElevationToBaseline;

                        // Both conversions use the _station argument rather than each point's X.
                        // GetObject needs an open transaction on the database.
                        Alignment _alignment = (Alignment)_baseline.AlignmentId.GetObject(OpenMode.ForRead);
                        _alignment.PointLocation(_station, _calculatedpointstart.Y, ref _eastingstart, ref _northingstart);
                        _alignment.PointLocation(_station, _calculatedpointend.Y, ref _eastingend, ref _northingend);

                        // Example: start northing 2500.00 and end northing 2497.35 give -2.65,
                        // shown as "-2.65" with Precision "0.00".
                        double _val = _northingend - _northingstart;

                        return _val.ToString(Precision);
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
        /// Same steps as Value, returning a double. Both methods must be changed together.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, object _subassemblyname, object _code)
        {
            try
            {
                double _northingstart = 0;
                double _eastingstart = 0;
                double _northingend = 0;
                double _eastingend = 0;

                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        Point3d _calculatedpointstart = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d _calculatedpointend = _calculatedlink.CalculatedPoints.Last().StationOffsetElevationToBaseline;

                        Alignment _alignment = (Alignment)_baseline.AlignmentId.GetObject(OpenMode.ForRead);
                        _alignment.PointLocation(_station, _calculatedpointstart.Y, ref _eastingstart, ref _northingstart);
                        _alignment.PointLocation(_station, _calculatedpointend.Y, ref _eastingend, ref _northingend);

                        return _northingend - _northingstart;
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
