/*
 * Produces the cell values of alignment reports in three modes: one row per alignment sub-entity
 * (line, arc or spiral), one per station point along the alignment, and one per PI. The caller
 * picks the mode through the GetData overload it calls. The property descriptor's ID then selects
 * either a built-in value or, for any other ID, a user formula fetched from MainDialog.formulas
 * for that report type. Most built-in values come in pairs: a text overload that formats a double
 * with the caller's precision string or with the alignment's station formatting, and a double
 * overload used as an operand when formulas are evaluated. Each mode has its own evaluator, which
 * clones the formula items, turns property and function items into numbers, folds multiplication
 * and division left to right, then addition and subtraction. Apart from the shared formula list,
 * every method works only on its arguments and keeps nothing between calls.
 */
using System ;
using System.Collections.Generic ;
using System.Linq ;
using Autodesk.AutoCAD.DatabaseServices ;
using Autodesk.AutoCAD.ApplicationServices ;
using Autodesk.AutoCAD.Geometry ;

namespace QUATALIA.AlignmentData
{
    /// <summary>
    /// Outer holder for the three report modes. Its static GetData overloads forward to the nested
    /// classes, and the compiler picks one by argument types: a sub-entity, an AlignmentPointClass
    /// or an AlignmentPIClass. The instance fields below play no part in those static calls.
    /// </summary>
    class AlignmentDataClass
    {
        /// <summary>
        /// Each field starts with a fresh instance of its nested class, and the properties further
        /// down can replace it. The nested classes declare no fields, so an instance carries no
        /// data of its own.
        /// </summary>
        private ByElementsClass p_byelements = new ByElementsClass() ;
        private ByPointsClass p_bypoints = new ByPointsClass() ;
        private ByPIsClass p_bypis = new ByPIsClass() ;

        internal AlignmentDataClass()
        {

        }

