/*
 * Computes the plan area swept by one subassembly link between a previous station and the current
 * one. The first and last calculated points of the link at each station are turned into plan XY on
 * the baseline's alignment, which gives a four-cornered figure. Its area comes from the two
 * diagonals and the angle between them. Value returns the result formatted with Precision and
 * ValueD returns the raw double. If the subassembly or link is missing at either station, or
 * anything throws, they return "" or NaN instead.
 */
using System;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    internal class LinkAreaPreviousClass: CorridorPropertyClass
    {
        /// <summary>
        /// A .NET numeric format string handed to double.ToString, for example "F2"; while it is
        /// null the default format is used.
        /// </summary>
        internal string Precision;

        internal LinkAreaPreviousClass(int _id, string _name, CodeTypeEnum _codetype,bool _isdouble): base(_id,  _name, SubassemblyElementEnum.Link, _codetype, _isdouble)
        {
        }

        /// <summary>
        /// A null argument throws here, because ToString is called on it directly.
        /// </summary>
        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// _station_pre is the earlier station paired with _station. The same subassembly name and
        /// link code are looked up at both, and both must resolve for a value to be returned.
        /// </summary>
        internal string Value(Baseline _baseline, double _station, double _station_pre, Object _subassemblyname, Object _code)
        {
            try
            {
                //시작/끝 좌표값 수집
                double start1_X = 0.0;
                double start1_Y = 0.0;
                double end1_X = 0.0;
                double end1_Y = 0.0;
                double start2_X = 0.0;
                double start2_Y = 0.0;
                double end2_X = 0.0;
                double end2_Y = 0.0;

                // Both lookups must succeed; if either station lacks the named subassembly,
                // control skips to the final return "".
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_previous_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station_pre, _subassemblyname.ToString());

                if (assembly_data != null && assembly_previous_data != null)
                {
                    // Links are matched by the code's text, so a code absent at either station
                    // yields "" rather than a partial area.
                    Autodesk.Civil.DatabaseServices.CalculatedLink link_data = GeneralAutoCADClass.GetSubassemblyLink(assembly_data, _code.ToString());
                    Autodesk.Civil.DatabaseServices.CalculatedLink link_previous_data = GeneralAutoCADClass.GetSubassemblyLink(assembly_previous_data, _code.ToString());

                    if (link_data != null && link_previous_data != null)
                    {
                        //정보 수집
                        Autodesk.Civil.DatabaseServices.CalculatedPoint start1 = link_data.CalculatedPoints.First();
                        Autodesk.Civil.DatabaseServices.CalculatedPoint end1 = link_data.CalculatedPoints.Last();
                        // Only the Y (offset) of this station/offset/elevation triple is used
                        // below. The station argument replaces X, and the elevation is ignored, so
                        // the area is measured in plan.
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_start1 = start1.StationOffsetElevationToBaseline;
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_end1 = end1.StationOffsetElevationToBaseline;

                        Autodesk.Civil.DatabaseServices.CalculatedPoint start2 = link_previous_data.CalculatedPoints.First();
                        Autodesk.Civil.DatabaseServices.CalculatedPoint end2 = link_previous_data.CalculatedPoints.Last();
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_start2 = start2.StationOffsetElevationToBaseline;
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_end2 = end2.StationOffsetElevationToBaseline;

                        Autodesk.Civil.DatabaseServices.Alignment al = (Alignment)_baseline.AlignmentId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);
                        Autodesk.Civil.DatabaseServices.Profile pr = (Profile)_baseline.ProfileId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);

                        //좌표 계산
                        al.PointLocation(_station, offset_point_start1.Y, ref start1_X, ref start1_Y);
                        al.PointLocation(_station, offset_point_end1.Y, ref end1_X, ref end1_Y);
                        al.PointLocation(_station_pre, offset_point_start2.Y, ref start2_X, ref start2_Y);
                        al.PointLocation(_station_pre, offset_point_end2.Y, ref end2_X, ref end2_Y);

                        //좌표 전환
                        Autodesk.AutoCAD.Geometry.Point2d point_start1 = new Point2d(start1_X, start1_Y);
                        Autodesk.AutoCAD.Geometry.Point2d point_start2 = new Point2d(start2_X, start2_Y);
                        Autodesk.AutoCAD.Geometry.Point2d point_end1 = new Point2d(end1_X, end1_Y);
                        Autodesk.AutoCAD.Geometry.Point2d point_end2 = new Point2d(end2_X, end2_Y);

                        //계산
                        double angle = GeneralCommonClass.TwoCrossAngle(point_start1, point_end2, point_end1, point_start2);
                        double distance_half1 = GeneralCommonClass.TwoPointDistance(point_start1, point_end2);
                        double distance_half2 = GeneralCommonClass.TwoPointDistance(point_end1, point_start2);
                        double rtn = distance_half1 * distance_half2 * 0.5 * Math.Sin(angle);

                        //반환
                        return rtn.ToString(this.Precision);
                    }
                }
            }
            catch
            {
                // Any failure along the way (empty links, alignment access, formatting) reports as
                // an empty cell, not an error.
                return "";
            }

            // Reached when a subassembly or link is missing at either station.
            return "";
        }

        /// <summary>
        /// Same lookup and geometry as Value, but the result is not formatted, so it can be summed.
        /// NaN marks the cases where Value would give "".
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, double _station_pre, Object _subassemblyname, Object _code)
        {
            try
            {
                //시작/끝 좌표값 수집
                double start1_X = 0.0;
                double start1_Y = 0.0;
                double end1_X = 0.0;
                double end1_Y = 0.0;
                double start2_X = 0.0;
                double start2_Y = 0.0;
                double end2_X = 0.0;
                double end2_Y = 0.0;

                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_previous_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station_pre, _subassemblyname.ToString());

                if (assembly_data != null && assembly_previous_data != null)
                {
                    Autodesk.Civil.DatabaseServices.CalculatedLink link_data = GeneralAutoCADClass.GetSubassemblyLink(assembly_data, _code.ToString());
                    Autodesk.Civil.DatabaseServices.CalculatedLink link_previous_data = GeneralAutoCADClass.GetSubassemblyLink(assembly_previous_data, _code.ToString());

                    if (link_data != null && link_previous_data != null)
                    {
                        //정보 수집
                        Autodesk.Civil.DatabaseServices.CalculatedPoint start1 = link_data.CalculatedPoints.First();
                        Autodesk.Civil.DatabaseServices.CalculatedPoint end1 = link_data.CalculatedPoints.Last();
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_start1 = start1.StationOffsetElevationToBaseline;
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_end1 = end1.StationOffsetElevationToBaseline;

                        Autodesk.Civil.DatabaseServices.CalculatedPoint start2 = link_previous_data.CalculatedPoints.First();
                        Autodesk.Civil.DatabaseServices.CalculatedPoint end2 = link_previous_data.CalculatedPoints.Last();
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_start2 = start2.StationOffsetElevationToBaseline;
                        Autodesk.AutoCAD.Geometry.Point3d offset_point_end2 = end2.StationOffsetElevationToBaseline;

                        Alignment al = (Alignment)_baseline.AlignmentId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);
                        Autodesk.Civil.DatabaseServices.Profile pr = (Profile)_baseline.ProfileId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);

                        //좌표 계산
                        al.PointLocation(_station, offset_point_start1.Y, ref start1_X, ref start1_Y);
                        al.PointLocation(_station, offset_point_end1.Y, ref end1_X, ref end1_Y);
                        al.PointLocation(_station_pre, offset_point_start2.Y, ref start2_X, ref start2_Y);
                        al.PointLocation(_station_pre, offset_point_end2.Y, ref end2_X, ref end2_Y);

                        //좌표 전환
                        Autodesk.AutoCAD.Geometry.Point2d point_start1 = new Point2d(start1_X, start1_Y);
                        Autodesk.AutoCAD.Geometry.Point2d point_start2 = new Point2d(start2_X, start2_Y);
                        Autodesk.AutoCAD.Geometry.Point2d point_end1 = new Point2d(end1_X, end1_Y);
                        Autodesk.AutoCAD.Geometry.Point2d point_end2 = new Point2d(end2_X, end2_Y);

                        //계산
                        double angle = GeneralCommonClass.TwoCrossAngle(point_start1, point_end2, point_end1, point_start2);
                        double distance_half1 = GeneralCommonClass.TwoPointDistance(point_start1, point_end2);
                        double distance_half2 = GeneralCommonClass.TwoPointDistance(point_end1, point_start2);
                        // Unlike Value, Precision is not applied here, so this does not depend on
                        // SetSelectedData having been called.
                        double rtn = distance_half1 * distance_half2 * 0.5 * Math.Sin(angle);

                        //반환
                        return rtn;
                    }
                }
            }
            catch
            {
                // NaN rather than 0, so a failed lookup can be told apart from a true zero area.
                return double.NaN;
            }

            return double.NaN;
        }
    }
}
