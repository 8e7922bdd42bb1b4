/*
 * Computes single report values for corridor stations: station differences, horizontal and
 * vertical curve radii, profile grades, point codes, and the elevation, northing, easting and
 * offset of subassembly points. Each class hands its id, name, code type and double flag to
 * CorridorPropertyClass, together with an element kind: None for station, alignment and profile
 * values, Point for point values. SetSelectedData stores a numeric format string that Value
 * applies through double.ToString, while ValueD returns the unformatted double. The point classes
 * share one path: applied subassembly by name at the station, then calculated point by code, then
 * baseline-relative coordinates, then the baseline's profile or alignment. Failures end in an
 * empty string or NaN rather than an exception.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using System;

namespace QUATALIA.CorridorData
{
    /// <summary>
    /// Difference between two stations; no alignment or subassembly is read, so the element kind is
    /// None.
    /// </summary>
    class DistanceToPreviousClass:CorridorPropertyClass
    {
        /// <summary>
        /// Numeric format string for double.ToString, such as "F2". It stays null until
        /// SetSelectedData runs, and double.ToString then uses its general format.
        /// </summary>
        internal string Precision;

        internal DistanceToPreviousClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        {
        }

        /// <summary>
        /// The format is stored through ToString, so a null argument throws NullReferenceException
        /// here rather than clearing Precision.
        /// </summary>
        internal void SetSelectedData( Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// Example: _stationpre 100 and _station 120.5 give 20.5, which Precision "F2" renders as
        /// "20.50" with the current culture's decimal separator. A station lower than the previous
        /// one gives a negative value. An invalid format string raises FormatException, which is
        /// caught and returned as an empty string.
        /// </summary>
        internal string Value(double _stationpre, double _station)
        {
            try
            {
                double value= _station - _stationpre;
                return value.ToString(this.Precision);
            }
            catch
            {
                return "";
            }
        }
        /// <summary>
        /// Same difference as Value, left unformatted for callers that do arithmetic with it.
        /// </summary>
        internal double ValueD(double _stationpre, double _station)
        {
            try
            {
                return _station - _stationpre;
            }
            catch
            {
                return double.NaN;
            }
        }
    }

    /// <summary>
    /// Horizontal curve radius at a station, read from arc sub-entities of the alignment entity
    /// that contains the station.
    /// </summary>
    class AlignmentCurveRadiusClass : CorridorPropertyClass
    {
        internal string Precision;

        internal AlignmentCurveRadiusClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : 
            base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// Finds the alignment entity at the station, then scans its sub-entities, because one
        /// entity can join an arc to other pieces and only the arc carries a radius.
        /// </summary>
        internal string Value(double _station, Alignment _alignment)
        {
            try
            {
                AlignmentEntity ib = _alignment.Entities.EntityAtStation(_station);
                for (int i = 0; i < ib.SubEntityCount; ++i)
                {
                    {
                        // The range test includes both ends. At a point shared by two
                        // sub-entities, the lower index is tested first; if it is not an arc, the
                        // loop goes on to the next one.
                        if (ib[i].StartStation <= _station && _station <= ib[i].EndStation)
                        {
                            // Other sub-entity types fail this test. If no arc covers the station,
                            // the loop ends and the empty string after the try is returned.
                            if (ib[i].SubEntityType == AlignmentSubEntityType.Arc)
                            {
                                return ((AlignmentSubEntityArc)ib[i]).Radius.ToString(this.Precision);
                            }
                        }
                    }

                }
            }
            catch
            {
                // An exception from the entity lookup, a null entity, or an invalid format string
                // ends here.
                return "";
            }
            return "";

        }

        /// <summary>
        /// Follows Value step for step. It returns the radius as a double, and NaN wherever Value
        /// returns an empty string.
        /// </summary>
        internal double ValueD(double _station, Alignment _alignment)
        {
            try
            {
                AlignmentEntity ib = _alignment.Entities.EntityAtStation(_station);
                for (int i = 0; i < ib.SubEntityCount; ++i)
                {
                    {
                        if (ib[i].StartStation <= _station && _station <= ib[i].EndStation)
                        {
                            if (ib[i].SubEntityType == AlignmentSubEntityType.Arc)
                            {
                                return ((AlignmentSubEntityArc)ib[i]).Radius;
                            }
                        }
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
    /// Reports the profile grade at a station from the given profile.
    /// </summary>
    class ProfileTangentGradeClass : CorridorPropertyClass
    {
        internal string Precision;

        internal ProfileTangentGradeClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) :
            base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// GradeAt does the lookup. Its result is formatted as the profile reports it, with no
        /// scaling.
        /// </summary>
        internal string Value(double _station, Profile _profile)
        {
            try
            {
                return _profile.GradeAt(_station).ToString(this.Precision);
            }
            catch
            {
                return "";
            }
        }

        internal double ValueD(double _station, Profile _profile)
        {
            try
            {
                return _profile.GradeAt(_station);
            }
            catch
            {
                return double.NaN;
            }
        }
    }

    /// <summary>
    /// Vertical curve radius at a station, taken from the profile's circular and symmetric
    /// parabolic entities.
    /// </summary>
    class ProfileCurveRadiusClass : CorridorPropertyClass
    {
        internal string Precision;

        internal ProfileCurveRadiusClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) :
            base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        internal string Value(double _station, Profile _profile)
        {
            try
            {
                ProfileEntityCollection thecollection = _profile.Entities;
                // Scans every profile entity in collection order instead of asking for the entity
                // at the station, so the first curve whose range holds the station wins.
                foreach (ProfileEntity ent in thecollection)
                {
                    // Both ends are inclusive. Where a tangent meets a curve, the tangent matches
                    // first and falls through the switch without returning. The loop then reaches
                    // the curve, which also contains the station.
                    if (ent.StartStation <= _station && _station <= ent.EndStation)
                    {
                        // Only these two entity types return a radius. Tangents and any other type
                        // leave the switch and the search goes on. If nothing qualifies, the
                        // method ends with an empty string.
                        switch (ent.EntityType)
                        {
                            case ProfileEntityType.Circular:
                                return ((ProfileCircular)ent).Radius.ToString(this.Precision);
                            case ProfileEntityType.ParabolaSymmetric:
                                return ((ProfileParabolaSymmetric)ent).Radius.ToString(this.Precision);

                        }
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
        /// Same search as Value. It returns the radius unformatted, or NaN.
        /// </summary>
        internal double ValueD(double _station, Profile _profile)
        {
            try
            {
                ProfileEntityCollection thecollection = _profile.Entities;
                foreach (ProfileEntity ent in thecollection)
                {
                    if (ent.StartStation <= _station && _station <= ent.EndStation)
                    {
                        switch (ent.EntityType)
                        {
                            case ProfileEntityType.Circular:
                                return ((ProfileCircular)ent).Radius;
                               
                            case ProfileEntityType.ParabolaSymmetric:
                                return ((ProfileParabolaSymmetric)ent).Radius;

                        }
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
    /// Point code column: the element kind is Point, and the value is the code text itself.
    /// </summary>
    class PointCodeClass : CorridorPropertyClass
    {
        internal string Precision;

        internal PointCodeClass(int _id,string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id,_name, SubassemblyElementEnum.Point, _codetype, _isdouble)
        {
        }

        /// <summary>
        /// Convert.ToString turns a null argument into an empty string, unlike the ToString call in
        /// the numeric classes.
        /// </summary>
        internal void SetSelectedData( Object _precision)
        {
            this.Precision = Convert.ToString(_precision);
        }

        /// <summary>
        /// Returns the code unchanged; a null code comes back as null, not as an empty string.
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
    /// Absolute elevation of a subassembly point: the baseline profile's elevation at the station
    /// plus the point's height relative to the baseline.
    /// </summary>
    class PointElevationClass:CorridorPropertyClass
    {
        internal string Precision;

        internal PointElevationClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Point, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            this.Precision = _precision.ToString();
        }

        /// <summary>
        /// _subassemblyname and _code are converted with ToString, so a null for either throws
        /// inside the try and returns an empty string.
        /// </summary>
        internal string Value(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                // The helper looks up an applied subassembly on this baseline at this station by
                // name. A null result skips to the empty string at the end.
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    // The calculated point with the given code is looked up the same way, inside
                    // that subassembly.
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        ObjectId profileid = _baseline.ProfileId;
                        // GetObject opens the profile through the top transaction, so a caller
                        // needs one open. The profile is the baseline's own, unlike the grade and
                        // radius classes, which take a profile argument.
                        Double elevbase = ((Profile)profileid.GetObject(OpenMode.ForRead)).ElevationAt(_station);

                        // Example: a profile elevation of 250.00 and a point Z of -0.35 give
                        // 249.65, which Precision "F3" renders as "249.650".
                        return (elevbase + calcpoint.StationOffsetElevationToBaseline.Z).ToString(this.Precision);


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
        /// Makes the same lookups as Value. A missing subassembly or point, or any exception, gives
        /// NaN.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        ObjectId profileid = _baseline.ProfileId;
                        Double elevbase = ((Profile)profileid.GetObject(OpenMode.ForRead)).ElevationAt(_station);

                        return elevbase + calcpoint.StationOffsetElevationToBaseline.Z;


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
    /// World northing of a subassembly point: its baseline offset is placed at the station on the
    /// baseline's alignment.
    /// </summary>
    class PointNorthingClass : CorridorPropertyClass
    {
        internal string Precision;

        internal PointNorthingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Point, _codetype, _isdouble)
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
                // Both coordinates need starting values because PointLocation fills them by ref.
                // Easting is computed too, but only northing is returned.
                double northing = 0.0;
                double easting = 0.0;
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        // PointLocation turns station and offset into easting and northing. Of the
                        // point's baseline-relative coordinates, only the Y offset is used; its
                        // own station component and elevation are not.
                        thealignment.PointLocation(_station, calcpoint.StationOffsetElevationToBaseline.Y, ref easting, ref northing);
                        return northing.ToString(this.Precision);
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
        /// Same path as Value; returns the northing unformatted, or NaN.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                double northing = 0.0;
                double easting = 0.0;
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        thealignment.PointLocation(_station, calcpoint.StationOffsetElevationToBaseline.Y, ref easting, ref northing);
                        return northing;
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
    /// Counterpart of the northing class: the same PointLocation call, but the easting is returned.
    /// </summary>
    class PointEastingClass: CorridorPropertyClass
    {
        internal string Precision;

        internal PointEastingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Point, _codetype, _isdouble)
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
                double northing = 0.0;
                double easting = 0.0;
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        thealignment.PointLocation(_station, calcpoint.StationOffsetElevationToBaseline.Y, ref easting, ref northing);
                        // Example: with an easting of 512340.1268 from PointLocation, Precision
                        // "F2" gives "512340.13".
                        return easting.ToString(this.Precision);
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
        /// Same lookups as Value; returns the easting as a double, or NaN.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                double northing = 0.0;
                double easting = 0.0;
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        ObjectId alignmentID = _baseline.AlignmentId;
                        Alignment thealignment = ((Alignment)alignmentID.GetObject(OpenMode.ForRead));
                        thealignment.PointLocation(_station, calcpoint.StationOffsetElevationToBaseline.Y, ref easting, ref northing);
                        return easting;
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
    /// Offset of a subassembly point from the baseline, read from its baseline-relative coordinates
    /// without opening an alignment or profile.
    /// </summary>
    class PointOffsetClass : CorridorPropertyClass
    {
        internal string Precision;

        internal PointOffsetClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble)
            : base(_id, _name, SubassemblyElementEnum.Point, _codetype, _isdouble)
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
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        // Y of StationOffsetElevationToBaseline is the signed offset (negative = left).
                        Double offset = calcpoint.StationOffsetElevationToBaseline.Y;
                        // Example: a Y of -3.5 with Precision "F2" gives "-3.50".
                        return offset.ToString(this.Precision); 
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
        /// Same lookups as Value; returns the signed offset, or NaN.
        /// </summary>
        internal double ValueD(Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                AppliedSubassembly appsub = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());
                if (appsub != null)
                {
                    CalculatedPoint calcpoint = GeneralAutoCADClass.GetSubassemblyPoint(appsub, _code.ToString());
                    if (calcpoint != null)
                    {
                        Double offset = calcpoint.StationOffsetElevationToBaseline.Y;
                        return offset;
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