        /// <summary>
        /// Element mode. _subent is one sub-entity of _align, and _prop.ID chooses the value. The
        /// arguments go unchanged to ByElementsClass.GetData.
        /// </summary>
        internal static string GetData( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPropertyClass _prop, Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
        {
            return ByElementsClass.GetData( _align, _prop, _subent, _precision ) ;
        }

        /// <summary>
        /// Point mode. On top of the main alignment it takes a second alignment for offsets, a
        /// profile for elevations and the previous point for spacing. _prepoint may be null for the
        /// first point of a run, which leaves the spacing cell blank.
        /// </summary>
        internal static string GetData( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPropertyClass _prop, AlignmentPointClass _point, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align2, Autodesk.Civil.DatabaseServices.Profile _prof, AlignmentPointClass _prepoint )
        {
            return ByPointsClass.GetData( _align, _prop, _point, _precision, _align2, _prof, _prepoint ) ;
        }

        /// <summary>
        /// PI mode. The arguments are reordered when forwarded, because ByPIsClass.GetData takes
        /// the PI first and the alignment fourth. _prepi may be null for the first PI, which blanks
        /// the distance to the previous PI.
        /// </summary>
        internal static string GetData( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPropertyClass _prop, AlignmentPIClass _pi, string _precision, AlignmentPIClass _prepi )
        {
            return ByPIsClass.GetData( _pi, _prop, _precision, _align, _prepi ) ;
        }




        /// <summary>
        /// Read-write access to the nested-class instances made at construction. Assigning one of
        /// these properties replaces only that instance, and the static GetData overloads do not
        /// use it.
        /// </summary>
        internal ByElementsClass ByElements { get { return p_byelements ; } set { p_byelements = value ; } }
        internal ByPointsClass ByPoints { get { return p_bypoints ; } set { p_bypoints = value ; } }
        internal ByPIsClass ByPIs { get { return p_bypis ; } set { p_bypis = value ; } }




        /// <summary>
        /// Values for a single alignment sub-entity. Each numeric property has a text overload,
        /// whose _precision is a .NET numeric format string for the report cell, and a double
        /// overload for formulas. Type-specific values test SubEntityType before casting to the
        /// arc, spiral or line subclass, so the cast is reached only for the matching type. A
        /// sub-entity of another type gives 0 (formatted in text) or an empty string, depending on
        /// the property.
        /// </summary>
        internal class ByElementsClass
        {
            internal ByElementsClass()
            {

            }

            /// <summary>
            /// IDs 5 to 41 map one to one onto the accessors below; every other ID, including 0 to
            /// 4, is taken as a user formula registered for the ByElements report type. IDs 5, 40
            /// and 41 return words, not numbers, and have no double overload, so the evaluator
            /// cannot resolve them as operands.
            /// </summary>
            internal static string GetData( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPropertyClass _prop, Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                switch( _prop.ID )
                {
                    // Type label only; the label text is fixed and does not depend on _precision.
                    case 5: return ElementType( _subent, _precision ) ;
                    // IDs 6 to 21 are lengths, radii, directions and angles; which element types
                    // give a real value is decided inside each accessor.
                    case 6: return Length( _subent, _precision ) ;
                    case 7: return ChordLength( _subent, _precision ) ;
                    case 8: return MidOrdinate( _subent, _precision ) ;
                    case 9: return ExternalSecant( _subent, _precision ) ;
                    case 10: return ExternalTangent( _subent, _precision ) ;
                    case 11: return ShortTangent( _subent, _precision ) ;
                    case 12: return LongTangent( _subent, _precision ) ;
                    case 13: return Radius( _subent, _precision ) ;
                    case 14: return RadiusIn( _subent, _precision ) ;
                    case 15: return RadiusOut( _subent, _precision ) ;
                    case 16: return Direction( _subent, _precision ) ;
                    case 17: return StartDirection( _subent, _precision ) ;
                    case 18: return EndDirection( _subent, _precision ) ;
                    case 19: return ChordDirection( _subent, _precision ) ;
                    case 20: return DeltaAngle( _subent, _precision ) ;
                    case 21: return IncludedAngle( _subent, _precision ) ;
                    // Station properties also take the alignment, because their text goes through
                    // the alignment's station formatting with station equations, not through
                    // _precision.
                    case 22: return StartingStation( _subent, _align, _precision ) ;
                    case 23: return EndingStation( _subent, _align, _precision ) ;
                    case 24: return PIStation( _subent, _align, _precision ) ;
                    // IDs 25 to 28 read start and end coordinates that every element type has; IDs
                    // 29 to 39 depend on the type.
                    case 25: return StartEasting( _subent, _precision ) ;
                    case 26: return StartNorthing( _subent, _precision ) ;
                    case 27: return EndEasting( _subent, _precision ) ;
                    case 28: return EndNorthing( _subent, _precision ) ;
                    case 29: return PIEasting( _subent, _precision ) ;
                    case 30: return PINorthing( _subent, _precision ) ;
                    case 31: return CenterEasting( _subent, _precision ) ;
                    case 32: return CenterNorthing( _subent, _precision ) ;
                    case 33: return RadialPointEasting( _subent, _precision ) ;
                    case 34: return RadialPointNorthing( _subent, _precision ) ;
                    case 35: return TotalX( _subent, _precision ) ;
                    case 36: return TotalY( _subent, _precision ) ;
                    case 37: return AValue( _subent, _precision ) ;
                    case 38: return PValue( _subent, _precision ) ;
                    case 39: return KValue( _subent, _precision ) ;
                    // These two take no _precision: they return fixed labels for spirals and an
                    // empty string for every other element type.
                    case 40: return SimpleCompound( _subent ) ;
                    case 41: return InOutClass( _subent ) ;
                    default:
                        // The FormulaClass built here is replaced at once by the registered
                        // formula. Its Items are evaluated for this sub-entity and the double
                        // result is formatted with _precision. A formula that divides by zero
                        // therefore shows the formatted infinity or NaN rather than throwing.
                        FormulaClass fc = new FormulaClass();
                        fc = MainDialog.formulas.GetFormulaByID(_prop.ID, AlignmentReportTypeEnum.ByElements) ;
                        return GetFormulaValue( _subent, _align, fc.Items ).ToString( _precision ) ;
                }
            }

            /// <summary>
            /// Evaluates a flat formula in which operands and operators alternate, and functions
            /// carry their arguments as nested item lists in SubItem1 and SubItem2. Three passes
            /// run over a working list: resolve properties and functions into Value items, fold *
            /// and / left to right, then fold + and - into a running total. Example: [2, *, 3, +,
            /// 4, /, 2] becomes [6, +, 4, /, 2], then [6, +, 2], and the total is 8.
            /// </summary>
            internal static double GetFormulaValue( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, Autodesk.Civil.DatabaseServices.Alignment _align, List<FormulaItemClass> _items )
            {
                // The passes below change Value and ItemType and remove entries. They work on the
                // items returned by Clone inside a new list, so the removals never shrink the
                // caller's _items, and the same formula can be evaluated again for the next
                // element.
                List<FormulaItemClass> items = new List<FormulaItemClass>();

                foreach( FormulaItemClass formitem in _items )
                {
                    items.Add( formitem.Clone() );
                }

                // вычисление функций и подставление вместо них значений
                for( int i = 0 ; i < items.Count ; i++ )
                {
                    // A Property item is a reference to an element property by ID. IDs with no case
                    // here keep the type they were cloned with, so they are never resolved to a
                    // value.
                    if( ( items[i].ItemType == FormulaItemEnum.Property ) ) // если тип значения не задан, значит это его нужно вычислить
                    {
                        // Property IDs are the same as in GetData, but only the numeric ones, 6 to
                        // 39, are resolved here. Each is read through its double overload for this
                        // sub-entity, and the item is retyped as Value so the folding passes treat
                        // it as an operand. An unresolved item still has its Value read by those
                        // passes, because they look only at operator items and take their
                        // neighbours' values whatever their type.
                        switch( items[i].ItemID )
                        {
                            case 6:
                                // Length exists for every element type, so this operand is a real
                                // value on lines, arcs and spirals alike.
                                items[i].Value = ByElementsClass.Length( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 7:
                                // Arc-only values such as chord length become 0 on lines and
                                // spirals, so a formula used on the wrong element type works with
                                // zero rather than failing.
                                items[i].Value = ByElementsClass.ChordLength( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 8:
                                items[i].Value = ByElementsClass.MidOrdinate( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 9:
                                items[i].Value = ByElementsClass.ExternalSecant( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 10:
                                items[i].Value = ByElementsClass.ExternalTangent( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 11:
                                // Short and long tangents are spiral-only and give 0 on lines and
                                // arcs.
                                items[i].Value = ByElementsClass.ShortTangent( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 12:
                                items[i].Value = ByElementsClass.LongTangent( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 13:
                                // Radius gives 0 off arcs. A formula that divides by it on a
                                // tangent then yields infinity under double rules.
                                items[i].Value = ByElementsClass.Radius( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 14:
                                // RadiusIn and RadiusOut are the spiral's end radii and give 0 for
                                // lines and arcs.
                                items[i].Value = ByElementsClass.RadiusIn( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 15:
                                items[i].Value = ByElementsClass.RadiusOut( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 16:
                                // Direction is line-only; on arcs and spirals this operand is 0.
                                items[i].Value = ByElementsClass.Direction( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 17:
                                // Start and end directions are read for arcs and spirals only; a
                                // line gives 0 here, not its own Direction.
                                items[i].Value = ByElementsClass.StartDirection( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 18:
                                items[i].Value = ByElementsClass.EndDirection( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 19:
                                items[i].Value = ByElementsClass.ChordDirection( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 20:
                                // Delta and included angle are 0 on lines; arcs and spirals supply
                                // their own values.
                                items[i].Value = ByElementsClass.DeltaAngle( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 21:
                                items[i].Value = ByElementsClass.IncludedAngle( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 22:
                                // Stations enter formulas as the raw doubles of the sub-entity,
                                // not as the equation-adjusted text shown in the table. A formula
                                // such as EndingStation - StartingStation therefore gives the
                                // plain difference.
                                items[i].Value = ByElementsClass.StartingStation( _subent, _align ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 23:
                                items[i].Value = ByElementsClass.EndingStation( _subent, _align ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 24:
                                // The PI station comes from PIStation for arcs and SPIStation for
                                // spirals; lines give 0.
                                items[i].Value = ByElementsClass.PIStation( _subent, _align ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 25:
                                // Start and end coordinates come from the sub-entity's StartPoint
                                // and EndPoint and apply to every element type.
                                items[i].Value = ByElementsClass.StartEasting( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 26:
                                items[i].Value = ByElementsClass.StartNorthing( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 27:
                                items[i].Value = ByElementsClass.EndEasting( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 28:
                                items[i].Value = ByElementsClass.EndNorthing( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 29:
                                items[i].Value = ByElementsClass.PIEasting( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 30:
                                items[i].Value = ByElementsClass.PINorthing( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 31:
                                // Center coordinates are arc-only. Radial point coordinates,
                                // TotalX, TotalY and the A, P and K values are spiral-only, and
                                // all of them are 0 otherwise.
                                items[i].Value = ByElementsClass.CenterEasting( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 32:
                                items[i].Value = ByElementsClass.CenterNorthing( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 33:
                                items[i].Value = ByElementsClass.RadialPointEasting( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 34:
                                items[i].Value = ByElementsClass.RadialPointNorthing( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 35:
                                items[i].Value = ByElementsClass.TotalX( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 36:
                                items[i].Value = ByElementsClass.TotalY( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 37:
                                items[i].Value = ByElementsClass.AValue( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 38:
                                items[i].Value = ByElementsClass.PValue( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 39:
                                items[i].Value = ByElementsClass.KValue( _subent ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                    // Checked after the property switch in the same iteration. An item just turned
                    // into a Value no longer matches, so each item is resolved at most once.
                    if( items[i].ItemType == FormulaItemEnum.Function )
                    {
                        // Each argument list is evaluated by a recursive call on the same
                        // sub-entity and alignment. The result is stored in the first item of that
                        // list, which the switch below reads as the argument, so arguments may
                        // themselves contain functions to any depth the formula has.
                        if( items[i].SubItem1 != null )
                        {
                            items[i].SubItem1[0].Value = GetFormulaValue( _subent, _align, items[i].SubItem1 ) ;
                            items[i].SubItem1[0].ItemType = FormulaItemEnum.Value ;
                        }
                        // Only max, min and pow read the second argument below; the null check
                        // lets one-argument functions leave it out.
                        if( items[i].SubItem2 != null )
                        {
                            items[i].SubItem2[0].Value = GetFormulaValue( _subent, _align, items[i].SubItem2 ) ;
                            items[i].SubItem2[0].ItemType = FormulaItemEnum.Value ;
                        }
                        // Function ID 4 has no case, nor does any unknown ID. Such an item stays
                        // typed Function, and its existing Value goes into the arithmetic. The
                        // trigonometric cases take and return radians, as Math does.
                        switch( items[i].ItemID )
                        {
                            case 0: //abs
                                // Absolute value of the evaluated first argument; for example
                                // abs(2 - 5) gives 3 once the inner list has folded to -3.
                                items[i].Value = Math.Abs( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 1: //sin
                                items[i].Value = Math.Sin( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 2: //cos
                                items[i].Value = Math.Cos( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 3: //tan
                                items[i].Value = Math.Tan( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 5: //asin
                                // Math.Asin and Math.Acos return NaN for arguments outside [-1, 1]
                                // instead of throwing. The NaN then spreads through every later
                                // step of the total.
                                items[i].Value = Math.Asin( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 6: //acos
                                items[i].Value = Math.Acos( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 7: //atan
                                items[i].Value = Math.Atan( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 8: //max
                                // Needs both argument lists. With SubItem2 null, reading
                                // SubItem2[0] throws NullReferenceException.
                                items[i].Value = Math.Max( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 9: //min
                                items[i].Value = Math.Min( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 10: //pow
                                // Example: pow(2, 10) gives 1024. A negative base with a
                                // fractional exponent gives NaN.
                                items[i].Value = Math.Pow( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 11: //sqrt
                                // A negative argument gives NaN rather than an exception.
                                items[i].Value = Math.Sqrt( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                }
                // умножение и деление
                var found = true ;
                // Multiplication and division fold before addition and subtraction, which gives
                // the usual precedence. Each pass stops at the first * or / it folds, through the
                // !found condition, and the while loop rescans from index 1. This is needed
                // because RemoveAt shifts every later item, so the loop index would no longer line
                // up.
                while( found )
                {
                    found = false ;
                    // Operators are sought only between two neighbours, from index 1 to Count-2,
                    // so an operator in the first or last position is never folded here. For a
                    // list of fewer than three items the body does not run and the while loop ends
                    // after one pass.
                    for( int i = 1 ; i < items.Count - 1 && !found ; i++ )
                    {
                        if( items[i].ItemType == FormulaItemEnum.Operator )
                        {
                            switch( items[i].ItemID )
                            {
                                case 3: // multiplication
                                    // The left operand keeps the product and becomes the merged
                                    // term. The right operand is removed first, so index i still
                                    // names the operator when it is removed in turn.
                                    items[i - 1].Value = items[i - 1].Value * items[i + 1].Value ;
                                    items.RemoveAt( i + 1 ) ;
                                    items.RemoveAt( i ) ;
                                    found = true ;
                                    break ;
                                case 4: // division
                                    // Double division does not throw: 5/0 gives infinity and 0/0
                                    // gives NaN. Chained terms fold left to right, so [6, /, 4, *,
                                    // 2] gives 1.5 and then 3, not 6/(4*2).
                                    items[i - 1].Value = items[i - 1].Value / items[i + 1].Value ;
                                    items.RemoveAt( i + 1 ) ;
                                    items.RemoveAt( i ) ;
                                    found = true ;
                                    break ;
                                default:
                                    break ;
                            }
                        }
                    }
                }
                // сложение и вычитание
                double total = 0 ;
                // After folding, the list alternates value, + or -, value, and the first item
                // seeds the total. An empty formula list makes items[0] throw
                // ArgumentOutOfRangeException.
                total = items[0].Value ;
                // Each + or - applies to the item right after it. An operator in the last position
                // would read past the end and throw ArgumentOutOfRangeException.
                for( int i = 0 ; i < items.Count ; i++ )
                {
                    if( items[i].ItemType == FormulaItemEnum.Operator )
                    {
                        switch( items[i].ItemID )
                        {
                            case 1: // plus
                                // Example: [6, +, 2, -, 3] gives 6 + 2 = 8, then 8 - 3 = 5.
                                total = total + items[i + 1].Value ;
                                break ;
                            case 2: // minus
                                total = total - items[i + 1].Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                }

                return total ;
            }

            /// <summary>
            /// Maps the sub-entity type to its report label. Any type other than line, arc and
            /// spiral gives an empty string.
            /// </summary>
            internal static string ElementType( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line:
                        str = "прямая" ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        str = "кривая" ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        str = "переходная" ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }

            /// <summary>
            /// Length applies to every sub-entity type. Example: a length of 123.4567 with the
            /// format "0.00" gives "123.46" under the current culture.
            /// </summary>
            internal static string Length( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                length = _subent.Length ;
                return length.ToString( _precision ) ;
            }
            /// <summary>
            /// Double twin of the text overload above, used by the formula evaluator; the same
            /// pairing holds for every property below that has two overloads.
            /// </summary>
            internal static double Length( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                return _subent.Length ;
            }

            /// <summary>
            /// Arc-only. For a line or spiral the text is 0 formatted with _precision, not a blank,
            /// so such cells show a zero.
            /// </summary>
            internal static string ChordLength( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.ChordLength ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double ChordLength( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.ChordLength ;
                }
                return length ;
            }

            /// <summary>
            /// Arc-only mid-ordinate. The type test comes first because the cast to the arc
            /// subclass is meant only for arc sub-entities.
            /// </summary>
            internal static string MidOrdinate( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.MidOrdinate ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double MidOrdinate( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.MidOrdinate ;
                }
                return length ;
            }

            /// <summary>
            /// Arc-only external secant; lines and spirals show a formatted zero.
            /// </summary>
            internal static string ExternalSecant( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.ExternalSecant ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double ExternalSecant( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.ExternalSecant ;
                }
                return length ;
            }

            /// <summary>
            /// Arc-only external tangent, same pattern: formatted zero for lines and spirals.
            /// </summary>
            internal static string ExternalTangent( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.ExternalTangent ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double ExternalTangent( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    length = subentarc.ExternalTangent ;
                }
                return length ;
            }

            /// <summary>
            /// Spiral-only short tangent; lines and arcs show a formatted zero.
            /// </summary>
            internal static string ShortTangent( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.ShortTangent ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double ShortTangent( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.ShortTangent ;
                }
                return length ;
            }

            /// <summary>
            /// Spiral-only long tangent; lines and arcs show a formatted zero.
            /// </summary>
            internal static string LongTangent( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.LongTangent ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double LongTangent( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.LongTangent ;
                }
                return length ;
            }


            /// <summary>
            /// Unlike the neighbouring arc-only values, a non-arc element gives an empty string
            /// rather than a formatted zero. Tangent rows therefore leave the radius cell blank,
            /// while the double overload still gives 0.
            /// </summary>
            internal static string Radius( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    str = subentarc.Radius.ToString( _precision ) ;
                }
                else
                {
                    str = "" ;
                }
                return str ;
            }
            /// <summary>
            /// Spiral radii are not read here; RadiusIn and RadiusOut below cover spirals.
            /// </summary>
            internal static double Radius( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                {
                    var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                    res = subentarc.Radius ;
                }
                else
                {
                    res = 0 ;
                }
                return res ;
            }

            /// <summary>
            /// Spiral-only radius at the spiral's start, read from RadiusIn; other types show a
            /// formatted zero.
            /// </summary>
            internal static string RadiusIn( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.RadiusIn ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double RadiusIn( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.RadiusIn ;
                }
                return length ;
            }

            /// <summary>
            /// Spiral-only radius at the spiral's end, read from RadiusOut; other types show a
            /// formatted zero.
            /// </summary>
            internal static string RadiusOut( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.RadiusOut ;
                }
                return length.ToString( _precision ) ;
            }
            internal static double RadiusOut( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var length = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral )
                {
                    var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                    length = subentspiral.RadiusOut ;
                }
                return length ;
            }



            /// <summary>
            /// Line-only. Arcs and spirals have start and end directions, read by the next methods,
            /// so this gives a formatted zero for them.
            /// </summary>
            internal static string Direction( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var dir = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    var subentline = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityLine)_subent ;
                    dir = subentline.Direction ;
                }
                return dir.ToString( _precision ) ;
            }
            internal static double Direction( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var dir = 0.0 ;
                if( _subent.SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    var subentline = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityLine)_subent ;
                    dir = subentline.Direction ;
                }
                return dir ;
            }

            /// <summary>
            /// Arcs and spirals are each read through their own subclass. A line falls to default
            /// and gives a formatted zero; its direction is reported by Direction instead.
            /// </summary>
            internal static string StartDirection( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var dir = 0.0;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent;
                        dir = subentarc.StartDirection;
                        break;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent;
                        dir = subentspiral.StartDirection;
                        break;
                    default:
                        break;
                }
                return dir.ToString( _precision ) ;
            }
            internal static double StartDirection( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var dir = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent;
                        dir = subentarc.StartDirection;
                        break;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent;
                        dir = subentspiral.StartDirection;
                        break;
                    default:
                        break;
                }
                return dir ;
            }

            /// <summary>
            /// Counterpart of StartDirection at the element's end: arcs and spirals only, zero for
            /// lines.
            /// </summary>
            internal static string EndDirection( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var dir = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        dir = subentarc.EndDirection ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        dir = subentspiral.EndDirection ;
                        break ;
                    default:
                        break ;
                }
                return dir.ToString( _precision ) ;
            }
            internal static double EndDirection( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var dir = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        dir = subentarc.EndDirection ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        dir = subentspiral.EndDirection ;
                        break ;
                    default:
                        break ;
                }
                return dir ;
            }

            /// <summary>
            /// Chord direction exists only on arcs; lines and spirals give a formatted zero.
            /// </summary>
            internal static string ChordDirection( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var dir = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        dir = subentarc.ChordDirection ;
                        break ;
                    default:
                        break ;
                }
                return dir.ToString( _precision ) ;
            }
            internal static double ChordDirection( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var dir = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        dir = subentarc.ChordDirection ;
                        break ;
                    default:
                        break ;
                }
                return dir ;
            }

            /// <summary>
            /// Arc and spiral deltas are read from their own subclasses; lines keep 0, formatted
            /// with _precision.
            /// </summary>
            internal static string DeltaAngle( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var angle = 0.0 ;
                if( _subent.SubEntityType != Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    switch( _subent.SubEntityType )
                    {
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                            var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                            angle = subentarc.Delta ;
                            break ;
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                            var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                            angle = subentspiral.Delta ;
                            break ;
                        default:
                            break ;
                    }
                }
                return angle.ToString( _precision ) ;
            }
            internal static double DeltaAngle( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var angle = 0.0 ;
                if( _subent.SubEntityType != Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    switch( _subent.SubEntityType )
                    {
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                            var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                            angle = subentarc.Delta ;
                            break ;
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                            var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                            angle = subentspiral.Delta ;
                            break ;
                        default:
                            break ;
                    }
                }
                return angle ;
            }

            /// <summary>
            /// The included angle is the arc's DeflectedAngle or the spiral's SPIAngle; lines show
            /// a formatted zero.
            /// </summary>
            internal static string IncludedAngle( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var angle = 0.0 ;
                if( _subent.SubEntityType != Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    switch( _subent.SubEntityType )
                    {
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                            var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                            angle = subentarc.DeflectedAngle ;
                            break ;
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                            var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                            angle = subentspiral.SPIAngle ;
                            break ;
                        default:
                            break ;
                    }
                }
                return angle.ToString( _precision ) ;
            }
            internal static double IncludedAngle( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var angle = 0.0 ;
                if( _subent.SubEntityType != Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    switch( _subent.SubEntityType )
                    {
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                            var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                            angle = subentarc.DeflectedAngle ;
                            break ;
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                            var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                            angle = subentspiral.SPIAngle ;
                            break ;
                        default:
                            break ;
                    }
                }
                return angle ;
            }

            /// <summary>
            /// Station text comes from the alignment's GetStationStringWithEquations, so any
            /// station equations on the alignment appear in the label.
            /// </summary>
            internal static string StartingStation( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, Autodesk.Civil.DatabaseServices.Alignment _alignment, string _precision )
            {
                var station = "" ;
                station = _alignment.GetStationStringWithEquations( _subent.StartStation ) ;
                return station ;
            }
            /// <summary>
            /// Raw StartStation of the sub-entity as a double, without station equations applied.
            /// </summary>
            internal static double StartingStation( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, Autodesk.Civil.DatabaseServices.Alignment _alignment )
            {
                var station = 0.0 ;
                station = _subent.StartStation ;
                return station ;
            }

            /// <summary>
            /// End station of the sub-entity, formatted by the alignment with station equations.
            /// </summary>
            internal static string EndingStation( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, Autodesk.Civil.DatabaseServices.Alignment _alignment, string _precision )
            {
                var station = "" ;
                station = _alignment.GetStationStringWithEquations( _subent.EndStation ) ;
                return station ;
            }
            /// <summary>
            /// Raw EndStation of the sub-entity for formulas.
            /// </summary>
            internal static double EndingStation( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, Autodesk.Civil.DatabaseServices.Alignment _alignment )
            {
                var station = 0.0 ;
                station = _subent.EndStation ;
                return station ;
            }

            /// <summary>
            /// Lines have no PI and give an empty string. Arcs use PIStation and spirals
            /// SPIStation, both passed through the alignment's station formatting.
            /// </summary>
            internal static string PIStation( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, Autodesk.Civil.DatabaseServices.Alignment _alignment, string _precision )
            {
                var station = "" ;
                if( _subent.SubEntityType != Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    switch( _subent.SubEntityType )
                    {
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                            var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                            station = _alignment.GetStationStringWithEquations( subentarc.PIStation ) ;
                            break ;
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                            var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                            station = _alignment.GetStationStringWithEquations( subentspiral.SPIStation ) ;
                            break ;
                        default:
                            break ;
                    }
                }
                return station.ToString() ;
            }
            /// <summary>
            /// Raw PI station for arcs and spirals; a line gives 0.
            /// </summary>
            internal static double PIStation( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, Autodesk.Civil.DatabaseServices.Alignment _alignment )
            {
                var station = 0.0 ;
                if( _subent.SubEntityType != Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line )
                {
                    switch( _subent.SubEntityType )
                    {
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                            var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                            station = subentarc.PIStation ;
                            break ;
                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                            var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                            station = subentspiral.SPIStation ;
                            break ;
                        default:
                            break ;
                    }
                }
                return station ;
            }

            /// <summary>
            /// Easting is the X of the sub-entity's start point, and northing below is its Y; both
            /// apply to any element type.
            /// </summary>
            internal static string StartEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var east = 0.0 ;
                east = _subent.StartPoint.X ;
                return east.ToString( _precision ) ;
            }
            internal static double StartEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                res = _subent.StartPoint.X ;
                return res ;
            }

            internal static string StartNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var north = 0.0 ;
                north = _subent.StartPoint.Y ;
                return north.ToString( _precision ) ;
            }
            internal static double StartNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                res = _subent.StartPoint.Y ;
                return res ;
            }

            /// <summary>
            /// X of the sub-entity's end point; EndNorthing below takes its Y.
            /// </summary>
            internal static string EndEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var res = 0.0 ;
                res = _subent.EndPoint.X ;
                return res.ToString( _precision ) ;
            }
            internal static double EndEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                res = _subent.EndPoint.X ;
                return res ;
            }

            internal static string EndNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var res = 0.0 ;
                res = _subent.EndPoint.Y ;
                return res.ToString( _precision ) ;
            }
            internal static double EndNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                res = _subent.EndPoint.Y ;
                return res ;
            }
            
            /// <summary>
            /// Arcs give the X of PIPoint and spirals the X of SPIPoint. Lines give an empty string
            /// here, while the double overload gives 0.
            /// </summary>
            internal static string PIEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        str = subentarc.PIPoint.X.ToString( _precision ) ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.SPIPoint.X.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double PIEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        res = subentarc.PIPoint.X ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.SPIPoint.X ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Y of the arc's PIPoint or the spiral's SPIPoint; blank for lines in text, 0 as a
            /// double.
            /// </summary>
            internal static string PINorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        str = subentarc.PIPoint.Y.ToString( _precision ) ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.SPIPoint.Y.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double PINorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        res = subentarc.PIPoint.Y ;
                        break ;
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.SPIPoint.Y ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Arc-only centre X; lines and spirals give an empty string, and the double overload
            /// gives 0.
            /// </summary>
            internal static string CenterEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        str = subentarc.CenterPoint.X.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double CenterEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        res = subentarc.CenterPoint.X ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Arc-only centre Y, with the same blank-or-zero rule as the easting.
            /// </summary>
            internal static string CenterNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        str = subentarc.CenterPoint.Y.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double CenterNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                        var subentarc = (Autodesk.Civil.DatabaseServices.AlignmentSubEntityArc)_subent ;
                        res = subentarc.CenterPoint.Y ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Spiral-only radial point X; other types give an empty string, or 0 as a double.
            /// </summary>
            internal static string RadialPointEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.RadialPoint.X.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double RadialPointEasting( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.RadialPoint.X ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Spiral-only radial point Y, blank or 0 for other types.
            /// </summary>
            internal static string RadialPointNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.RadialPoint.Y.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double RadialPointNorthing( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.RadialPoint.Y ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }            

            /// <summary>
            /// Spiral-only TotalX value; blank in text and 0 as a double for lines and arcs.
            /// </summary>
            internal static string TotalX( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.TotalX.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double TotalX( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.TotalX ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Spiral-only TotalY value, with the same blank-or-zero rule.
            /// </summary>
            internal static string TotalY( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.TotalY.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double TotalY( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.TotalY ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Spiral-only A value; blank or 0 for other element types.
            /// </summary>
            internal static string AValue( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.A.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double AValue( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.A ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Spiral-only P value; blank or 0 for other element types.
            /// </summary>
            internal static string PValue( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.P.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double PValue( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.P ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// Spiral-only K value; blank or 0 for other element types.
            /// </summary>
            internal static string KValue( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent, string _precision )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        str = subentspiral.K.ToString( _precision ) ;
                        break ;
                    default:
                        break ;
                }
                return str ;
            }
            internal static double KValue( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var res = 0.0 ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        res = subentspiral.K ;
                        break ;
                    default:
                        break ;
                }
                return res ;
            }

            /// <summary>
            /// For a spiral, Compound true gives "составная" and false gives "простая"; any other
            /// element gives an empty string. Comparing with sign, which stays true, has the same
            /// outcome as testing Compound directly.
            /// </summary>
            internal static string SimpleCompound( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var str = "" ;
                var sign = true ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        if( subentspiral.Compound == sign )
                        {
                            str = "составная" ;
                        }
                        else
                        {
                            str = "простая" ;
                        }
                        break ;
                    default:
                        break ;
                }
                return str ;
            }

            /// <summary>
            /// For a spiral, InCurve gives "входящая" and OutCurve gives "исходящая". Any other
            /// curve type, and any non-spiral element, gives an empty string.
            /// </summary>
            internal static string InOutClass( Autodesk.Civil.DatabaseServices.AlignmentSubEntity _subent )
            {
                var str = "" ;
                switch( _subent.SubEntityType )
                {
                    case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Spiral:
                        var subentspiral = (Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral)_subent ;
                        switch( subentspiral.CurveType )
                        {
                            case Autodesk.Civil.DatabaseServices.SpiralCurveType.InCurve:
                                str = "входящая" ;
                                break ;
                            case Autodesk.Civil.DatabaseServices.SpiralCurveType.OutCurve:
                                str = "исходящая" ;
                                break ;
                            default:
                                break ;
                        }
                        break ;
                    default:
                        break ;
                }
                return str ;
            }

        }




        /// <summary>
        /// Values at a station point along the alignment. Each AlignmentPointClass supplies a
        /// station and a Type label, and coordinates come from placing that station on the
        /// alignment at zero offset. Some values need extra inputs: a profile for elevation, a
        /// second alignment for offset, and the previous point for spacing. The text overloads that
        /// wrap Civil calls in try/catch leave the cell blank on any exception.
        /// </summary>
        internal class ByPointsClass
        {
            internal ByPointsClass()
            {

            }

            /// <summary>
            /// IDs 6 to 13 are built in; any other ID is a formula registered for the ByPoints
            /// report type. _prestation defaults to null, so the first point of a run can be passed
            /// without a predecessor.
            /// </summary>
            internal static string GetData( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPropertyClass _prop, AlignmentPointClass _station, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align2, Autodesk.Civil.DatabaseServices.Profile _prof, AlignmentPointClass _prestation = null )
            {
                switch( _prop.ID )
                {
                    case 6: return PointType( _align, _station ) ;
                    case 7: return Station( _align, _station, _precision ) ;
                    case 8: return ProfileElevation( _station, _precision, _prof ) ;
                    case 9: return Easting( _align, _station, _precision ) ;
                    case 10: return Northing( _align, _station, _precision ) ;
                    case 11: return DistToPrevStation( _station, _prestation, _precision ) ;
                    case 12: return DistToAlignment( _station, _align, _align2, _precision ) ;
                    case 13: return Radius( _station, _align, _precision ) ;
                    default:
                        FormulaClass fc = new FormulaClass();
                        fc = MainDialog.formulas.GetFormulaByID(_prop.ID, AlignmentReportTypeEnum.ByPoints) ;
                        // The formula gets the same inputs as the built-in values, so its operands
                        // see the same profile, second alignment and previous point.
                        return GetFormulaValue( _station, _prestation, _align, _align2, _prof, fc.Items ).ToString( _precision ) ;
                }
            }

            /// <summary>
            /// Same three-pass scheme as the element evaluator: resolve properties and functions,
            /// fold * and /, then fold + and -. Only property IDs 7 to 13 resolve here. ID 6, the
            /// point type, is text and stays unresolved.
            /// </summary>
            internal static double GetFormulaValue( AlignmentPointClass _station, AlignmentPointClass _stationpre, Autodesk.Civil.DatabaseServices.Alignment _align, Autodesk.Civil.DatabaseServices.Alignment _align2, Autodesk.Civil.DatabaseServices.Profile _prof, List<FormulaItemClass> _items )
            {
                List<FormulaItemClass> items = new List<FormulaItemClass>();

                foreach( FormulaItemClass formitem in _items )
                {
                    items.Add( formitem.Clone() );
                }

                // вычисление функций и подставление вместо них значений
                for( int i = 0 ; i < items.Count ; i++ )
                {
                    if( ( items[i].ItemType == FormulaItemEnum.Property ) ) // если тип значения не задан, значит это его нужно вычислить
                    {
                        switch( items[i].ItemID )
                        {
                            // The station enters as the raw double, not as the formatted station
                            // text.
                            case 7:
                                items[i].Value = ByPointsClass.Station( _align, _station ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 8:
                                // This overload has no try/catch, so any exception from
                                // ElevationAt leaves the evaluator and reaches GetData's caller,
                                // whereas the text overload blanks the cell.
                                items[i].Value = ByPointsClass.ProfileElevation( _station, _prof ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 9:
                                items[i].Value = ByPointsClass.Easting( _align, _station ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 10:
                                items[i].Value = ByPointsClass.Northing( _align, _station ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 11:
                                // A null previous point gives 0, so on the first point a formula
                                // sees zero spacing.
                                items[i].Value = ByPointsClass.DistToPrevStation( _station, _stationpre ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 12:
                                // Failures inside DistToAlignment give 0, which a formula cannot
                                // tell apart from a point lying exactly on the second alignment.
                                items[i].Value = ByPointsClass.DistToAlignment( _station, _align, _align2 ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 13:
                                // Gives 0 when the radius formats as infinity or when the call
                                // throws.
                                items[i].Value = ByPointsClass.Radius( _station, _align ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                    if( items[i].ItemType == FormulaItemEnum.Function )
                    {
                        // Arguments are evaluated recursively at the same station, with the same
                        // profile, alignments and previous point.
                        if( items[i].SubItem1 != null )
                        {
                            items[i].SubItem1[0].Value = GetFormulaValue( _station, _stationpre, _align, _align2, _prof, items[i].SubItem1 ) ;
                            items[i].SubItem1[0].ItemType = FormulaItemEnum.Value ;
                        }
                        if( items[i].SubItem2 != null )
                        {
                            items[i].SubItem2[0].Value = GetFormulaValue( _station, _stationpre, _align, _align2, _prof, items[i].SubItem2 ) ;
                            items[i].SubItem2[0].ItemType = FormulaItemEnum.Value ;
                        }
                        // Same function IDs as the element evaluator; ID 4 and unknown IDs leave
                        // the item typed Function.
                        switch( items[i].ItemID )
                        {
                            case 0: //abs
                                items[i].Value = Math.Abs( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 1: //sin
                                items[i].Value = Math.Sin( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 2: //cos
                                items[i].Value = Math.Cos( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 3: //tan
                                items[i].Value = Math.Tan( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 5: //asin
                                items[i].Value = Math.Asin( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 6: //acos
                                items[i].Value = Math.Acos( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 7: //atan
                                items[i].Value = Math.Atan( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 8: //max
                                items[i].Value = Math.Max( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 9: //min
                                items[i].Value = Math.Min( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 10: //pow
                                items[i].Value = Math.Pow( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 11: //sqrt
                                items[i].Value = Math.Sqrt( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                }
                // умножение и деление
                var found = true ;
                // Folding restarts from index 1 after each merge, since RemoveAt shifts the items
                // that follow.
                while( found )
                {
                    found = false ;
                    for( int i = 1 ; i < items.Count - 1 && !found ; i++ )
                    {
                        if( items[i].ItemType == FormulaItemEnum.Operator )
                        {
                            switch( items[i].ItemID )
                            {
                                case 3: // multiplication
                                    items[i - 1].Value = items[i - 1].Value * items[i + 1].Value ;
                                    items.RemoveAt( i + 1 ) ;
                                    items.RemoveAt( i ) ;
                                    found = true ;
                                    break ;
                                case 4: // division
                                    // Double division: for example, spacing divided by a radius of
                                    // 0 from a tangent gives infinity, not an exception.
                                    items[i - 1].Value = items[i - 1].Value / items[i + 1].Value ;
                                    items.RemoveAt( i + 1 ) ;
                                    items.RemoveAt( i ) ;
                                    found = true ;
                                    break ;
                                default:
                                    break ;
                            }
                        }
                    }
                }
                // сложение и вычитание
                double total = 0 ;
                // The first remaining item seeds the sum; an empty formula list throws
                // ArgumentOutOfRangeException here.
                total = items[0].Value ;
                for( int i = 0 ; i < items.Count ; i++ )
                {
                    if( items[i].ItemType == FormulaItemEnum.Operator )
                    {
                        switch( items[i].ItemID )
                        {
                            case 1: // plus
                                // Each plus or minus takes the value just after it; [50, -, 20, +,
                                // 5] gives 35.
                                total = total + items[i + 1].Value ;
                                break ;
                            case 2: // minus
                                total = total - items[i + 1].Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                }

                return total ;
            }



            /// <summary>
            /// The label is taken straight from the point's Type.
            /// </summary>
            internal static string PointType( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPointClass _station )
            {
                return _station.Type ;
            }
            /// <summary>
            /// Label through the alignment's station formatting, which applies its station
            /// equations to the raw station.
            /// </summary>
            internal static string Station( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPointClass _station, string _precision )
            {
                return _align.GetStationStringWithEquations( _station.Station ) ;
            }
            /// <summary>
            /// Raw station double, the value that every other per-point lookup in this class uses.
            /// </summary>
            internal static double Station( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPointClass _station )
            {
                return _station.Station ;
            }

            internal static string ProfileElevation( AlignmentPointClass _station, string _precision, Autodesk.Civil.DatabaseServices.Profile _prof )
            {
                var alignel = "" ;
                // The profile is sampled at the point's raw station. A station outside the
                // profile's range gives an empty cell.
                try
                {
                    alignel = _prof.ElevationAt( _station.Station ).ToString( _precision ) ;
                }
                catch
                { }
                return alignel ;
            }
            /// <summary>
            /// Elevation of the profile at the raw station, used by formulas.
            /// </summary>
            internal static double ProfileElevation( AlignmentPointClass _station, Autodesk.Civil.DatabaseServices.Profile _prof )
            {
                var alignel = 0.0 ;
                alignel = _prof.ElevationAt( _station.Station ) ;
                return alignel ;
            }

            /// <summary>
            /// PointLocation fills X and Y at the station with zero offset, that is on the
            /// alignment itself. Only X is kept here; Northing keeps Y.
            /// </summary>
            internal static string Easting( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPointClass _station, string _precision )
            {
                var alignX = 0.0 ;
                var alignY = 0.0 ;
                _align.PointLocation( _station.Station, 0.0, ref alignX, ref alignY ) ;
                return alignX.ToString( _precision ) ;
            }
            internal static double Easting( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPointClass _station )
            {
                var alignX = 0.0 ;
                var alignY = 0.0 ;
                _align.PointLocation( _station.Station, 0.0, ref alignX, ref alignY ) ;
                return alignX ;
            }

            /// <summary>
            /// Repeats the same PointLocation call as Easting and keeps Y, so a row showing both
            /// columns locates the point twice.
            /// </summary>
            internal static string Northing( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPointClass _station, string _precision )
            {
                var alignX = 0.0 ;
                var alignY = 0.0 ;
                _align.PointLocation( _station.Station, 0.0, ref alignX, ref alignY ) ;
                return alignY.ToString( _precision ) ;
            }
            internal static double Northing( Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPointClass _station )
            {
                var alignX = 0.0 ;
                var alignY = 0.0 ;
                _align.PointLocation( _station.Station, 0.0, ref alignX, ref alignY ) ;
                return alignY ;
            }

            /// <summary>
            /// Difference of raw stations, not of coordinates, so it measures along the alignment.
            /// Example: a point at 150.0 after one at 100.0 gives 50 formatted with _precision.
            /// Points passed in decreasing station order give negative values, and a null previous
            /// point gives an empty cell.
            /// </summary>
            internal static string DistToPrevStation( AlignmentPointClass _station, AlignmentPointClass _prestation, string _precision )
            {
                var len = 0.0 ;
                if( _prestation == null )
                {
                    return "";
                }
                len = _station.Station - _prestation.Station ;
                return len.ToString( _precision ) ;
            }
            /// <summary>
            /// Same station difference as a double; the first point, with no predecessor, gives 0.
            /// </summary>
            internal static double DistToPrevStation( AlignmentPointClass _station, AlignmentPointClass _prestation )
            {
                if( _prestation == null )
                {
                    return 0 ;
                }
                return _station.Station - _prestation.Station ;
            }

            /// <summary>
            /// Places the point on the first alignment at zero offset, then asks the second
            /// alignment for the station and offset of those coordinates. Only the offset from that
            /// ref pair is reported, formatted with _precision. Any exception from either call
            /// leaves the cell blank.
            /// </summary>
            internal static string DistToAlignment( AlignmentPointClass _station, Autodesk.Civil.DatabaseServices.Alignment _align, Autodesk.Civil.DatabaseServices.Alignment _align2, string _precision )
            {
                var offset = "" ;
                var alignX = 0.0 ;
                var alignY = 0.0 ;
                var align2ST = 0.0 ;
                var align2OFF = 0.0 ;
                try
                {
                    _align.PointLocation( _station.Station, 0.0, ref alignX, ref alignY ) ;
                    _align2.StationOffset( alignX, alignY, ref align2ST, ref align2OFF ) ;
                    offset = align2OFF.ToString( _precision ) ;
                }
                catch
                { }

                return offset ;
            }
            /// <summary>
            /// Same projection as the text overload; any exception leaves the result at 0.
            /// </summary>
            internal static double DistToAlignment( AlignmentPointClass _station, Autodesk.Civil.DatabaseServices.Alignment _align, Autodesk.Civil.DatabaseServices.Alignment _align2 )
            {
                var offset = 0.0 ;
                var alignX = 0.0 ;
                var alignY = 0.0 ;
                var align2ST = 0.0 ;
                var align2OFF = 0.0 ;
                try
                {
                    _align.PointLocation( _station.Station, 0.0, ref alignX, ref alignY ) ;
                    _align2.StationOffset( alignX, alignY, ref align2ST, ref align2OFF ) ;
                    offset = align2OFF ;
                }
                catch
                { }
                return offset ;
            }

            /// <summary>
            /// Instantaneous radius of the alignment at the station. A radius whose formatted text
            /// equals "infinity", ignoring case, is blanked, and any exception also leaves the cell
            /// blank.
            /// </summary>
            internal static string Radius( AlignmentPointClass _station, Autodesk.Civil.DatabaseServices.Alignment _align, string _precision )
            {
                var rad = "" ;
                try
                {
                    rad = _align.GetInstantaneousRadius( _station.Station ).ToString( _precision ) ;
                    if( rad.ToLower() == "infinity" )
                    {
                        rad = "" ;
                    }
                }
                catch
                { }
                return rad ;
            }
            /// <summary>
            /// Returns the radius when its default text form is not "infinity" ignoring case, and 0
            /// otherwise or on any exception.
            /// </summary>
            internal static double Radius( AlignmentPointClass _station, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var rad = 0.0 ;
                try
                {
                    rad = _align.GetInstantaneousRadius( _station.Station ) ;
                    if( rad.ToString().ToLower() != "infinity" )
                    {
                        rad = _align.GetInstantaneousRadius( _station.Station ) ;
                        return rad ;
                    }
                }
                catch
                { }
                return 0 ;
            }
        }
        


        /// <summary>
        /// Values for a PI of the alignment. AlignmentPIClass gives the PI type (AlignmentStartEnd,
        /// Lines or Curve), its number and station, and for curves the arc, optional spirals and
        /// the T1, T2, B and D values. Text overloads return an empty string where a value does not
        /// apply, and double overloads mostly return NaN there. A formula that uses such a value
        /// therefore yields NaN rather than a misleading zero.
        /// </summary>
        internal class ByPIsClass
        {
            internal ByPIsClass()
            {

            }

            /// <summary>
            /// IDs 0 to 21 are built in; other IDs are formulas registered for the ByPIs report
            /// type. IDs 0 and 5 return text that does not depend on _precision. _prepi defaults to
            /// null for the first PI.
            /// </summary>
            internal static string GetData( AlignmentPIClass _pi, AlignmentPropertyClass _prop, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align, AlignmentPIClass _prepi = null )
            {
                switch( _prop.ID )
                {
                    case 0: return PINumber( _pi ) ;
                    case 1: return PIStation( _pi, _precision, _align ) ;
                    case 2: return PIEasting( _pi, _precision, _align ) ;
                    case 3: return PINorthing( _pi, _precision, _align ) ;
                    case 4: return Delta( _pi, _precision ) ;
                    case 5: return Side( _pi ) ;
                    case 6: return Radius( _pi, _precision ) ;
                    case 7: return ArcLength( _pi, _precision ) ;
                    case 8: return T1( _pi, _precision ) ;
                    case 9: return T2( _pi, _precision ) ;
                    case 10: return Spiral1Length( _pi, _precision ) ;
                    case 11: return Spiral2Length( _pi, _precision ) ;
                    case 12: return Biss( _pi, _precision ) ;
                    case 13: return Domer( _pi, _precision ) ;
                    case 14: return ArcStartStation( _pi, _precision, _align ) ;
                    case 15: return ArcEndStation( _pi, _precision, _align ) ;
                    case 16: return Spiral1StartStation( _pi, _precision, _align ) ;
                    case 17: return Spiral1EndStation( _pi, _precision, _align ) ;
                    case 18: return Spiral2StartStation( _pi, _precision, _align ) ;
                    case 19: return Spiral2EndStation( _pi, _precision, _align ) ;
                    case 20: return DistToPrePI( _pi, _precision, _prepi ) ;
                    case 21: return LenPIs( _pi, _precision,_align ) ;
                    default:
                        FormulaClass fc = new FormulaClass();
                        fc = MainDialog.formulas.GetFormulaByID(_prop.ID, AlignmentReportTypeEnum.ByPIs) ;
                        // The previous PI is passed into the formula so DistToPrePI can serve as
                        // an operand.
                        return GetFormulaValue( _pi, _align, fc.Items, _prepi ).ToString( _precision ) ;
                }
            }

            /// <summary>
            /// Same scheme as the other evaluators. Property 5, the side label, has no numeric form
            /// and stays unresolved. Property 4 is the signed total deflection in radians, and
            /// property 20 is NaN when there is no previous PI.
            /// </summary>
            internal static double GetFormulaValue( AlignmentPIClass _pi, Autodesk.Civil.DatabaseServices.Alignment _align, List<FormulaItemClass> _items, AlignmentPIClass _prepi )
            {
                List<FormulaItemClass> items = new List<FormulaItemClass>();

                foreach( FormulaItemClass formitem in _items )
                {
                    items.Add( formitem.Clone() );
                }

                // вычисление функций и подставление вместо них значений
                for( int i = 0 ; i < items.Count ; i++ )
                {
                    if( ( items[i].ItemType == FormulaItemEnum.Property ) ) // если тип значения не задан, значит это его нужно вычислить
                    {
                        switch( items[i].ItemID )
                        {
                            case 0:
                                items[i].Value = ByPIsClass.PINumber( _pi, true ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 1:
                                items[i].Value = ByPIsClass.PIStation( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 2:
                                items[i].Value = ByPIsClass.PIEasting( _pi, _align ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 3:
                                items[i].Value = ByPIsClass.PINorthing( _pi, _align ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 4:
                                // false keeps the sign of the deflection; for two lines a right
                                // turn enters as a negative angle.
                                items[i].Value = ByPIsClass.Delta( _pi, false ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 6:
                                // Curve-only values from here down to 15 are NaN on other PI
                                // types, so any arithmetic that uses them on a line-to-line PI
                                // ends as NaN.
                                items[i].Value = ByPIsClass.Radius( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 7:
                                items[i].Value = ByPIsClass.ArcLength( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 8:
                                items[i].Value = ByPIsClass.T1( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 9:
                                items[i].Value = ByPIsClass.T2( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 10:
                                items[i].Value = ByPIsClass.Spiral1Length( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 11:
                                items[i].Value = ByPIsClass.Spiral2Length( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 12:
                                items[i].Value = ByPIsClass.Biss( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 13:
                                items[i].Value = ByPIsClass.Domer( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 14:
                                items[i].Value = ByPIsClass.ArcStartStation( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 15:
                                items[i].Value = ByPIsClass.ArcEndStation( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 16:
                                // Spiral stations depend on the spiral being present, not on the
                                // PI type, and give NaN when it is absent.
                                items[i].Value = ByPIsClass.Spiral1StartStation( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 17:
                                items[i].Value = ByPIsClass.Spiral1EndStation( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 18:
                                items[i].Value = ByPIsClass.Spiral2StartStation( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 19:
                                items[i].Value = ByPIsClass.Spiral2EndStation( _pi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 20:
                                // NaN when there is no previous PI.
                                items[i].Value = ByPIsClass.DistToPrePI( _pi, _prepi ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 21:
                                // Uses the double LenPIs, which picks the PI's arc by a
                                // station-range test; see its comment.
                                items[i].Value = ByPIsClass.LenPIs( _pi, _align ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                    if( items[i].ItemType == FormulaItemEnum.Function )
                    {
                        if( items[i].SubItem1 != null )
                        {
                            // Arguments are evaluated recursively for the same PI and previous PI.
                            items[i].SubItem1[0].Value = GetFormulaValue( _pi, _align, items[i].SubItem1, _prepi ) ;
                            items[i].SubItem1[0].ItemType = FormulaItemEnum.Value ;
                        }
                        if( items[i].SubItem2 != null )
                        {
                            items[i].SubItem2[0].Value = GetFormulaValue( _pi, _align, items[i].SubItem2, _prepi ) ;
                            items[i].SubItem2[0].ItemType = FormulaItemEnum.Value ;
                        }
                        // Same function IDs as the other evaluators; ID 4 and unknown IDs are left
                        // typed Function.
                        switch( items[i].ItemID )
                        {
                            case 0: //abs
                                items[i].Value = Math.Abs( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 1: //sin
                                items[i].Value = Math.Sin( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 2: //cos
                                items[i].Value = Math.Cos( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 3: //tan
                                items[i].Value = Math.Tan( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 5: //asin
                                items[i].Value = Math.Asin( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 6: //acos
                                items[i].Value = Math.Acos( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 7: //atan
                                items[i].Value = Math.Atan( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 8: //max
                                items[i].Value = Math.Max( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 9: //min
                                items[i].Value = Math.Min( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 10: //pow
                                items[i].Value = Math.Pow( items[i].SubItem1[0].Value, items[i].SubItem2[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            case 11: //sqrt
                                items[i].Value = Math.Sqrt( items[i].SubItem1[0].Value ) ;
                                items[i].ItemType = FormulaItemEnum.Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                }
                // умножение и деление
                var found = true ;
                // Left-to-right folding of * and /, restarting from index 1 after each merge
                // because the list shrinks by two.
                while( found )
                {
                    found = false ;
                    for( int i = 1 ; i < items.Count - 1 && !found ; i++ )
                    {
                        if( items[i].ItemType == FormulaItemEnum.Operator )
                        {
                            switch( items[i].ItemID )
                            {
                                case 3: // multiplication
                                    items[i - 1].Value = items[i - 1].Value * items[i + 1].Value ;
                                    items.RemoveAt( i + 1 ) ;
                                    items.RemoveAt( i ) ;
                                    found = true ;
                                    break ;
                                case 4: // division
                                    // A NaN operand, such as the radius of a non-curve PI, makes
                                    // the product or quotient NaN as well.
                                    items[i - 1].Value = items[i - 1].Value / items[i + 1].Value ;
                                    items.RemoveAt( i + 1 ) ;
                                    items.RemoveAt( i ) ;
                                    found = true ;
                                    break ;
                                default:
                                    break ;
                            }
                        }
                    }
                }
                // сложение и вычитание
                double total = 0 ;
                // The first remaining item seeds the total; an empty formula list throws
                // ArgumentOutOfRangeException.
                total = items[0].Value ;
                for( int i = 0 ; i < items.Count ; i++ )
                {
                    if( items[i].ItemType == FormulaItemEnum.Operator )
                    {
                        switch( items[i].ItemID )
                        {
                            case 1: // plus
                                // Example: [220, +, 30.5, -, 50] gives 250.5, then 200.5.
                                total = total + items[i + 1].Value ;
                                break ;
                            case 2: // minus
                                total = total - items[i + 1].Value ;
                                break ;
                            default:
                                break ;
                        }
                    }
                }

                return total ;
            }

            /// <summary>
            /// The PI number as text with default formatting; no precision format applies.
            /// </summary>
            internal static string PINumber( AlignmentPIClass _pi )
            {
                return _pi.Number.ToString() ;
            }
            /// <summary>
            /// Numeric PI number for formulas.
            /// </summary>
            internal static double PINumber( AlignmentPIClass _pi, bool _isdouble )
            {
                return _pi.Number ;
            }

            /// <summary>
            /// PI station formatted by the alignment with its station equations.
            /// </summary>
            internal static string PIStation( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                return _align.GetStationStringWithEquations( _pi.Station ) ;
            }
            /// <summary>
            /// Raw PI station as a double.
            /// </summary>
            internal static double PIStation( AlignmentPIClass _pi )
            {
                return _pi.Station ;
            }

            /// <summary>
            /// A curve's PI lies T1 from the start of the curve along its start direction; the
            /// other PIs lie on the alignment at their station.
            /// </summary>
            internal static string PIEasting( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                return PIPoint( _pi, _align ).X.ToString( _precision ) ;
            }
            internal static double PIEasting( AlignmentPIClass _pi, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                return PIPoint( _pi, _align ).X ;
            }

            /// <summary>
            /// Northing uses the same PIPoint as easting, so both coordinates of a curve PI come
            /// from one start point and one direction.
            /// </summary>
            internal static string PINorthing( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                return PIPoint( _pi, _align ).Y.ToString( _precision ) ;
            }
            internal static double PINorthing( AlignmentPIClass _pi, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                return PIPoint( _pi, _align ).Y ;
            }

            /// <summary>
            /// For a curve, the start is the first spiral's start when there is a first spiral,
            /// otherwise the arc's start, and the direction comes from that same element. The PI is
            /// then T1 along that direction, with the direction treated as radians from the X axis.
            /// Example: start (100, 200), direction π/2 and T1 = 50 give (100 + 50·cos(π/2), 200 +
            /// 50·sin(π/2)) ≈ (100, 250).
            /// </summary>
            static Point2d PIPoint( AlignmentPIClass _pi, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var x = 0.0 ;
                var y = 0.0 ;
                if( _pi.PIType != AlignmentPIEnum.Curve )
                {
                    // Start/end PIs and line-to-line PIs lie on the alignment itself, so placing
                    // the station at zero offset gives their point.
                    _align.PointLocation( _pi.Station, 0.0, ref x, ref y ) ;
                    return new Point2d( x, y ) ;
                }
                var start = _pi.Spiral1 != null ? _pi.Spiral1.StartPoint : _pi.Arc.StartPoint ;
                var dir = _pi.Spiral1 != null ? _pi.Spiral1.StartDirection : _pi.Arc.StartDirection ;
                return new Point2d( start.X + _pi.T1 * Math.Cos( dir ), start.Y + _pi.T1 * Math.Sin( dir ) ) ;
            }

            /// <summary>
            /// Total deflection is the arc delta plus the deltas of any spirals present, converted
            /// from radians to degrees, minutes and seconds. Worked example: 0.5 rad = 28.6479°,
            /// giving 28°, floor(60*0.6479) = 38', and 3600*(0.6479-0.6333) ≈ 52.5''. Seconds use
            /// the format "0" followed by _precision. The angle is rounded to _precision first and
            /// its magnitude split, with the sign in front, so 45° never shows as 44° 59' 60'' and
            /// -28.65° gives -28° 39'. The _abs flag drops the sign.
            /// </summary>
            internal static string Delta( AlignmentPIClass _pi, string _precision, bool _abs = false )
            {
                double delta = 0 ;
                int degree = 0 ;
                int minute = 0 ;
                double second = 0 ;
                switch( _pi.PIType )
                {
                    // Start and end PIs have no deflection and give an empty cell.
                    case AlignmentPIEnum.AlignmentStartEnd:
                        return "" ;
                    case AlignmentPIEnum.Curve:
                        delta = _pi.Arc.Delta ;
                        if( _pi.Spiral1 != null )
                        {
                            delta = delta + _pi.Spiral1.Delta ;
                        }
                        if( _pi.Spiral2 != null )
                        {
                            delta = delta + _pi.Spiral2.Delta ;
                        }
                        // The deflection becomes arc-seconds (degrees × 3600). It is formatted
                        // with _precision and parsed back, which rounds it before the split.
                        // ToString and double.Parse both use the current culture, so the decimal
                        // separator round-trips.
                        delta = double.Parse( ( delta * 180 / Math.PI * 3600 ).ToString( _precision ) ) ;
                        // The split works on the magnitude in arc-seconds. Example: 58411.08 gives
                        // 16 degrees (57600), floor(58411.08 / 60) = 973 minus 960 = 13 minutes,
                        // and 58411.08 − 57600 − 780 = 31.08 seconds.
                        degree = Convert.ToInt32( Math.Floor( Math.Abs( delta ) / 3600 ) ) ;
                        minute = Convert.ToInt32( Math.Floor( Math.Abs( delta ) / 60 ) ) - 60 * degree ;
                        second = Math.Abs( delta ) - 3600 * degree - 60 * minute ;
                        // With _abs the sign is dropped; degree, minute and second are already
                        // non-negative, so the Math.Abs calls leave them as they are.
                        if( _abs )
                        {
                            return ( Math.Abs(degree) + "° " + Math.Abs(minute).ToString("00") + "' " + Math.Abs(second).ToString("0"+_precision) + "''" ) ;
                        }
                        // Minutes are padded to two digits, so 5 minutes shows as 05, and the sign
                        // is taken from the rounded total, not from the degree part.
                        return ( ( delta < 0 ? "-" : "" ) + degree + "° " + minute.ToString( "00" ) + "' " + second.ToString( "0" + _precision ) + "''" ) ;
                    case AlignmentPIEnum.Lines:
                        // Between two tangents with no curve, the deflection is the difference in
                        // direction, brought into (-180°, 180°]: directions run counter-clockwise,
                        // so a left turn is positive and a right turn negative.
                        delta = ( _pi.Line2.Direction - _pi.Line1.Direction ) * 180 / Math.PI ;
                        // Example: Line1 at 0 rad and Line2 at 6.0 rad give 343.775°;
                        // ceil((343.775 − 180) / 360) = 1, so delta = −16.225°, shown as -16° 13'
                        // 31'' at whole-second precision.
                        delta = delta - 360 * Math.Ceiling( ( delta - 180 ) / 360 ) ;
                        // Here delta is already in degrees, so only × 3600 is needed before
                        // rounding, whereas the curve branch starts from radians.
                        delta = double.Parse( ( delta * 3600 ).ToString( _precision ) ) ;
                        degree = Convert.ToInt32( Math.Floor( Math.Abs( delta ) / 3600 ) ) ;
                        minute = Convert.ToInt32( Math.Floor( Math.Abs( delta ) / 60 ) ) - 60 * degree ;
                        second = Math.Abs( delta ) - 3600 * degree - 60 * minute ;
                        if( _abs )
                        {
                            return ( Math.Abs(degree) + "° " + Math.Abs(minute).ToString("00") + "' " + Math.Abs(second).ToString("0"+_precision) + "''" ) ;
                        }
                        return ( ( delta < 0 ? "-" : "" ) + degree + "° " + minute.ToString( "00" ) + "' " + second.ToString( "0" + _precision ) + "''" ) ;
                    default:
                        // Any other PI type gives an empty cell.
                        return "" ;
                }
            }
            /// <summary>
            /// The same deflection as the table's, in radians: NaN for the start and end PIs, the
            /// wrapped change of direction for two lines.
            /// </summary>
            internal static double Delta( AlignmentPIClass _pi, bool _abs = false )
            {
                var delta = 0.0 ;
                if( _pi.PIType == AlignmentPIEnum.AlignmentStartEnd )
                {
                    return double.NaN ;
                }
                if( _pi.PIType == AlignmentPIEnum.Lines )
                {
                    delta = _pi.Line2.Direction - _pi.Line1.Direction ;
                    // Example: directions 0 then 6.0 rad give 6.0 − 2π·ceil((6.0 − π) / 2π) = 6.0
                    // − 6.2832 = −0.2832 rad; with _abs the result is 0.2832.
                    delta = delta - 2 * Math.PI * Math.Ceiling( ( delta - Math.PI ) / ( 2 * Math.PI ) ) ;
                    return _abs ? Math.Abs( delta ) : delta ;
                }
                // Any type other than start/end and lines is treated as a curve and reads _pi.Arc.
                // Spiral deltas are added only when those spirals are present.
                delta = _pi.Arc.Delta ;
                if( _pi.Spiral1 != null )
                {
                    delta = delta + _pi.Spiral1.Delta ;
                }
                if( _pi.Spiral2 != null )
                {
                    delta = delta + _pi.Spiral2.Delta ;
                }
                if( _abs )
                {
                    return Math.Abs( delta ) ;
                }
                return delta ;
            }

            /// <summary>
            /// A curve turns right ("право") when its arc is clockwise. For two lines the direction
            /// change, brought into (-180°, 180°], picks the side: directions run counter-clockwise,
            /// so a negative change turns right, and zero counts as "право".
            /// </summary>
            internal static string Side( AlignmentPIClass _pi )
            {
                double delta = 0 ;
                switch( _pi.PIType )
                {
                    case AlignmentPIEnum.Curve:
                        delta = _pi.Arc.Delta ;
                        if( _pi.Spiral1 != null )
                        {
                            delta = delta + _pi.Spiral1.Delta ;
                        }
                        if( _pi.Spiral2 != null )
                        {
                            delta = delta + _pi.Spiral2.Delta ;
                        }
                        if( _pi.Arc.Clockwise )
                        {
                            return "право" ;
                        }
                        return "лево" ;
                    case AlignmentPIEnum.Lines:
                        delta = _pi.Line2.Direction - _pi.Line1.Direction ;
                        delta = delta - 2 * Math.PI * Math.Ceiling( ( delta - Math.PI ) / ( 2 * Math.PI ) ) ;
                        // Example: directions 0 then 6.0 rad wrap to −0.2832, which is ≤ 0, so
                        // "право"; directions 0 then 0.3 give 0.3 and "лево".
                        if( delta <= 0 )
                        {
                            return "право" ;
                        }
                        return "лево" ;
                    // Start and end PIs give an empty string.
                    default:
                        return "" ;
                }
            }

            /// <summary>
            /// Curve PIs only. The arc's radius is reported, not the spirals' radii.
            /// </summary>
            internal static string Radius( AlignmentPIClass _pi, string _precision )
            {
                var radius = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    radius = _pi.Arc.Radius.ToString( _precision ) ;
                }
                return radius ;
            }
            /// <summary>
            /// NaN for any PI that is not a curve.
            /// </summary>
            internal static double Radius( AlignmentPIClass _pi )
            {
                var radius = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    radius = _pi.Arc.Radius ;
                }
                return radius ;
            }

            /// <summary>
            /// Length of the arc alone, without the spirals on either side; blank for non-curve
            /// PIs.
            /// </summary>
            internal static string ArcLength( AlignmentPIClass _pi, string _precision )
            {
                var length = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    length = _pi.Arc.Length.ToString( _precision ) ;
                }
                return length ;
            }
            /// <summary>
            /// Arc length as a double, NaN for non-curve PIs.
            /// </summary>
            internal static double ArcLength( AlignmentPIClass _pi )
            {
                var length = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    length = _pi.Arc.Length ;
                }
                return length ;
            }

            /// <summary>
            /// T1 is stored on the PI and reported only for curves. It is also the distance PIPoint
            /// steps from the curve start to place the PI.
            /// </summary>
            internal static string T1( AlignmentPIClass _pi, string _precision )
            {
                var tan = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    tan = _pi.T1.ToString( _precision ) ;
                }
                return tan ;
            }
            internal static double T1( AlignmentPIClass _pi )
            {
                var tan = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    tan = _pi.T1 ;
                }
                return tan ;
            }

            /// <summary>
            /// T2 as stored on the PI, reported only for curves.
            /// </summary>
            internal static string T2( AlignmentPIClass _pi, string _precision )
            {
                var tan = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    tan = _pi.T2.ToString( _precision ) ;
                }
                return tan ;
            }
            internal static double T2( AlignmentPIClass _pi )
            {
                var tan = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    tan = _pi.T2 ;
                }
                return tan ;
            }

            /// <summary>
            /// Tested by the presence of Spiral1, not by the PI type, so only PIs that carry a
            /// first spiral show a value.
            /// </summary>
            internal static string Spiral1Length( AlignmentPIClass _pi, string _precision )
            {
                var length = "" ;
                if( _pi.Spiral1 != null )
                {
                    length = _pi.Spiral1.Length.ToString( _precision ) ;
                }
                return length ;
            }
            internal static double Spiral1Length( AlignmentPIClass _pi )
            {
                var length = double.NaN ;
                if( _pi.Spiral1 != null )
                {
                    length = _pi.Spiral1.Length ;
                }
                return length ;
            }

            /// <summary>
            /// Same rule for the second spiral: blank, or NaN as a double, when Spiral2 is absent.
            /// </summary>
            internal static string Spiral2Length( AlignmentPIClass _pi, string _precision )
            {
                var length = "" ;
                if( _pi.Spiral2 != null )
                {
                    length = _pi.Spiral2.Length.ToString( _precision ) ;
                }
                return length ;
            }
            internal static double Spiral2Length( AlignmentPIClass _pi )
            {
                var length = double.NaN ;
                if( _pi.Spiral2 != null )
                {
                    length = _pi.Spiral2.Length ;
                }
                return length ;
            }

            /// <summary>
            /// Reports the PI's B value for curves; blank in text and NaN as a double otherwise.
            /// </summary>
            internal static string Biss( AlignmentPIClass _pi, string _precision )
            {
                var value = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    value = _pi.B.ToString( _precision ) ;
                }
                return value ;
            }
            internal static double Biss( AlignmentPIClass _pi )
            {
                var value = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    value = _pi.B ;
                }
                return value ;
            }

            /// <summary>
            /// Reports the PI's D value for curves; blank or NaN otherwise.
            /// </summary>
            internal static string Domer( AlignmentPIClass _pi, string _precision )
            {
                var value = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    value = _pi.D.ToString( _precision ) ;
                }
                return value ;
            }
            internal static double Domer( AlignmentPIClass _pi )
            {
                var value = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    value = _pi.D ;
                }
                return value ;
            }

            /// <summary>
            /// Arc start station through the alignment's station formatting; blank for non-curves,
            /// and NaN in the double overload.
            /// </summary>
            internal static string ArcStartStation( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var station = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    station = _align.GetStationStringWithEquations( _pi.Arc.StartStation ) ;
                }
                return station ;
            }
            internal static double ArcStartStation( AlignmentPIClass _pi )
            {
                var station = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    station = _pi.Arc.StartStation ;
                }
                return station ;
            }

            /// <summary>
            /// Arc end station, formatted by the alignment; blank or NaN for non-curves.
            /// </summary>
            internal static string ArcEndStation( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var station = "" ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    station = _align.GetStationStringWithEquations( _pi.Arc.EndStation ) ;
                }
                return station ;
            }
            internal static double ArcEndStation( AlignmentPIClass _pi )
            {
                var station = double.NaN ;
                if( _pi.PIType == AlignmentPIEnum.Curve )
                {
                    station = _pi.Arc.EndStation ;
                }
                return station ;
            }

            /// <summary>
            /// First spiral's start station, present only when Spiral1 exists.
            /// </summary>
            internal static string Spiral1StartStation( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var station = "" ;
                if( _pi.Spiral1 != null )
                {
                    station = _align.GetStationStringWithEquations( _pi.Spiral1.StartStation ) ;
                }
                return station ;
            }
            internal static double Spiral1StartStation( AlignmentPIClass _pi )
            {
                var station = double.NaN ;
                if( _pi.Spiral1 != null )
                {
                    station = _pi.Spiral1.StartStation ;
                }
                return station ;
            }

            /// <summary>
            /// First spiral's end station, blank or NaN without Spiral1.
            /// </summary>
            internal static string Spiral1EndStation( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var station = "" ;
                if( _pi.Spiral1 != null )
                {
                    station = _align.GetStationStringWithEquations( _pi.Spiral1.EndStation ) ;
                }
                return station ;
            }
            internal static double Spiral1EndStation( AlignmentPIClass _pi )
            {
                var station = double.NaN ;
                if( _pi.Spiral1 != null )
                {
                    station =  _pi.Spiral1.EndStation ;
                }
                return station ;
            }

            /// <summary>
            /// Second spiral's start station, present only when Spiral2 exists.
            /// </summary>
            internal static string Spiral2StartStation( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var station = "" ;
                if( _pi.Spiral2 != null )
                {
                    station = _align.GetStationStringWithEquations( _pi.Spiral2.StartStation ) ;
                }
                return station ;
            }
            internal static double Spiral2StartStation( AlignmentPIClass _pi )
            {
                var station = double.NaN ;
                if( _pi.Spiral2 != null )
                {
                    station = _pi.Spiral2.StartStation ;
                }
                return station ;
            }

            /// <summary>
            /// Second spiral's end station, blank or NaN without Spiral2.
            /// </summary>
            internal static string Spiral2EndStation( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var station = "" ;
                if( _pi.Spiral2 != null )
                {
                    station = _align.GetStationStringWithEquations( _pi.Spiral2.EndStation ) ;
                }
                return station ;
            }
            internal static double Spiral2EndStation( AlignmentPIClass _pi )
            {
                var station = double.NaN ;
                if( _pi.Spiral2 != null )
                {
                    station = _pi.Spiral2.EndStation ;
                }
                return station ;
            }

            /// <summary>
            /// Station difference from the previous PI, not a straight-line distance. Example:
            /// 520.0 − 300.0 gives 220 formatted with _precision. The first PI, with no
            /// predecessor, gives a blank cell.
            /// </summary>
            internal static string DistToPrePI( AlignmentPIClass _pi, string _precision, AlignmentPIClass _pipre )
            {
                if( _pipre != null )
                {
                    return ( _pi.Station - _pipre.Station ).ToString( _precision ) ;
                }
                return "" ;
            }
            /// <summary>
            /// Same station difference as a double; NaN without a previous PI.
            /// </summary>
            internal static double DistToPrePI( AlignmentPIClass _pi, AlignmentPIClass _pipre )
            {
                if( _pipre != null )
                {
                    return ( _pi.Station - _pipre.Station ) ;
                }
                return double.NaN ;
            }

            /// <summary>
            /// Sums the lengths of the tangents just before the PI's arc. All sub-entities are
            /// gathered and sorted by start station, then the scan walks backward from that arc.
            /// It stops at the previous arc, and spirals are skipped without adding length. A total
            /// of zero, or a PI that is not a curve, gives a blank cell.
            /// </summary>
            internal static string LenPIs( AlignmentPIClass _pi, string _precision, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var total = 0.0 ;
                if( _pi.PIType != AlignmentPIEnum.Curve )
                {
                    return "" ;
                }
                // Sub-entities from every entity go into one list. Sorting by StartStation puts
                // them in station order, so stepping backward from the arc walks toward the
                // alignment start.
                var subents = new List<Autodesk.Civil.DatabaseServices.AlignmentSubEntity>();
                foreach( Autodesk.Civil.DatabaseServices.AlignmentEntity entity in _align.Entities )
                {
                    for( int i = 0 ; i < entity.SubEntityCount ; i++ )
                    {
                        subents.Add( entity[i] );
                    }
                }
                subents.Sort( ( a, b ) => a.StartStation.CompareTo( b.StartStation ) ) ;
                for( int i = 0 ; i < subents.Count ; i++ )
                {
                    if( subents[i].SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                    {
                        // The PI's own arc is found by exact equality of start stations.
                        if( subents[i].StartStation == _pi.Arc.StartStation )
                        {
                            if( i > 0 )
                            {
                                for( int j = i - 1 ; j >= 0 ; j-- )
                                {
                                    switch( subents[j].SubEntityType )
                                    {
                                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line:
                                            total += subents[j].Length ;
                                            break ;
                                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                                            if( total > 0 )
                                            {
                                                return total.ToString( _precision ) ;
                                            }
                                            // An earlier arc reached with only spirals, or
                                            // nothing, in between gives a blank cell.
                                            return "" ;
                                        default: break ;
                                    }
                                }
                            }
                        }
                    }
                }
                // Reached when the walk ran back to the first sub-entity without meeting another
                // arc, or when no arc matched; a zero total stays blank.
                if( total > 0 )
                {
                    return total.ToString( _precision ) ;
                }
                return "" ;
            }
            /// <summary>
            /// Double form used by formulas. An arc sub-entity matches when Arc.StartStation + T1
            /// lies within its start and end stations, inclusive. It then walks backward adding
            /// line lengths, skipping spirals, and stopping at the next arc. A zero total gives
            /// NaN.
            /// </summary>
            internal static double LenPIs( AlignmentPIClass _pi, Autodesk.Civil.DatabaseServices.Alignment _align )
            {
                var total = 0.0 ;
                var subents = new List<Autodesk.Civil.DatabaseServices.AlignmentSubEntity>();
                foreach( Autodesk.Civil.DatabaseServices.AlignmentEntity entity in _align.Entities )
                {
                    for( int i = 0 ; i < entity.SubEntityCount ; i++ )
                    {
                        subents.Add( entity[i] );
                    }
                }
                subents.Sort( ( a, b ) => a.StartStation.CompareTo( b.StartStation ) ) ;
                for( int i = 0 ; i < subents.Count ; i++ )
                {
                    if( subents[i].SubEntityType == Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc )
                    {
                        // Example: an arc start of 200 and T1 of 30 give 230, which must lie
                        // between the sub-entity's StartStation and EndStation for the walk to
                        // begin.
                        if( subents[i].StartStation <= _pi.Arc.StartStation + _pi.T1 && _pi.Arc.StartStation + _pi.T1 <= subents[i].EndStation )
                        {
                            if( i > 0 )
                            {
                                for( int j = i - 1 ; j > 0 ; j-- )
                                {
                                    switch( subents[j].SubEntityType )
                                    {
                                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Line:
                                            total += subents[j].Length ;
                                            break ;
                                        case Autodesk.Civil.DatabaseServices.AlignmentSubEntityType.Arc:
                                            if( total > 0 )
                                            {
                                                return total ;
                                            }
                                            // A preceding arc with no line length between gives
                                            // NaN.
                                            return double.NaN ;
                                        default: break ;
                                    }
                                }
                            }
                        }
                    }
                }
                if( total > 0 )
                {
                    return total ;
                }
                // NaN when no arc matched or no line length was found.
                return double.NaN ;
            }

        }

    }
}
