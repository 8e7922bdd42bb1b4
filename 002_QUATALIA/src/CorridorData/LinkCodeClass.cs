/*
 * Computes report values for corridor links. Each class looks up a link by code inside a named
 * applied subassembly at a baseline station, then works from the link's first and last calculated
 * points. The classes pass SubassemblyElementEnum.Link to CorridorPropertyClass; SetSelectedData
 * stores a format string that Value applies, and ValueD returns the raw double. Length and plan
 * distance place both ends in world plan coordinates through the baseline alignment. Slope uses
 * baseline-relative offsets and elevations alone. A missing subassembly or link, or any exception,
 * gives an empty string or NaN.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using System;
using System.Linq;

namespace QUATALIA.CorridorData
{
    /// <summary>
    /// Link code column; echoes the code text it receives.
    /// </summary>
    class LinkCodeClass : CorridorPropertyClass
    {
        internal string Precision;

        internal LinkCodeClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : 
            base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {
        }

        /// <summary>
        /// Convert.ToString maps null to an empty string, so this setter accepts a null precision
        /// without throwing.
        /// </summary>
        internal void SetSelectedData(Object _precision)
        {
            this.Precision = Convert.ToString(_precision);
        }

        /// <summary>
        /// Returns _code unchanged, null included.
        /// </summary>
        internal string Value( string _code)
        {
            try
            {
                return _code;
            }
            catch
            {
                return "";
            }
        }
    }

    /// <summary>
    /// Length of a link, taken between its first and last calculated points after both are
    /// placed in world coordinates, with their elevation difference.
    /// </summary>
    class LinkLengthClass : CorridorPropertyClass
    {
        /// <summary>
        /// Format string for double.ToString; while it is null, the general format applies.
        /// </summary>
        internal string Precision;

        internal LinkLengthClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : 
            base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {
        }

        /// <summary>
        /// Stores the format with ToString, so a null argument throws NullReferenceException here.
        /// </summary>
        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// _subassemblyname and _code are converted with ToString; a null for either throws inside
        /// the try and returns an empty string.
        /// </summary>
        internal string Value(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedLink calclink = GeneralAutoCADClass.GetSubassemblyLink(appsub, _code.ToString());
                    if (calclink != null)
                    {
                        Double easting1 = 0.0;
                        Double easting2 = 0.0;
                        Double northing1 = 0.0;
                        Double northing2 = 0.0;
                        // First and Last come from System.Linq. A link with no calculated points
                        // throws InvalidOperationException, which is caught below; a link with one
                        // point gives a length of 0.
                        Point3d pointinbase1 = calclink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d pointinbase2 = calclink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        // Both ends are projected at the same station using their own offsets;
                        // their station values are ignored and their Z difference is added below.
                        thealignment.PointLocation(_station, pointinbase1.Y, ref easting1, ref northing1);
                        thealignment.PointLocation(_station, pointinbase2.Y, ref easting2, ref northing2);
                        Point2d point1 = new Point2d(easting1, northing1);
                        Point2d point2 = new Point2d(easting2, northing2);
                        // Plan distance and height difference are combined by Pythagoras. Both
                        // ends lie on the same station's normal, so the plan distance equals the
                        // absolute offset difference. Example: offsets -3.5 and 0 with a Z
                        // difference of 0.07 give sqrt(12.25 + 0.0049) ≈ 3.5007.
                        Double length = Math.Sqrt(Math.Pow(point1.GetDistanceTo(point2), 2) + Math.Pow(pointinbase2.Z - pointinbase1.Z, 2));
                        return length.ToString(this.Precision);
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
        /// Repeats Value's computation and returns the length as a double, or NaN.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedLink calclink = GeneralAutoCADClass.GetSubassemblyLink(appsub, _code.ToString());
                    if (calclink != null)
                    {
                        Double easting1 = 0.0;
                        Double easting2 = 0.0;
                        Double northing1 = 0.0;
                        Double northing2 = 0.0;
                        Point3d pointinbase1 = calclink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d pointinbase2 = calclink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        thealignment.PointLocation(_station, pointinbase1.Y, ref easting1, ref northing1);
                        thealignment.PointLocation(_station, pointinbase2.Y, ref easting2, ref northing2);
                        Point2d point1 = new Point2d(easting1, northing1);
                        Point2d point2 = new Point2d(easting2, northing2);
                        // With Precision unused here, the full double is returned, so 3.5007 stays
                        // 3.50069993... rather than a rounded string.
                        Double length = Math.Sqrt(Math.Pow(point1.GetDistanceTo(point2), 2) + Math.Pow(pointinbase2.Z - pointinbase1.Z, 2));
                        return length;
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

    /// <summary>
    /// Plan distance of a link, measured through GeneralCommonClass.TwoPointDistance.
    /// </summary>
    class LinkHLengthClass : CorridorPropertyClass
    {
        internal string Precision;

        internal LinkHLengthClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : 
            base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// Builds the same two world plan points as the length class but leaves out the elevation
        /// difference.
        /// </summary>
        internal string Value(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedLink calclink = GeneralAutoCADClass.GetSubassemblyLink(appsub, _code.ToString());
                    if (calclink != null)
                    {
                        Double easting1 = 0.0;
                        Double easting2 = 0.0;
                        Double northing1 = 0.0;
                        Double northing2 = 0.0;
                        Point3d pointinbase1 = calclink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d pointinbase2 = calclink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        thealignment.PointLocation(_station, pointinbase1.Y, ref easting1, ref northing1);
                        thealignment.PointLocation(_station, pointinbase2.Y, ref easting2, ref northing2);
                        Point2d point1 = new Point2d(easting1, northing1);
                        Point2d point2 = new Point2d(easting2, northing2);
                        // The distance comes from GeneralCommonClass.TwoPointDistance; no Z value
                        // enters the result.
                        Double hlength = GeneralCommonClass.TwoPointDistance(point1, point2);
                        return hlength.ToString(this.Precision);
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
        /// Same as Value, unformatted. Returns NaN when the subassembly or link is missing or a
        /// step throws.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedLink calclink = GeneralAutoCADClass.GetSubassemblyLink(appsub, _code.ToString());
                    if (calclink != null)
                    {
                        Double easting1 = 0.0;
                        Double easting2 = 0.0;
                        Double northing1 = 0.0;
                        Double northing2 = 0.0;
                        Point3d pointinbase1 = calclink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d pointinbase2 = calclink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        thealignment.PointLocation(_station, pointinbase1.Y, ref easting1, ref northing1);
                        thealignment.PointLocation(_station, pointinbase2.Y, ref easting2, ref northing2);
                        Point2d point1 = new Point2d(easting1, northing1);
                        Point2d point2 = new Point2d(easting2, northing2);
                        Double hlength = GeneralCommonClass.TwoPointDistance(point1, point2);
                        return hlength;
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

    /// <summary>
    /// Cross slope of a link in per mille, from its end points' baseline-relative offsets and
    /// elevations; the alignment is never opened.
    /// </summary>
    class LinkSlopeClass : CorridorPropertyClass
    {
        internal string Precision;

        internal LinkSlopeClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : 
            base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        internal string Value(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                // Holds the signed offset difference between the link's last and first points.
                Double distance = 0.0;
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedLink calclink = GeneralAutoCADClass.GetSubassemblyLink(appsub, _code.ToString());
                    if (calclink != null)
                    {
                        Point3d pointinbase1 = calclink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d pointinbase2 = calclink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        // Both differences run from the first point to the last. The sign
                        // therefore follows the link's point order: Z rising toward greater Y
                        // gives a positive slope.
                        Double deltaZ = pointinbase2.Z - pointinbase1.Z;
                        distance = pointinbase2.Y - pointinbase1.Y;
                        // Multiplying by 1000 gives per mille. Example: Z falls 0.05 over an
                        // offset change of 3.5, so -0.05 * 1000 / 3.5 ≈ -14.29, shown as "-14.3"
                        // with Precision "F1". When both offsets are equal, double division gives
                        // infinity or NaN instead of throwing, and that value is formatted rather
                        // than caught.
                        Double theslope = deltaZ * 1000.0 / distance;
                        return theslope.ToString(this.Precision);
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
        /// Same formula as Value. Equal offsets give infinity, or NaN for a flat vertical pair,
        /// without reaching the catch.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                Double distance = 0.0;
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedLink calclink = GeneralAutoCADClass.GetSubassemblyLink(appsub, _code.ToString());
                    if (calclink != null)
                    {
                        Point3d pointinbase1 = calclink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d pointinbase2 = calclink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        Double deltaZ = pointinbase2.Z - pointinbase1.Z;
                        distance = pointinbase2.Y - pointinbase1.Y;
                        // Returned without rounding; callers comparing against a formatted Value
                        // should expect extra digits.
                        Double theslope = deltaZ * 1000.0 / distance;                       
                        return theslope;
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
