/*
 * Builds and validates the settings for a report on a Civil 3D alignment: the site and alignment,
 * the report type, the station range, the output target and a table of report columns. The grid
 * holds one report column per grid column, while its rows are fixed parameter slots whose layout
 * depends on the report type; the rows are built when the first column is added. The handlers keep
 * the shared fields st, align and reporttype in step with the combos. setdata restores all of this
 * from an XML template by driving the same controls and handlers a user would. Check validates the
 * inputs and copies them into the internal fields, and GetColumns turns each grid column into an
 * AlignmentColumnClass.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Label = System.Windows.Forms.Label;

namespace QUATALIA.AlignmentData
{
	public class AlignmentControl : UserControl
	{
		/// <summary>
		/// Before parsing, a comma in the text is replaced by a period, so a value typed as "20,5"
		/// reaches Double.TryParse as "20.5".
		/// </summary>
		string s1 = ",";
		string s2 = ".";

		internal Editor ed;
		internal Database db;
		internal CivilDocument civildoc;
		internal Site st;
		internal Alignment align;

		/// <summary>
		/// These fields are filled by Check and by the event handlers. stationrange is 0 for the
		/// automatic range and 1 for the manual range.
		/// </summary>
		internal AlignmentReportTypeEnum reporttype;
		internal OutputTypeEnum output;
		internal int stationrange;
		internal double startstation;
		internal double endstation;
		internal double interval;
		internal bool geometry;
		/// <summary>
		/// These hold cell values captured in CellBeginEdit, so that CellEndEdit can put them back
		/// when an edit fails validation.
		/// </summary>
		object oldwidth;
		object oldheader;
		private IContainer components;
		private GroupBox gb_table;
		private Button button_delete;
		private Button button_add;
		private DataGridView dgv_table;
		private GroupBox gb_output;
		private RadioButton rb_outexcel;
		private RadioButton rb_outacad;
		private GroupBox gb_stationrange;
		private RadioButton rb_stationauto;
		private RadioButton rb_stationmanual;
		private TextBox tb_startstation;
		private TextBox tb_endstation;
		private Label label_endstation;
		private Label label_startstation;
		private GroupBox gb_properties;
		private GroupBox gb_alignmentpoints;
		private Label label_interval;
		internal ComboBox cb_reporttype;
		private Label label_reporttype;
		private ComboBox cb_properties;
		private Label label_properties;
		private GroupBox gb_alignment;
		private ComboBox cb_sites;
		private TextBox tb_align_end;
		private ComboBox cb_alignments;
		private TextBox tb_align_start;
		private Label label_sites;
		private Label label_alignments;
		private Label label_align_start;
		private Label label_align_end;
		private TextBox tb_interval;
		private CheckBox chb_aligngeometry;
		private Button button_pickalignment;

		/// <summary>
		/// The formula collection is stored in the static MainDialog.formulas, which both
		/// fillformulas overloads read, so constructing another control replaces the formulas seen
		/// by every instance.
		/// </summary>
		public AlignmentControl(Database _db, Editor _ed, CivilDocument _doc, FormulaCollectionClass _formulas)
		{
			InitializeComponent();

			ed = _ed;
			db = _db;
			civildoc = _doc;
			MainDialog.formulas = _formulas;
			;
		}

		#region Вспомогательные методы

		/// <summary>
		/// Rows are added only when the first column arrives (see createinitrows), so removing all
		/// columns resets the table layout for the next add.
		/// </summary>
		internal void ClearDGV()
		{
			dgv_table.Columns.Clear();
		}

		/// <summary>
		/// Returns false at the first failure and shows a warning. The fields assigned before that
		/// point keep their new values. The interval must parse and be greater than zero, so "0"
		/// and "-5" are both rejected.
		/// </summary>
		internal bool Check()
		{
			geometry = chb_aligngeometry.Checked;
			if (!Double.TryParse(tb_interval.Text.Replace(s1, s2), out interval) || interval <= 0)
			{
				TaskDialogClass.SimpleTaskDialog("Значение интервала имеет неверный формат, введите число!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
				return false;
			};
			if (rb_stationauto.Checked) { stationrange = 0; }
			else { stationrange = 1; }
			// In manual mode the "+" is dropped and the comma form is tried first, then the raw
			// text. For example, "1+20,50" becomes "120,50", then "120.50", then 120.5. In
			// automatic mode startstation and endstation keep the values set from the alignment.
			if (stationrange == 1 && !(Double.TryParse(tb_startstation.Text.Replace("+", "").Replace(s1, s2), out startstation) ||
				Double.TryParse(tb_startstation.Text.Replace("+", ""), out startstation)))
			{
				TaskDialogClass.SimpleTaskDialog("Значение начального пикета имеет неверный формат, введите число!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
				return false;
			};
			if (stationrange == 1 && !(Double.TryParse(tb_endstation.Text.Replace("+", "").Replace(s1, s2), out endstation) ||
				Double.TryParse(tb_endstation.Text.Replace("+", ""), out endstation)))
			{
				TaskDialogClass.SimpleTaskDialog("Значение конечного пикета имеет неверный формат, введите число!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
				return false;
			};

			if (rb_outexcel.Checked) { output = OutputTypeEnum.ToExcel; }
			else { output = OutputTypeEnum.ToAutoCAD; }

			// A report with no columns is refused.
			if (dgv_table.ColumnCount == 0)
			{
				TaskDialogClass.SimpleTaskDialog("В таблице отсутствуют столбцы!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
				return false;
			};

			// In a points report, row 1 holds the property name. Property ID 12 needs a value in
			// row 2 (the second alignment), and ID 8 needs a value in row 3 (the profile).
			// item.DataGridView is dgv_table itself.
			if (reporttype == AlignmentReportTypeEnum.ByPoints)
			{
				foreach (DataGridViewColumn item in dgv_table.Columns)
				{
					new AlignmentPropertyClass(false, false);
					if (AlignmentPropertiesClass.GetPropertyByName(item.DataGridView.Rows[1].Cells[item.Index].Value.ToString()
																	, AlignmentReportTypeEnum.ByPoints).ID
						== 12 //свойство - трасса 2
						&& item.DataGridView.Rows[2].Cells[item.Index].Value == null)
					{
						TaskDialogClass.SimpleTaskDialog("Для одного из столбцов не выбрана Трасса 2!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
						return false;
					}
				}
			}

			if (reporttype == AlignmentReportTypeEnum.ByPoints)
			{
				foreach (DataGridViewColumn item in dgv_table.Columns)
				{
					new AlignmentPropertyClass(false, false);
					if (AlignmentPropertiesClass.GetPropertyByName(item.DataGridView.Rows[1].Cells[item.Index].Value.ToString()
																	, AlignmentReportTypeEnum.ByPoints).ID
						== 8 //свойство - проект
						&& item.DataGridView.Rows[3]
							.Cells[item.Index].Value == null)
					{
						TaskDialogClass.SimpleTaskDialog("Для одного из столбцов не выбран Профиль!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
						return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Columns are visited in the order of the Columns collection. Because the grid allows
		/// column reordering, a column the user drags keeps its index and only changes
		/// DisplayIndex.
		/// </summary>
		internal List<AlignmentColumnClass> GetColumns()
		{
			List<AlignmentColumnClass> acs = new List<AlignmentColumnClass>();

			foreach (DataGridViewColumn dc in dgv_table.Columns)
			{
				acs.Add(new AlignmentColumnClass(dc, reporttype, civildoc));
			}
			return acs;
		}

		#endregion

		#region Методы

		/// <summary>
		/// Fills the manual station boxes with the alignment's start and end stations, formatted
		/// with station equations, and stores the numeric values. With no alignment the boxes are
		/// only cleared, and startstation and endstation keep their old numbers.
		/// </summary>
		void setstationrangeauto()
		{
			tb_startstation.Clear();
			tb_endstation.Clear();
			if (align != null)
			{
				tb_startstation.Text = align.GetStationStringWithEquations(align.StartingStation);
				tb_endstation.Text = align.GetStationStringWithEquations(align.EndingStation);
				startstation = align.StartingStation;
				endstation = align.EndingStation;
			}
		}

		/// <summary>
		/// Does the same for the read-only display boxes. It writes the same startstation and
		/// endstation values as setstationrangeauto.
		/// </summary>
		void getalignmentstations()
		{
			tb_align_start.Clear();
			tb_align_end.Clear();
			if (align != null)
			{
				tb_align_start.Text = align.GetStationStringWithEquations(align.StartingStation);
				tb_align_end.Text = align.GetStationStringWithEquations(align.EndingStation);
				startstation = align.StartingStation;
				endstation = align.EndingStation;
			}
		}
		/// <summary>
		/// Removes the column of the first selected cell; MultiSelect is off, so at most one cell
		/// is selected. The grid then scrolls to the last remaining column.
		/// </summary>
		void deletecolumn()
		{
			if (dgv_table.SelectedCells.Count > 0)
			{
				dgv_table.Columns.RemoveAt(dgv_table.SelectedCells[0].ColumnIndex);
			}
			if (dgv_table.ColumnCount > 0)
			{
				dgv_table.FirstDisplayedScrollingColumnIndex = dgv_table.ColumnCount - 1;
			}
		}

		/// <summary>
		/// The new column is named after its index, so the third column is named "2". The order of
		/// steps matters: createinitrows builds rows only once the count is 1, so it must run after
		/// Columns.Add, and fillcolumndata then writes into those rows.
		/// </summary>
		void addcolumn()
		{
			int i = dgv_table.ColumnCount;
			dgv_table.Columns.Add(i.ToString(), "");
			dgv_table.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
			dgv_table.Columns[i].Width = 120;
			createinitrows();
			fillcolumndata(i);
			if (dgv_table.ColumnCount > 0)
			{
				dgv_table.FirstDisplayedScrollingColumnIndex = dgv_table.ColumnCount - 1;
			}
		}

		/// <summary>
		/// ByElements and ByPIs use four rows: header, property, precision and width. ByPoints uses
		/// six: header, property, second alignment, profile, precision and width. Later columns
		/// reuse these rows, and the row indices here are the ones hard-coded in Check, setdata and
		/// the edit handlers.
		/// </summary>
		void createinitrows()
		{
			switch (dgv_table.ColumnCount)
			{
				case 0:
					dgv_table.Rows.Clear();
					break;
				case 1:
					switch (reporttype)
					{
						case AlignmentReportTypeEnum.ByElements:
							dgv_table.Rows.Add(createdgvrow("Заголовок", true));
							dgv_table.Rows.Add(createdgvrow("Свойство"));
							dgv_table.Rows.Add(createdgvrow("Точность"));
							dgv_table.Rows.Add(createdgvrow("Ширина"));
							break;
						case AlignmentReportTypeEnum.ByPoints:
							dgv_table.Rows.Add(createdgvrow("Заголовок", true));
							dgv_table.Rows.Add(createdgvrow("Свойство"));
							dgv_table.Rows.Add(createdgvrow("Трасса 2"));
							dgv_table.Rows.Add(createdgvrow("Профиль"));
							dgv_table.Rows.Add(createdgvrow("Точность"));
							dgv_table.Rows.Add(createdgvrow("Ширина"));
							break;
						case AlignmentReportTypeEnum.ByPIs:
							dgv_table.Rows.Add(createdgvrow("Заголовок", true));
							dgv_table.Rows.Add(createdgvrow("Свойство"));
							dgv_table.Rows.Add(createdgvrow("Точность"));
							dgv_table.Rows.Add(createdgvrow("Ширина"));
							break;
						default:
							break;
					}
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// A header row is 36 pixels high and wraps its text; every other row is 18 pixels on a
		/// single line.
		/// </summary>
		DataGridViewRow createdgvrow(string _name, bool _isheader = false)
		{
			DataGridViewRow dvr = new DataGridViewRow();
			dvr.HeaderCell.Value = _name;
			dvr.ReadOnly = false;
			dvr.Resizable = DataGridViewTriState.False;
			if (_isheader)
			{
				dvr.Height = 36;
				dvr.DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			}
			else
			{
				dvr.Height = 18;
				dvr.DefaultCellStyle.WrapMode = DataGridViewTriState.False;
			}
			return dvr;
		}

		/// <summary>
		/// cb_properties must have a selected item. The property list is the built-in properties
		/// followed by the formula names. In a points report, the alignment combo is filled only
		/// for property ID 12 and the profile combo only for ID 8. The other combo stays empty, has
		/// no value, and is therefore made read-only by the loop below.
		/// </summary>
		void fillcolumndata(int _colindex)
		{
			DataGridViewComboBoxCell props = new DataGridViewComboBoxCell();
			DataGridViewComboBoxCell prec = new DataGridViewComboBoxCell();
			DataGridViewComboBoxCell aligns = new DataGridViewComboBoxCell();
			DataGridViewComboBoxCell profiles = new DataGridViewComboBoxCell();
			//поле дропдоун скрыто
			props.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
			prec.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
			aligns.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
			profiles.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;

			AlignmentPropertiesClass.FillProperties(ref props, reporttype, cb_properties.SelectedItem.ToString());
			fillformulas(ref props);
			GeneralClass.FillPrecisions(ref prec);
			switch (reporttype)
			{
				case AlignmentReportTypeEnum.ByElements:
					fillcolumnbyelement(_colindex, props, prec);
					break;
				case AlignmentReportTypeEnum.ByPoints:
					new AlignmentPropertyClass(false, false);
					var p = AlignmentPropertiesClass.GetPropertyByName(cb_properties.SelectedItem.ToString(), AlignmentReportTypeEnum.ByPoints);
					if (p.ID == 12) //трасса2
					{
						GeneralClass.FillAlignmentNames(ref aligns, civildoc, cb_sites.SelectedItem.ToString());
					}
					if (p.ID == 8)//проект
					{
						GeneralClass.FillProfiles(ref profiles, civildoc, align);
					}
					fillcolumnbypoints(_colindex, props, prec, aligns, profiles);
					break;
				case AlignmentReportTypeEnum.ByPIs:
					fillcolumnbyelement(_colindex, props, prec);
					break;
				default:
					break;
			}
			//установка свойств строк и ячеек для столбца.
			foreach (DataGridViewRow dr in dgv_table.Rows)
			{
				foreach (DataGridViewColumn dc in dgv_table.Columns)
				{
					dgvcellreadonly(dr.Index, dc.Index);
				}
				dgv_table.Rows[dr.Index].Cells[_colindex].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			}
		}

		/// <summary>
		/// Row 0 gets the property name as the default title. Precision becomes a combo only when
		/// there are precisions to choose; otherwise it is an empty read-only cell. Row 3 gets a
		/// default width of 20.
		/// </summary>
		void fillcolumnbyelement(int _colindex, DataGridViewComboBoxCell _props, DataGridViewComboBoxCell _prec)
		{
			dgv_table.Rows[0].Cells[_colindex].Value = cb_properties.SelectedItem.ToString();
			dgv_table.Rows[1].Cells[_colindex] = _props;
			if (_prec.Items.Count > 0)
			{
				dgv_table.Rows[2].Cells[_colindex] = _prec;
				dgv_table.Rows[2].Cells[_colindex].ReadOnly = false;
			}
			else
			{
				dgv_table.Rows[2].Cells[_colindex].Value = "";
				dgv_table.Rows[2].Cells[_colindex].ReadOnly = true;
			}

			dgv_table.Rows[3].Cells[_colindex].Value = 20;
		}

		/// <summary>
		/// Uses the same scheme as the four-row layout, shifted for the six-row points layout:
		/// precision moves to row 4 and the width of 20 to row 5.
		/// </summary>
		void fillcolumnbypoints(int _colindex, DataGridViewComboBoxCell _props
								, DataGridViewComboBoxCell _prec
								, DataGridViewComboBoxCell _aligns
								, DataGridViewComboBoxCell _profiles)
		{
			dgv_table.Rows[0].Cells[_colindex].Value = cb_properties.SelectedItem.ToString();
			dgv_table.Rows[1].Cells[_colindex] = _props;
			dgv_table.Rows[2].Cells[_colindex] = _aligns;
			dgv_table.Rows[3].Cells[_colindex] = _profiles;
			if (_prec.Items.Count > 0)
			{
				dgv_table.Rows[4].Cells[_colindex] = _prec;
				dgv_table.Rows[4].Cells[_colindex].ReadOnly = false;
			}
			else
			{
				dgv_table.Rows[4].Cells[_colindex].Value = "";
				dgv_table.Rows[4].Cells[_colindex].ReadOnly = true;
			}

			dgv_table.Rows[5].Cells[_colindex].Value = 20;
		}

		/// <summary>
		/// Fills the four-row layout, with the same cell placement as fillcolumnbyelement.
		/// </summary>
		void fillcolumnbypis(int _colindex, DataGridViewComboBoxCell _props, DataGridViewComboBoxCell _prec)
		{
			dgv_table.Rows[0].Cells[_colindex].Value = cb_properties.SelectedItem.ToString();
			dgv_table.Rows[1].Cells[_colindex] = _props;
			if (_prec.Items.Count > 0)
			{
				dgv_table.Rows[2].Cells[_colindex] = _prec;
				dgv_table.Rows[2].Cells[_colindex].ReadOnly = false;
			}
			else
			{
				dgv_table.Rows[2].Cells[_colindex].Value = "";
				dgv_table.Rows[2].Cells[_colindex].ReadOnly = true;
			}

			dgv_table.Rows[3].Cells[_colindex].Value = 20;
		}

		/// <summary>
		/// A cell is editable only while it holds a non-empty value, so clearing a cell locks it on
		/// the next pass.
		/// </summary>
		void dgvcellreadonly(int _row, int _col)
		{
			if (dgv_table.Rows[_row].Cells[_col].Value == null || dgv_table.Rows[_row].Cells[_col].Value.ToString() == "")
			{
				dgv_table.Rows[_row].Cells[_col].ReadOnly = true;
			}
			else
			{
				dgv_table.Rows[_row].Cells[_col].ReadOnly = false;
			}
		}

		/// <summary>
		/// A handle of 0 means none was saved. The site is resolved first, then the alignment. If
		/// the alignment cannot be found, the user picks from the siteless alignments, and
		/// cancelling returns with the rest of the template not applied.
		/// </summary>
		internal void setdata(XMLAlignmentClass _xml)
		{
			st = null;
			ObjectId id;
			if (_xml.SiteHandle != 0)
			{
				Handle handle = new Handle(_xml.SiteHandle);
				if (db.TryGetObjectId(handle, out id))
				{
					st = (Site)id.GetObject(OpenMode.ForRead);
				}
			}
			align = null;
			if (_xml.AlignmentHandle != 0)
			{
				Handle handle = new Handle(_xml.AlignmentHandle);
				if (db.TryGetObjectId(handle, out id))
				{
					align = (Alignment)id.GetObject(OpenMode.ForRead);
				}
			}
			if (align == null)
			{
				MessageBox.Show("Трасса, указанная в шаблоне XML не найдена в текущем чертеже!\n\nВыберите трассу из списка."
								, ConstantClass.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

				SelectorDialog sd = new SelectorDialog();
				List<Alignment> aligns = new List<Alignment>();
				aligns = GeneralClass.GetAlignmentList(civildoc, ConstantClass.SiteNone);
				foreach (Alignment item in aligns)
				{
					sd.lb_list.Items.Add(item.Name);
				}
				if (sd.ShowDialog() != DialogResult.OK)
				{
					return;
				}
				else
				{
					align = aligns[sd.selectedindex];
					st = null; // the list holds the siteless alignments
				}
			}
			Alignment _align = align; // the site combo's handler puts the site's first alignment into align
			if (st != null)
			{
				cb_sites.SelectedItem = st.Name;
			}
			else
			{
				// Index 0 is selected when no site is known.
				cb_sites.SelectedIndex = 0;
			}
			if (align != null)
			{
				cb_alignments.SelectedItem = _align.Name;
			}
			// Setting SelectedIndex raises cb_reporttype_SelectedIndexChanged, which sets
			// reporttype and refills cb_properties before any column is added.
			switch (_xml.ReportType)
			{
				case (int)AlignmentReportTypeEnum.ByElements:
					cb_reporttype.SelectedIndex = 0;
					break;
				case (int)AlignmentReportTypeEnum.ByPoints:
					cb_reporttype.SelectedIndex = 1;
					break;
				case (int)AlignmentReportTypeEnum.ByPIs:
					cb_reporttype.SelectedIndex = 2;
					break;
				default:
					break;
			}
			// The interval is written with one decimal, so 20 becomes "20.0", or "20,0" under a
			// culture with a comma separator; Check accepts both forms.
			tb_interval.Text = _xml.Interval.ToString("0.0");
			chb_aligngeometry.Checked = _xml.AlignmentGeometry;

			if (_xml.StationRange == 1)
			{
				rb_stationmanual.Checked = true;
				// In "0+00.00" the "+" is a literal, so 1234.5 becomes "12+34.50". Check removes
				// the "+" again, giving 1234.50.
				tb_startstation.Text = _xml.StartStation.ToString("0+00.00");
				tb_endstation.Text = _xml.EndStation.ToString("0+00.00");
			}
			else { rb_stationauto.Checked = true; }

			if (_xml.OutputType == (int)OutputTypeEnum.ToExcel)
			{
				rb_outexcel.Checked = true;
			}
			else { rb_outacad.Checked = true; }
			// Missing handles are collected here so that a single message covers all of them after
			// the loop.
			bool _messageb = false;
			// addcolumn first builds default cells from the current cb_properties selection. The
			// template's values then overwrite those cells in the newly added last column.
			foreach (XMLAlignmentColumnClass item in _xml.Columns)
			{
				AlignmentPropertyClass ap = new AlignmentPropertyClass(false, false);
				ap = AlignmentPropertiesClass.GetPropertyByID(item.PropertyID, (AlignmentReportTypeEnum)cb_reporttype.SelectedIndex);

				addcolumn();
				if ((AlignmentReportTypeEnum)cb_reporttype.SelectedIndex == AlignmentReportTypeEnum.ByPoints)//по точкам
				{
					dgv_table.Rows[0].Cells[dgv_table.Columns.Count - 1].Value = item.Name;
					dgv_table.Rows[1].Cells[dgv_table.Columns.Count - 1].Value = ap.Name;
					// The combo gets the current site's alignment names with the first name as a
					// fallback. It is replaced by the saved alignment's name when its handle still
					// resolves; otherwise the missing-data flag is raised.
					if (item.Alignment2Handle != 0)
					{
						DataGridViewComboBoxCell _cb = new DataGridViewComboBoxCell();
						//поле дропдоун скрыто
						_cb.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
						_cb.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;

						GeneralClass.FillAlignmentNames(ref _cb, civildoc, cb_sites.SelectedItem.ToString());
						dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1] = _cb;
						dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1].Value = _cb.Items[0];
						Handle handle = new Handle(item.Alignment2Handle);
						{
							if (db.TryGetObjectId(handle, out id))
							{
								Alignment al = (Alignment)id.GetObject(OpenMode.ForRead);
								dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1].Value = al.Name;
							}
							else
							{
								_messageb = true;
							}
						}
					}
					// The profile cell is handled the same way, listing the profiles of the
					// current align.
					if (item.Profile2Handle != 0)
					{
						DataGridViewComboBoxCell _cb = new DataGridViewComboBoxCell();
						//поле дропдоун скрыто
						_cb.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
						_cb.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;

						GeneralClass.FillProfiles(ref _cb, civildoc, align);
						dgv_table.Rows[3]
								 .Cells[dgv_table.Columns.Count - 1] = _cb;
						dgv_table.Rows[3].Cells[dgv_table.Columns.Count - 1].Value = _cb.Items[0];
						Handle handle = new Handle(item.Profile2Handle);
						{
							if (db.TryGetObjectId(handle, out id))
							{
								Profile pr = (Profile)id.GetObject(OpenMode.ForRead);
								dgv_table.Rows[3]
										 .Cells[dgv_table.Columns.Count - 1].Value = pr.Name;
							}
							else
							{
								_messageb = true;
							}
						}
					}
					dgv_table.Rows[4].Cells[dgv_table.Columns.Count - 1].Value = item.Precision;
					dgv_table.Rows[5].Cells[dgv_table.Columns.Count - 1].Value = item.Width;
				}
				else//элементы и ПК
				{
					dgv_table.Rows[0].Cells[dgv_table.Columns.Count - 1].Value = item.Name;
					dgv_table.Rows[1].Cells[dgv_table.Columns.Count - 1].Value = ap.Name;
					dgv_table.Rows[2].Cells[dgv_table.Columns.Count - 1].Value = item.Precision;
					dgv_table.Rows[3].Cells[dgv_table.Columns.Count - 1].Value = item.Width;
				}
			}
			if (_messageb)
			{
				MessageBox.Show("Для одного или нескольких столбцов не найдены дополнительная трасса или профиль, указанные в шаблоне XML!" +
				"\n\nПроверьте данные столбцов таблицы!.", ConstantClass.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		/// <summary>
		/// Appends the formula names for the current reporttype after the items already in the
		/// combo, so reporttype must be set before this is called.
		/// </summary>
		internal void fillformulas(ref ComboBox _cb)
		{
			switch (reporttype)
			{
				case AlignmentReportTypeEnum.ByElements:
					foreach (FormulaClass f in MainDialog.formulas.Alignments.ByElements)
					{
						_cb.Items.Add(f.Name);
					}
					break;
				case AlignmentReportTypeEnum.ByPoints:
					foreach (FormulaClass f in MainDialog.formulas.Alignments.ByPoints)
					{
						_cb.Items.Add(f.Name);
					}
					break;
				case AlignmentReportTypeEnum.ByPIs:
					foreach (FormulaClass f in MainDialog.formulas.Alignments.ByPIs)
					{
						_cb.Items.Add(f.Name);
					}
					break;

				default:
					break;
			}
		}

		/// <summary>
		/// Does the same for a grid combo cell, used when a new column's property list is built.
		/// </summary>
		internal void fillformulas(ref DataGridViewComboBoxCell _cb)
		{
			switch (reporttype)
			{
				case AlignmentReportTypeEnum.ByElements:
					foreach (FormulaClass f in MainDialog.formulas.Alignments.ByElements)
					{
						_cb.Items.Add(f.Name);
					}
					break;
				case AlignmentReportTypeEnum.ByPoints:
					foreach (FormulaClass f in MainDialog.formulas.Alignments.ByPoints)
					{
						_cb.Items.Add(f.Name);
					}
					break;
				case AlignmentReportTypeEnum.ByPIs:
					foreach (FormulaClass f in MainDialog.formulas.Alignments.ByPIs)
					{
						_cb.Items.Add(f.Name);
					}
					break;
				default:
					break;
			}
		}
		#endregion

		#region Обработчики событий

		/// <summary>
		/// The control is hidden while the site list is filled. Selecting report type 0 raises its
		/// handler, which loads the ByElements properties.
		/// </summary>
		private void AlignmentControl_Load(object sender, EventArgs e)
		{
			this.Visible = false;
			GeneralClass.FillSiteNames(ref cb_sites, civildoc);
			cb_reporttype.SelectedIndex = 0;
			this.Visible = true;
		}

		private void cb_sites_DropDown(object sender, EventArgs e)
		{
			GeneralClass.DropDownWidth(ref sender);
		}

		private void cb_alignments_DropDown(object sender, EventArgs e)
		{
			GeneralClass.DropDownWidth(ref sender);
		}

		/// <summary>
		/// align is cleared before the station boxes are refreshed, so both pairs of boxes end up
		/// empty before the alignment list is rebuilt for the chosen site.
		/// </summary>
		private void cb_sites_SelectedIndexChanged(object sender, EventArgs e)
		{
			align = null;
			getalignmentstations();
			setstationrangeauto();
			GeneralClass.FillAlignmentNames(ref cb_alignments, civildoc, cb_sites.SelectedItem.ToString());

			st = GeneralClass.GetSiteByName(civildoc, cb_sites.SelectedItem.ToString());
		}

		/// <summary>
		/// The alignment is looked up by both the site name and the alignment name, and then both
		/// pairs of station boxes are refreshed.
		/// </summary>
		private void cb_alignments_SelectedIndexChanged(object sender, EventArgs e)
		{
			align = GeneralClass.GetAlignmentByName(civildoc, cb_sites.SelectedItem.ToString(), cb_alignments.SelectedItem.ToString());

			getalignmentstations();
			setstationrangeauto();
		}

		/// <summary>
		/// The control is hidden while the user picks an alignment in the drawing, and shown again
		/// afterwards whatever the outcome.
		/// </summary>
		private void button_pickalignment_Click(object sender, EventArgs e)
		{
			this.Hide();
			if (GeneralClass.PickAlignment(out align, ed))
			{
				Alignment _align = align; // the site combo's handler puts the site's first alignment into align
				if (!align.IsSiteless)
				{
					st = (Site)align.SiteId.GetObject(OpenMode.ForRead);
					cb_sites.SelectedItem = st.Name;
				}
				else { cb_sites.SelectedIndex = 0; }
				cb_alignments.SelectedItem = _align.Name;
			}
			this.Show();
		}

		private void cb_reporttype_DropDown(object sender, EventArgs e)
		{
			GeneralClass.DropDownWidth(ref sender);
		}

		private void cb_properties_DropDown(object sender, EventArgs e)
		{
			GeneralClass.DropDownWidth(ref sender);
		}

		/// <summary>
		/// The combo index is cast straight to the enum, so the item order "по элементам", "по
		/// пикетам", "по вершинам" must match the enum's numeric order. setdata relies on the same
		/// mapping. The interval and geometry group is enabled only for ByPoints.
		/// </summary>
		private void cb_reporttype_SelectedIndexChanged(object sender, EventArgs e)
		{
			reporttype = (AlignmentReportTypeEnum)cb_reporttype.SelectedIndex;
			AlignmentPropertiesClass.FillProperties(ref cb_properties, reporttype);
			fillformulas(ref cb_properties);
			if (reporttype == AlignmentReportTypeEnum.ByPoints) { gb_alignmentpoints.Enabled = true; }
			else { gb_alignmentpoints.Enabled = false; }
		}

		/// <summary>
		/// Runs on every CheckedChanged without reading Checked. It disables the manual boxes and
		/// resets them from the alignment.
		/// </summary>
		private void rb_stationauto_CheckedChanged(object sender, EventArgs e)
		{
			label_startstation.Enabled = false;
			label_endstation.Enabled = false;
			tb_startstation.Enabled = false;
			tb_endstation.Enabled = false;
			setstationrangeauto();
		}

		private void rb_stationmanual_CheckedChanged(object sender, EventArgs e)
		{
			label_startstation.Enabled = true;
			label_endstation.Enabled = true;
			tb_startstation.Enabled = true;
			tb_endstation.Enabled = true;
		}

		/// <summary>
		/// The typed station is parsed after the "+" is removed and then redisplayed in station
		/// format. For example, "1234.5" is shown as the alignment formats that station. No comma
		/// replacement is done here.
		/// </summary>
		private void tb_startstation_Leave(object sender, EventArgs e)
		{
			if (align != null && Double.TryParse(tb_startstation.Text.Replace("+", ""), out startstation))
			{
				tb_startstation.Text = align.GetStationStringWithEquations(startstation);
			}
		}

		/// <summary>
		/// The "+" is removed while the box has focus, so "12+34.50" becomes "1234.50" for editing.
		/// </summary>
		private void tb_startstation_Enter(object sender, EventArgs e)
		{
			tb_startstation.Text = tb_startstation.Text.Replace("+", "");
		}

		private void tb_endstation_Leave(object sender, EventArgs e)
		{
			if (align != null && Double.TryParse(tb_endstation.Text.Replace("+", ""), out endstation))
			{
				tb_endstation.Text = align.GetStationStringWithEquations(endstation);
			}
		}

		private void tb_endstation_Enter(object sender, EventArgs e)
		{
			tb_endstation.Text = tb_endstation.Text.Replace("+", "");
		}

		/// <summary>
		/// Check recomputes output from rb_outexcel.Checked, so the value set here is overwritten
		/// there.
		/// </summary>
		private void rb_outexcel_CheckedChanged(object sender, EventArgs e)
		{
			output = OutputTypeEnum.ToExcel;
		}

		private void rb_outacad_CheckedChanged(object sender, EventArgs e)
		{
			output = OutputTypeEnum.ToAutoCAD;
		}

		private void button_add_Click(object sender, EventArgs e)
		{
			addcolumn();
		}

		private void button_delete_Click(object sender, EventArgs e)
		{
			deletecolumn();
		}

		/// <summary>
		/// The width cell of the edited column is saved before the edit: row 3 in the four-row
		/// layouts and row 5 in the points layout.
		/// </summary>
		private void dgv_table_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
		{
			oldheader = dgv_table.Rows[e.RowIndex].Cells[0].Value;
			switch (reporttype)
			{
				case AlignmentReportTypeEnum.ByElements:
					oldwidth = dgv_table.Rows[3].Cells[e.ColumnIndex].Value;
					break;
				case AlignmentReportTypeEnum.ByPoints:
					oldwidth = dgv_table.Rows[5].Cells[e.ColumnIndex].Value;
					break;
				case AlignmentReportTypeEnum.ByPIs:
					oldwidth = dgv_table.Rows[3].Cells[e.ColumnIndex].Value;
					break;
				default:
					break;
			}
			;
		}

		/// <summary>
		/// An empty header is restored and the handler stops. In a points report, editing the
		/// property row replaces the second-alignment and profile cells with combos filled for the
		/// new property ID (12 or 8); any combo left empty becomes read-only.
		/// </summary>
		private void dgv_table_CellEndEdit(object sender, DataGridViewCellEventArgs e)
		{
			object newprop = dgv_table.Rows[1].Cells[e.ColumnIndex].Value;
			DataGridViewComboBoxCell _cb = new DataGridViewComboBoxCell();
			DataGridViewComboBoxCell _pr = new DataGridViewComboBoxCell();
			DataGridViewComboBoxCell _cell = new DataGridViewComboBoxCell();
			//поле дропдоун скрыто
			_cb.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
			_pr.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
			_cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;

			double _d;
			switch (e.RowIndex)
			{
				case 0:
					if (dgv_table.Rows[0].Cells[e.ColumnIndex].Value == null
						|| dgv_table.Rows[0].Cells[e.ColumnIndex].Value.ToString() == "")
					{
						TaskDialogClass.SimpleTaskDialog("Заголовок не может быть пустым!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
						dgv_table.Rows[0].Cells[e.ColumnIndex].Value = oldheader;
						return;
					}
					break;
				case 1:
					switch (reporttype)
					{
						case AlignmentReportTypeEnum.ByPoints:
							_cb = new DataGridViewComboBoxCell();
							_pr = new DataGridViewComboBoxCell();
							//поле дропдоун скрыто
							_cb.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
							_pr.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;

							new AlignmentPropertyClass(false, false);
							var p = AlignmentPropertiesClass.GetPropertyByName(dgv_table.Rows[1].Cells[e.ColumnIndex].Value.ToString()
																				, AlignmentReportTypeEnum.ByPoints);
							if (p.ID == 12) //трасса2
							{
								GeneralClass.FillAlignmentNames(ref _cb, civildoc, cb_sites.SelectedItem.ToString());
							}
							if (p.ID == 8)//проект
							{
								GeneralClass.FillProfiles(ref _pr, civildoc, align);
							}
							dgv_table.Rows[2].Cells[e.ColumnIndex] = new DataGridViewComboBoxCell();
							dgv_table.Rows[2].Cells[e.ColumnIndex] = _cb;
							dgv_table.Rows[3].Cells[e.ColumnIndex] = new DataGridViewComboBoxCell();
							dgv_table.Rows[3].Cells[e.ColumnIndex] = _pr;
							break;
						default:
							break;
					}
					break;
				default:
					break;
			}
			// The width of the edited column is revalidated whichever row was edited. A
			// non-numeric width is replaced by the value saved in CellBeginEdit.
			switch (reporttype)
			{
				case AlignmentReportTypeEnum.ByElements:
					if (!Double.TryParse(dgv_table.Rows[3].Cells[e.ColumnIndex].Value.ToString().Replace(s1, s2), out _d))
					{
						TaskDialogClass.SimpleTaskDialog("Значение ширины должно быть числом!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
						dgv_table.Rows[3].Cells[e.ColumnIndex].Value = oldwidth;
						return;
					}
					break;
				case AlignmentReportTypeEnum.ByPoints:
					if (!Double.TryParse(dgv_table.Rows[5].Cells[e.ColumnIndex].Value.ToString().Replace(s1, s2), out _d))
					{
						TaskDialogClass.SimpleTaskDialog("Значение ширины должно быть числом!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
						dgv_table.Rows[5].Cells[e.ColumnIndex].Value = oldwidth;
						return;
					}
					break;
				case AlignmentReportTypeEnum.ByPIs:
					if (!Double.TryParse(dgv_table.Rows[3].Cells[e.ColumnIndex].Value.ToString().Replace(s1, s2), out _d))
					{
						TaskDialogClass.SimpleTaskDialog("Значение ширины должно быть числом!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
						dgv_table.Rows[3].Cells[e.ColumnIndex].Value = oldwidth;
						return;
					}
					break;
				default:
					break;
			}
			// As in fillcolumndata, read-only state is recomputed for the whole grid and the
			// edited column's cells are centred.
			foreach (DataGridViewRow dr in dgv_table.Rows)
			{
				foreach (DataGridViewColumn dc in dgv_table.Columns)
				{
					dgvcellreadonly(dr.Index, dc.Index);
				}
				dr.Cells[e.ColumnIndex].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			}
		}

		/// <summary>
		/// Rows are added only when the first column is created. From then on, site, alignment and
		/// report type are locked while the table has columns.
		/// </summary>
		private void dgv_table_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
		{
			if (dgv_table.ColumnCount == 1)
			{
				cb_sites.Enabled = false;
				cb_alignments.Enabled = false;
				cb_reporttype.Enabled = false;
			}
		}

		private void dgv_table_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
		{
			// The rows go with the last column, which may already be gone.
			if (dgv_table.ColumnCount <= 1)
			{
				cb_sites.Enabled = true;
				cb_alignments.Enabled = true;
				cb_reporttype.Enabled = true;
			}
		}

		#endregion

		// Clean up any resources being used.
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout and event wiring. It sets these defaults: Excel output, automatic
		/// station range with the station boxes disabled, an interval of "20", geometry checked,
		/// and the points-only group disabled.
		/// </summary>
		private void InitializeComponent()
		{
			DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
			gb_table = new GroupBox();
			button_delete = new Button();
			button_add = new Button();
			dgv_table = new DataGridView();
			gb_output = new GroupBox();
			rb_outexcel = new RadioButton();
			rb_outacad = new RadioButton();
			gb_stationrange = new GroupBox();
			rb_stationauto = new RadioButton();
			rb_stationmanual = new RadioButton();
			tb_startstation = new TextBox();
			tb_endstation = new TextBox();
			label_endstation = new Label();
			label_startstation = new Label();
			gb_properties = new GroupBox();
			gb_alignmentpoints = new GroupBox();
			chb_aligngeometry = new CheckBox();
			tb_interval = new TextBox();
			label_interval = new Label();
			cb_reporttype = new ComboBox();
			label_reporttype = new Label();
			cb_properties = new ComboBox();
			label_properties = new Label();
			gb_alignment = new GroupBox();
			cb_sites = new ComboBox();
			tb_align_end = new TextBox();
			cb_alignments = new ComboBox();
			tb_align_start = new TextBox();
			label_sites = new Label();
			label_alignments = new Label();
			label_align_start = new Label();
			label_align_end = new Label();
			button_pickalignment = new Button();
			gb_table.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)dgv_table).BeginInit();
			gb_output.SuspendLayout();
			gb_stationrange.SuspendLayout();
			gb_properties.SuspendLayout();
			gb_alignmentpoints.SuspendLayout();
			gb_alignment.SuspendLayout();
			SuspendLayout();
			// 
			// gb_table
			// 
			gb_table.Controls.Add(button_delete);
			gb_table.Controls.Add(button_add);
			gb_table.Controls.Add(dgv_table);
			gb_table.Location = new System.Drawing.Point(3, 188);
			gb_table.Name = "gb_table";
			gb_table.Size = new System.Drawing.Size(648, 219);
			gb_table.TabIndex = 11;
			gb_table.TabStop = false;
			gb_table.Text = "Таблица";
			// 
			// button_delete
			// 
			button_delete.Location = new System.Drawing.Point(87, 19);
			button_delete.Name = "button_delete";
			button_delete.Size = new System.Drawing.Size(75, 23);
			button_delete.TabIndex = 1;
			button_delete.Text = "Удалить";
			button_delete.UseVisualStyleBackColor = true;
			button_delete.Click += button_delete_Click;
			// 
			// button_add
			// 
			button_add.Location = new System.Drawing.Point(6, 19);
			button_add.Name = "button_add";
			button_add.Size = new System.Drawing.Size(75, 23);
			button_add.TabIndex = 0;
			button_add.Text = "Добавить";
			button_add.UseVisualStyleBackColor = true;
			button_add.Click += button_add_Click;
			// 
			// dgv_table
			// 
			dgv_table.AllowUserToAddRows = false;
			dgv_table.AllowUserToDeleteRows = false;
			dgv_table.AllowUserToOrderColumns = true;
			dgv_table.AllowUserToResizeRows = false;
			dgv_table.ColumnHeadersHeight = 20;
			dgv_table.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			dgv_table.Location = new System.Drawing.Point(6, 48);
			dgv_table.MultiSelect = false;
			dgv_table.Name = "dgv_table";
			dgv_table.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
			dataGridViewCellStyle1.WrapMode = DataGridViewTriState.False;
			dgv_table.RowsDefaultCellStyle = dataGridViewCellStyle1;
			dgv_table.RowTemplate.Height = 18;
			dgv_table.ScrollBars = ScrollBars.Horizontal;
			dgv_table.SelectionMode = DataGridViewSelectionMode.CellSelect;
			dgv_table.Size = new System.Drawing.Size(636, 165);
			dgv_table.TabIndex = 2;
			dgv_table.CellBeginEdit += dgv_table_CellBeginEdit;
			dgv_table.CellEndEdit += dgv_table_CellEndEdit;
			dgv_table.RowsAdded += dgv_table_RowsAdded;
			dgv_table.RowsRemoved += dgv_table_RowsRemoved;
			// 
			// gb_output
			// 
			gb_output.Controls.Add(rb_outexcel);
			gb_output.Controls.Add(rb_outacad);
			gb_output.Location = new System.Drawing.Point(439, 116);
			gb_output.Name = "gb_output";
			gb_output.Size = new System.Drawing.Size(212, 66);
			gb_output.TabIndex = 10;
			gb_output.TabStop = false;
			gb_output.Text = "Экспорт";
			// 
			// rb_outexcel
			// 
			rb_outexcel.AutoSize = true;
			rb_outexcel.Checked = true;
			rb_outexcel.Location = new System.Drawing.Point(6, 19);
			rb_outexcel.Name = "rb_outexcel";
			rb_outexcel.Size = new System.Drawing.Size(95, 17);
			rb_outexcel.TabIndex = 0;
			rb_outexcel.TabStop = true;
			rb_outexcel.Text = "таблица Excel";
			rb_outexcel.UseVisualStyleBackColor = true;
			rb_outexcel.CheckedChanged += rb_outexcel_CheckedChanged;
			// 
			// rb_outacad
			// 
			rb_outacad.AutoSize = true;
			rb_outacad.Location = new System.Drawing.Point(6, 42);
			rb_outacad.Name = "rb_outacad";
			rb_outacad.Size = new System.Drawing.Size(113, 17);
			rb_outacad.TabIndex = 1;
			rb_outacad.Text = "таблица AutoCAD";
			rb_outacad.UseVisualStyleBackColor = true;
			rb_outacad.CheckedChanged += rb_outacad_CheckedChanged;
			// 
			// gb_stationrange
			// 
			gb_stationrange.Controls.Add(rb_stationauto);
			gb_stationrange.Controls.Add(rb_stationmanual);
			gb_stationrange.Controls.Add(tb_startstation);
			gb_stationrange.Controls.Add(tb_endstation);
			gb_stationrange.Controls.Add(label_endstation);
			gb_stationrange.Controls.Add(label_startstation);
			gb_stationrange.Location = new System.Drawing.Point(439, 3);
			gb_stationrange.Name = "gb_stationrange";
			gb_stationrange.Size = new System.Drawing.Size(212, 107);
			gb_stationrange.TabIndex = 9;
			gb_stationrange.TabStop = false;
			gb_stationrange.Text = "Диапазон пикетов";
			// 
			// rb_stationauto
			// 
			rb_stationauto.AutoSize = true;
			rb_stationauto.Checked = true;
			rb_stationauto.Location = new System.Drawing.Point(6, 19);
			rb_stationauto.Name = "rb_stationauto";
			rb_stationauto.Size = new System.Drawing.Size(109, 17);
			rb_stationauto.TabIndex = 0;
			rb_stationauto.TabStop = true;
			rb_stationauto.Text = "Автоматический";
			rb_stationauto.UseVisualStyleBackColor = true;
			rb_stationauto.CheckedChanged += rb_stationauto_CheckedChanged;
			// 
			// rb_stationmanual
			// 
			rb_stationmanual.AutoSize = true;
			rb_stationmanual.Location = new System.Drawing.Point(6, 42);
			rb_stationmanual.Name = "rb_stationmanual";
			rb_stationmanual.Size = new System.Drawing.Size(122, 17);
			rb_stationmanual.TabIndex = 1;
			rb_stationmanual.Text = "Пользовательский";
			rb_stationmanual.UseVisualStyleBackColor = true;
			rb_stationmanual.CheckedChanged += rb_stationmanual_CheckedChanged;
			// 
			// tb_startstation
			// 
			tb_startstation.BorderStyle = BorderStyle.FixedSingle;
			tb_startstation.Enabled = false;
			tb_startstation.Location = new System.Drawing.Point(6, 81);
			tb_startstation.Name = "tb_startstation";
			tb_startstation.Size = new System.Drawing.Size(97, 20);
			tb_startstation.TabIndex = 3;
			tb_startstation.TextAlign = HorizontalAlignment.Right;
			tb_startstation.Enter += tb_startstation_Enter;
			tb_startstation.Leave += tb_startstation_Leave;
			// 
			// tb_endstation
			// 
			tb_endstation.BorderStyle = BorderStyle.FixedSingle;
			tb_endstation.Enabled = false;
			tb_endstation.Location = new System.Drawing.Point(109, 81);
			tb_endstation.Name = "tb_endstation";
			tb_endstation.Size = new System.Drawing.Size(97, 20);
			tb_endstation.TabIndex = 6;
			tb_endstation.TextAlign = HorizontalAlignment.Right;
			tb_endstation.Enter += tb_endstation_Enter;
			tb_endstation.Leave += tb_endstation_Leave;
			// 
			// label_endstation
			// 
			label_endstation.AutoSize = true;
			label_endstation.Enabled = false;
			label_endstation.Location = new System.Drawing.Point(110, 65);
			label_endstation.Margin = new Padding(3, 3, 3, 0);
			label_endstation.Name = "label_endstation";
			label_endstation.Size = new System.Drawing.Size(40, 13);
			label_endstation.TabIndex = 5;
			label_endstation.Text = "конец:";
			// 
			// label_startstation
			// 
			label_startstation.AutoSize = true;
			label_startstation.Enabled = false;
			label_startstation.Location = new System.Drawing.Point(6, 65);
			label_startstation.Margin = new Padding(3, 3, 3, 0);
			label_startstation.Name = "label_startstation";
			label_startstation.Size = new System.Drawing.Size(45, 13);
			label_startstation.TabIndex = 2;
			label_startstation.Text = "начало:";
			// 
			// gb_properties
			// 
			gb_properties.Controls.Add(gb_alignmentpoints);
			gb_properties.Controls.Add(cb_reporttype);
			gb_properties.Controls.Add(label_reporttype);
			gb_properties.Controls.Add(cb_properties);
			gb_properties.Controls.Add(label_properties);
			gb_properties.Location = new System.Drawing.Point(221, 3);
			gb_properties.Name = "gb_properties";
			gb_properties.Size = new System.Drawing.Size(212, 179);
			gb_properties.TabIndex = 8;
			gb_properties.TabStop = false;
			gb_properties.Text = "Свойство";
			// 
			// gb_alignmentpoints
			// 
			gb_alignmentpoints.Controls.Add(chb_aligngeometry);
			gb_alignmentpoints.Controls.Add(tb_interval);
			gb_alignmentpoints.Controls.Add(label_interval);
			gb_alignmentpoints.Enabled = false;
			gb_alignmentpoints.Location = new System.Drawing.Point(6, 105);
			gb_alignmentpoints.Name = "gb_alignmentpoints";
			gb_alignmentpoints.Size = new System.Drawing.Size(200, 68);
			gb_alignmentpoints.TabIndex = 12;
			gb_alignmentpoints.TabStop = false;
			gb_alignmentpoints.Text = "Точки трассы";
			// 
			// chb_aligngeometry
			// 
			chb_aligngeometry.AutoSize = true;
			chb_aligngeometry.Checked = true;
			chb_aligngeometry.CheckState = CheckState.Checked;
			chb_aligngeometry.Location = new System.Drawing.Point(7, 45);
			chb_aligngeometry.Margin = new Padding(10, 3, 3, 3);
			chb_aligngeometry.Name = "chb_aligngeometry";
			chb_aligngeometry.Size = new System.Drawing.Size(120, 17);
			chb_aligngeometry.TabIndex = 8;
			chb_aligngeometry.Text = "геометрия трассы";
			chb_aligngeometry.UseVisualStyleBackColor = true;
			// 
			// tb_interval
			// 
			tb_interval.BorderStyle = BorderStyle.FixedSingle;
			tb_interval.Location = new System.Drawing.Point(94, 19);
			tb_interval.Name = "tb_interval";
			tb_interval.Size = new System.Drawing.Size(100, 20);
			tb_interval.TabIndex = 7;
			tb_interval.Text = "20";
			tb_interval.TextAlign = HorizontalAlignment.Right;
			// 
			// label_interval
			// 
			label_interval.AutoSize = true;
			label_interval.Location = new System.Drawing.Point(13, 21);
			label_interval.Margin = new Padding(10, 3, 3, 0);
			label_interval.Name = "label_interval";
			label_interval.Size = new System.Drawing.Size(57, 13);
			label_interval.TabIndex = 6;
			label_interval.Text = "интервал:";
			// 
			// cb_reporttype
			// 
			cb_reporttype.DropDownStyle = ComboBoxStyle.DropDownList;
			cb_reporttype.FormattingEnabled = true;
			cb_reporttype.Items.AddRange(new object[] { "по элементам", "по пикетам", "по вершинам" });
			cb_reporttype.Location = new System.Drawing.Point(6, 35);
			cb_reporttype.Name = "cb_reporttype";
			cb_reporttype.Size = new System.Drawing.Size(200, 21);
			cb_reporttype.TabIndex = 1;
			cb_reporttype.DropDown += cb_reporttype_DropDown;
			cb_reporttype.SelectedIndexChanged += cb_reporttype_SelectedIndexChanged;
			// 
			// label_reporttype
			// 
			label_reporttype.AutoSize = true;
			label_reporttype.Location = new System.Drawing.Point(6, 19);
			label_reporttype.Margin = new Padding(3, 3, 3, 0);
			label_reporttype.Name = "label_reporttype";
			label_reporttype.Size = new System.Drawing.Size(65, 13);
			label_reporttype.TabIndex = 0;
			label_reporttype.Text = "Тип отчета:";
			// 
			// cb_properties
			// 
			cb_properties.DropDownStyle = ComboBoxStyle.DropDownList;
			cb_properties.FormattingEnabled = true;
			cb_properties.Location = new System.Drawing.Point(6, 78);
			cb_properties.Name = "cb_properties";
			cb_properties.Size = new System.Drawing.Size(200, 21);
			cb_properties.TabIndex = 4;
			cb_properties.DropDown += cb_properties_DropDown;
			// 
			// label_properties
			// 
			label_properties.AutoSize = true;
			label_properties.Location = new System.Drawing.Point(6, 62);
			label_properties.Margin = new Padding(3, 3, 3, 0);
			label_properties.Name = "label_properties";
			label_properties.Size = new System.Drawing.Size(58, 13);
			label_properties.TabIndex = 2;
			label_properties.Text = "Свойство:";
			// 
			// gb_alignment
			// 
			gb_alignment.Controls.Add(button_pickalignment);
			gb_alignment.Controls.Add(cb_sites);
			gb_alignment.Controls.Add(tb_align_end);
			gb_alignment.Controls.Add(cb_alignments);
			gb_alignment.Controls.Add(tb_align_start);
			gb_alignment.Controls.Add(label_sites);
			gb_alignment.Controls.Add(label_alignments);
			gb_alignment.Controls.Add(label_align_start);
			gb_alignment.Controls.Add(label_align_end);
			gb_alignment.Location = new System.Drawing.Point(3, 3);
			gb_alignment.Name = "gb_alignment";
			gb_alignment.Size = new System.Drawing.Size(212, 179);
			gb_alignment.TabIndex = 7;
			gb_alignment.TabStop = false;
			gb_alignment.Text = "Трасса";
			// 
			// cb_sites
			// 
			cb_sites.DropDownStyle = ComboBoxStyle.DropDownList;
			cb_sites.FormattingEnabled = true;
			cb_sites.Location = new System.Drawing.Point(6, 34);
			cb_sites.Name = "cb_sites";
			cb_sites.Size = new System.Drawing.Size(200, 21);
			cb_sites.TabIndex = 1;
			cb_sites.DropDown += cb_sites_DropDown;
			cb_sites.SelectedIndexChanged += cb_sites_SelectedIndexChanged;
			// 
			// tb_align_end
			// 
			tb_align_end.BorderStyle = BorderStyle.FixedSingle;
			tb_align_end.Location = new System.Drawing.Point(106, 143);
			tb_align_end.Name = "tb_align_end";
			tb_align_end.ReadOnly = true;
			tb_align_end.Size = new System.Drawing.Size(100, 20);
			tb_align_end.TabIndex = 9;
			tb_align_end.TextAlign = HorizontalAlignment.Right;
			// 
			// cb_alignments
			// 
			cb_alignments.DropDownStyle = ComboBoxStyle.DropDownList;
			cb_alignments.FormattingEnabled = true;
			cb_alignments.Location = new System.Drawing.Point(6, 78);
			cb_alignments.Name = "cb_alignments";
			cb_alignments.Size = new System.Drawing.Size(171, 21);
			cb_alignments.TabIndex = 3;
			cb_alignments.DropDown += cb_alignments_DropDown;
			cb_alignments.SelectedIndexChanged += cb_alignments_SelectedIndexChanged;
			// 
			// tb_align_start
			// 
			tb_align_start.BorderStyle = BorderStyle.FixedSingle;
			tb_align_start.Location = new System.Drawing.Point(106, 112);
			tb_align_start.Name = "tb_align_start";
			tb_align_start.ReadOnly = true;
			tb_align_start.Size = new System.Drawing.Size(100, 20);
			tb_align_start.TabIndex = 7;
			tb_align_start.TextAlign = HorizontalAlignment.Right;
			// 
			// label_sites
			// 
			label_sites.AutoSize = true;
			label_sites.Location = new System.Drawing.Point(6, 19);
			label_sites.Margin = new Padding(3, 3, 3, 0);
			label_sites.Name = "label_sites";
			label_sites.Size = new System.Drawing.Size(52, 13);
			label_sites.TabIndex = 0;
			label_sites.Text = "Участок:";
			// 
			// label_alignments
			// 
			label_alignments.AutoSize = true;
			label_alignments.Location = new System.Drawing.Point(6, 62);
			label_alignments.Margin = new Padding(3, 3, 3, 0);
			label_alignments.Name = "label_alignments";
			label_alignments.Size = new System.Drawing.Size(47, 13);
			label_alignments.TabIndex = 2;
			label_alignments.Text = "Трасса:";
			// 
			// label_align_start
			// 
			label_align_start.AutoSize = true;
			label_align_start.Location = new System.Drawing.Point(11, 114);
			label_align_start.Margin = new Padding(3, 3, 3, 0);
			label_align_start.Name = "label_align_start";
			label_align_start.Size = new System.Drawing.Size(85, 13);
			label_align_start.TabIndex = 6;
			label_align_start.Text = "Начальный ПК:";
			// 
			// label_align_end
			// 
			label_align_end.AutoSize = true;
			label_align_end.Location = new System.Drawing.Point(18, 145);
			label_align_end.Margin = new Padding(3, 3, 3, 0);
			label_align_end.Name = "label_align_end";
			label_align_end.Size = new System.Drawing.Size(78, 13);
			label_align_end.TabIndex = 8;
			label_align_end.Text = "Конечный ПК:";
			// 
			// button_pickalignment
			// 
			button_pickalignment.Image = Properties.Resources.pickobject_20;
			button_pickalignment.Location = new System.Drawing.Point(183, 77);
			button_pickalignment.Name = "button_pickalignment";
			button_pickalignment.Size = new System.Drawing.Size(23, 23);
			button_pickalignment.TabIndex = 10;
			button_pickalignment.UseVisualStyleBackColor = true;
			button_pickalignment.Click += button_pickalignment_Click;
			// 
			// AlignmentControl
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			Controls.Add(gb_table);
			Controls.Add(gb_output);
			Controls.Add(gb_stationrange);
			Controls.Add(gb_properties);
			Controls.Add(gb_alignment);
			Name = "AlignmentControl";
			Size = new System.Drawing.Size(654, 410);
			Tag = "urccontrol";
			Load += AlignmentControl_Load;
			gb_table.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)dgv_table).EndInit();
			gb_output.ResumeLayout(false);
			gb_output.PerformLayout();
			gb_stationrange.ResumeLayout(false);
			gb_stationrange.PerformLayout();
			gb_properties.ResumeLayout(false);
			gb_properties.PerformLayout();
			gb_alignmentpoints.ResumeLayout(false);
			gb_alignmentpoints.PerformLayout();
			gb_alignment.ResumeLayout(false);
			gb_alignment.PerformLayout();
			ResumeLayout(false);
		}
	}
}
