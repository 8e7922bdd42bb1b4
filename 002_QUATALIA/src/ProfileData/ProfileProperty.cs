/*
 * Defines the catalogue of profile report properties: two fixed lists, one for element-based
 * reports and one for PVI-based reports. Each entry carries a numeric ID, a display name, its
 * report type and whether its value is numeric. The FillProperties overloads load the fixed names
 * of a chosen report type into a combo box or a grid cell. GetPropertyByName and GetPropertyByID
 * turn a name or ID back into a property, searching the fixed list first and then the user
 * formulas held in MainDialog.formulas.Profiles. A formula match is wrapped in a new property
 * marked as a formula and as numeric.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace QUATALIA.ProfileData
{
	#region Casual classes
	/// <summary>
	/// One selectable report column. IsDouble separates numeric values from text ones such as the
	/// type fields, and IsFormula marks entries built from a FormulaClass.
	/// </summary>
	internal class ProfilePropertyClass
	{
		internal int ID { get; set; }
		internal string Name { get; set; }
		internal ProfileReportTypeEnum ReportType { get; set; }
		internal bool IsFormula { get; set; }
		internal bool IsDouble { get; set; }
		/// <summary>
		/// Leaves ID at zero and Name null, so callers must set them after construction.
		/// </summary>
		internal ProfilePropertyClass(bool _isformula = false, bool _isdouble = false) { IsFormula = _isformula; IsDouble = _isdouble; }
		/// <summary>
		/// Copies ID and Name from the formula, and treats every formula result as numeric.
		/// </summary>
		internal ProfilePropertyClass(FormulaClass _formula, ProfileReportTypeEnum _type)
		{
			ID = _formula.ID;
			Name = _formula.Name;
			ReportType = _type;
			IsFormula = true;
			IsDouble = true;
		}
		internal ProfilePropertyClass(int _id, string _name, ProfileReportTypeEnum _type, bool _isdouble)
		{
			ID = _id; Name = _name; ReportType = _type; IsFormula = false; IsDouble = _isdouble;
		}
	}
	internal class ProfilePropertiesClass
	{
		/// <summary>
		/// Each get builds a fresh list of new instances, so a caller can change the returned items
		/// without affecting later reads. IDs run from 1 to 23, and only the entries with IDs 1 and
		/// 19 are non-numeric.
		/// </summary>
		internal static List<ProfilePropertyClass> ByElements
		{
			get
			{
				return new List<ProfilePropertyClass>()
				{
					new ProfilePropertyClass(1, "Тип элемента", ProfileReportTypeEnum.ByElements, false),
					new ProfilePropertyClass(2, "Начальный пикет", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(3, "Конечный пикет", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(4, "Горизонтальная длина", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(5, "Длина", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(6, "Асимметричная длина 1", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(7, "Асимметричная длина 2", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(8, "Начальная отметка", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(9, "Конечная отметка", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(10, "Изменение отметки", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(11, "Радиус", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(12, "Значение К", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(13, "Уклон", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(14, "Входящий уклон", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(15, "Исходящий уклон", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(16, "Изменение уклона", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(17, "Пикет верхней/нижней точки кривой", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(18, "Отметка верхней/нижней точки кривой", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(19, "Тип кривой", ProfileReportTypeEnum.ByElements, false),

					new ProfilePropertyClass(20, "Восточное положение начальной точки по трассе", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(21, "Северное положение начальной точки по трассе", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(22, "Восточное положение конечной точки по трассе", ProfileReportTypeEnum.ByElements, true),
					new ProfilePropertyClass(23, "Северное положение конечной точки по трассе", ProfileReportTypeEnum.ByElements, true),
				};
			}
		}
		/// <summary>
		/// Follows the same pattern as ByElements, with IDs 1 to 15, where only ID 1 is
		/// non-numeric.
		/// </summary>
		internal static List<ProfilePropertyClass> ByPVIs
		{
			get
			{
				return new List<ProfilePropertyClass>()
				{
					new ProfilePropertyClass(1, "Тип точки", ProfileReportTypeEnum.ByPVIs, false),
					new ProfilePropertyClass(2, "Пикет", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(3, "Отметка", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(4, "Уклон", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(5, "Входящий уклон", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(6, "Исходящий уклон", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(7, "Изменение уклона", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(8, "Радиус", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(9, "Длина кривой", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(10, "Асимметричная длина 1", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(11, "Асимметричная длина 2", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(12, "Разница отметок профилей", ProfileReportTypeEnum.ByPVIs, true),

					new ProfilePropertyClass(13, "Восточное положение точки трассы", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(14, "Северное положение точки трассы", ProfileReportTypeEnum.ByPVIs, true),
					new ProfilePropertyClass(15, "Расстояние до предыдущей точки", ProfileReportTypeEnum.ByPVIs, true),
				};
			}
		}

		/// <summary>
		/// Adds only the fixed names, never formula names, in list order, so an item's index equals
		/// its ID minus one.
		/// </summary>
		internal static void FillProperties(ref ComboBox _cb, ProfileReportTypeEnum _type)
		{
			_cb.Items.Clear();
			switch (_type)
			{
				case ProfileReportTypeEnum.ByElements:
					{
						foreach (ProfilePropertyClass prop in ByElements)
							_cb.Items.Add(prop.Name);
						break;
					}
				case ProfileReportTypeEnum.ByPVIs:
					{
						foreach (ProfilePropertyClass prop in ByPVIs)
							_cb.Items.Add(prop.Name);
						break;
					}
			}
			// A report type other than the two handled leaves the box empty, and then nothing is
			// selected.
			if (_cb.Items.Count > 0)
				_cb.SelectedIndex = 0;
		}
		internal static void FillProperties(ref DataGridViewComboBoxCell _cb, ProfileReportTypeEnum _type, string _prop = "")
		{
			_cb.Items.Clear();
			switch (_type)
			{
				case ProfileReportTypeEnum.ByElements:
					{
						foreach (ProfilePropertyClass prop in ByElements)
							_cb.Items.Add(prop.Name);
						break;
					}
				case ProfileReportTypeEnum.ByPVIs:
					{
						foreach (ProfilePropertyClass prop in ByPVIs)
							_cb.Items.Add(prop.Name);
						break;
					}
			}

			// A non-empty _prop is set as the cell value without checking that it is among the
			// items, while an empty _prop falls back to the first name. Nothing is assigned when
			// the list stayed empty.
			if (_cb.Items.Count > 0)
				if (_prop != "")
					_cb.Value = _prop;
				else
					_cb.Value = _cb.Items[0];
		}

		/// <summary>
		/// Matching ignores case by lowering both sides, so "уклон" finds entry 13 of ByElements.
		/// For either handled type, a null _name throws NullReferenceException at the first
		/// comparison. Fixed entries are tried first, so a formula that shares a fixed name is not
		/// returned. The method returns null when nothing matches or when the type is neither case.
		/// </summary>
		internal static ProfilePropertyClass GetPropertyByName(string _name, ProfileReportTypeEnum _reporttype)
		{
			switch (_reporttype)
			{
				case ProfileReportTypeEnum.ByElements:
					{
						foreach (ProfilePropertyClass prop in ByElements)
							if (prop.Name.ToLower() == _name.ToLower())
								return prop;
						// Each formula hit yields a new wrapper object, so repeated lookups do not
						// return the same instance.
						foreach (FormulaClass prop in MainDialog.formulas.Profiles.ByElements)
							if (prop.Name.ToLower() == _name.ToLower())
								return new ProfilePropertyClass(prop, ProfileReportTypeEnum.ByElements);
						break;
					}
				case ProfileReportTypeEnum.ByPVIs:
					{
						foreach (ProfilePropertyClass prop in ByPVIs)
							if (prop.Name.ToLower() == _name.ToLower())
								return prop;
						foreach (FormulaClass prop in MainDialog.formulas.Profiles.ByPVIs)
							if (prop.Name.ToLower() == _name.ToLower())
								return new ProfilePropertyClass(prop, ProfileReportTypeEnum.ByPVIs);
						break;
					}
			}
			return null;
		}
		/// <summary>
		/// Uses the same search order as GetPropertyByName, but matches the exact ID. Because the
		/// fixed IDs start at 1, a ByElements formula with ID 5 is never reached here, since fixed
		/// entry 5 matches first.
		/// </summary>
		internal static ProfilePropertyClass GetPropertyByID(int _id, ProfileReportTypeEnum _reporttype)
		{
			switch (_reporttype)
			{
				case ProfileReportTypeEnum.ByElements:
					{
						foreach (ProfilePropertyClass prop in ByElements)
							if (prop.ID == _id)
								return prop;
						foreach (FormulaClass prop in MainDialog.formulas.Profiles.ByElements)
							if (prop.ID == _id)
								return new ProfilePropertyClass(prop, ProfileReportTypeEnum.ByElements);
						break;
					}
				case ProfileReportTypeEnum.ByPVIs:
					{
						foreach (ProfilePropertyClass prop in ByPVIs)
							if (prop.ID == _id)
								return prop;
						foreach (FormulaClass prop in MainDialog.formulas.Profiles.ByPVIs)
							if (prop.ID == _id)
								return new ProfilePropertyClass(prop, ProfileReportTypeEnum.ByPVIs);
						break;
					}
			}
			return null;
		}
	}
	#endregion
}
