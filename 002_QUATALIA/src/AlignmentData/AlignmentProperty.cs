/*
 * Describes the properties an alignment report can show and looks them up. AlignmentPropertyClass
 * holds one property: its ID, display name, report type and two flags, one for a formula and one
 * for a numeric value. AlignmentPropertiesClass keeps three fixed catalogs, one for each report
 * type. It fills WinForms combo boxes with the names of built-in properties. It also resolves a
 * name or an ID to a property, checking the built-in catalog first and then the formulas stored in
 * MainDialog.formulas.Alignments for the same report type. IDs repeat across the three catalogs,
 * so every lookup needs the report type as well as the name or ID.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace QUATALIA.AlignmentData
{
    /// <summary>
    /// One property that can go into an alignment report. It is either a built-in entry from a
    /// catalog or a wrapper around a user formula (IsFormula true). IsDouble is true for properties
    /// that carry a numeric value.
    /// </summary>
    class AlignmentPropertyClass
    {
        /// <summary>
        /// Sets only the two flags. ID stays 0, Name stays null and ReportType keeps the enum's
        /// default value until the caller assigns them.
        /// </summary>
        internal AlignmentPropertyClass(bool _isformula = false, bool _isdouble = false)
        {
            this.IsFormula = _isformula;
            this.IsDouble = _isdouble;
        }

        /// <summary>
        /// Wraps a formula so it can be handled like a built-in property. Only ID and Name are
        /// copied from the formula. A formula is always treated as numeric, so IsDouble is set to
        /// true whatever the formula holds.
        /// </summary>
        internal AlignmentPropertyClass(FormulaClass _formula, AlignmentReportTypeEnum _type)
        {
            ID = _formula.ID;
            Name = _formula.Name;
            ReportType = _type;
            IsFormula = true;
            IsDouble = true;
        }

        /// <summary>
        /// Used by the fixed catalogs below, so every entry built here has IsFormula set to false.
        /// </summary>
        internal AlignmentPropertyClass(
            int _id, string _name, AlignmentReportTypeEnum _type, bool _isdouble)
        {
            ID = _id;
            Name = _name;
            ReportType = _type;
            IsFormula = false;
            IsDouble = _isdouble;
        }

        /// <summary>
        /// Unique only within one ReportType. For example, ID 6 appears in all three catalogs and
        /// names a different property in each.
        /// </summary>
        internal int ID { get; set; }
        internal string Name { get; set; }
        internal AlignmentReportTypeEnum ReportType { get; set; }
        internal bool IsFormula { get; set; }
        internal bool IsDouble { get; set; }
    }

    /// <summary>
    /// Static catalogs of built-in properties plus lookup and combo-fill helpers. None of them
    /// needs an instance, so the constructor is never required.
    /// </summary>
    class AlignmentPropertiesClass
    {
        internal AlignmentPropertiesClass() { }

        /// <summary>
        /// Every read builds a new list of new objects. Changes made to a returned entry are lost
        /// on the next read, and two reads never return the same instances. The list holds IDs 5
        /// through 41, which is 37 entries. IsDouble is false for IDs 5, 40 and 41 and true for all
        /// the others.
        /// </summary>
        internal static List<AlignmentPropertyClass> ByElements
        {
            get
            {
                return new List<AlignmentPropertyClass>
                {
                    new AlignmentPropertyClass(5, "Тип элемента", AlignmentReportTypeEnum.ByElements, false),
                    new AlignmentPropertyClass(6, "Длина", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(7, "Длина хорды", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(8, "Высота сегмента", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(9, "Внешняя секущая",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(10, "Внешний прямой участок", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(11, "Короткий прямой участок", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(12, "Длинный прямой участок", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(13, "Радиус", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(14, "Внутренний радиус",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(15, "Внешний радиус",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(16, "Направление", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(17, "Начальное направление", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(18, "Конечное направление", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(19, "Направление хорды",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(20, "Дельта-угол", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(21, "Прилежащий угол ТП", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(22, "Начальный пикет", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(23, "Конечный пикет", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(24, "Пикет ТП", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(25, "Начальное восточное положение",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(26, "Начальное северное положение",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(27, "Конечное восточное положение",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(28, "Конечное северное положение",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(29, "Восточное положение ТП", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(30, "Северное положение ТП", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(31, "Восточное положение центра", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(32, "Северное положение центра",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(33, "Восточное положение радиальной точки",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(34, "Северное положение радиальной точки",  AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(35, "Вся ось X", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(36, "Вся ось Y", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(37, "A", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(38, "P", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(39, "K", AlignmentReportTypeEnum.ByElements, true),
                    new AlignmentPropertyClass(40, "Простая / составная", AlignmentReportTypeEnum.ByElements, false),
                    new AlignmentPropertyClass(41, "Входящая / исходящая", AlignmentReportTypeEnum.ByElements, false)
                };
            }
        }

        /// <summary>
        /// A new list on every read, as with ByElements. It holds IDs 6 through 13, which is eight
        /// entries. Only ID 6 is non-numeric.
        /// </summary>
        internal static List<AlignmentPropertyClass> ByPoints
        {
            get
            {
                return new List<AlignmentPropertyClass>
                {
                    new AlignmentPropertyClass(6, "Тип точки", AlignmentReportTypeEnum.ByPoints, false),
                    new AlignmentPropertyClass(7, "Пикет", AlignmentReportTypeEnum.ByPoints, true),
                    new AlignmentPropertyClass(8, "Отметка профиля", AlignmentReportTypeEnum.ByPoints, true),
                    new AlignmentPropertyClass(9, "Восточное положение",  AlignmentReportTypeEnum.ByPoints, true),
                    new AlignmentPropertyClass(10, "Северное положение",  AlignmentReportTypeEnum.ByPoints, true),
                    new AlignmentPropertyClass(11, "Расстояние до предыдущей точки", AlignmentReportTypeEnum.ByPoints, true),
                    new AlignmentPropertyClass(12, "Расстояние до трассы", AlignmentReportTypeEnum.ByPoints, true),
                    new AlignmentPropertyClass(13, "Радиус", AlignmentReportTypeEnum.ByPoints, true)
                };
            }
        }

        /// <summary>
        /// A new list on every read. Its IDs start at 0 and run to 21, which is 22 entries. Only ID
        /// 5 is non-numeric.
        /// </summary>
        internal static List<AlignmentPropertyClass> ByPIs
        {
            get
            {
                return new List<AlignmentPropertyClass>
                {
                    new AlignmentPropertyClass(0, "Номер вершины угла поворота", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(1, "Пикет вершины", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(2, "Восточное положение вершины", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(3, "Северное положение вершины", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(4, "Угол поворота", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(5, "Направление", AlignmentReportTypeEnum.ByPIs, false),
                    new AlignmentPropertyClass(6, "Радиус кривой", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(7, "Длина кривой", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(8, "Тангенс 1", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(9, "Тангенс 2", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(10, "Длина переходной 1", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(11, "Длина переходной 2", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(12, "Биссектриса", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(13, "Домер", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(14, "Начальный ПК кривой", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(15, "Конечный ПК кривой", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(16, "Начальный ПК переходной 1", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(17, "Конечный ПК переходной 1", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(18, "Начальный ПК переходной 2", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(19, "Конечный ПК переходной 2", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(20, "Расстояние до предыдущей вершины", AlignmentReportTypeEnum.ByPIs, true),
                    new AlignmentPropertyClass(21, "Длина прямой вставки до предыдущей вершины", AlignmentReportTypeEnum.ByPIs, true)
                };
            }
        }

        /// <summary>
        /// Puts the names of the built-in properties for the given report type into the combo box,
        /// in catalog order. Formula names from MainDialog.formulas are not added here, although
        /// GetPropertyByName can resolve them.
        /// </summary>
        internal static void FillProperties(ref ComboBox _cb, AlignmentReportTypeEnum _type)
        {
            // Clears first so that switching report types replaces the list instead of adding to
            // it.
            _cb.Items.Clear();
            // If the report type matches none of the three cases, the box stays empty and the
            // selection step below is skipped.
            switch (_type)
            {
                case AlignmentReportTypeEnum.ByElements:
                    foreach (AlignmentPropertyClass _a in ByElements)
                        _cb.Items.Add(_a.Name);
                    break;
                case AlignmentReportTypeEnum.ByPoints:
                    foreach (AlignmentPropertyClass _a in ByPoints)
                        _cb.Items.Add(_a.Name);
                    break;
                case AlignmentReportTypeEnum.ByPIs:
                    foreach (AlignmentPropertyClass _a in ByPIs)
                        _cb.Items.Add(_a.Name);
                    break;
            }
            // Selects the first name so the box never shows a blank choice after filling. Setting
            // SelectedIndex to 0 on an empty box would throw, which is why the count is checked.
            if (_cb.Items.Count > 0)
            {
                _cb.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Does the same as the ComboBox overload but for a grid cell, and it can also restore an
        /// earlier choice through _prop. The cell's Value holds the item text, so callers pass a
        /// property name, not an ID.
        /// </summary>
        internal static void FillProperties(ref DataGridViewComboBoxCell _cb, AlignmentReportTypeEnum _type, string _prop = "")
        {
            _cb.Items.Clear();
            switch (_type)
            {
                case AlignmentReportTypeEnum.ByElements:
                    foreach (AlignmentPropertyClass _a in ByElements)
                        _cb.Items.Add(_a.Name);
                    break;
                case AlignmentReportTypeEnum.ByPoints:
                    foreach (AlignmentPropertyClass _a in ByPoints)
                        _cb.Items.Add(_a.Name);
                    break;
                case AlignmentReportTypeEnum.ByPIs:
                    foreach (AlignmentPropertyClass _a in ByPIs)
                        _cb.Items.Add(_a.Name);
                    break;
            }
            // With no items the Value is left untouched, so the cell keeps whatever it held
            // before.
            if (_cb.Items.Count > 0)
            {
                // _prop is assigned as given and is not checked against the items just added. An
                // empty string means no earlier choice, so the first catalog name is used.
                if (_prop != "")
                    _cb.Value = _prop;
                else
                    _cb.Value = _cb.Items[0];
            }
        }

        /// <summary>
        /// Resolves a display name to a property by comparing lowercased strings, so case is
        /// ignored: "РАДИУС" with ByPoints returns the ID 13 entry. Built-in entries are searched
        /// before formulas. A formula named like a built-in property of the same report type is
        /// therefore never returned from here. Calling ToLower on _name means _name must not be
        /// null.
        /// </summary>
        internal static AlignmentPropertyClass GetPropertyByName(string _name, AlignmentReportTypeEnum _reporttype)
        {
            switch (_reporttype)
            {
                case AlignmentReportTypeEnum.ByElements:
                    foreach (AlignmentPropertyClass _a in ByElements)
                        if (_a.Name.ToLower() == _name.ToLower())
                            return _a;
                    // Reached only when no built-in name matched. A matching formula is wrapped in
                    // a new AlignmentPropertyClass on each call.
                    foreach (FormulaClass _a in MainDialog.formulas.Alignments.ByElements)
                        if (_a.Name.ToLower() == _name.ToLower())
                            return new AlignmentPropertyClass(_a, AlignmentReportTypeEnum.ByElements);
                    break;
                case AlignmentReportTypeEnum.ByPoints:
                    foreach (AlignmentPropertyClass _a in ByPoints)
                        if (_a.Name.ToLower() == _name.ToLower())
                            return _a;
                    foreach (FormulaClass _a in MainDialog.formulas.Alignments.ByPoints)
                        if (_a.Name.ToLower() == _name.ToLower())
                            return new AlignmentPropertyClass(_a, AlignmentReportTypeEnum.ByPoints);
                    break;
                case AlignmentReportTypeEnum.ByPIs:
                    foreach (AlignmentPropertyClass _a in ByPIs)
                        if (_a.Name.ToLower() == _name.ToLower())
                            return _a;
                    foreach (FormulaClass _a in MainDialog.formulas.Alignments.ByPIs)
                        if (_a.Name.ToLower() == _name.ToLower())
                            return new AlignmentPropertyClass(_a, AlignmentReportTypeEnum.ByPIs);
                    break;
            }
            // Reached when nothing matched or when the report type has no case above. Callers must
            // handle null.
            return null;
        }

        /// <summary>
        /// Resolves an ID within one report type, built-in entries first. For example, ID 6 gives
        /// "Радиус кривой" under ByPIs, the point-type entry under ByPoints and the length entry
        /// under ByElements. A formula whose ID equals a built-in ID of the same type is never
        /// returned, because the built-in entry matches first.
        /// </summary>
        internal static AlignmentPropertyClass GetPropertyByID(int _id, AlignmentReportTypeEnum _reporttype)
        {
            switch (_reporttype)
            {
                case AlignmentReportTypeEnum.ByElements:
                    foreach (AlignmentPropertyClass _a in ByElements)
                        if (_a.ID == _id)
                            return _a;
                    // Formula IDs are compared only after the built-in catalog is used up. The
                    // match is wrapped in a new instance, so the result is never the stored
                    // FormulaClass object.
                    foreach (FormulaClass _a in MainDialog.formulas.Alignments.ByElements)
                        if (_a.ID == _id)
                            return new AlignmentPropertyClass(_a, AlignmentReportTypeEnum.ByElements);
                    break;
                case AlignmentReportTypeEnum.ByPoints:
                    foreach (AlignmentPropertyClass _a in ByPoints)
                        if (_a.ID == _id)
                            return _a;
                    foreach (FormulaClass _a in MainDialog.formulas.Alignments.ByPoints)
                        if (_a.ID == _id)
                            return new AlignmentPropertyClass(_a, AlignmentReportTypeEnum.ByPoints);
                    break;
                case AlignmentReportTypeEnum.ByPIs:
                    foreach (AlignmentPropertyClass _a in ByPIs)
                        if (_a.ID == _id)
                            return _a;
                    foreach (FormulaClass _a in MainDialog.formulas.Alignments.ByPIs)
                        if (_a.ID == _id)
                            return new AlignmentPropertyClass(_a, AlignmentReportTypeEnum.ByPIs);
                    break;
            }
            // Returns null when the ID is unknown for this report type or the report type has no
            // case above.
            return null;
        }

    }
}
