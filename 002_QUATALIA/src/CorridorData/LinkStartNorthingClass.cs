/*
 * Gives the northing of a corridor link's start point at a station. The link's first calculated
 * point is passed by offset to the baseline alignment's PointLocation, and the returned northing
 * is the result. Precision comes from SetSelectedData and controls how Value formats the number.
 * ValueD returns the raw northing, with NaN wherever Value would return "".
 */
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkStartNorthingClass : CorridorPropertyClass
    {
        internal LinkStartNorthingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {

        }

        /// <summary>
        /// Format string for double.ToString. A null value gives general format, and an invalid one
        /// throws, so Value returns "".
        /// </summary>
        internal string Precision;

        /// <summary>
        /// The argument must be non-null, because ToString is called directly on it.
        /// </summary>
        internal void SetSelectedData(object _precision)
        {
            Precision = _precision.ToString();
        }



        internal string Value(Baseline _baseline, double _station, object _subassemblyname, object _code)
        {
            try
            {
                // These are zero-initialised because PointLocation takes them by ref. The easting
                // is not used.
                double _northing = 0;
                double _easting = 0;

                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        // First is treated as the link's start. An empty list throws, and the
                        // catch returns "".
                        Point3d _calculatedpoint = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        // The alignment is read through the caller's transaction. The point is
                        // placed at the _station argument rather than at its own X.
                        Alignment _alignment = (Alignment)_baseline.AlignmentId.GetObject(OpenMode.ForRead);
                        _alignment.PointLocation(_station, _calculatedpoint.Y, ref _easting, ref _northing);
                        return _northing.ToString(Precision);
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
        /// Mirrors Value but returns a double. Keep both methods in step, and test for NaN with
        /// double.IsNaN.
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
                        return _northing;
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
