/*
 * Gives the absolute elevation of a corridor link's start point at a station. The baseline
 * profile's elevation at the station is added to the Z of the link's first calculated point.
 * SetSelectedData provides the format string used by Value, and ValueD returns the number
 * unformatted. Lookups that return null, or any exception, give "" or NaN.
 */
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkStartElevationClass : CorridorPropertyClass
    {
        internal LinkStartElevationClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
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
                AppliedSubassembly _appliedsubassembly = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (_appliedsubassembly != null)
                {
                    CalculatedLink _calculatedlink = GeneralAutoCADClass.GetSubassemblyLink(_appliedsubassembly, _code.ToString());
                    if (_calculatedlink != null)
                    {
                        // If the point list is empty, First throws and the result is "".
                        Point3d _calculatedpoint = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        // The profile is read through the caller's open transaction. A baseline
                        // without a readable profile throws here and gives "".
                        Profile _profile = (Profile)_baseline.ProfileId.GetObject(OpenMode.ForRead);
                        // Example: profile elevation 98.20 plus Z 0.15 gives 98.35, shown as
                        // "98.35" with Precision "0.00".
                        double _val = _profile.ElevationAt(_station) + _calculatedpoint.Z;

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
        /// Same as Value, returning a double. NaN marks every failure path.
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
                        Point3d _calculatedpoint = _calculatedlink.CalculatedPoints.First().StationOffsetElevationToBaseline;
                        Profile _profile = (Profile)_baseline.ProfileId.GetObject(OpenMode.ForRead);
                        return _profile.ElevationAt(_station) + _calculatedpoint.Z;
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
