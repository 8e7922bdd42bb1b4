/*
 * Gives the easting difference across one corridor link at a station. The link's first and last
 * calculated points are placed on the baseline's alignment by station and offset, and the start
 * easting is subtracted from the end easting. SetSelectedData should set the format string before
 * Value is called. Value returns formatted text and ValueD the raw number; both return "" or NaN
 * when a lookup fails or anything throws.
 */
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkDeltaEastingClass : CorridorPropertyClass
    {
        internal LinkDeltaEastingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {

        }

        /// <summary>
        /// Numeric format string for double.ToString. If it is null, the result prints in the
        /// general "G" format; if it is malformed, ToString throws and Value returns "".
        /// </summary>
        internal string Precision;

        /// <summary>
        /// _precision must not be null, because its ToString is called directly and nothing here
        /// catches the exception.
        /// </summary>
        internal void SetSelectedData(object _precision)
        {
            Precision = _precision.ToString();
        }



        internal string Value(Baseline _baseline, double _station, object _subassemblyname, object _code)
        {
            try
            {
                // These must start at zero because PointLocation takes them by ref, and ref
                // arguments must be definitely assigned.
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
                        // Both points are located at the _station argument, and only their Y (the
                        // offset) is passed to PointLocation. If the point list is empty, First
                        // throws and the catch returns "".
                        Point3d _calculatedpointstart = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d _calculatedpointend = _calculatedlink.CalculatedPoints.Last().StationOffsetElevationToBaseline;

                        // GetObject reads through the database's top transaction, so the caller
                        // must have one open; if none is open, the exception ends in the catch.
                        Alignment _alignment = (Alignment)_baseline.AlignmentId.GetObject(OpenMode.ForRead);
                        _alignment.PointLocation(_station, _calculatedpointstart.Y, ref _eastingstart, ref _northingstart);
                        _alignment.PointLocation(_station, _calculatedpointend.Y, ref _eastingend, ref _northingend);

                        // Example: start easting 1000.00 and end easting 1004.20 give 4.20, shown
                        // as "4.20" with Precision "0.00". The result is negative when the end
                        // lies west of the start.
                        double _val = _eastingend - _eastingstart;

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
        /// Repeats Value's steps without formatting, so any change to the lookup must be made in
        /// both methods. Callers must test for NaN with double.IsNaN.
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

                        return _eastingend - _eastingstart;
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
