/*
 * Turns Civil 3D profile data into report cell text, either per profile entity or per point on a
 * profile. Each report property has an integer ID. The static GetData methods switch on that ID
 * and call a string overload that formats the value with the given numeric format string. An ID
 * with no built-in case is looked up as a user formula in MainDialog.formulas and evaluated by
 * GetFormulaValue, which calls the double overloads of the same properties; these give NaN where
 * the string overloads give "". A formula is a flat token list, with nested sub-lists for function
 * arguments, and it is reduced in three passes: values and functions first, then * and /, then +
 * and -, each left to right.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.ProfileData
{
    /// <summary>
    /// Facade for the report values of a profile. Values come either per profile entity
    /// (ByElements) or per point (ByPVIs). The static GetData overloads are the entry points, and
    /// the two instance fields hold one helper of each kind.
    /// </summary>
    class ProfileDataClass
    {
        /// <summary>
        /// Holds an entity-report helper. Every member of ByElementsClass other than its empty
        /// constructor is static, so this instance carries no state of its own.
        /// </summary>
        ByElementsClass p_byelements = new ByElementsClass();
        /// <summary>
        /// Point-report helper. Like ByElementsClass, its members are static apart from the empty
        /// constructor, so the instance holds no data.
        /// </summary>
        ByPVIsClass p_bypvis = new ByPVIsClass();

        /// <summary>
        /// Does nothing; both helper fields are already set by their initializers.
        /// </summary>
        internal ProfileDataClass()
        {
        }

        /// <summary>
        /// Entity report: passes its arguments unchanged to ByElementsClass.GetData, which gives
        /// formatted text, or "" for a property the entity type does not have.
        /// </summary>
        internal static string GetData(Alignment _align, ProfilePropertyClass _prop, ProfileEntity _ent, string _precision)
        {
            return ByElementsClass.GetData(_align, _prop, _ent, _precision);
        }

        /// <summary>
        /// Point report: passes its arguments to ByPVIsClass.GetData in the same order. _prf is the
        /// profile whose elevations and PVIs are read. _prf2 is read only for the elevation
        /// difference (ID 12), and _prepoint only for the distance to the previous point (ID 15).
        /// </summary>
        internal static string GetData(Alignment _align, ProfilePropertyClass _prop, ProfilePointClass _point, string _precision, Profile _prf, Profile _prf2, ProfilePointClass _prepoint)
        {
            return ByPVIsClass.GetData(_align, _prop, _point, _precision, _prf, _prf2, _prepoint);
        }

        /// <summary>
        /// GetData never reads this property or its field, because it calls the static methods
        /// directly, so replacing the helper here does not change report output.
        /// </summary>
        internal ByElementsClass ByElements
        {
            get { return p_byelements; }
            set { p_byelements = value; }
        }

        /// <summary>
        /// Same as ByElements: the static GetData path never reads this property.
        /// </summary>
        internal ByPVIsClass ByPVIs
        {
            get { return p_bypvis; }
            set { p_bypvis = value; }
        }

        /// <summary>
        /// Reads values from one ProfileEntity. Most properties come as a pair: a string overload
        /// used by GetData, which formats with _precision and gives "" when the entity type lacks
        /// the property, and a double overload used by GetFormulaValue, which gives NaN in that
        /// case.
        /// </summary>
        internal class ByElementsClass
        {
            internal ByElementsClass()
            {
            }

            #region Methods
            /// <summary>
            /// _prop.ID selects the column. IDs 1 to 23 are built in, and GetFormulaValue uses the
            /// same numbers for Property tokens, so renumbering a case means changing both switches
            /// and any formula that refers to that ID.
            /// </summary>
            internal static string GetData(Alignment _align, ProfilePropertyClass _prop, ProfileEntity _ent, string _precision)
            {
                switch (_prop.ID)
                {
                    // IDs 1 and 19 give text labels and are the only built-in IDs here with no
                    // double overload, which is why formulas cannot use them.
                    case 1://ElementType
                        return ElementType(_ent);
                    case 2://StartingStation
                        // The string station overloads need the alignment to check the range and
                        // to format the station with its station equations.
                        return StartingStation(_ent, _precision, _align);
                    case 3://EndingStation
                        return EndingStation(_ent, _precision, _align);
                    // IDs 4 and 5 are both labelled Length. ID 4 is the station span between the
                    // entity's ends and is never negative. ID 5 is the entity's own Length
                    // property.
                    case 4://Length
                        return HorizontalLength(_ent, _precision);
                    case 5://Length
                        return Length(_ent, _precision);
                    case 6://Asimmetric length1
                        return LengthAsymmetric1(_ent, _precision);
                    case 7://Asimmetric length2
                        return LengthAsymmetric2(_ent, _precision);
                    case 8://StartElevation
                        return StartingElevation(_ent, _precision);
                    case 9://EndElevation
                        return EndingElevation(_ent, _precision);
                    case 10://DeltaElevation
                        return DeltaElevation(_ent, _precision);
                    case 11://Radius
                        return Radius(_ent, _precision);
                    case 12://K
                        return KValue(_ent, _precision);
                    case 13://Grade
                        return Grade(_ent, _precision);
                    case 14://gradeIn
                        return GradeIn(_ent, _precision);
                    case 15://gradeOut
                        return GradeOut(_ent, _precision);
                    case 16://delta grade
                        return DeltaGrade(_ent, _precision);
                    case 17://Station of min/max point
                        // Station of the curve's high or low point, formatted by the alignment
                        // like the start and end stations.
                        return TopBottomPointStation(_ent, _precision, _align);
                    case 18://Elevation of min/max point
                        return TopBottomPointElevation(_ent, _precision);
                    case 19://Curce type
                        return CurveType(_ent);
                    // IDs 20 to 23 place the entity's start or end station on the alignment at
                    // offset 0 and report its plan coordinates.
                    case 20://East of the start point
                        return EastStartPoint(_ent, _precision, _align);
                    case 21://North of the start point
                        return NorthStartPoint(_ent, _precision, _align);
                    case 22://East of the end point
                        return EastEndPoint(_ent, _precision, _align);
                    case 23://North of the end point
                        return NorthEndPoint(_ent, _precision, _align);
                    // Any other ID is taken as a formula of the ByElements report type. The
                    // numeric result is always passed through ToString(_precision), so a NaN
                    // result, such as from a property the entity lacks, appears as the culture's
                    // NaN symbol rather than "".
                    default://produce by Formula
                        FormulaClass formula = new FormulaClass();
                        formula = MainDialog.formulas.GetFormulaByID(_prop.ID, ProfileReportTypeEnum.ByElements);
                        return GetFormulaValue(_align, _prop, _ent, formula.Items).ToString(_precision);
                }
            }

            /// <summary>
            /// Evaluates a token list to a double for one entity. The items are put into a new
            /// list, so the removals in the operator passes never shorten _items. The Value and
            /// ItemType rewrites below act on the objects that Clone returns.
            /// </summary>
            internal static double GetFormulaValue(Alignment _align, ProfilePropertyClass _prop, ProfileEntity _ent, List<FormulaItemClass> _items)
            {
                List<FormulaItemClass> items1 = new List<FormulaItemClass>();
                foreach (FormulaItemClass item in _items)
                {
                    items1.Add(item.Clone());
                }

                //Value items
                for (int i = 0; i < items1.Count; i++)
                {
                    // Tokens of type Property are property references, and their ItemID uses the same
                    // numbering as GetData. IDs 1 and 19 are text-only properties and have no case
                    // here, so such a token keeps whatever Value it already had. An entity the
                    // property does not apply to gives NaN, and NaN carries through the rest of
                    // the arithmetic.
                    if (items1[i].ItemType == FormulaItemEnum.Property)
                    {
                        // Each matched case stores the number and retypes the token as Value. A
                        // Property token with an ID that matches no case keeps its type, and the
                        // operator passes still read its Value by position.
                        switch (items1[i].ItemID)
                        {
                            case 2://StartingStation
                                // Raw station number. It skips the alignment-range check and the
                                // equation formatting that the text column applies, so a formula
                                // can see a station whose text cell is empty.
                                items1[i].Value = StartingStation(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 3://EndingStation
                                // Raw end station, also without the range check against the
                                // alignment's ending station.
                                items1[i].Value = EndingStation(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 4://Length
                                // Station span, never negative. For example, start 120.0 and end
                                // 180.5 give 60.5.
                                items1[i].Value = HorizontalLength(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 5://Length
                                items1[i].Value = Length(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 6://Asimmetric length1
                                // NaN unless the entity is an asymmetric parabola.
                                items1[i].Value = LengthAsymmetric1(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 7://Asimmetric length2
                                // Second part length, NaN for every entity type other than an
                                // asymmetric parabola.
                                items1[i].Value = LengthAsymmetric2(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 8://StartElevation
                                items1[i].Value = StartingElevation(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 9://EndElevation
                                items1[i].Value = EndingElevation(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 10://DeltaElevation
                                // Signed: end elevation minus start elevation.
                                items1[i].Value = DeltaElevation(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 11://Radius
                                // NaN for tangents and asymmetric parabolas, because only circular
                                // arcs and symmetric parabolas provide a radius here.
                                items1[i].Value = Radius(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 12://K
                                // K comes from any of the three curve types and is NaN for a
                                // tangent.
                                items1[i].Value = KValue(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 13://Grade
                                items1[i].Value = Grade(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 14://gradeIn
                                // Incoming grade is NaN for tangents. Only ID 13 gives a tangent's
                                // grade.
                                items1[i].Value = GradeIn(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 15://gradeOut
                                items1[i].Value = GradeOut(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 16://delta grade
                                // The curve's own GradeChange property, NaN for tangents.
                                items1[i].Value = DeltaGrade(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 17://Station of min/max point
                                // Station of the high or low point as a plain number, NaN for
                                // tangents.
                                items1[i].Value = TopBottomPointStation(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 18://Elevation of min/max point
                                items1[i].Value = TopBottomPointElevation(_ent);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 20://Easting of the start point
                                // Unlike the values above, the coordinate values need the
                                // alignment. A failed PointLocation call is caught inside the
                                // helper and gives NaN.
                                items1[i].Value = EastStartPoint(_ent, _align);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 21://Northing of the start point
                                items1[i].Value = NorthStartPoint(_ent, _align);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 22://Easting of the end point
                                items1[i].Value = EastEndPoint(_ent, _align);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 23://Northing of the end point
                                items1[i].Value = NorthEndPoint(_ent, _align);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                        }
                    }

                    // Function tokens: each argument list is evaluated by a recursive call with
                    // the same entity and alignment, so nested functions and operators inside an
                    // argument are resolved first. Each result is written into the first item of
                    // its list, where the switch below reads it.
                    if (items1[i].ItemType == FormulaItemEnum.Function)
                    {
                        // A null SubItem1 skips evaluation, but every function case reads
                        // SubItem1[0], so each handled function needs at least one argument list.
                        if (items1[i].SubItem1 != null)
                        {
                            // The whole sub-list reduces to one number, which is stored over its
                            // first item. The other items of the sub-list stay as they were and
                            // are not read again.
                            items1[i].SubItem1[0].Value = GetFormulaValue(_align, _prop, _ent, items1[i].SubItem1);
                            items1[i].SubItem1[0].ItemType = FormulaItemEnum.Value;
                        }
                        if (items1[i].SubItem2 != null)
                        {
                            items1[i].SubItem2[0].Value = GetFormulaValue(_align, _prop, _ent, items1[i].SubItem2);
                            items1[i].SubItem2[0].ItemType = FormulaItemEnum.Value;
                        }
                        // Handled function IDs are 0 to 3 and 5 to 11. A token with any other ID
                        // keeps ItemType Function and its existing Value, and the later passes use
                        // that value as it is.
                        switch (items1[i].ItemID)
                        {
                            case 0:// ABS
                                items1[i].Value = Math.Abs(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 1:// SIN
                                // Math.Sin, Math.Cos and Math.Tan take radians, so an argument in
                                // degrees has to be converted inside the formula.
                                items1[i].Value = Math.Sin(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 2:// COS
                                items1[i].Value = Math.Cos(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 3:// TAN
                                items1[i].Value = Math.Tan(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 5:// ASIN
                                // Math.Asin and Math.Acos give NaN for an argument outside [-1,
                                // 1], and that NaN carries into the final result.
                                items1[i].Value = Math.Asin(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 6:// ACOS
                                items1[i].Value = Math.Acos(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 7:// ATAN
                                // Math.Atan returns radians in (-π/2, π/2).
                                items1[i].Value = Math.Atan(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 8:// MAX
                                // The two-argument functions also read SubItem2[0], so MAX, MIN
                                // and POW need both lists. For example, MAX with arguments 3 and 7
                                // gives 7.
                                items1[i].Value = Math.Max(items1[i].SubItem1[0].Value, items1[i].SubItem2[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 9:// MIN
                                items1[i].Value = Math.Min(items1[i].SubItem1[0].Value, items1[i].SubItem2[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 10:// POW
                                // For example, POW with arguments 2 and 3 gives 8.
                                items1[i].Value = Math.Pow(items1[i].SubItem1[0].Value, items1[i].SubItem2[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 11:// SQRT
                                // SQRT of a negative number gives NaN.
                                items1[i].Value = Math.Sqrt(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                        }
                    }   
                }

                // Second pass: * and / are folded left to right before any + or -, which gives
                // them higher precedence. Each fold writes the result into the left operand,
                // removes the operator and the right operand, and starts the scan again from index
                // 1. Example: [2, *, 3, +, 4, /, 2] becomes [6, +, 4, /, 2], then [6, +, 2].
                bool b_Solved = true;
                while (b_Solved)
                {
                    b_Solved = false;

                    // Starting at 1 and stopping before the last index keeps i - 1 and i + 1
                    // inside the list. The !b_Solved condition ends the scan right after a fold,
                    // because the two removals shift every later index.
                    for (int i = 1; i < items1.Count - 1 && !b_Solved; i++)
                    {

                        // Neighbours are read by position without checking their type, so
                        // evaluation relies on operands and operators alternating.
                        if (items1[i].ItemType == FormulaItemEnum.Operator)
                        {
                            switch (items1[i].ItemID)
                            {
                                case 3:// *
                                    items1[i - 1].Value = items1[i - 1].Value * items1[i + 1].Value;
                                    // The right operand is removed first, so index i still points
                                    // at the operator when it is removed.
                                    items1.RemoveAt(i + 1);
                                    items1.RemoveAt(i);
                                    b_Solved = true;
                                    break;
                                case 4:// /
                                    // Double division does not throw: 5/0 gives Infinity and 0/0
                                    // gives NaN.
                                    items1[i - 1].Value = items1[i - 1].Value / items1[i + 1].Value;
                                    items1.RemoveAt(i + 1);
                                    items1.RemoveAt(i);
                                    b_Solved = true;
                                    break;
                            }
                        }
                    }
                }

                // Third pass: starts from the first item and applies each + or - to the item right
                // after it. Continuing the example, [6, +, 2] gives 6 + 2 = 8. Operator IDs other
                // than 1 to 4 are ignored by both passes, and so is the item that follows them
                // here.
                double _result = 0;
                // The list must hold at least one item, because an empty formula makes this
                // indexer throw.
                _result = items1[0].Value;
                for (int i = 0; i < items1.Count; i++)
                {
                    if (items1[i].ItemType == FormulaItemEnum.Operator)
                    {
                        switch (items1[i].ItemID)
                        {
                            case 1:// +
                                _result += items1[i + 1].Value;
                                break;
                            case 2:// -
                                _result -= items1[i + 1].Value;
                                break;
                        }
                    }
                }
                return _result;
            }
            /// <summary>
            /// One label for tangents and one shared label for arcs and both parabola types; any
            /// other entity type gives "".
            /// </summary>
            internal static string ElementType(ProfileEntity _ent)
            {
                string _str = "";
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Tangent://Line
                        _str = "прямая";
                        break;
                    case ProfileEntityType.Circular://Arc
                        _str = "кривая";
                        break;
                    case ProfileEntityType.ParabolaAsymmetric://Asim parabola
                        _str = "кривая";
                        break;
                    case ProfileEntityType.ParabolaSymmetric://Symetrical parabola
                        _str = "кривая";
                        break;
                }
                return _str;
            }

            /// <summary>
            /// Gives "" when the entity starts before the alignment's first station. Otherwise the
            /// alignment formats the station with its station equations applied, so the text
            /// follows the alignment's station format rather than _precision.
            /// </summary>
            internal static string StartingStation(ProfileEntity _ent, string _precision, Alignment _al)
            {
                if (_al.StartingStation <= _ent.StartStation)
                {
                    return _al.GetStationStringWithEquations(_ent.StartStation);
                }
                else
                {
                    return "";
                }
            }

            /// <summary>
            /// No range check: formulas get StartStation even when the text column would be empty.
            /// </summary>
            internal static double StartingStation(ProfileEntity _ent)
            {
                return _ent.StartStation;
            }

            /// <summary>
            /// Gives "" when the entity ends past the alignment's last station, and otherwise
            /// formats through the alignment's station equations.
            /// </summary>
            internal static string EndingStation(ProfileEntity _ent, string _precision, Alignment _al)
            {
                if (_ent.EndStation <= _al.EndingStation)
                {
                    return _al.GetStationStringWithEquations(_ent.EndStation);
                }
                else
                {
                    return "";
                }
            }

            internal static double EndingStation(ProfileEntity _ent)
            {
                return _ent.EndStation;
            }

            /// <summary>
            /// Station span of the entity, made non-negative with Math.Abs.
            /// </summary>
            internal static string HorizontalLength(ProfileEntity _ent, string _precision)
            {
                double _horLen = Math.Abs(_ent.EndStation - _ent.StartStation);
                return _horLen.ToString(_precision);
            }

            internal static double HorizontalLength(ProfileEntity _ent)
            {
                return Math.Abs(_ent.EndStation - _ent.StartStation);
            }

            /// <summary>
            /// The entity's own Length property, reported separately from the station span of ID 4.
            /// </summary>
            internal static string Length(ProfileEntity _ent, string _precision)
            {
                return _ent.Length.ToString(_precision);
            }
            internal static double Length(ProfileEntity _ent)
            {
                return _ent.Length;
            }

            /// <summary>
            /// Only asymmetric parabolas have part lengths. The EntityType test is what keeps the
            /// cast to ProfileParabolaAsymmetric valid.
            /// </summary>
            internal static string LengthAsymmetric1(ProfileEntity _ent, string _precision)
            {
                if (_ent.EntityType == ProfileEntityType.ParabolaAsymmetric)
                {
                    ProfileParabolaAsymmetric _parA = (ProfileParabolaAsymmetric)_ent;
                    return _parA.AsymmetricLength1.ToString(_precision);
                }
                else
                {
                    return "";
                }
            }
            /// <summary>
            /// Same guard as the text overload; NaN for any other entity type.
            /// </summary>
            internal static double LengthAsymmetric1(ProfileEntity _ent)
            {
                if (_ent.EntityType == ProfileEntityType.ParabolaAsymmetric)
                {
                    ProfileParabolaAsymmetric _parA = (ProfileParabolaAsymmetric)_ent;
                    return _parA.AsymmetricLength1;
                }
                else
                {
                    return double.NaN;
                }
            }
            /// <summary>
            /// Second part length, with the same guard as LengthAsymmetric1.
            /// </summary>
            internal static string LengthAsymmetric2(ProfileEntity _ent, string _precision)
            {
                if (_ent.EntityType == ProfileEntityType.ParabolaAsymmetric)
                {
                    ProfileParabolaAsymmetric _parA = (ProfileParabolaAsymmetric)_ent;
                    return _parA.AsymmetricLength2.ToString(_precision);
                }
                else
                {
                    return "";
                }
            }
            internal static double LengthAsymmetric2(ProfileEntity _ent)
            {
                if (_ent.EntityType == ProfileEntityType.ParabolaAsymmetric)
                {
                    ProfileParabolaAsymmetric _parA = (ProfileParabolaAsymmetric)_ent;
                    return _parA.AsymmetricLength2;
                }
                else
                {
                    return double.NaN;
                }
            }
            /// <summary>
            /// Elevation stored on the entity, formatted with _precision. For example, format "F2"
            /// turns 152.347 into "152.35".
            /// </summary>
            internal static string StartingElevation(ProfileEntity _ent, string _precision)
            {
                return _ent.StartElevation.ToString(_precision);
            }

            internal static double StartingElevation(ProfileEntity _ent)
            {
                return _ent.StartElevation;
            }

            internal static string EndingElevation(ProfileEntity _ent, string _precision)
            {
                return _ent.EndElevation.ToString(_precision);
            }

            /// <summary>
            /// Raw end elevation for formulas.
            /// </summary>
            internal static double EndingElevation(ProfileEntity _ent)
            {
                return _ent.EndElevation;
            }

            /// <summary>
            /// Signed end minus start. For example, an entity falling from 100.50 to 98.00 gives
            /// -2.50 with format "F2".
            /// </summary>
            internal static string DeltaElevation(ProfileEntity _ent, string _precision)
            {
                double _dltElv = _ent.EndElevation - _ent.StartElevation;
                return _dltElv.ToString(_precision);
            }

            internal static double DeltaElevation(ProfileEntity _ent)
            {
                return _ent.EndElevation - _ent.StartElevation;
            }

            /// <summary>
            /// Radius is read only for circular arcs and symmetric parabolas. Asymmetric parabolas
            /// and tangents give "".
            /// </summary>
            internal static string Radius(ProfileEntity _ent, string _precision)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.Radius.ToString(_precision);
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _par = (ProfileParabolaSymmetric)_ent;
                        return _par.Radius.ToString(_precision);
                    default:
                        return "";
                }
            }

            /// <summary>
            /// Same entity types as the text overload; NaN otherwise.
            /// </summary>
            internal static double Radius(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.Radius;
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _par = (ProfileParabolaSymmetric)_ent;
                        return _par.Radius;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// K is read from all three curve types; a tangent gives "".
            /// </summary>
            internal static string KValue(ProfileEntity _ent, string _precision)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.K.ToString(_precision);
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.K.ToString(_precision);
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.K.ToString(_precision);
                    default:
                        return "";
                }
            }

            /// <summary>
            /// NaN for a tangent, and the curve's K otherwise.
            /// </summary>
            internal static double KValue(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.K;
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.K;
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.K;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// A tangent gives its grade and a circular entity the curve's GradeIn. Every other type
            /// gives "" (NaN in the double overload).
            /// </summary>
            internal static string Grade(ProfileEntity _ent, string _precision)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Tangent:
                        return ((ProfileTangent)_ent).Grade.ToString(_precision);
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeIn.ToString(_precision);
                    default:
                        return "";
                }
            }

            internal static double Grade(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Tangent:
                        return ((ProfileTangent)_ent).Grade;
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeIn;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// Incoming grade of a curve entity. Tangents give "" here and report their grade only
            /// through ID 13.
            /// </summary>
            internal static string GradeIn(ProfileEntity _ent, string _precision)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeIn.ToString(_precision);
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.GradeIn.ToString(_precision);
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.GradeIn.ToString(_precision);
                    default:
                        return "";
                }
            }

            /// <summary>
            /// NaN for a tangent.
            /// </summary>
            internal static double GradeIn(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeIn;
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.GradeIn;
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.GradeIn;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// Outgoing grade, for the same three curve types as GradeIn.
            /// </summary>
            internal static string GradeOut(ProfileEntity _ent, string _precision)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeOut.ToString(_precision);
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.GradeOut.ToString(_precision);
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.GradeOut.ToString(_precision);
                    default:
                        return "";
                }
            }

            internal static double GradeOut(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeOut;
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.GradeOut;
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.GradeOut;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// Reads the curve's GradeChange property instead of subtracting grades. The point
            /// report works out its delta grade by subtraction.
            /// </summary>
            internal static string DeltaGrade(ProfileEntity _ent, string _precision)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeChange.ToString(_precision);
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.GradeChange.ToString(_precision);
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.GradeChange.ToString(_precision);
                    default:
                        return "";
                }
            }

            /// <summary>
            /// Raw GradeChange for formulas, NaN for tangents.
            /// </summary>
            internal static double DeltaGrade(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.GradeChange;
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.GradeChange;
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.GradeChange;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// Station of the curve's high or low point, formatted through the alignment's station
            /// equations rather than _precision. Tangents give "".
            /// </summary>
            internal static string TopBottomPointStation(ProfileEntity _ent, string _precision, Alignment _al)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _al.GetStationStringWithEquations(_arc.HighLowPointStation);
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _al.GetStationStringWithEquations(_arParA.HighLowPointStation);
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _al.GetStationStringWithEquations(_parS.HighLowPointStation);
                    default:
                        return "";
                }
            }

            /// <summary>
            /// Raw HighLowPointStation without equation formatting.
            /// </summary>
            internal static double TopBottomPointStation(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.HighLowPointStation;
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.HighLowPointStation;
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.HighLowPointStation;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// Elevation at the same high or low point, formatted with _precision.
            /// </summary>
            internal static string TopBottomPointElevation(ProfileEntity _ent, string _precision)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.HighLowPointElevation.ToString(_precision);
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.HighLowPointElevation.ToString(_precision);
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.HighLowPointElevation.ToString(_precision);
                    default:
                        return "";
                }
            }

            /// <summary>
            /// NaN for tangents.
            /// </summary>
            internal static double TopBottomPointElevation(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        ProfileCircular _arc = (ProfileCircular)_ent;
                        return _arc.HighLowPointElevation;
                    case ProfileEntityType.ParabolaAsymmetric:
                        ProfileParabolaAsymmetric _arParA = (ProfileParabolaAsymmetric)_ent;
                        return _arParA.HighLowPointElevation;
                    case ProfileEntityType.ParabolaSymmetric:
                        ProfileParabolaSymmetric _parS = (ProfileParabolaSymmetric)_ent;
                        return _parS.HighLowPointElevation;
                    default:
                        return double.NaN;
                }
            }

            /// <summary>
            /// One text label per curve type; tangents and any other type give "".
            /// </summary>
            internal static string CurveType(ProfileEntity _ent)
            {
                switch (_ent.EntityType)
                {
                    case ProfileEntityType.Circular:
                        return "круговая";
                    case ProfileEntityType.ParabolaAsymmetric:
                        return "асимметричная парабола";
                    case ProfileEntityType.ParabolaSymmetric:
                        return "симметричная парабола";
                    default:
                        return "";
                }
            }

            /// <summary>
            /// PointLocation takes a station and an offset and fills the easting and then the
            /// northing by ref. Offset 0 places the point on the alignment itself. Any exception
            /// from the call is swallowed, and the cell is left empty.
            /// </summary>
            internal static string EastStartPoint(ProfileEntity _ent, string _precision, Alignment _al)
            {
                try
                {
                    // Both values start at 0 but are returned only after PointLocation has
                    // completed without throwing.
                    double _startNorts = 0;
                    double _startEast = 0;
                    _al.PointLocation(_ent.StartStation, 0, ref _startEast, ref _startNorts);

                    return _startEast.ToString(_precision); 
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Same lookup as the text overload; a failure gives NaN instead of "".
            /// </summary>
            internal static double EastStartPoint(ProfileEntity _ent, Alignment _al)
            {
                try
                {
                    double _startNorts = 0;
                    double _startEast = 0;
                    _al.PointLocation(_ent.StartStation, 0, ref _startEast, ref _startNorts);

                    return _startEast;
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Same start-station lookup as EastStartPoint, giving the northing instead.
            /// </summary>
            internal static string NorthStartPoint(ProfileEntity _ent, string _precision, Alignment _al)
            {
                try
                {
                    double _startNorts = 0;
                    double _startEast = 0;
                    _al.PointLocation(_ent.StartStation, 0, ref _startEast, ref _startNorts);

                    return _startNorts.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Northing at the start station, NaN on failure.
            /// </summary>
            internal static double NorthStartPoint(ProfileEntity _ent, Alignment _al)
            {
                try
                {
                    double _startNorts = 0;
                    double _startEast = 0;
                    _al.PointLocation(_ent.StartStation, 0, ref _startEast, ref _startNorts);

                    return _startNorts;
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Same lookup, taken at the entity's end station.
            /// </summary>
            internal static string EastEndPoint(ProfileEntity _ent, string _precision, Alignment _al)
            {
                try
                {
                    double _endNorts = 0;
                    double _endEast = 0;
                    _al.PointLocation(_ent.EndStation, 0, ref _endEast, ref _endNorts);
                    return _endEast.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Easting at the end station, NaN on failure.
            /// </summary>
            internal static double EastEndPoint(ProfileEntity _ent, Alignment _al)
            {
                try
                {
                    double _endNorts = 0;
                    double _endEast = 0;
                    _al.PointLocation(_ent.EndStation, 0, ref _endEast, ref _endNorts);
                    return _endEast;
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Northing at the entity's end station.
            /// </summary>
            internal static string NorthEndPoint(ProfileEntity _ent, string _precision, Alignment _al)
            {
                try
                {
                    double _endNorts = 0;
                    double _endEast = 0;
                    _al.PointLocation(_ent.EndStation, 0, ref _endEast, ref _endNorts);
                    return _endNorts.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Northing at the end station, NaN on failure.
            /// </summary>
            internal static double NorthEndPoint(ProfileEntity _ent, Alignment _al)
            {
                try
                {
                    double _endNorts = 0;
                    double _endEast = 0;
                    _al.PointLocation(_ent.EndStation, 0, ref _endEast, ref _endNorts);
                    return _endNorts;
                }
                catch
                {
                }
                return double.NaN;
            }
            #endregion
        }

        /// <summary>
        /// Reads values at one profile point, using its Station and Type. Values come from the
        /// profile _prf at that station, some of them through the ProfilePVI that
        /// GeneralAutoCADClass.GetPVI returns. Every lookup except PointType is wrapped in
        /// try/catch, so a failure gives "" or NaN instead of an exception.
        /// </summary>
        internal class ByPVIsClass
        {
            internal ByPVIsClass()
            {
            }

            #region Methods

            /// <summary>
            /// Maps a property ID to a point value. IDs 1 to 15 are built-in properties. Other IDs
            /// are looked up as formulas of the ByPVIs report type. _prepi defaults to null for the
            /// first point, and then the distance to the previous point gives "".
            /// </summary>
            internal static string GetData(Alignment _align, ProfilePropertyClass _prop, ProfilePointClass _pnt, string _precision, Profile _prf, Profile _prf2, ProfilePointClass _prepi = null)
            {
                // These IDs follow their own numbering, separate from the entity report, so the
                // same number means a different property in the two reports.
                switch (_prop.ID)
                {
                    // The Type text is also what the "твп" tests in the grade methods check.
                    case 1://point type
                        return PointType(_pnt);
                    case 2://Station
                        return PVIStation(_pnt, _align);
                    case 3://elevation
                        // Elevation is taken from _prf at the point's station.
                        return PVIElevation(_pnt, _precision, _prf);
                    case 4://grade
                        // IDs 4 to 7 split on the point's Type: ID 4 applies to points without
                        // "твп" in it, and IDs 5 to 7 only to points with it.
                        return Grade(_pnt, _precision, _prf);
                    case 5://grade in
                        return GradeIn(_pnt, _precision, _prf);
                    case 6://grade out
                        return GradeOut(_pnt, _precision, _prf);
                    case 7://delta grade
                        return DeltaGrade(_pnt, _precision, _prf);
                    case 8://radius
                        // IDs 8 to 11 depend on the curve type of the ProfilePVI found for the
                        // station, not on the point's Type.
                        return Radius(_pnt, _precision, _prf);
                    case 9://length
                        return CurveLength(_pnt, _precision, _prf);
                    case 10://length1
                        return LengthAsimmetric1(_pnt, _precision, _prf);
                    case 11://length2
                        return LengthAsimmetric2(_pnt, _precision, _prf);
                    case 12://difference elevation
                        // The only ID that reads the second profile.
                        return DeltaElevations(_pnt, _precision, _prf, _prf2);
                    case 13://Easting
                        // The text overloads of IDs 13 and 14 locate the point's own station on
                        // the alignment.
                        return PVIEast(_pnt, _precision, _align, _prf);
                    case 14://Northings
                        return PVINorth(_pnt, _precision, _align, _prf);
                    case 15://Pre distances
                        return DistToPre(_pnt, _precision, _prepi, _prf);
                    // The formula is looked up under the ByPVIs report type. All point context
                    // (_prf, _prf2, _prepi) is passed on, so a formula can use IDs 12 and 15.
                    default://produce by formula
                        FormulaClass formula = new FormulaClass();
                        formula = MainDialog.formulas.GetFormulaByID(_prop.ID, ProfileReportTypeEnum.ByPVIs);
                        return GetFormulaValue(_align, _prop, _pnt, _prf,_prf2,_prepi, formula.Items).ToString(_precision);
                }
            }

            /// <summary>
            /// Same three-pass evaluation as the entity version, with Property tokens resolved
            /// against this report's IDs 2 to 15. A Property token with ID 1 (the Type text) has no
            /// case and keeps whatever Value it had.
            /// </summary>
            internal static double GetFormulaValue(Alignment _align, ProfilePropertyClass _prop, ProfilePointClass _pnt, Profile _prf, Profile _prf2, ProfilePointClass _prepi, List<FormulaItemClass> _items)
            {
                List<FormulaItemClass> items1 = new List<FormulaItemClass>();
                foreach (FormulaItemClass item in _items)
                {
                    items1.Add(item.Clone());
                }

                //Value items
                for (int i = 0; i < items1.Count; i++)
                {
                    if (items1[i].ItemType == FormulaItemEnum.Property)
                    {
                        switch (items1[i].ItemID)
                        {
                            case 2://station
                                // Raw station, without equation formatting.
                                items1[i].Value = PVIStation(_pnt);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 3://elevation
                                // Profile elevation at the point's station, read from _prf.
                                items1[i].Value = PVIElevation(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 4://grade
                                // NaN for points whose Type contains "твп".
                                items1[i].Value = Grade(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 5://grade in
                                // NaN unless the Type contains "твп".
                                items1[i].Value = GradeIn(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 6://grade out
                                items1[i].Value = GradeOut(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 7://delta grade
                                items1[i].Value = DeltaGrade(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 8://radius
                                // NaN unless the PVI's curve is circular or a symmetric parabola.
                                items1[i].Value = Radius(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 9://length
                                items1[i].Value = CurveLength(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 10://length1
                                items1[i].Value = LengthAsimmetric1(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 11://length2
                                items1[i].Value = LengthAsimmetric2(_pnt,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 12://difference elevation
                                // Elevation of _prf2 minus elevation of _prf at the point's
                                // station.
                                items1[i].Value = DeltaElevations(_pnt,_prf,_prf2);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 13://Easting
                                items1[i].Value = PVIEast(_pnt, _align, _prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 14://Northings
                                // Northing at the station of the PVI that GetPVI returns.
                                items1[i].Value = PVINorth(_pnt, _align, _prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 15://Pre distances
                                // For a first point _prepi is null, so this gives NaN, and any
                                // formula that uses it also gives NaN.
                                items1[i].Value = DistToPre(_pnt, _prepi,_prf);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                        }
                    }

                    if (items1[i].ItemType == FormulaItemEnum.Function)
                    {
                        if (items1[i].SubItem1 != null)
                        {
                            // Recursive calls pass the same point, profiles and previous point, so
                            // nested arguments see the same context.
                            items1[i].SubItem1[0].Value = GetFormulaValue(_align, _prop, _pnt,_prf,_prf2,_prepi, items1[i].SubItem1);
                            items1[i].SubItem1[0].ItemType = FormulaItemEnum.Value;
                        }
                        if (items1[i].SubItem2 != null)
                        {
                            items1[i].SubItem2[0].Value = GetFormulaValue(_align, _prop, _pnt,_prf,_prf2,_prepi, items1[i].SubItem2);
                            items1[i].SubItem2[0].ItemType = FormulaItemEnum.Value;
                        }
                        switch (items1[i].ItemID)
                        {
                            case 0:// ABS
                                // Function IDs 0 to 3 and 5 to 11 are handled exactly as in the
                                // entity version.
                                items1[i].Value = Math.Abs(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 1:// SIN
                                items1[i].Value = Math.Sin(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 2:// COS
                                items1[i].Value = Math.Cos(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 3:// TAN
                                items1[i].Value = Math.Tan(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 5:// ASIN
                                items1[i].Value = Math.Asin(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 6:// ACOS
                                items1[i].Value = Math.Acos(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 7:// ATAN
                                items1[i].Value = Math.Atan(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 8:// MAX
                                // For example, MIN or MAX of NaN and 5 gives NaN, so a NaN
                                // property inside a function carries into the result.
                                items1[i].Value = Math.Max(items1[i].SubItem1[0].Value,items1[i].SubItem2[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 9:// MIN
                                items1[i].Value = Math.Min(items1[i].SubItem1[0].Value, items1[i].SubItem2[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 10:// POW
                                // For example, POW of 9 and 0.5 gives 3.
                                items1[i].Value = Math.Pow(items1[i].SubItem1[0].Value, items1[i].SubItem2[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                            case 11:// SQRT
                                items1[i].Value = Math.Sqrt(items1[i].SubItem1[0].Value);
                                items1[i].ItemType = FormulaItemEnum.Value;
                                break;
                        }
                    }   
                }

                // Multiplication and division are folded left to right, as in the entity version.
                // For example, [8, /, 2, *, 3] becomes [4, *, 3] and then [12].
                bool b_Solved = true;
                while (b_Solved)
                {
                    b_Solved = false;

                    // The bounds keep i - 1 and i + 1 inside the list. The scan stops after each
                    // fold, because the two removals shift the later indices.
                    for (int i = 1; i < items1.Count - 1 && !b_Solved; i++)
                    {
                        if (items1[i].ItemType == FormulaItemEnum.Operator)
                        {
                            switch (items1[i].ItemID)
                            {
                                case 3:// *
                                    items1[i - 1].Value = items1[i - 1].Value * items1[i + 1].Value;
                                    items1.RemoveAt(i + 1);
                                    items1.RemoveAt(i);
                                    b_Solved = true;
                                    break;
                                case 4:// /
                                    // A zero divisor gives Infinity or NaN under double arithmetic
                                    // rather than an exception.
                                    items1[i - 1].Value = items1[i - 1].Value / items1[i + 1].Value;
                                    items1.RemoveAt(i + 1);
                                    items1.RemoveAt(i);
                                    b_Solved = true;
                                    break;
                            }
                        }
                    }
                }

                // Sums left to right from the first item. For example, [12, -, 5, +, 1] gives 12 -
                // 5 + 1 = 8.
                double _result = 0;
                // At least one item is required; an empty formula throws here.
                _result = items1[0].Value;
                for (int i = 0; i < items1.Count; i++)
                {
                    if (items1[i].ItemType == FormulaItemEnum.Operator)
                    {
                        switch (items1[i].ItemID)
                        {
                            case 1:// +
                                _result += items1[i + 1].Value;
                                break;
                            case 2:// -
                                _result -= items1[i + 1].Value;
                                break;
                        }
                    }
                }
                return _result;
            }

            /// <summary>
            /// No try block here, so a null point throws to the caller.
            /// </summary>
            internal static string PointType(ProfilePointClass _point)
            {
                return _point.Type;
            }

            /// <summary>
            /// Formats the station through the alignment's station equations. _precision is not
            /// passed, so the alignment's own station format applies.
            /// </summary>
            internal static string PVIStation(ProfilePointClass _pnt, Alignment _align)
            {
                try
                {
                    return _align.GetStationStringWithEquations(_pnt.Station); 
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Reads Station directly; the catch matters only if the property getter throws.
            /// </summary>
            internal static double PVIStation(ProfilePointClass _pnt)
            {
                try
                {
                    return _pnt.Station;
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// The elevation comes from the profile at the point's station, not from a value stored
            /// on the point.
            /// </summary>
            internal static string PVIElevation(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    double _elv = _prf.ElevationAt(_pnt.Station);
                    return _elv.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// NaN if ElevationAt throws.
            /// </summary>
            internal static double PVIElevation(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    return _prf.ElevationAt(_pnt.Station);
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Grade is read only for points whose lowercased Type does not contain "твп". Those
            /// points get the profile's grade at their station, and the others get "" here.
            /// </summary>
            internal static string Grade(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    // A null Type makes ToLower throw, and the catch turns that into "".
                    if (!_pnt.Type.ToLower().Contains("твп"))
                    {
                        return _prf.GradeAt(_pnt.Station).ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Same Type rule as the text overload, with NaN for points the rule excludes.
            /// </summary>
            internal static double Grade(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    if (!_pnt.Type.ToLower().Contains("твп"))
                    {
                        return _prf.GradeAt(_pnt.Station);
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// The opposite of Grade: only points whose Type contains "твп" get a value, taken from
            /// the ProfilePVI that GetPVI returns for the station.
            /// </summary>
            internal static string GradeIn(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    if (_pnt.Type.ToLower().Contains("твп"))
                    {
                        ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                        double _grIn = _pvi.GradeIn;
                        return _grIn.ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// NaN for other points, or if GetPVI or the property read throws.
            /// </summary>
            internal static double GradeIn(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    if (_pnt.Type.ToLower().Contains("твп"))
                    {
                        ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                        return _pvi.GradeIn;
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Outgoing grade of the same ProfilePVI, under the same Type rule as GradeIn.
            /// </summary>
            internal static string GradeOut(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    if (_pnt.Type.ToLower().Contains("твп"))
                    {
                        ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                        double _grOut = _pvi.GradeOut;
                        return _grOut.ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// NaN unless the Type contains "твп" and the lookup succeeds.
            /// </summary>
            internal static double GradeOut(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    if (_pnt.Type.ToLower().Contains("твп"))
                    {
                        ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                        return _pvi.GradeOut;
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// GradeOut minus GradeIn of the PVI. For example, a grade in of 0.020 and a grade out
            /// of -0.015 give -0.035.
            /// </summary>
            internal static string DeltaGrade(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    if (_pnt.Type.ToLower().Contains("твп"))
                    {
                        double _deltaGrade = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf).GradeOut - GeneralAutoCADClass.GetPVI(_pnt.Station, _prf).GradeIn;
                        return _deltaGrade.ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Same subtraction order as the text overload.
            /// </summary>
            internal static double DeltaGrade(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    if (_pnt.Type.ToLower().Contains("твп"))
                    {
                        return GeneralAutoCADClass.GetPVI(_pnt.Station, _prf).GradeOut - GeneralAutoCADClass.GetPVI(_pnt.Station, _prf).GradeIn;
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// No Type test here: the PVI's PVIType decides. Only circular and symmetric parabolic
            /// curves give a radius, and every other type falls out of the switch to "".
            /// </summary>
            internal static string Radius(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    // The casts of VerticalCurve below rely on PVIType matching the curve's actual
                    // class; if a cast fails, the catch gives "".
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    switch (_pvi.PVIType)
                    {
                        case ProfileEntityType.Circular:
                            return ((ProfileCircular)_pvi.VerticalCurve).Radius.ToString(_precision);
                        case ProfileEntityType.ParabolaSymmetric:
                            return ((ProfileParabolaSymmetric)_pvi.VerticalCurve).Radius.ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// NaN for asymmetric parabolas and for PVIs without a circular or symmetric parabolic
            /// curve.
            /// </summary>
            internal static double Radius(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    switch (_pvi.PVIType)
                    {
                        case ProfileEntityType.Circular:
                            return ((ProfileCircular)_pvi.VerticalCurve).Radius;
                        case ProfileEntityType.ParabolaSymmetric:
                            return ((ProfileParabolaSymmetric)_pvi.VerticalCurve).Radius;
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Length of the vertical curve at the PVI, for all three curve types. Any other
            /// PVIType gives "".
            /// </summary>
            internal static string CurveLength(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    switch (_pvi.PVIType)
                    {
                        case ProfileEntityType.Circular:
                            return ((ProfileCircular)_pvi.VerticalCurve).Length.ToString(_precision);
                        case ProfileEntityType.ParabolaAsymmetric:
                            return ((ProfileParabolaAsymmetric)_pvi.VerticalCurve).Length.ToString(_precision);
                        case ProfileEntityType.ParabolaSymmetric:
                            return ((ProfileParabolaSymmetric)_pvi.VerticalCurve).Length.ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// NaN when the PVI's type is none of the three curve types.
            /// </summary>
            internal static double CurveLength(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    switch (_pvi.PVIType)
                    {
                        case ProfileEntityType.Circular:
                            return ((ProfileCircular)_pvi.VerticalCurve).Length;
                        case ProfileEntityType.ParabolaAsymmetric:
                            return ((ProfileParabolaAsymmetric)_pvi.VerticalCurve).Length;
                        case ProfileEntityType.ParabolaSymmetric:
                            return ((ProfileParabolaSymmetric)_pvi.VerticalCurve).Length;
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// First part length, for asymmetric parabolas only.
            /// </summary>
            internal static string LengthAsimmetric1(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    if (_pvi.PVIType == ProfileEntityType.ParabolaAsymmetric)
                    {
                        return ((ProfileParabolaAsymmetric)_pvi.VerticalCurve).AsymmetricLength1.ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// NaN for any other PVI type.
            /// </summary>
            internal static double LengthAsimmetric1(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    if (_pvi.PVIType == ProfileEntityType.ParabolaAsymmetric)
                    {
                        return ((ProfileParabolaAsymmetric)_pvi.VerticalCurve).AsymmetricLength1;
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Second part length, under the same asymmetric-only rule.
            /// </summary>
            internal static string LengthAsimmetric2(ProfilePointClass _pnt, string _precision, Profile _prf)
            {
                try
                {
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    if (_pvi.PVIType == ProfileEntityType.ParabolaAsymmetric)
                    {
                        return ((ProfileParabolaAsymmetric)_pvi.VerticalCurve).AsymmetricLength2.ToString(_precision);
                    }
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// NaN unless the PVI's curve is an asymmetric parabola.
            /// </summary>
            internal static double LengthAsimmetric2(ProfilePointClass _pnt, Profile _prf)
            {
                try
                {
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    if (_pvi.PVIType == ProfileEntityType.ParabolaAsymmetric)
                    {
                        return ((ProfileParabolaAsymmetric)_pvi.VerticalCurve).AsymmetricLength2;
                    }
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Signed difference, _prf2 minus _prf, at the same station. For example, 101.20 on
            /// _prf2 and 100.00 on _prf give 1.20. If either lookup throws, the cell is "".
            /// </summary>
            internal static string DeltaElevations(ProfilePointClass _pnt, string _precision, Profile _prf, Profile _prf2)
            {
                try
                {
                    double _elv = _prf.ElevationAt(_pnt.Station);
                    double _delta = _prf2.ElevationAt(_pnt.Station) - _elv;
                    return _delta.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Same subtraction order as the text overload; NaN on failure.
            /// </summary>
            internal static double DeltaElevations(ProfilePointClass _pnt, Profile _prf, Profile _prf2)
            {
                try
                {
                    // The _prf elevation is read first, so if that lookup throws, _prf2 is never
                    // read.
                    double _elv = _prf.ElevationAt(_pnt.Station);
                    return _prf2.ElevationAt(_pnt.Station) - _elv;
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// The point's station is placed on the alignment at offset 0 to get plan coordinates
            /// (the double overloads still take the station of the PVI nearest the point).
            /// </summary>
            internal static string PVIEast(ProfilePointClass _pnt, string _precision, Alignment _align ,Profile _prf)
            {
                try
                {
                    double _nort = 0;
                    double _east = 0;
                    // Offset 0 places the point on the alignment at the point's own station.
                    _align.PointLocation(_pnt.Station, 0, ref _east, ref _nort);
                    return _east.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Double overload: GetPVI runs first, so a failure there also gives NaN before the
            /// alignment is queried.
            /// </summary>
            internal static double PVIEast(ProfilePointClass _pnt, Alignment _align, Profile _prf)
            {
                try
                {
                    double _nort = 0;
                    double _east = 0;
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    _align.PointLocation(_pvi.Station, 0, ref _east, ref _nort);
                    return _east;
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Northing at the point's own station; offset 0 places it on the alignment.
            /// </summary>
            internal static string PVINorth(ProfilePointClass _pnt, string _precision, Alignment _align, Profile _prf)
            {
                try
                {
                    double _nort = 0;
                    double _east = 0;
                    _align.PointLocation(_pnt.Station, 0, ref _east, ref _nort);
                    return _nort.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// Northing at the GetPVI station, NaN on any failure.
            /// </summary>
            internal static double PVINorth(ProfilePointClass _pnt, Alignment _align, Profile _prf)
            {
                try
                {
                    double _nort = 0;
                    double _east = 0;
                    ProfilePVI _pvi = GeneralAutoCADClass.GetPVI(_pnt.Station, _prf);
                    _align.PointLocation(_pvi.Station, 0, ref _east, ref _nort);
                    return _nort;
                }
                catch
                {
                }
                return double.NaN;
            }

            /// <summary>
            /// Signed station distance from the previous point. For example, a point at 250.0 after
            /// one at 200.0 gives 50.0, and a previous point at a higher station gives a negative
            /// value.
            /// </summary>
            internal static string DistToPre(ProfilePointClass _pnt, string _precision, ProfilePointClass _prepnt ,Profile _prf)
            {
                try
                {
                    double _dist = _pnt.Station - _prepnt.Station;
                    return _dist.ToString(_precision);
                }
                catch
                {
                }
                return "";
            }

            /// <summary>
            /// A null _prepnt throws inside the try, and the result is NaN.
            /// </summary>
            internal static double DistToPre(ProfilePointClass _pnt, ProfilePointClass _prepnt, Profile _prf)
            {
                try
                {
                    return _pnt.Station - _prepnt.Station;
                }
                catch
                {
                }
                return double.NaN;
            }

            #endregion
        }
    }
}
