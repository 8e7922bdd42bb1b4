/*
 * Gives the absolute elevation of a corridor link's end point at a station. The baseline profile's
 * elevation at that station is added to the Z of the link's last calculated point. SetSelectedData
 * supplies the format string used by Value, and ValueD returns the plain number. Failures give ""
 * or NaN.
 */
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkEndElevationClass : CorridorPropertyClass
    {
        internal LinkEndElevationClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {

        }

        /// <summary>
        /// Format string for double.ToString. A null value gives general format.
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
                        // If the link has no calculated points, Last throws and the result is "".
                        Point3d _calculatedpoint = _calculatedlink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
                        // Opening the profile needs an open transaction. If the baseline has no
                        // usable profile, the read throws and the catch returns "".
                        Profile _profile = (Profile)_baseline.ProfileId.GetObject(OpenMode.ForRead);
                        // Example: profile elevation 120.50 at the station plus Z -0.35 gives
                        // 120.15, shown as "120.150" with Precision "0.000".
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
        /// Same calculation as Value, unformatted. NaN marks any failure.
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
                        Point3d _calculatedpoint = _calculatedlink.CalculatedPoints.Last().StationOffsetElevationToBaseline;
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
