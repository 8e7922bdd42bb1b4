/*
 * Gives the elevation change along one corridor link at a station: the Z of the link's last
 * calculated point minus the Z of its first. It is registered with the base class as a link
 * property. SetSelectedData provides the format string used by Value, and ValueD returns the same
 * figure unformatted. A missing subassembly or link, or any exception, gives "" or NaN.
 */
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkDeltaElevationClass : CorridorPropertyClass
    {
        internal LinkDeltaElevationClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {

        }

        /// <summary>
        /// Format string for double.ToString. A null value prints in general format.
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
                // If _subassemblyname is null, its ToString throws inside the try, so the result
                // is "".
                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        Point3d _calculatedpointstart = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d _calculatedpointend = _calculatedlink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        // No profile is read here. The elevation classes add the same profile
                        // elevation to each Z at one station, so it cancels in the difference.
                        // Example: start Z -0.10 and end Z -0.25 give -0.15.
                        double _val = _calculatedpointend.Z - _calculatedpointstart.Z;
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
        /// Unformatted twin of Value. NaN stands for any failure, including an empty point list
        /// where First throws.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, object _subassemblyname, object _code)
        {
            try
            {
                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        Point3d _calculatedpointstart = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Point3d _calculatedpointend = _calculatedlink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        return _calculatedpointend.Z - _calculatedpointstart.Z;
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
