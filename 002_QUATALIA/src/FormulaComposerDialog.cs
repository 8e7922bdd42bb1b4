/*
 * A dialog where the user names, describes and types a formula, which is then parsed into a flat
 * list of FormulaItemClass items stored in formula. On Load and on OK it reads objecttype,
 * reporttype, the property list for that object kind and fcol, so these need their values before
 * the dialog is shown. The two image buttons open menus that insert "[property]" or "NAME()" at
 * the caret. On OK the name is checked for emptiness and clashes. Then splitstringbyoperators cuts
 * the text at top-level + - * /, and getitem turns each piece into a value, operator, property or
 * function item, recursing into function arguments through the same split methods. DialogResult
 * becomes OK only when the whole text parses.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace QUATALIA
{
    /// <summary>
    /// The form has no control box. Enter runs the OK handler as AcceptButton, and Escape runs the
    /// cancel button, whose DialogResult is Cancel.
    /// </summary>
    public class FormulaComposerDialog : Form
    {
        /// <summary>
        /// props1, props2 and props3 are property lists, one per object kind. Only the one matching
        /// objecttype is read, both to fill the property menu and to test the new name for clashes.
        /// </summary>
        internal List<QUATALIA.AlignmentData.AlignmentPropertyClass> props1 = new List<QUATALIA.AlignmentData.AlignmentPropertyClass>();
        internal List<QUATALIA.ProfileData.ProfilePropertyClass> props2 = new List<QUATALIA.ProfileData.ProfilePropertyClass>();
        internal List<QUATALIA.CorridorData.CorridorPropertyClass> props3 = new List<QUATALIA.CorridorData.CorridorPropertyClass>();
        /// <summary>
        /// Holds the composed result. btn_ok_Click replaces it with a new object each time the name
        /// checks pass, even if the formula text then fails to parse.
        /// </summary>
        internal FormulaClass formula = new FormulaClass();
        /// <summary>
        /// Existing formulas. checkname reads them only to reject a name that is already taken.
        /// </summary>
        internal FormulaCollectionClass fcol = new FormulaCollectionClass();
        /// <summary>
        /// Compared with FormulaObjectEnum values; it picks the property list, the menu contents
        /// and the property lookup in getitem. A value matching no case leaves the menu empty and
        /// makes every bracketed property fail.
        /// </summary>
        internal int objecttype;
        /// <summary>
        /// Compared with AlignmentReportTypeEnum or ProfileReportTypeEnum, depending on objecttype.
        /// Corridor lookups ignore it, and it is copied into the formula on OK.
        /// </summary>
        internal int reporttype;
        private System.ComponentModel.IContainer components;
        private Button btn_ok;
        private Button btn_cancel;
        private Button button_property;
        private Button button_function;
        private Label label_name;
        private TextBox tb_name;
        private TextBox tb_comments;
        private Label label_comments;
        private TextBox tb_formula;
        private Label label_function;
        private ContextMenuStrip cm_props;
        private ContextMenuStrip cm_functs;
        //--------------------------------------------------------------------------------------------------
        private bool checkname()
        {
            // The six formula lists in fcol are all searched, whatever objecttype is, so a new
            // name must differ from every alignment, profile and corridor formula. Both sides are
            // lowercased, so "Len" and "len" clash.
            foreach (FormulaClass f in fcol.Alignments.ByElements)
            {
                if (f.Name.ToLower() == this.tb_name.Text.ToLower())
                {
                    // The first clash shows a warning and returns false; btn_ok_Click then returns
                    // without setting DialogResult, so the dialog stays open for another name.
                    TaskDialogClass.SimpleTaskDialog("Пользовательское выражение с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                    return false;
                }
            }
            foreach (FormulaClass f in fcol.Alignments.ByPoints)
            {
                if (f.Name.ToLower() == this.tb_name.Text.ToLower())
                {
                    TaskDialogClass.SimpleTaskDialog("Пользовательское выражение с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                    return false;
                }
            }
            foreach (FormulaClass f in fcol.Alignments.ByPIs)
            {
                if (f.Name.ToLower() == this.tb_name.Text.ToLower())
                {
                    TaskDialogClass.SimpleTaskDialog("Пользовательское выражение с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                    return false;
                }
            }
            foreach (FormulaClass f in fcol.Profiles.ByElements)
            {
                if (f.Name.ToLower() == this.tb_name.Text.ToLower())
                {
                    TaskDialogClass.SimpleTaskDialog("Пользовательское выражение с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                    return false;
                }
            }
            foreach (FormulaClass f in fcol.Profiles.ByPVIs)
            {
                if (f.Name.ToLower() == this.tb_name.Text.ToLower())
                {
                    TaskDialogClass.SimpleTaskDialog("Пользовательское выражение с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                    return false;
                }
            }
            foreach (FormulaClass f in fcol.Corridors.ByStations)
            {
                if (f.Name.ToLower() == this.tb_name.Text.ToLower())
                {
                    TaskDialogClass.SimpleTaskDialog("Пользовательское выражение с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                    return false;
                }
            }
            // After the formula lists, the name is tested only against properties of the current
            // object kind, so it may still equal a property name of another kind. An objecttype
            // matching no case skips this step and the name passes.
            switch (this.objecttype)
            {
                case (int)FormulaObjectEnum.Alignment:
                    {
                        foreach (QUATALIA.AlignmentData.AlignmentPropertyClass p in this.props1)
                        {
                            if (p.Name.ToLower() == this.tb_name.Text.ToLower())
                            {
                                TaskDialogClass.SimpleTaskDialog("Свойство с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                                return false;
                            }
                        }
                        break;
                    }
                case (int)FormulaObjectEnum.Profile:
                    {
                        foreach (QUATALIA.ProfileData.ProfilePropertyClass p in this.props2)
                        {
                            if (p.Name.ToLower() == this.tb_name.Text.ToLower())
                            {
                                TaskDialogClass.SimpleTaskDialog("Свойство с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                                return false;
                            }
                        }
                        break;
                    }
                case (int)FormulaObjectEnum.Corridor:
                    {
                        foreach (QUATALIA.CorridorData.CorridorPropertyClass p in this.props3)
                        {
                            if (p.Name.ToLower() == this.tb_name.Text.ToLower())
                            {
                                TaskDialogClass.SimpleTaskDialog("Свойство с введенным именем существует!\nВведите другое имя.", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                                return false;
                            }
                        }
                        break;
                    }
            }
            return true;
        }
        //--------------------------------------------------------------------------------------------------
        private void loadalignmentprops()
        {
            // The menu is cleared before filling, and only properties whose IsDouble is true are
            // offered. getitem looks properties up by name without testing IsDouble, so typing any
            // other property name in brackets still resolves.
            this.cm_props.Items.Clear();
            foreach (QUATALIA.AlignmentData.AlignmentPropertyClass p in this.props1)
            {
                if (p.IsDouble)
                {
                    this.cm_props.Items.Add(p.Name);
                }
            }
        }
        //--------------------------------------------------------------------------------------------------
        private void loadprofileprops()
        {
            this.cm_props.Items.Clear();
            foreach (QUATALIA.ProfileData.ProfilePropertyClass p in this.props2)
            {
                if (p.IsDouble)
                {
                    this.cm_props.Items.Add(p.Name);
                }
            }
        }
        //--------------------------------------------------------------------------------------------------
        private void loadcorridorprops()
        {
            this.cm_props.Items.Clear();
            foreach (QUATALIA.CorridorData.CorridorPropertyClass p in this.props3)
            {
                if (p.IsDouble)
                {
                    this.cm_props.Items.Add(p.Name);
                }
            }
        }
        //--------------------------------------------------------------------------------------------------
        private bool splitstringbyoperators(string _s, ref List<FormulaItemClass> _items)
        {
            // The list passed in by ref is discarded and replaced, so the caller gets only the
            // items of _s. On failure it holds whatever was added before the bad piece.
            _items = new List<FormulaItemClass>();
            List<string> list1 = new List<string>();
            int j = 0;
            // The text is cut only at top-level operators. For example, "2*[X]+МАКС(1,2-3)" gives
            // the pieces "2", "*", "[X]", "+" and "МАКС(1,2-3)". The "-" is kept inside because
            // the prefix before it has one "(" and no ")".
            for (int i = 0; i < _s.Length; i++)
            {
                // getpairs on the prefix decides whether the operator is at top level. Only
                // parentheses are counted, not square brackets, so an operator character inside a
                // bracketed property name also cuts the text.
                if ((_s.Substring(i, 1) == "+" | _s.Substring(i, 1) == "-" | _s.Substring(i, 1) == "*" | _s.Substring(i, 1) == "/") && this.getpairs(_s.Substring(0, i)))
                {
                    list1.Add(_s.Substring(j, i - j).Trim());
                    list1.Add(_s.Substring(i, 1));
                    j = i + 1;
                }
            }
            // With no top-level operator the whole trimmed text is one piece. Otherwise the text
            // after the last operator is added here, since the loop adds only what lies before
            // each operator.
            if (list1.Count == 0)
            {
                list1.Add(_s.Trim());
            }
            else
            {
                list1.Add(_s.Substring(j).Trim());
            }
            foreach (string s in list1)
            {
                FormulaItemClass item = new FormulaItemClass();
                // Only the empty pieces that getitem rejects (around a leading sign) are left out;
                // any other rejected piece, or one that gives no item, fails the whole text.
                if (getitem(s, out item) && item != null)
                {
                    _items.Add(item);
                }
                else if (s != "")
                {
                    return false;
                }
            }
            return true;
        }
        //--------------------------------------------------------------------------------------------------
        private bool splitstringbycomma(string _s, ref List<FormulaItemClass> _items1, ref List<FormulaItemClass> _items2)
        {
            // Both output lists are replaced. If no top-level comma is found, s1 and s2 stay empty
            // strings when passed on.
            _items1 = new List<FormulaItemClass>();
            _items2 = new List<FormulaItemClass>();
            string s1 = "";
            string s2 = "";
            // Only the first comma outside parentheses splits the text. For "АБС(1,2),3" the comma
            // inside АБС is skipped because the prefix "АБС(1" is unbalanced, so s1 is "АБС(1,2)"
            // and s2 is "3".
            for (int i = 0; i < _s.Length; i++)
            {
                if (_s.Substring(i, 1) == "," && this.getpairs(_s.Substring(0, i)))
                {
                    s1 = _s.Substring(0, i).Trim();
                    s2 = _s.Substring(i + 1).Trim();
                    break;
                }
            }
            // Each half is parsed as a full operator expression, so arguments may themselves
            // contain operators and nested functions.
            if (!this.splitstringbyoperators(s1, ref _items1))
            {
                return false;
            }
            if (!this.splitstringbyoperators(s2, ref _items2))
            {
                return false;
            }
            return true;
        }
        //--------------------------------------------------------------------------------------------------
        private bool getitem(string _s, out FormulaItemClass _item)
        {
            // _item starts null, and some paths return true without setting it.
            // splitstringbyoperators treats a null item on a non-empty piece as a failure.
            _item = null;
            if (string.IsNullOrEmpty(_s))
            {
                return false;
            }
            double d = 0;
            // A piece that parses as a number becomes a Value item. This is tested first, so
            // numeric text never reaches the bracket or function checks.
            if (double.TryParse(_s, out d))
            {
                _item = new FormulaItemClass(FormulaItemEnum.Value, d);
                return true;
            }
            // Operators 1 to 4 in the order + - * /. splitstringbyoperators always passes them as
            // single-character pieces.
            if (_s == "+")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Operator, 1);
                return true;
            }
            if (_s == "-")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Operator, 2);
                return true;
            }
            if (_s == "*")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Operator, 3);
                return true;
            }
            if (_s == "/")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Operator, 4);
                return true;
            }
            // A piece that begins with "[" and ends with "]" is a property reference. The text
            // between the brackets is looked up by name, and the Property item stores the found
            // property's ID.
            if (_s.Substring(0, 1) == "[" && _s.Substring(_s.Length - 1, 1) == "]")
            {
                string s = _s.Substring(1, _s.Length - 2);
                switch (this.objecttype)
                {
                    case (int)FormulaObjectEnum.Alignment:
                        {
                            AlignmentData.AlignmentPropertyClass p = new AlignmentData.AlignmentPropertyClass(false, false);
                            // A reporttype matching none of these cases breaks out of the switch
                            // to the parenthesis check below. A bracketed name has no parentheses,
                            // so that check returns true with no item and the caller rejects the
                            // piece.
                            switch (this.reporttype)
                            {
                                case (int)AlignmentReportTypeEnum.ByElements:
                                    p = AlignmentData.AlignmentPropertiesClass.GetPropertyByName(s, AlignmentReportTypeEnum.ByElements);
                                    if (p == null) return false;
                                    _item = new FormulaItemClass(FormulaItemEnum.Property, p.ID);
                                    return true;
                                case (int)AlignmentReportTypeEnum.ByPoints:
                                    p = AlignmentData.AlignmentPropertiesClass.GetPropertyByName(s, AlignmentReportTypeEnum.ByPoints);
                                    if (p == null) return false;
                                    _item = new FormulaItemClass(FormulaItemEnum.Property, p.ID);
                                    return true;
                                case (int)AlignmentReportTypeEnum.ByPIs:
                                    p = AlignmentData.AlignmentPropertiesClass.GetPropertyByName(s, AlignmentReportTypeEnum.ByPIs);
                                    if (p == null) return false;
                                    _item = new FormulaItemClass(FormulaItemEnum.Property, p.ID);
                                    return true;
                            }
                            break;
                        }
                    case (int)FormulaObjectEnum.Profile:
                        {
                            ProfileData.ProfilePropertyClass p = new ProfileData.ProfilePropertyClass(false, false);
                            switch (this.reporttype)
                            {
                                case (int)ProfileReportTypeEnum.ByElements:
                                    p = ProfileData.ProfilePropertiesClass.GetPropertyByName(s, ProfileReportTypeEnum.ByElements);
                                    if (p == null) return false;
                                    _item = new FormulaItemClass(FormulaItemEnum.Property, p.ID);
                                    return true;
                                case (int)ProfileReportTypeEnum.ByPVIs:
                                    p = ProfileData.ProfilePropertiesClass.GetPropertyByName(s, ProfileReportTypeEnum.ByPVIs);
                                    if (p == null) return false;
                                    _item = new FormulaItemClass(FormulaItemEnum.Property, p.ID);
                                    return true;
                            }
                            break;
                        }
                    case (int)FormulaObjectEnum.Corridor:
                        {
                            // Corridor properties are resolved through GetProperty on a new
                            // CorridorStationsClass, without reading reporttype.
                            CorridorData.CorridorStationsClass c = new CorridorData.CorridorStationsClass();
                            CorridorData.CorridorPropertyClass p = new CorridorData.CorridorPropertyClass(false, false);
                            p = c.GetProperty(s);
                            _item = new FormulaItemClass(FormulaItemEnum.Property, p.ID);
                            return true;
                        }
                }
            }
            // The first "(" and the last ")" are used, so nested calls stay whole in the argument
            // text. For "СИНУС(АБС(-1))", s0 is "СИНУС" and s1 is "АБС(-1)", which is parsed again
            // by recursion.
            int i1 = _s.IndexOf("(");
            int i2 = _s.LastIndexOf(")");
            // A piece with no parentheses that is not a number, operator or bracketed property
            // returns true with a null item, so plain words such as "abc" fail in the caller. A
            // piece with only one kind of parenthesis fails here.
            if (i1 == -1)
            {
                if (i2 == -1)
                {
                    return true;
                }
                return false;
            }
            if (i2 == -1)
            {
                return false;
            }
            // Both parts are uppercased, so function names match in any letter case. The property
            // names inside the argument are uppercased too. The name is not trimmed, so "СИНУС
            // (1)" leaves a trailing space in s0 and matches nothing. Bare grouping such as
            // "(1+2)" gives an empty s0 and is rejected.
            string s0 = _s.Substring(0, i1).ToUpper();
            string s1 = _s.Substring(i1 + 1, i2 - i1 - 1).ToUpper();
            // Each known name gets a fixed function code. One-argument functions parse s1 into
            // SubItem1, and the checks below follow the same pattern.
            if (s0 == "АБС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 0);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            if (s0 == "СИНУС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 1);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            if (s0 == "КОСИНУС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 2);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            if (s0 == "ТАНГЕНС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 3);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            if (s0 == "АРКСИНУС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 5);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            if (s0 == "АРККОСИНУС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 6);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            if (s0 == "АРКТАНГЕНС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 7);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            // МАКС, МИН and СТЕПЕНЬ take two arguments. splitstringbycomma puts the text before
            // the first top-level comma into SubItem1 and the rest into SubItem2.
            if (s0 == "МАКС")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 8);
                _item.SubItem1 = new List<FormulaItemClass>();
                _item.SubItem2 = new List<FormulaItemClass>();
                List<FormulaItemClass> items1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items2 = new List<FormulaItemClass>();
                if (!splitstringbycomma(s1, ref items1, ref items2))
                {
                    return false;
                }
                _item.SubItem1 = items1;
                _item.SubItem2 = items2;
                return true;
            }
            if (s0 == "МИН")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 9);
                _item.SubItem1 = new List<FormulaItemClass>();
                _item.SubItem2 = new List<FormulaItemClass>();
                List<FormulaItemClass> items1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items2 = new List<FormulaItemClass>();
                if (!splitstringbycomma(s1, ref items1, ref items2))
                {
                    return false;
                }
                _item.SubItem1 = items1;
                _item.SubItem2 = items2;
                return true;
            }
            if (s0 == "СТЕПЕНЬ")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 10);
                _item.SubItem1 = new List<FormulaItemClass>();
                _item.SubItem2 = new List<FormulaItemClass>();
                List<FormulaItemClass> items1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items2 = new List<FormulaItemClass>();
                if (!splitstringbycomma(s1, ref items1, ref items2))
                {
                    return false;
                }
                _item.SubItem1 = items1;
                _item.SubItem2 = items2;
                return true;
            }
            if (s0 == "КОРЕНЬ")
            {
                _item = new FormulaItemClass(FormulaItemEnum.Function, 11);
                _item.SubItem1 = new List<FormulaItemClass>();
                List<FormulaItemClass> items = new List<FormulaItemClass>();
                if (!splitstringbyoperators(s1, ref items))
                {
                    return false;
                }
                _item.SubItem1 = items;
                return true;
            }
            // Text before "(" that matches no known function is rejected, and the caller refuses
            // the text.
            return false;
        }
        //--------------------------------------------------------------------------------------------------
        private bool getpairs(string _s)
        {
            // Counts "(" and ")" in _s and reports whether the counts are equal. For example,
            // "МАКС(1" gives 1 and 0, so false.
            int c1 = 0;
            int c2 = 0;
            for (int i = 0; i < _s.Length; i++)
            {
                if (_s.Substring(i, 1) == "(")
                {
                    c1++;
                }
                if (_s.Substring(i, 1) == ")")
                {
                    c2++;
                }
            }
            // Only the counts are compared, not their order, so ")(" also returns true.
            if (c1 == c2)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        //--------------------------------------------------------------------------------------------------
        public FormulaComposerDialog()
        {
            InitializeComponent();
        }
        //--------------------------------------------------------------------------------------------------
        private void FormulaComposerDialog_Load(object sender, EventArgs e)
        {
            // Fills the property menu for the current object kind. objecttype must already be set
            // when the form loads, or the menu stays empty.
            switch (this.objecttype)
            {
                case (int)FormulaObjectEnum.Alignment:
                    loadalignmentprops();
                    break;
                case (int)FormulaObjectEnum.Profile:
                    loadprofileprops();
                    break;
                case (int)FormulaObjectEnum.Corridor:
                    loadcorridorprops();
                    break;
            }
        }
        //--------------------------------------------------------------------------------------------------
        private void button_property_Click(object sender, EventArgs e)
        {
            // Opens the menu just below the button's lower-left corner.
            this.cm_props.Show(this.button_property, new Point(1, this.button_property.Height + 2));
        }
        //--------------------------------------------------------------------------------------------------
        private void button_function_Click(object sender, EventArgs e)
        {
            // The menu is rebuilt on each click with the same names that getitem recognises. Keep
            // the two in step, or a menu entry will insert a call that fails to parse.
            this.cm_functs.Items.Clear();
            this.cm_functs.Items.Add("АБС");
            this.cm_functs.Items.Add("СИНУС");
            this.cm_functs.Items.Add("КОСИНУС");
            this.cm_functs.Items.Add("ТАНГЕНС");
            this.cm_functs.Items.Add("АРКСИНУС");
            this.cm_functs.Items.Add("АРККОСИНУС");
            this.cm_functs.Items.Add("АРКТАНГЕНС");
            this.cm_functs.Items.Add("МАКС");
            this.cm_functs.Items.Add("МИН");
            this.cm_functs.Items.Add("СТЕПЕНЬ");
            this.cm_functs.Items.Add("КОРЕНЬ");
            this.cm_functs.Show(this.button_function, new Point(1, this.button_function.Height + 2));
        }
        //--------------------------------------------------------------------------------------------------
        private void cm_props_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Inserts "[name]" at the start of the current selection. Selected text is not
            // replaced and ends up after the insertion. Because Text is reassigned, the box
            // receives a whole new string.
            this.tb_formula.Text = this.tb_formula.Text.Substring(0, this.tb_formula.SelectionStart) + "[" + e.ClickedItem.Text + "]" + this.tb_formula.Text.Substring(this.tb_formula.SelectionStart);
        }
        //--------------------------------------------------------------------------------------------------
        private void cm_functs_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Inserts the function name with empty parentheses, and the user types the arguments.
            // For two-argument functions, one top-level comma is needed inside the parentheses.
            this.tb_formula.Text = this.tb_formula.Text.Substring(0, this.tb_formula.SelectionStart) + e.ClickedItem.Text + "()" + this.tb_formula.Text.Substring(this.tb_formula.SelectionStart);
        }
        //--------------------------------------------------------------------------------------------------
        private void btn_ok_Click(object sender, EventArgs e)
        {
            // Only an exactly empty name is refused here. Clash checks follow in checkname, and
            // each refusal returns with the dialog still open.
            if (this.tb_name.Text == "")
            {
                MessageBox.Show("Имя пользовательского выражения не может быть пустым!", ConstantClass.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (!checkname())
            {
                return;
            }
            // The previous result is replaced before parsing. A later parse failure leaves this
            // new, partly filled formula in place, but DialogResult stays unset.
            this.formula = new FormulaClass();
            this.formula.Name = this.tb_name.Text;
            this.formula.Comments = this.tb_comments.Text;
            this.formula.ObjectType = this.objecttype;
            this.formula.ReportType = this.reporttype;
            this.formula.Items = new List<FormulaItemClass>();
            List<FormulaItemClass> items = new List<FormulaItemClass>();
            // The formula text is parsed as one top-level expression. Any piece that getitem
            // rejects, at any nesting depth, makes the whole call return false.
            if (!splitstringbyoperators(this.tb_formula.Text, ref items))
            {
                MessageBox.Show("Невозможно составить пользовательское выражение!\nПроверьте текст выражения.", ConstantClass.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            this.formula.Items = items;
            // Setting DialogResult to OK closes the form when it is shown modally. This is the
            // only path that sets OK.
            this.DialogResult = DialogResult.OK;
        }
        //--------------------------------------------------------------------------------------------------
        protected override void Dispose(bool disposing)
        {
            // Both context menus are created with this container in InitializeComponent, so they
            // are disposed here along with it.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        //--------------------------------------------------------------------------------------------------
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.btn_ok = new Button();
            this.btn_cancel = new Button();
            this.button_function = new Button();
            this.button_property = new Button();
            this.label_name = new Label();
            this.tb_name = new TextBox();
            this.tb_comments = new TextBox();
            this.label_comments = new Label();
            this.tb_formula = new TextBox();
            this.label_function = new Label();
            this.cm_props = new ContextMenuStrip(this.components);
            this.cm_functs = new ContextMenuStrip(this.components);
            this.SuspendLayout();
            // 
            // btn_ok
            // 
            this.btn_ok.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btn_ok.Location = new Point(97, 251);
            this.btn_ok.Name = "btn_ok";
            this.btn_ok.Size = new Size(75, 23);
            this.btn_ok.TabIndex = 4;
            this.btn_ok.Text = "OK";
            this.btn_ok.UseVisualStyleBackColor = true;
            this.btn_ok.Click += new EventHandler(this.btn_ok_Click);
            // 
            // btn_cancel
            // 
            this.btn_cancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btn_cancel.DialogResult = DialogResult.Cancel;
            this.btn_cancel.Location = new Point(178, 251);
            this.btn_cancel.Name = "btn_cancel";
            this.btn_cancel.Size = new Size(75, 23);
            this.btn_cancel.TabIndex = 5;
            this.btn_cancel.Text = "Отмена";
            this.btn_cancel.UseVisualStyleBackColor = true;
            // 
            // button_function
            // 
            this.button_function.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.button_function.Image = QUATALIA.Properties.Resources.func;
            this.button_function.Location = new Point(211, 198);
            this.button_function.Name = "button_function";
            this.button_function.Size = new Size(42, 24);
            this.button_function.TabIndex = 7;
            this.button_function.UseVisualStyleBackColor = true;
            this.button_function.Click += new EventHandler(this.button_function_Click);
            // 
            // button_property
            // 
            this.button_property.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.button_property.Image = QUATALIA.Properties.Resources.prop;
            this.button_property.Location = new Point(163, 198);
            this.button_property.Name = "button_property";
            this.button_property.Size = new Size(42, 24);
            this.button_property.TabIndex = 6;
            this.button_property.UseVisualStyleBackColor = true;
            this.button_property.Click += new EventHandler(this.button_property_Click);
            // 
            // label_name
            // 
            this.label_name.AutoSize = true;
            this.label_name.Location = new Point(12, 12);
            this.label_name.Margin = new Padding(3, 3, 3, 0);
            this.label_name.Name = "label_name";
            this.label_name.Size = new Size(32, 13);
            this.label_name.TabIndex = 9;
            this.label_name.Text = "Имя:";
            // 
            // tb_name
            // 
            this.tb_name.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tb_name.Location = new Point(12, 28);
            this.tb_name.Name = "tb_name";
            this.tb_name.Size = new Size(241, 20);
            this.tb_name.TabIndex = 10;
            // 
            // tb_comments
            // 
            this.tb_comments.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tb_comments.Location = new Point(12, 70);
            this.tb_comments.Multiline = true;
            this.tb_comments.Name = "tb_comments";
            this.tb_comments.Size = new Size(241, 40);
            this.tb_comments.TabIndex = 12;
            // 
            // label_comments
            // 
            this.label_comments.AutoSize = true;
            this.label_comments.Location = new Point(12, 54);
            this.label_comments.Margin = new Padding(3, 3, 3, 0);
            this.label_comments.Name = "label_comments";
            this.label_comments.Size = new Size(60, 13);
            this.label_comments.TabIndex = 11;
            this.label_comments.Text = "Описание:";
            // 
            // tb_formula
            // 
            this.tb_formula.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tb_formula.Location = new Point(12, 132);
            this.tb_formula.Multiline = true;
            this.tb_formula.Name = "tb_formula";
            this.tb_formula.Size = new Size(241, 60);
            this.tb_formula.TabIndex = 14;
            // 
            // label_function
            // 
            this.label_function.AutoSize = true;
            this.label_function.Location = new Point(12, 116);
            this.label_function.Margin = new Padding(3, 3, 3, 0);
            this.label_function.Name = "label_function";
            this.label_function.Size = new Size(69, 13);
            this.label_function.TabIndex = 13;
            this.label_function.Text = "Выражение:";
            // 
            // cm_props
            // 
            this.cm_props.Name = "contextMenuStrip1";
            this.cm_props.Size = new Size(61, 4);
            this.cm_props.ItemClicked += new ToolStripItemClickedEventHandler(this.cm_props_ItemClicked);
            // 
            // cm_functs
            // 
            this.cm_functs.Name = "contextMenuStrip2";
            this.cm_functs.Size = new Size(61, 4);
            this.cm_functs.ItemClicked += new ToolStripItemClickedEventHandler(this.cm_functs_ItemClicked);
            // 
            // FormulaComposerDialog
            // 
            this.AcceptButton = this.btn_ok;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.btn_cancel;
            this.ClientSize = new Size(265, 286);
            this.ControlBox = false;
            this.Controls.Add(this.tb_formula);
            this.Controls.Add(this.label_function);
            this.Controls.Add(this.tb_comments);
            this.Controls.Add(this.tb_name);
            this.Controls.Add(this.button_function);
            this.Controls.Add(this.button_property);
            this.Controls.Add(this.btn_ok);
            this.Controls.Add(this.btn_cancel);
            this.Controls.Add(this.label_comments);
            this.Controls.Add(this.label_name);
            this.MaximizeBox = false;
            this.MaximumSize = new Size(400, 325);
            this.MinimizeBox = false;
            this.MinimumSize = new Size(281, 325);
            this.Name = "FormulaComposerDialog";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Создание пользовательского выражения";
            this.Load += new EventHandler(this.FormulaComposerDialog_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
