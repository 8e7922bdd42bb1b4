/*
 * Builds a catalogue of thirty numbered corridor quantities, read at a given station from an
 * alignment, a profile or a corridor baseline, and evaluates user formulas built from them.
 * CorridorStationsClass fills its Items list with one subclass instance per ID, and GetProperty
 * finds an entry by case-insensitive name or by ID, falling back to the formulas in
 * MainDialog.formulas.Corridors.ByStations. GetValue resolves a name, casts the entry back to its
 * subclass by ID, calls SetSelectedData with the precision and then Value, and returns text; an ID
 * outside 1 to 30 is treated as a formula and sent to GetFormulaValue. GetFormulaValue turns
 * property items into numbers through the ValueD methods, evaluates function items recursively,
 * and then applies multiplication and division before addition and subtraction. Each subclass
 * keeps the precision as a format string in its own Precision field, so SetSelectedData has to run
 * before Value on the same object.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA.CorridorData
{
    /// <summary>
    /// Base record for one reportable quantity: an ID, a display name, a subassembly element, a
    /// code type and two flags. The catalogue stores subclass instances typed as this class, and
    /// GetValue relies on the ID to cast each one back to the subclass that knows how to compute
    /// it.
    /// </summary>
    internal class CorridorPropertyClass
    {
        /// <summary>
        /// Built-in quantities use IDs 1 to 30, and formula wrappers take FormulaClass.ID. Both
        /// lookups search the built-ins first, so a formula whose ID or name equals a built-in one
        /// is never returned by GetProperty.
        /// </summary>
        private int p_id;
        private string p_name;
        /// <summary>
        /// The subclasses shown here always pass SubassemblyElementEnum.None for this field through
        /// their base constructor call.
        /// </summary>
        private SubassemblyElementEnum p_element;
        private CodeTypeEnum p_codetype;

        /// <summary>
        /// Leaves ID at 0 and Name null, with only the two flags set; GetValue and GetFormulaValue
        /// create one this way and then replace it with the result of a GetProperty lookup.
        /// </summary>
        internal CorridorPropertyClass(bool _isformula = false, bool _isdouble = false)
        {
            this.IsFormula = _isformula;
            this.IsDouble = _isdouble;
        }

        /// <summary>
        /// Wraps a user formula so that it can travel through the same lookups as the built-in
        /// quantities; Element and CodeType keep their enum defaults, and both flags are true
        /// because a formula always produces a number.
        /// </summary>
        internal CorridorPropertyClass(FormulaClass _formula)
        {
            this.p_id = _formula.ID;
            this.p_name = _formula.Name;
            this.IsFormula = true;
            this.IsDouble = true;
        }

        /// <summary>
        /// Used by every built-in subclass through its base call; IsFormula is forced to false, so
        /// only the FormulaClass constructor marks an entry as a formula.
        /// </summary>
        internal CorridorPropertyClass(int _id, string _name, SubassemblyElementEnum _element, CodeTypeEnum _codetype, bool _isdouble)
        {
            this.p_id = _id;
            this.p_name = _name;
            this.p_element = _element;
            this.p_codetype = _codetype;
            this.IsFormula = false;
            this.IsDouble = _isdouble;
        }

        internal int ID
        {
            get { return this.p_id; }
        }

        internal string Name
        {
            get { return this.p_name; }
        }

        internal SubassemblyElementEnum Element
        {
            get { return this.p_element; }
        }

        internal CodeTypeEnum CodeType
        {
            get { return this.p_codetype; }
        }

        /// <summary>
        /// Both flags have public setters, so any holder of an entry can change them after
        /// construction.
        /// </summary>
        internal bool IsFormula { get; set; }
        /// <summary>
        /// In the catalogue only the three code entries (IDs 9, 14 and 28) are built with this set
        /// to false, because they yield text rather than a number.
        /// </summary>
        internal bool IsDouble { get; set; }

        /// <summary>
        /// Gives the label used for display, for example ID 1 named "Пикет" becomes "[1] Пикет".
        /// </summary>
        public override string ToString()
        {
            return "[" + this.ID.ToString() + "] " + this.Name;
        }
    }

    /// <summary>
    /// Holds the fixed list of built-in corridor quantities for one instance and turns a quantity
    /// name plus a station context into a value, either as formatted text through GetValue or as a
    /// number through the static GetFormulaValue.
    /// </summary>
    internal class CorridorStationsClass
    {
        /// <summary>
        /// Filled once by the constructor in ID order; each entry is a subclass instance, which is
        /// what makes the casts in GetValue and GetFormulaValue succeed, and each instance gets its
        /// own set of objects with their own Precision fields.
        /// </summary>
        private List<CorridorPropertyClass> p_items = new List<CorridorPropertyClass>();

        /// <summary>
        /// Creates the thirty entries in four groups: IDs 1 to 8 come from the alignment or profile
        /// alone and use CodeTypeEnum.None, IDs 9 to 13 are point quantities, IDs 14 to 27 are link
        /// quantities and IDs 28 to 30 are shape quantities.
        /// </summary>
        internal CorridorStationsClass()
        {
            // CorridorPropertyType.Station
            StationClass corridor1 = new StationClass(1, "Пикет", CodeTypeEnum.None, true);
            ProfileElevationClass corridor2 = new ProfileElevationClass(2, "Отметка профиля", CodeTypeEnum.None, true);
            AlignmentPointNorthingClass corridor3 = new AlignmentPointNorthingClass(3, "Северное положение точки трассы", CodeTypeEnum.None, true);
            AlignmentPointEastingClass corridor4 = new AlignmentPointEastingClass(4, "Восточное положение точки трассы", CodeTypeEnum.None, true);
            DistanceToPreviousClass corridor5 = new DistanceToPreviousClass(5, "Расстояние до предыдущего пикета", CodeTypeEnum.None, true);
            AlignmentCurveRadiusClass corridor6 = new AlignmentCurveRadiusClass(6, "Радиус кривой трассы", CodeTypeEnum.None, true);
            ProfileTangentGradeClass corridor7 = new ProfileTangentGradeClass(7, "Уклон профиля", CodeTypeEnum.None, true);
            ProfileCurveRadiusClass corridor8 = new ProfileCurveRadiusClass(8, "Радиус кривой профиля", CodeTypeEnum.None, true);
            this.p_items.Add(corridor1);
            this.p_items.Add(corridor2);
            this.p_items.Add(corridor3);
            this.p_items.Add(corridor4);
            this.p_items.Add(corridor5);
            this.p_items.Add(corridor6);
            this.p_items.Add(corridor7);
            this.p_items.Add(corridor8);

            // CorridorPropertyType.Point
            PointCodeClass corridor9 = new PointCodeClass(9, "Код точки", CodeTypeEnum.Point, false);
            PointElevationClass corridor10 = new PointElevationClass(10, "Отметка точки", CodeTypeEnum.Point, true);
            PointNorthingClass corridor11 = new PointNorthingClass(11, "Северное положение точки", CodeTypeEnum.Point, true);
            PointEastingClass corridor12 = new PointEastingClass(12, "Восточное положение точки", CodeTypeEnum.Point, true);
            PointOffsetClass corridor13 = new PointOffsetClass(13, "Смещение от базовой линии", CodeTypeEnum.Point, true);
            this.p_items.Add(corridor9);
            this.p_items.Add(corridor10);
            this.p_items.Add(corridor11);
            this.p_items.Add(corridor12);
            this.p_items.Add(corridor13);

            // CorridorPropertyType.Link
            LinkCodeClass corridor14 = new LinkCodeClass(14, "Код звена", CodeTypeEnum.Link, false);
            LinkLengthClass corridor15 = new LinkLengthClass(15, "Длина звена", CodeTypeEnum.Link, true);
            LinkHLengthClass corridor16 = new LinkHLengthClass(16, "Горизонтальная длина звена", CodeTypeEnum.Link, true);
            LinkSlopeClass corridor17 = new LinkSlopeClass(17, "Уклон звена", CodeTypeEnum.Link, true);
            LinkStartElevationClass corridor18 = new LinkStartElevationClass(18, "Отметка начала звена", CodeTypeEnum.Link, true);
            LinkEndElevationClass corridor19 = new LinkEndElevationClass(19, "Отметка конца звена", CodeTypeEnum.Link, true);
            LinkDeltaElevationClass corridor20 = new LinkDeltaElevationClass(20, "Изменение отметки звена", CodeTypeEnum.Link, true);
            LinkStartNorthingClass corridor21 = new LinkStartNorthingClass(21, "Севреное положение начала звена", CodeTypeEnum.Link, true);
            LinkEndNorthingClass corridor22 = new LinkEndNorthingClass(22, "Северное положение конца звена", CodeTypeEnum.Link, true);
            LinkDeltaNorthingClass corridor23 = new LinkDeltaNorthingClass(23, "Изменение северного положения звена", CodeTypeEnum.Link, true);
            LinkStartEastingClass corridor24 = new LinkStartEastingClass(24, "Восточное положение начала звена", CodeTypeEnum.Link, true);
            LinkEndEastingClass corridor25 = new LinkEndEastingClass(25, "Восточное положение конца звена", CodeTypeEnum.Link, true);
            LinkDeltaEastingClass corridor26 = new LinkDeltaEastingClass(26, "Изменение восточного положения звена", CodeTypeEnum.Link, true);
            LinkAreaPreviousClass corridor27 = new LinkAreaPreviousClass(27, "Площадь до предыдущего звена", CodeTypeEnum.Link, true);
            this.p_items.Add(corridor14);
            this.p_items.Add(corridor15);
            this.p_items.Add(corridor16);
            this.p_items.Add(corridor17);
            this.p_items.Add(corridor18);
            this.p_items.Add(corridor19);
            this.p_items.Add(corridor20);
            this.p_items.Add(corridor21);
            this.p_items.Add(corridor22);
            this.p_items.Add(corridor23);
            this.p_items.Add(corridor24);
            this.p_items.Add(corridor25);
            this.p_items.Add(corridor26);
            this.p_items.Add(corridor27);

            // CorridorPropertyType.Shape
            ShapeCodeClass corridor28 = new ShapeCodeClass(28, "Код фигуры", CodeTypeEnum.Shape, false);
            ShapeAreaClass corridor29 = new ShapeAreaClass(29, "Площадь фигуры", CodeTypeEnum.Shape, true);
            ShapeVolumePreviousClass corridor30 = new ShapeVolumePreviousClass(30, "Объем до предыдущей фигуры", CodeTypeEnum.Shape, true);
            this.p_items.Add(corridor28);
            this.p_items.Add(corridor29);
            this.p_items.Add(corridor30);
        }

        /// <summary>
        /// Returns the live list itself, so a caller that adds or removes entries changes what
        /// GetProperty and GetValue see on this instance.
        /// </summary>
        internal List<CorridorPropertyClass> Items
        {
            get { return this.p_items; }
        }

        /// <summary>
        /// Matches the name case-insensitively after ToString, so any object, such as a grid cell
        /// value, can be passed. Built-in entries are searched first and returned as the shared
        /// instance from Items; a matching formula is returned as a new wrapper on each call. A
        /// null argument or a name that matches nothing gives null.
        /// </summary>
        internal CorridorPropertyClass GetProperty(object _propertyname)
        {
            if (_propertyname == null)
            {
                return null;
            }
            foreach (CorridorPropertyClass CorridorProperty in this.Items)
            {
                // ToLower without a culture argument uses the current culture, and both sides are
                // lowered the same way, so "ПИКЕТ" and "пикет" match.
                if (CorridorProperty.Name.ToLower() == _propertyname.ToString().ToLower())
                {
                    return CorridorProperty;
                }
            }
            // The formula collection is read at call time from the static MainDialog field, so
            // formulas added after this instance was built are still found.
            foreach (FormulaClass _fcs in MainDialog.formulas.Corridors.ByStations)
            {
                if (_fcs.Name.ToLower() == _propertyname.ToString().ToLower())
                {
                    return new CorridorPropertyClass(_fcs);
                }
            }
            return null;
        }

        /// <summary>
        /// Same search order as the name overload: built-in IDs first, then the formula list; no
        /// match gives null.
        /// </summary>
        internal CorridorPropertyClass GetProperty(int _propertyid)
        {
            foreach (CorridorPropertyClass CorridorProperty in this.Items)
            {
                if (CorridorProperty.ID == _propertyid)
                {
                    return CorridorProperty;
                }
            }
            foreach (FormulaClass _fcs in MainDialog.formulas.Corridors.ByStations)
            {
                if (_fcs.ID == _propertyid)
                {
                    return new CorridorPropertyClass(_fcs);
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the text for one quantity at one station. _station_pre is read only by the
        /// quantities that span two stations (IDs 5, 27 and 30), _alignment only by IDs 1, 3, 4 and
        /// 6, _profile only by IDs 2, 7 and 8, and _code and _subassemblyname by the point, link
        /// and shape groups; _precision is handed to SetSelectedData before every Value call.
        /// </summary>
        internal string GetValue(object _propertyname, 
                                 object _precision, 
                                 double _station_pre, 
                                 double _station, 
                                 object _code, 
                                 object _subassemblyname, 
                                 Baseline _baseline, 
                                 Alignment _alignment, 
                                 Profile _profile)
        {
            CorridorPropertyClass _property = new CorridorPropertyClass();
            // A name that matches nothing yields null here, and reading ID on it below throws
            // NullReferenceException, so callers must pass a name taken from Items or from the
            // formula list.
            _property = this.GetProperty(_propertyname);
            // The four switches follow the four catalogue groups. Every case returns, so an ID
            // from 1 to 30 leaves in one of them, and only an ID outside that range reaches the
            // default branch at the end of the last switch.
            switch (_property.ID)
            {
                // (1) Пикет
                case 1:
                    // The cast holds because the catalogue stores a StationClass under ID 1;
                    // SetSelectedData is called first so that Precision is set before Value runs.
                    StationClass station = (StationClass)_property;
                    station.SetSelectedData(_precision);
                    // The station text is produced by the alignment's own station formatting,
                    // which applies its station equations.
                    return station.Value(_station, _alignment);
                // (2) Отметка профиля
                case 2:
                    ProfileElevationClass profileElevation = (ProfileElevationClass)_property;
                    profileElevation.SetSelectedData(_precision);
                    // Elevation is read from the profile at the current station and formatted with
                    // the Precision just stored.
                    return profileElevation.Value(_station, _profile);
                // (3) Северное положение точки трассы
                case 3:
                    AlignmentPointNorthingClass alignmentPointNorthing = (AlignmentPointNorthingClass)_property;
                    alignmentPointNorthing.SetSelectedData(_precision);
                    // Northing of the point on the alignment at this station, formatted with the
                    // stored Precision.
                    return alignmentPointNorthing.Value(_station, _alignment);
                // (4) Восточное положение точки трассы
                case 4:
                    AlignmentPointEastingClass alignmentPointEasting = (AlignmentPointEastingClass)_property;
                    alignmentPointEasting.SetSelectedData(_precision);
                    return alignmentPointEasting.Value(_station, _alignment);
                // (5) Расстояние до предыдущего пикета
                case 5:
                    DistanceToPreviousClass distanceToPrevious = (DistanceToPreviousClass)_property;
                    distanceToPrevious.SetSelectedData(_precision);
                    // This quantity takes the previous and current stations instead of an
                    // alignment, so _station_pre must hold the previous station.
                    return distanceToPrevious.Value(_station_pre, _station);
                // (6) Радиус кривой трассы
                case 6:
                    AlignmentCurveRadiusClass alignmentCurveRadius = (AlignmentCurveRadiusClass)_property;
                    alignmentCurveRadius.SetSelectedData(_precision);
                    // Curve radius is read from the alignment at the current station.
                    return alignmentCurveRadius.Value(_station, _alignment);
                // (7) Уклон профиля
                case 7:
                    ProfileTangentGradeClass profileTangentGrade = (ProfileTangentGradeClass)_property;
                    profileTangentGrade.SetSelectedData(_precision);
                    // Grade and curve radius of the profile both take the profile and the current
                    // station.
                    return profileTangentGrade.Value(_station, _profile);
                // (8) Радиус кривой профиля
                case 8:
                    ProfileCurveRadiusClass profileCurveRadius = (ProfileCurveRadiusClass)_property;
                    profileCurveRadius.SetSelectedData(_precision);
                    return profileCurveRadius.Value(_station, _profile);
            }
            // Point group. The code entry reads _code through ToString, so _code must not be null
            // when the requested ID is 9, 14 or 28.
            switch (_property.ID)
            {
                // (9) Код точки
                case 9:
                    PointCodeClass pointCode = (PointCodeClass)_property;
                    pointCode.SetSelectedData(_precision);
                    // Code entries receive only the code text; no geometry is passed.
                    return pointCode.Value(_code.ToString());
                // (10) Отметка точки
                case 10:
                    PointElevationClass pointElevation = (PointElevationClass)_property;
                    pointElevation.SetSelectedData(_precision);
                    // Numeric point quantities locate the point through the baseline, the station,
                    // the subassembly name and the code.
                    return pointElevation.Value(_baseline, _station, _subassemblyname, _code);
                // (11) Северное положение точки
                case 11:
                    PointNorthingClass pointNorthing = (PointNorthingClass)_property;
                    pointNorthing.SetSelectedData(_precision);
                    return pointNorthing.Value(_baseline, _station, _subassemblyname, _code);
                // (12) Восточное положение точки
                case 12:
                    PointEastingClass pointEasting = (PointEastingClass)_property;
                    pointEasting.SetSelectedData(_precision);
                    return pointEasting.Value(_baseline, _station, _subassemblyname, _code);
                // (13) Смещение от базовой линии
                case 13:
                    PointOffsetClass pointOffset = (PointOffsetClass)_property;
                    pointOffset.SetSelectedData(_precision);
                    return pointOffset.Value(_baseline, _station, _subassemblyname, _code);
            }
            // Link group: ID 14 returns the code text, and IDs 15 to 27 take the same baseline,
            // station, subassembly and code arguments as the point group.
            switch (_property.ID)
            {
                // (14) Код звена
                case 14:
                    LinkCodeClass linkCode = (LinkCodeClass)_property;
                    linkCode.SetSelectedData(_precision);
                    return linkCode.Value(_code.ToString());
                // (15) Длина звена
                case 15:
                    LinkLengthClass linkLength = (LinkLengthClass)_property;
                    linkLength.SetSelectedData(_precision);
                    // Length, horizontal length and slope of the link found by this subassembly
                    // name and code at the station.
                    return linkLength.Value(_baseline, _station, _subassemblyname, _code);
                // (16) Горизонтальная длина звена
                case 16:
                    LinkHLengthClass linkHLength = (LinkHLengthClass)_property;
                    linkHLength.SetSelectedData(_precision);
                    return linkHLength.Value(_baseline, _station, _subassemblyname, _code);
                // (17) Уклон звена
                case 17:
                    LinkSlopeClass linkSlope = (LinkSlopeClass)_property;
                    linkSlope.SetSelectedData(_precision);
                    return linkSlope.Value(_baseline, _station, _subassemblyname, _code);
                // (18) Отметка начала звена
                case 18:
                    LinkStartElevationClass linkStartElevation = (LinkStartElevationClass)_property;
                    linkStartElevation.SetSelectedData(_precision);
                    // Start, end and change of elevation are three separate entries, each computed
                    // by its own subclass.
                    return linkStartElevation.Value(_baseline, _station, _subassemblyname, _code);
                // (19) Отметка конца звена
                case 19:
                    LinkEndElevationClass linkEndElevation = (LinkEndElevationClass)_property;
                    linkEndElevation.SetSelectedData(_precision);
                    return linkEndElevation.Value(_baseline, _station, _subassemblyname, _code);
                // (20) Изменение отметки звена
                case 20:
                    LinkDeltaElevationClass linkDeltaElevation = (LinkDeltaElevationClass)_property;
                    linkDeltaElevation.SetSelectedData(_precision);
                    return linkDeltaElevation.Value(_baseline, _station, _subassemblyname, _code);
                // (21) Севреное положение начала звена
                case 21:
                    LinkStartNorthingClass linkStartNorthing = (LinkStartNorthingClass)_property;
                    linkStartNorthing.SetSelectedData(_precision);
                    // Northing and easting of the link ends follow the same pattern as elevation:
                    // start, end and change, each as its own ID.
                    return linkStartNorthing.Value(_baseline, _station, _subassemblyname, _code);
                // (22) Северное положение конца звена
                case 22:
                    LinkEndNorthingClass linkEndNorthing = (LinkEndNorthingClass)_property;
                    linkEndNorthing.SetSelectedData(_precision);
                    return linkEndNorthing.Value(_baseline, _station, _subassemblyname, _code);
                // (23) Изменение северного положения звена
                case 23:
                    LinkDeltaNorthingClass linkDeltaNorthing = (LinkDeltaNorthingClass)_property;
                    linkDeltaNorthing.SetSelectedData(_precision);
                    return linkDeltaNorthing.Value(_baseline, _station, _subassemblyname, _code);
                // (24) Восточное положение начала звена
                case 24:
                    LinkStartEastingClass linkStartEasting = (LinkStartEastingClass)_property;
                    linkStartEasting.SetSelectedData(_precision);
                    return linkStartEasting.Value(_baseline, _station, _subassemblyname, _code);
                // (25) Восточное положение конца звена
                case 25:
                    LinkEndEastingClass linkEndEasting = (LinkEndEastingClass)_property;
                    linkEndEasting.SetSelectedData(_precision);
                    return linkEndEasting.Value(_baseline, _station, _subassemblyname, _code);
                // (26) Изменение восточного положения звена 
                case 26:
                    LinkDeltaEastingClass linkDeltaEasting = (LinkDeltaEastingClass)_property;
                    linkDeltaEasting.SetSelectedData(_precision);
                    return linkDeltaEasting.Value(_baseline, _station, _subassemblyname, _code);
                // (27) Площадь до предыдущего звена
                case 27:
                    LinkAreaPreviousClass linkAreaPrevious = (LinkAreaPreviousClass)_property;
                    linkAreaPrevious.SetSelectedData(_precision);
                    // The area entry also receives the previous station, since it spans from
                    // _station_pre to _station.
                    return linkAreaPrevious.Value(_baseline, _station, _station_pre, _subassemblyname, _code);
            }
            // Shape group, plus the default branch that handles every ID not caught by an earlier
            // case.
            switch (_property.ID)
            {
                // (28) Код фигуры
                case 28:
                    ShapeCodeClass shapeCode = (ShapeCodeClass)_property;
                    shapeCode.SetSelectedData(_precision);
                    // Shape code returns only the code text, like the point and link code entries.
                    return shapeCode.Value(_code.ToString());
                // (29) Площадь фигуры
                case 29:
                    ShapeAreaClass shapeArea = (ShapeAreaClass)_property;
                    shapeArea.SetSelectedData(_precision);
                    // Shape area needs only the current station, while the volume entry below also
                    // takes the previous one.
                    return shapeArea.Value(_baseline, _station, _subassemblyname, _code);
                // (30) Объем до предыдущей фигуры
                case 30:
                    ShapeVolumePreviousClass shapeVolumePrevious = (ShapeVolumePreviousClass)_property;
                    shapeVolumePrevious.SetSelectedData(_precision);
                    return shapeVolumePrevious.Value(_baseline, _station, _station_pre, _subassemblyname, _code);
                // Reached only by IDs outside 1 to 30, which in practice are formula wrappers
                // returned by GetProperty.
                default:
                    FormulaClass formula = new FormulaClass();
                    // Looks the formula up again by ID so that its item list can be passed to
                    // GetFormulaValue.
                    formula = MainDialog.formulas.GetFormulaByID(_property.ID);
                    // The numeric result is formatted with _precision as a .NET format string; for
                    // example 2.5 with "0.000" becomes "2.500".
                    return GetFormulaValue(_propertyname, _precision, _station_pre, _station, _code, _subassemblyname, _baseline, _alignment, _profile, formula.Items).ToString(_precision.ToString());
            }
        }

        /// <summary>
        /// Evaluates a formula item list at one station and returns a number. It works in three
        /// phases on a working list: first property and function items become numbers, then
        /// multiplication and division are folded left to right, and last addition and subtraction
        /// are summed from the first item. Function arguments are stored as their own item lists
        /// and evaluated by recursive calls with the same station context.
        /// </summary>
        internal static double GetFormulaValue(object _propertyname, 
                                               object _precision, 
                                               double _station_pre, 
                                               double _station, 
                                               object _code, 
                                               object _subassemblyname, 
                                               Baseline _baseline, 
                                               Alignment _alignment, 
                                               Profile _profile, 
                                               List<FormulaItemClass> _items)
        {
            // A fresh catalogue is created here, so the Precision values set below belong to its
            // own objects and do not affect any caller's CorridorStationsClass instance.
            CorridorStationsClass corridor = new CorridorStationsClass();
            CorridorPropertyClass _property = new CorridorPropertyClass();
            // This first lookup by name is replaced by the per-item lookup inside the loop below.
            _property = corridor.GetProperty(_propertyname);
            // All substitutions and removals below act on this working list; the list passed in as
            // _items keeps its length and order.
            List<FormulaItemClass> _items_module = new List<FormulaItemClass>();

            foreach (FormulaItemClass _fic in _items)
            {
                _items_module.Add(_fic.Clone());
            }
            // First phase: one pass over the items, turning each Property item and each Function
            // item into a Value item that holds a number.
            for (int i = 0; i < _items_module.Count; i++)
            {
                // A property item is replaced by a number taken from the property its ItemID names,
                // at this station, and it becomes a Value item.
                if (_items_module[i].ItemType == FormulaItemEnum.Property)
                {
                    // ItemID names a catalogue ID; the lookup goes through GetProperty, so
                    // built-ins win over formulas with the same ID.
                    _property = corridor.GetProperty(_items_module[i].ItemID);
                    // The four switches cover the numeric built-ins 1 to 8, 10 to 13, 15 to 27, 29
                    // and 30. IDs 9, 14 and 28 (the code entries) and formula IDs have no case, so
                    // such an item keeps its Property type and whatever Value it already had, and
                    // the later phases read that Value as it is.
                    switch (_property.ID)
                    {
                        // (1) Пикет
                        case 1:
                            StationClass station = (StationClass)_property;
                            station.SetSelectedData(_precision);
                            // The formula receives the station as a raw number, not the formatted
                            // station string that Value would produce.
                            _items_module[i].Value = station.ValueD(_station);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (2) Отметка профиля
                        case 2:
                            ProfileElevationClass profileElevation = (ProfileElevationClass)_property;
                            profileElevation.SetSelectedData(_precision);
                            _items_module[i].Value = profileElevation.ValueD(_station, _profile);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (3) Северное положение точки трассы
                        case 3:
                            AlignmentPointNorthingClass alignmentPointNorthing = (AlignmentPointNorthingClass)_property;
                            alignmentPointNorthing.SetSelectedData(_precision);
                            _items_module[i].Value = alignmentPointNorthing.ValueD(_station, _alignment);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (4) Восточное положение точки трассы
                        case 4:
                            AlignmentPointEastingClass alignmentPointEasting = (AlignmentPointEastingClass)_property;
                            alignmentPointEasting.SetSelectedData(_precision);
                            _items_module[i].Value = alignmentPointEasting.ValueD(_station, _alignment);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (5) Расстояние до предыдущего пикета
                        case 5:
                            DistanceToPreviousClass distanceToPrevious = (DistanceToPreviousClass)_property;
                            distanceToPrevious.SetSelectedData(_precision);
                            // As in GetValue, this distance uses both the previous and the current
                            // station.
                            _items_module[i].Value = distanceToPrevious.ValueD(_station_pre, _station);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (6) Радиус кривой трассы
                        case 6:
                            AlignmentCurveRadiusClass alignmentCurveRadius = (AlignmentCurveRadiusClass)_property;
                            alignmentCurveRadius.SetSelectedData(_precision);
                            _items_module[i].Value = alignmentCurveRadius.ValueD(_station, _alignment);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (7) Уклон профиля
                        case 7:
                            ProfileTangentGradeClass profileTangentGrade = (ProfileTangentGradeClass)_property;
                            profileTangentGrade.SetSelectedData(_precision);
                            _items_module[i].Value = profileTangentGrade.ValueD(_station, _profile);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (8) Радиус кривой профиля
                        case 8:
                            ProfileCurveRadiusClass profileCurveRadius = (ProfileCurveRadiusClass)_property;
                            profileCurveRadius.SetSelectedData(_precision);
                            _items_module[i].Value = profileCurveRadius.ValueD(_station, _profile);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                    }
                    // The switches run one after another, but the groups use disjoint IDs, so at
                    // most one case in all four switches matches and each property item is
                    // evaluated once.
                    switch (_property.ID)
                    {
                        // (10) Отметка точки
                        case 10:
                            PointElevationClass pointElevation = (PointElevationClass)_property;
                            pointElevation.SetSelectedData(_precision);
                            // ValueD returns the unformatted double; the Precision set just before
                            // is kept on the object but the number itself is not rounded here.
                            _items_module[i].Value = pointElevation.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (11) Северное положение точки
                        case 11:
                            PointNorthingClass pointNorthing = (PointNorthingClass)_property;
                            pointNorthing.SetSelectedData(_precision);
                            _items_module[i].Value = pointNorthing.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (12) Восточное положение точки
                        case 12:
                            PointEastingClass pointEasting = (PointEastingClass)_property;
                            pointEasting.SetSelectedData(_precision);
                            _items_module[i].Value = pointEasting.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (13) Смещение от базовой линии
                        case 13:
                            PointOffsetClass pointOffset = (PointOffsetClass)_property;
                            pointOffset.SetSelectedData(_precision);
                            _items_module[i].Value = pointOffset.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                    }

                    // Link group without ID 14, since the link code is text and cannot enter
                    // arithmetic.
                    switch (_property.ID)
                    {
                        // (15) Длина звена
                        case 15:
                            LinkLengthClass linkLength = (LinkLengthClass)_property;
                            linkLength.SetSelectedData(_precision);
                            _items_module[i].Value = linkLength.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (16) Горизонтальная длина звена
                        case 16:
                            LinkHLengthClass linkHLength = (LinkHLengthClass)_property;
                            linkHLength.SetSelectedData(_precision);
                            _items_module[i].Value = linkHLength.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (17) Уклон звена
                        case 17:
                            LinkSlopeClass linkSlope = (LinkSlopeClass)_property;
                            linkSlope.SetSelectedData(_precision);
                            _items_module[i].Value = linkSlope.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (18) Отметка начала звена
                        case 18:
                            LinkStartElevationClass linkStartElevation = (LinkStartElevationClass)_property;
                            linkStartElevation.SetSelectedData(_precision);
                            _items_module[i].Value = linkStartElevation.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (19) Отметка конца звена
                        case 19:
                            LinkEndElevationClass linkEndElevation = (LinkEndElevationClass)_property;
                            linkEndElevation.SetSelectedData(_precision);
                            _items_module[i].Value = linkEndElevation.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (20) Изменение отметки звена
                        case 20:
                            LinkDeltaElevationClass linkDeltaElevation = (LinkDeltaElevationClass)_property; 
                            linkDeltaElevation.SetSelectedData(_precision);
                            _items_module[i].Value = linkDeltaElevation.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (21) Севреное положение начала звена
                        case 21:
                            LinkStartNorthingClass linkStartNorthing = (LinkStartNorthingClass)_property;
                            linkStartNorthing.SetSelectedData(_precision);
                            _items_module[i].Value = linkStartNorthing.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (22) Северное положение конца звена
                        case 22:
                            LinkEndNorthingClass linkEndNorthing = (LinkEndNorthingClass)_property;
                            linkEndNorthing.SetSelectedData(_precision);
                            _items_module[i].Value = linkEndNorthing.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (23) Изменение северного положения звена
                        case 23:
                            LinkDeltaNorthingClass linkDeltaNorthing = (LinkDeltaNorthingClass)_property;
                            linkDeltaNorthing.SetSelectedData(_precision);
                            _items_module[i].Value = linkDeltaNorthing.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (24) Восточное положение начала звена
                        case 24:
                            LinkStartEastingClass linkStartEasting = (LinkStartEastingClass)_property;
                            linkStartEasting.SetSelectedData(_precision);
                            _items_module[i].Value = linkStartEasting.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (25) Восточное положение конца звена
                        case 25:
                            LinkEndEastingClass linkEndEasting = (LinkEndEastingClass)_property;
                            linkEndEasting.SetSelectedData(_precision);
                            _items_module[i].Value = linkEndEasting.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (26) Изменение восточного положения звена 
                        case 26:
                            LinkDeltaEastingClass linkDeltaEasting = (LinkDeltaEastingClass)_property;
                            linkDeltaEasting.SetSelectedData(_precision);
                            _items_module[i].Value = linkDeltaEasting.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (27) Площадь до предыдущего звена
                        case 27:
                            LinkAreaPreviousClass linkAreaPrevious = (LinkAreaPreviousClass)_property;
                            linkAreaPrevious.SetSelectedData(_precision);
                            // The link area item needs the previous station as well, in the same
                            // argument order as in GetValue.
                            _items_module[i].Value = linkAreaPrevious.ValueD(_baseline, _station, _station_pre, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                    }

                    // Shape group without ID 28, the text-valued shape code.
                    switch (_property.ID)
                    {
                        // (29) Площадь фигуры
                        case 29:
                            ShapeAreaClass shapeArea = (ShapeAreaClass)_property;
                            shapeArea.SetSelectedData(_precision);
                            _items_module[i].Value = shapeArea.ValueD(_baseline, _station, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (30) Объем до предыдущей фигуры
                        case 30:
                            ShapeVolumePreviousClass shapeVolumePrevious = (ShapeVolumePreviousClass)_property;
                            shapeVolumePrevious.SetSelectedData(_precision);
                            // Shape volume also takes both stations, so formulas using it depend
                            // on _station_pre being set.
                            _items_module[i].Value = shapeVolumePrevious.ValueD(_baseline, _station, _station_pre, _subassemblyname, _code);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                    }
                }
                // Checked after the property block on the same item; an item just turned into a
                // Value is no longer a Function and skips this block.
                if (_items_module[i].ItemType == FormulaItemEnum.Function)
                {
                    // The first argument is itself a formula item list, so nested calls such as
                    // sqrt(abs(x)) reduce from the inside out; only element 0 of the argument list
                    // receives the result, and only its Value is read afterwards.
                    if (_items_module[i].SubItem1 != null)
                    {
                        _items_module[i].SubItem1[0].Value = GetFormulaValue(
                                _propertyname,
                                _precision,
                                _station_pre,
                                _station,
                                _code,
                                _subassemblyname,
                                _baseline,
                                _alignment,
                                _profile,
                                _items_module[i].SubItem1);
                        // Marking the first argument element as a Value records that it now holds
                        // a number rather than an unevaluated item.
                        _items_module[i].SubItem1[0].ItemType = FormulaItemEnum.Value;
                    }
                    // The second argument is evaluated the same way; only max, min and pow read
                    // it.
                    if (_items_module[i].SubItem2 != null)
                    {
                        _items_module[i].SubItem2[0].Value = GetFormulaValue(
                                _propertyname,
                                _precision,
                                _station_pre,
                                _station,
                                _code,
                                _subassemblyname,
                                _baseline,
                                _alignment,
                                _profile,
                                _items_module[i].SubItem2);
                        _items_module[i].SubItem2[0].ItemType = FormulaItemEnum.Value;
                    }
                    // Function IDs 0 to 11 map to Math calls, with no case for ID 4; an unmatched
                    // ID leaves the item as a Function with its Value unchanged, and the later
                    // phases read that Value.
                    switch (_items_module[i].ItemID)
                    {
                        // (0)  abs(x)     Абсолютное значение аргумента
                        case 0:
                            _items_module[i].Value = Math.Abs(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (1)  sin(x)     Синус аргумента
                        case 1:
                            // Math.Sin, Math.Cos and Math.Tan take the argument in radians, so a
                            // grade or angle in degrees has to be converted inside the formula
                            // first.
                            _items_module[i].Value = Math.Sin(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (2)  cos(x)     Косинус аргумента
                        case 2:
                            _items_module[i].Value = Math.Cos(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (3)  tan(x)     Тангенс аргумента
                        case 3:
                            _items_module[i].Value = Math.Tan(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (5)  asin(x)    Арксинус аргумента
                        case 5:
                            // Math.Asin and Math.Acos return NaN for arguments outside -1 to 1,
                            // and that NaN then carries through the rest of the arithmetic.
                            _items_module[i].Value = Math.Asin(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (6)  acos(x)    Арккосинус аргумента
                        case 6:
                            _items_module[i].Value = Math.Acos(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (7)  atan(x)    Арктангенс аргумента
                        case 7:
                            _items_module[i].Value = Math.Atan(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (8)  max(x,y)   Большее из чисел:
                        case 8:
                            // Two-argument functions read SubItem2[0], so the item needs a second
                            // argument list for IDs 8, 9 and 10.
                            _items_module[i].Value = Math.Max(_items_module[i].SubItem1[0].Value, _items_module[i].SubItem2[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (9)  min(x,y)   Меньшее из чисел:
                        case 9:
                            _items_module[i].Value = Math.Min(_items_module[i].SubItem1[0].Value, _items_module[i].SubItem2[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (10) pow(x,y)   Возведение числа x в степень n:
                        case 10:
                            // For example pow with arguments 2 and 3 gives 8.
                            _items_module[i].Value = Math.Pow(_items_module[i].SubItem1[0].Value, _items_module[i].SubItem2[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                        // (11) sqrt(x)    Квадратный корень из числа:
                        case 11:
                            // Math.Sqrt returns NaN for a negative argument.
                            _items_module[i].Value = Math.Sqrt(_items_module[i].SubItem1[0].Value);
                            _items_module[i].ItemType = FormulaItemEnum.Value;
                            break;
                    }
                }
            }
            // Second phase: multiplication and division are folded before addition and subtraction
            // to give them higher precedence.
            bool scanning_on = true;

            while (scanning_on == true)
            {
                scanning_on = false;
                // The scan starts at 1 and stops before the last item so that the neighbours at i
                // - 1 and i + 1 always exist.
                for (int i = 1; i < _items_module.Count - 1; i++)
                {
                    if (_items_module[i].ItemType == FormulaItemEnum.Operator)
                    {
                        switch (_items_module[i].ItemID)
                        {
                            case 3: //"*"
                                // The product is written into the left operand, which then stands
                                // for the whole folded group.
                                _items_module[i - 1].Value = _items_module[i - 1].Value * _items_module[i + 1].Value;
                                // The right operand is removed before the operator so that index i
                                // still points at the operator; removing i first would shift the
                                // right operand into i and delete the wrong item next.
                                _items_module.RemoveAt(i + 1);
                                _items_module.RemoveAt(i);
                                // After each fold the scan restarts from the beginning, which
                                // keeps evaluation left to right: 8 / 2 * 3 first becomes 4 * 3
                                // and then 12.
                                scanning_on = true;
                                break;
                            case 4: // "/"
                                // Division of doubles by zero gives infinity or NaN rather than an
                                // exception.
                                _items_module[i - 1].Value = _items_module[i - 1].Value / _items_module[i + 1].Value;
                                _items_module.RemoveAt(i + 1);
                                _items_module.RemoveAt(i);
                                scanning_on = true;
                                break;
                        }
                    }
                    // Leaves the for loop as soon as a fold happened, because the removals changed
                    // the indices; the while loop then starts a fresh pass.
                    if (scanning_on == true)
                    {
                        break;
                    }
                }
            }
            // Third phase: the list now alternates operands and addition or subtraction operators.
            // The first item's Value seeds the result and each operator applies to the item right
            // after it, so 2 + 3 * 4 - 1 becomes 2 + 12 - 1 after the second phase and sums to 13.
            // The list must hold at least one item.
            double _result = 0;
            _result = _items_module[0].Value;
            for (int i = 0; i < _items_module.Count; i++)
            {
                if (_items_module[i].ItemType == FormulaItemEnum.Operator)
                {
                    switch (_items_module[i].ItemID)
                    {
                        case 1: //"+"
                            // Operator ID 1 adds and ID 2 subtracts; any other operator ID still
                            // left at this point is skipped.
                            _result = _result + _items_module[i + 1].Value;
                            break;
                        case 2: // "-"
                            _result = _result - _items_module[i + 1].Value;
                            break;
                    }
                }
            }
            return _result;
        }
    }

    /// <summary>
    /// Station entry (ID 1): its text comes from the alignment's station formatting and its number
    /// is the station passed in.
    /// </summary>
    internal class StationClass : CorridorPropertyClass
    {
        /// <summary>
        /// Holds the .NET numeric format text from the last SetSelectedData call; it stays set on
        /// the shared catalogue object until the next call.
        /// </summary>
        internal string Precision;

        internal StationClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        { }

        /// <summary>
        /// Accepts any object and keeps its ToString text, so the precision can come straight from
        /// a combo box or grid cell.
        /// </summary>
        internal void SetSelectedData(object _precision)
        {
            this.Precision = _precision.ToString();
        }

        internal string Value(double _station, Alignment _alignment)
        {
            try
            {
                // Formats the station through the alignment with its station equations applied.
                return _alignment.GetStationStringWithEquations(_station);
            }
            catch
            {
                // Any exception from the alignment call yields an empty string, so the report
                // shows a blank instead of stopping.
                return "";
            }
        }

        /// <summary>
        /// Returns the station argument unchanged; GetFormulaValue uses it so that formulas can
        /// compute with the station as a plain number.
        /// </summary>
        internal double ValueD(double _station)
        {
            try
            {
                return _station;
            }
            catch
            {
                // NaN is the numeric counterpart of the empty string and carries through every
                // operation in GetFormulaValue.
                return double.NaN;
            }
        }
    }

    /// <summary>
    /// Profile elevation entry (ID 2): reads the elevation of the given profile at a station.
    /// </summary>
    internal class ProfileElevationClass : CorridorPropertyClass
    {
        internal string Precision;

        internal ProfileElevationClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        { }

        internal void SetSelectedData(object _precision)
        {
            // Stored text is later used directly as the double format string in Value.
            this.Precision = _precision.ToString();
        }

        internal string Value(double _station, Profile _profile)
        {
            try
            {
                // Elevation at the requested station comes from the profile object.
                double _value = _profile.ElevationAt(_station);
                // Precision acts as a .NET numeric format, for example 123.456 with "0.00" gives
                // "123.46".
                return _value.ToString(this.Precision);
            }
            catch
            {
                // Any exception from the profile call or from formatting yields an empty string.
                return "";
            }
        }

        /// <summary>
        /// Same elevation as Value but unformatted, for use in formulas.
        /// </summary>
        internal double ValueD(double _station, Profile _profile)
        {
            try
            {
                return _profile.ElevationAt(_station);
            }
            catch
            {
                // NaN here makes any formula that uses this elevation evaluate to NaN.
                return double.NaN;
            }
        }
    }

    /// <summary>
    /// Alignment northing entry (ID 3): the Y coordinate of the alignment point at a station.
    /// </summary>
    internal class AlignmentPointNorthingClass : CorridorPropertyClass
    {
        internal string Precision;

        internal AlignmentPointNorthingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        { }

        internal void SetSelectedData(object _precision)
        {
            // Stored before Value so that the northing is formatted with the requested precision.
            this.Precision = _precision.ToString();
        }

        internal string Value(double _station, Alignment _alignment)
        {
            try
            {
                double _northing = 0;
                double _easting = 0;
                // Offset 0 places the point on the alignment itself; PointLocation returns both
                // coordinates through the ref arguments, and only the northing is used.
                _alignment.PointLocation(_station, 0, ref _easting, ref _northing);
                // Formats the northing with Precision, for example "0.000" gives three decimals.
                return _northing.ToString(this.Precision);
            }
            catch
            {
                // Any exception from PointLocation or from formatting yields an empty string.
                return "";
            }
        }

        /// <summary>
        /// Unformatted northing for formulas, computed with the same zero offset as Value.
        /// </summary>
        internal double ValueD(double _station, Alignment _alignment)
        {
            try
            {
                double _northing = 0;
                double _easting = 0;
                _alignment.PointLocation(_station, 0, ref _easting, ref _northing);
                return _northing;
            }
            catch
            {
                // NaN on failure carries through the formula arithmetic.
                return double.NaN;
            }
        }
    }

    /// <summary>
    /// Alignment easting entry (ID 4): the X coordinate of the alignment point at a station,
    /// computed the same way as the northing entry.
    /// </summary>
    internal class AlignmentPointEastingClass : CorridorPropertyClass
    {
        internal string Precision;

        internal AlignmentPointEastingClass(int _id, string _name, CodeTypeEnum _codetype, bool _isdouble) : base(_id, _name, SubassemblyElementEnum.None, _codetype, _isdouble)
        { }

        internal void SetSelectedData(object _precision)
        {
            // Stored as text and used as the format string in Value.
            this.Precision = _precision.ToString();
        }

        internal string Value(double _station, Alignment _alignment)
        {
            try
            {
                double _northing = 0;
                double _easting = 0;
                // The same zero-offset PointLocation call fills both coordinates, and here the
                // easting is the one returned.
                _alignment.PointLocation(_station, 0, ref _easting, ref _northing);
                return _easting.ToString(this.Precision);
            }
            catch
            {
                // Any exception from PointLocation or from formatting yields an empty string.
                return "";
            }
        }

        /// <summary>
        /// Unformatted easting for formulas; on any exception it returns NaN, like the other ValueD
        /// methods.
        /// </summary>
        internal double ValueD(double _station, Alignment _alignment)
        {
            try
            {
                double _northing = 0;
                double _easting = 0;
                _alignment.PointLocation(_station, 0, ref _easting, ref _northing);
                return _easting;
            }
            catch
            {
                return double.NaN;
            }
        }
    }
}
