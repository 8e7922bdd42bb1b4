/*
 * Estimates the volume of one named shape between a previous and a current station by the
 * average-end-area method. The mean of the two shape areas is multiplied by a length. That length
 * is the mean of two plan distances between the stations: one along the baseline at offset 0, and
 * one between the points at each station's widest absolute offset. getfarpoint picks those widest
 * points. Value formats the volume with Precision and ValueD returns it raw; "" or NaN means a
 * lookup failed or something threw.
 */
using System;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace QUATALIA.CorridorData
{
    internal class ShapeVolumePreviousClass: CorridorPropertyClass
    {
        internal string Precision;

        internal ShapeVolumePreviousClass(int _id, string _name, CodeTypeEnum _codetype,bool _isdouble): base(_id,  _name, SubassemblyElementEnum.Shape, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            // A null precision throws here, because ToString is called on the argument directly.
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// Scans every point of every link in the shape and keeps the one whose offset (Y) is
        /// largest in absolute value. It returns null when the shape has no points.
        /// </summary>
        private CalculatedPoint getfarpoint(CalculatedShape _shape)
        {
            // Starting below zero lets even a point at offset 0 be chosen, so any shape with at
            // least one point yields a non-null result.
            double farpoint_double = -1.0;
            CalculatedPoint farpoint_point = null;

            foreach (CalculatedLink link in _shape.CalculatedLinks)
            {
                foreach (CalculatedPoint point in link.CalculatedPoints)
                {
                    Autodesk.AutoCAD.Geometry.Point3d point_3d = point.StationOffsetElevationToBaseline;

                    // The strict comparison keeps the first point seen when several share the same
                    // largest offset.
                    if (Math.Abs(point_3d.Y) > farpoint_double)
                    {
                        farpoint_double = Math.Abs(point_3d.Y);
                        farpoint_point = point;
                    }
                }
            }

            return farpoint_point;
        }

        internal string Value(Baseline _baseline, double _station, double _station_pre, Object _subassemblyname, Object _code)
        {
            try
            {
                //구하고자 하는 하위단면정보
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_previous_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station_pre, _subassemblyname.ToString());

                if (assembly_data != null && assembly_previous_data != null)
                {
                    Autodesk.Civil.DatabaseServices.CalculatedShape s1_shape = GeneralAutoCADClass.GetSubassemblyShape(assembly_data, _code.ToString());
                    Autodesk.Civil.DatabaseServices.CalculatedShape s1_shape_previous = GeneralAutoCADClass.GetSubassemblyShape(assembly_previous_data, _code.ToString());

                    if (s1_shape != null && s1_shape_previous != null)
                    {

                        // The far point is chosen separately at each station, so the two widest
                        // offsets can differ in size and in sign.
                        CalculatedPoint offset_point_farpoint = getfarpoint(s1_shape);
                        CalculatedPoint offset_point_previouse_farpoint = getfarpoint(s1_shape_previous);

                        //구하고자 하는 코드의 끝점들
                        if (offset_point_farpoint != null && offset_point_previouse_farpoint != null)
                        {
                            Autodesk.AutoCAD.Geometry.Point3d offset_point = offset_point_farpoint.StationOffsetElevationToBaseline;
                            Autodesk.AutoCAD.Geometry.Point3d offset_point_previouse = offset_point_previouse_farpoint.StationOffsetElevationToBaseline;

                            //선형좌표 계산용
                            Autodesk.Civil.DatabaseServices.Alignment al = (Alignment)_baseline.AlignmentId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);

                            //임시 저장
                            double point_minus_x = 0.0;
                            double point_minus_y = 0.0;
                            double point_plus_x = 0.0;
                            double point_plus_y = 0.0;

                            double point_previous_minus_x = 0.0;
                            double point_previous_minus_y = 0.0;
                            double point_previous_plus_x = 0.0;
                            double point_previous_plus_y = 0.0;

                            //X, Y 값 똑같이 줌
                            al.PointLocation(_station, 0.0, ref point_minus_x, ref point_minus_y);
                            al.PointLocation(_station, offset_point.Y, ref point_plus_x, ref point_plus_y);
                            al.PointLocation(_station_pre, 0.0, ref point_previous_minus_x, ref point_previous_minus_y);
                            al.PointLocation(_station_pre, offset_point_previouse.Y, ref point_previous_plus_x, ref point_previous_plus_y);

                            //폭계산
                            double width = 0.0;
                            double width_previouse = 0.0;

                            // Despite the names, width is the baseline distance between the two
                            // stations and width_previouse is the distance between the two outer
                            // points; on a curve these differ.
                            width = GeneralCommonClass.TwoPointDistance(new Point2d(point_minus_x, point_minus_y), new Point2d(point_previous_minus_x, point_previous_minus_y));
                            width_previouse = GeneralCommonClass.TwoPointDistance(new Point2d(point_plus_x, point_plus_y), new Point2d(point_previous_plus_x, point_previous_plus_y));

                            double distance = 0.0;

                            // Average end area: for shapes of 10 and 14 this gives 12.
                            double s1_shape_area = (s1_shape.Area + s1_shape_previous.Area) / 2.0;

                            // Example: a baseline distance of 20 and an outer distance of 21 give
                            // a length of 20.5.
                            distance = (width + width_previouse) / 2;
                            
                            //체적계산
                            double s1_shape_volume = s1_shape_area * distance;

                            // Precision shapes only the text, e.g. "F1" gives "246.0". A bad
                            // format string is caught and returned as "".
                            return s1_shape_volume.ToString(this.Precision);
                        }
                    }
                }
            }
            catch
            {
                // Any exception, from a failed lookup, an alignment open or formatting, becomes an
                // empty cell.
                return "";
            }

            // Reached when the subassembly, the shape or a far point is missing at either station.
            return "";
        }

        /// <summary>
        /// Same average-end-area computation as Value, returned unformatted; NaN takes the place of
        /// Value's "".
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, double _station_pre, Object _subassemblyname, Object _code)
        {
            try
            {
                //구하고자 하는 하위단면정보
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_previous_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station_pre, _subassemblyname.ToString());

                if (assembly_data != null && assembly_previous_data != null)
                {
                    Autodesk.Civil.DatabaseServices.CalculatedShape s1_shape = GeneralAutoCADClass.GetSubassemblyShape(assembly_data, _code.ToString());
                    Autodesk.Civil.DatabaseServices.CalculatedShape s1_shape_previous = GeneralAutoCADClass.GetSubassemblyShape(assembly_previous_data, _code.ToString());

                    if (s1_shape != null && s1_shape_previous != null)
                    {
                        CalculatedPoint offset_point_farpoint = getfarpoint(s1_shape);
                        CalculatedPoint offset_point_previouse_farpoint = getfarpoint(s1_shape_previous);

                        //구하고자 하는 코드의 끝점들
                        if (offset_point_farpoint != null && offset_point_previouse_farpoint != null)
                        {
                            Autodesk.AutoCAD.Geometry.Point3d offset_point = offset_point_farpoint.StationOffsetElevationToBaseline;
                            Autodesk.AutoCAD.Geometry.Point3d offset_point_previouse = offset_point_previouse_farpoint.StationOffsetElevationToBaseline;

                            //선형좌표 계산용
                            Autodesk.Civil.DatabaseServices.Alignment al = (Alignment)_baseline.AlignmentId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);

                            //임시 저장
                            double point_minus_x = 0.0;
                            double point_minus_y = 0.0;
                            double point_plus_x = 0.0;
                            double point_plus_y = 0.0;

                            double point_previous_minus_x = 0.0;
                            double point_previous_minus_y = 0.0;
                            double point_previous_plus_x = 0.0;
                            double point_previous_plus_y = 0.0;

                            //X, Y 값 똑같이 줌
                            al.PointLocation(_station, 0.0, ref point_minus_x, ref point_minus_y);
                            al.PointLocation(_station, offset_point.Y, ref point_plus_x, ref point_plus_y);
                            al.PointLocation(_station_pre, 0.0, ref point_previous_minus_x, ref point_previous_minus_y);
                            al.PointLocation(_station_pre, offset_point_previouse.Y, ref point_previous_plus_x, ref point_previous_plus_y);

                            //폭계산
                            double width = 0.0;
                            double width_previouse = 0.0;

                            width = GeneralCommonClass.TwoPointDistance(new Point2d(point_minus_x, point_minus_y), new Point2d(point_previous_minus_x, point_previous_minus_y));
                            width_previouse = GeneralCommonClass.TwoPointDistance(new Point2d(point_plus_x, point_plus_y), new Point2d(point_previous_plus_x, point_previous_plus_y));

                            double distance = 0.0;

                            double s1_shape_area = (s1_shape.Area + s1_shape_previous.Area) / 2.0;

                            distance = (width + width_previouse) / 2;

                            // Precision is not applied here, so totals built from this keep full
                            // precision.
                            double s1_shape_volume = s1_shape_area * distance;

                            return s1_shape_volume;
                        }
                    }
                }
            }
            catch
            {
                // NaN rather than 0, so callers can tell a failed segment from a zero volume.
                return double.NaN;
            }

            return double.NaN;
        }
    }
}
