using System.Collections.Generic;
using System.Xml.Serialization;
using System;
using System.IO;
using System.Linq;

namespace QUATALIA
{
    /// <summary>
    /// Определяет объект <see cref="QUATALIA.FormulaCollectionClass"/>
    /// которая хранит в себе формулы.
    /// </summary>
    public class FormulaCollectionClass
    {
        #region Fields

        /// <summary>
        /// XmlSerializer works through the public properties, so every list starts out non-null and
        /// a fresh instance is never missing a group.
        /// </summary>
        [XmlIgnore]
        private AlignmentFormulaClass p_alignments = new AlignmentFormulaClass();
        [XmlIgnore]
        private ProfileFormulaClass p_profiles = new ProfileFormulaClass();
        [XmlIgnore]
        private CorridorFormulaClass p_corridors = new CorridorFormulaClass();

        #endregion

        #region Properties

        /// <summary>
        /// Возвращает или задает формулы для трасс.
        /// </summary>
        public AlignmentFormulaClass Alignments
        {
            get
            {
                return p_alignments;
            }
            set
            {
                p_alignments = value;
            }
        }

        /// <summary>
        /// Возвращает или задает формулы для продольных профилей.
        /// </summary>
        public ProfileFormulaClass Profiles
        {
            get
            {
                return p_profiles;
            }
            set
            {
                p_profiles = value;
            }
        }

        /// <summary>
        /// Возвращает или задает формулы для коридоров.
        /// </summary>
        public CorridorFormulaClass Corridors
        {
            get
            {
                return p_corridors;
            }
            set
            {
                p_corridors = value;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Searches the shared MainDialog.formulas collection, not this instance, so calling it on
        /// a clone still returns formulas from the shared set. Returns the first match by exact,
        /// case-sensitive name, or null when there is no match or the report type is not handled.
        /// </summary>
        internal FormulaClass GetFormulaByName(string _name, AlignmentReportTypeEnum _reporttype)
        {
            switch (_reporttype) {
                case AlignmentReportTypeEnum.ByElements:
                    foreach (FormulaClass _frm in MainDialog.formulas.Alignments.ByElements) {
                        if (_frm.Name == _name) {
                            return _frm;
                        }
                    }
                    break;
                case AlignmentReportTypeEnum.ByPoints:
                    foreach (FormulaClass _frm in MainDialog.formulas.Alignments.ByPoints) {
                        if (_frm.Name == _name) {
                            return _frm;
                        }
                    }
                    break;
                case AlignmentReportTypeEnum.ByPIs:
                    foreach (FormulaClass _frm in MainDialog.formulas.Alignments.ByPIs) {
                        if (_frm.Name == _name) {
                            return _frm;
                        }
                    }
                    break;
            }

            return null;
        }

        /// <summary>
        /// Same lookup for profile report types. Only ByElements and ByPVIs are searched; any other
        /// value returns null.
        /// </summary>
        internal FormulaClass GetFormulaByName(string _name, ProfileReportTypeEnum _reporttype)
        {
            switch (_reporttype) {
                case ProfileReportTypeEnum.ByElements:
                    foreach (FormulaClass _frm in MainDialog.formulas.Profiles.ByElements) {
                        if (_frm.Name == _name) {
                            return _frm;
                        }
                    }
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    foreach (FormulaClass _frm in MainDialog.formulas.Profiles.ByPVIs) {
                        if (_frm.Name == _name) {
                            return _frm;
                        }
                    }
                    break;
            }

            return null;
        }

        /// <summary>
        /// Corridors have only the ByStations group, so no report type is taken.
        /// </summary>
        internal FormulaClass GetFormulaByName(string _name)
        {
            foreach (FormulaClass _frm in MainDialog.formulas.Corridors.ByStations) {
                if (_frm.Name == _name) {
                    return _frm;
                }
            }

            return null;
        }

        /// <summary>
        /// Looks up by ID in the shared MainDialog.formulas collection. If IDs repeat, the first
        /// match in list order is returned; null if nothing matches.
        /// </summary>
        internal FormulaClass GetFormulaByID(int _id, AlignmentReportTypeEnum _reporttype)
        {
            switch (_reporttype) {
                case AlignmentReportTypeEnum.ByElements:
                    foreach (FormulaClass _frm in MainDialog.formulas.Alignments.ByElements) {
                        if (_frm.ID == _id) {
                            return _frm;
                        }
                    }
                    break;
                case AlignmentReportTypeEnum.ByPoints:
                    foreach (FormulaClass _frm in MainDialog.formulas.Alignments.ByPoints) {
                        if (_frm.ID == _id) {
                            return _frm;
                        }
                    }
                    break;
                case AlignmentReportTypeEnum.ByPIs:
                    foreach (FormulaClass _frm in MainDialog.formulas.Alignments.ByPIs) {
                        if (_frm.ID == _id) {
                            return _frm;
                        }
                    }
                    break;
            }

            return null;
        }

        internal FormulaClass GetFormulaByID(int _id, ProfileReportTypeEnum _reporttype)
        {
            switch (_reporttype) {
                case ProfileReportTypeEnum.ByElements:
                    foreach (FormulaClass _frm in MainDialog.formulas.Profiles.ByElements) {
                        if (_frm.ID == _id) {
                            return _frm;
                        }
                    }
                    break;
                case ProfileReportTypeEnum.ByPVIs:
                    foreach (FormulaClass _frm in MainDialog.formulas.Profiles.ByPVIs) {
                        if (_frm.ID == _id) {
                            return _frm;
                        }
                    }
                    break;
            }

            return null;
        }

        /// <summary>
        /// Corridor lookup by ID in the shared collection; returns null when not found.
        /// </summary>
        internal FormulaClass GetFormulaByID(int _id)
        {
            foreach (FormulaClass _frm in MainDialog.formulas.Corridors.ByStations) {
                if (_frm.ID == _id) {
                    return _frm;
                }
            }

            return null;
        }

        /// <summary>
        /// Gives the formula the next number and appends it to the list chosen by _object and
        /// _reporttype. _object and _reporttype are FormulaObjectEnum and report-type enum values
        /// passed as int. If they match no case, nothing is added and the ID is unchanged.
        /// </summary>
        public void AddFormula(FormulaClass _formula, int _object, int _reporttype)
        {
            switch (_object) {
                case (int)FormulaObjectEnum.Alignment:
                    switch (_reporttype) {
                        case (int)AlignmentReportTypeEnum.ByElements:
                            // User formula numbers continue after the built-in property numbers,
                            // so a formula and a property never share an ID. For example, if the
                            // last property ID is 40, the first formula gets 41 and the next gets
                            // 42. Last() throws when the property list is empty.
                            if (Alignments.ByElements.Count == 0) {
                                _formula.ID = AlignmentData.AlignmentPropertiesClass.ByElements.Last().ID + 1;
                            }
                            else {
                                // The new ID is one more than the ID of the last formula in the
                                // list, not the largest ID. The list must stay in ascending ID
                                // order, or numbers can repeat.
                                _formula.ID = Alignments.ByElements.Last().ID + 1;
                            }
                            Alignments.ByElements.Add(_formula);
                            break;
                        case (int)AlignmentReportTypeEnum.ByPoints:
                            if (Alignments.ByPoints.Count == 0) {
                                _formula.ID = AlignmentData.AlignmentPropertiesClass.ByPoints.Last().ID + 1;
                            }
                            else {
                                _formula.ID = Alignments.ByPoints.Last().ID + 1;
                            }
                            Alignments.ByPoints.Add(_formula);
                            break;
                        case (int)AlignmentReportTypeEnum.ByPIs:
                            if (Alignments.ByPIs.Count == 0) {
                                _formula.ID = AlignmentData.AlignmentPropertiesClass.ByPIs.Last().ID + 1;
                            }
                            else {
                                _formula.ID = Alignments.ByPIs.Last().ID + 1;
                            }
                            Alignments.ByPIs.Add(_formula);
                            break;
                    }
                    break;
                case (int)FormulaObjectEnum.Profile:
                    switch (_reporttype) {
                        case (int)ProfileReportTypeEnum.ByElements:
                            if (Profiles.ByElements.Count == 0) {
                                _formula.ID = ProfileData.ProfilePropertiesClass.ByElements.Last().ID + 1;
                            }
                            else {
                                _formula.ID = Profiles.ByElements.Last().ID + 1;
                            }
                            Profiles.ByElements.Add(_formula);
                            break;
                        case (int)ProfileReportTypeEnum.ByPVIs:
                            if (Profiles.ByPVIs.Count == 0) {
                                _formula.ID = ProfileData.ProfilePropertiesClass.ByPVIs.Last().ID + 1;
                            }
                            else {
                                _formula.ID = Profiles.ByPVIs.Last().ID + 1;
                            }
                            Profiles.ByPVIs.Add(_formula);
                            break;
                    }
                    break;
                case (int)FormulaObjectEnum.Corridor:
                    // Corridor property numbers come from a fresh CorridorStationsClass instance
                    // rather than a static list.
                    CorridorData.CorridorStationsClass _corscl = new CorridorData.CorridorStationsClass();
                    if (Corridors.ByStations.Count == 0) {
                        _formula.ID = _corscl.Items.Last().ID + 1;
                    }
                    else {
                        _formula.ID = Corridors.ByStations.Last().ID + 1;
                    }
                    Corridors.ByStations.Add(_formula);

                    break;
            }
        }

        /// <summary>
        /// Saves this collection to QUATALIA_Formulas.xml in the add-in's folder. File.Create overwrites
        /// any existing file.
        /// </summary>
        public void Write()
        {
            // Corridors is replaced with an empty collection before the XML is written only when it is missing.
            if (Corridors == null) Corridors = new CorridorFormulaClass();
            // CodeBase is a file URI, so its path is percent-escaped. For example, "My%20Tools"
            // becomes "My Tools" once unescaped, which gives the real folder name.
            var _codeBase = System.Reflection.Assembly.GetExecutingAssembly().CodeBase;
            var _path = new UriBuilder(_codeBase);
            string _srtpath = Path.GetDirectoryName(Uri.UnescapeDataString(_path.Path));
            XmlSerializer _xml = new XmlSerializer(typeof(FormulaCollectionClass));
            FileStream _stream = File.Create(_srtpath + "\\QUATALIA_Formulas.xml");
            _xml.Serialize(_stream, this);
            _stream.Close();
        }

        /// <summary>
        /// Loads formulas from QUATALIA_Formulas.xml beside the add-in. Returns false on any failure,
        /// such as a missing file or bad XML.
        /// </summary>
        public bool Read()
        {
            // Corridors is reset before the try block, so after a failed read it is empty while
            // the alignment and profile lists keep their previous contents.
            Corridors = new CorridorFormulaClass();
            var _codeBase = System.Reflection.Assembly.GetExecutingAssembly().CodeBase;
            var _path = new UriBuilder(_codeBase);
            string _srtpath = Path.GetDirectoryName(Uri.UnescapeDataString(_path.Path));
            try {
                XmlSerializer _xml = new XmlSerializer(typeof(FormulaCollectionClass));
                StreamReader _stream = new StreamReader(_srtpath + "\\QUATALIA_Formulas.xml");
                var _temp = (FormulaCollectionClass)_xml.Deserialize(_stream);
                // The lists are copied into the existing Alignments and Profiles objects instead
                // of replacing this object, so code already holding those objects sees the loaded
                // lists. Nothing is assigned until Deserialize succeeds.
                Alignments.ByElements = _temp.Alignments.ByElements;
                Alignments.ByPoints = _temp.Alignments.ByPoints;
                Alignments.ByPIs = _temp.Alignments.ByPIs;
                Profiles.ByElements = _temp.Profiles.ByElements;
                Profiles.ByPVIs = _temp.Profiles.ByPVIs;
                Corridors.ByStations = _temp.Corridors.ByStations;
                _stream.Close();
                return true;
            }
            catch {
                return false;
            }
        }

        /// <summary>
        /// Deep copy in which every formula and item is cloned, so edits to the copy do not affect
        /// this collection. IDs are kept unchanged.
        /// </summary>
        public FormulaCollectionClass Clone()
        {
            FormulaCollectionClass _frmcol = new FormulaCollectionClass();
            _frmcol.Alignments = new AlignmentFormulaClass();
            _frmcol.Alignments.ByElements = new List<FormulaClass>();
            foreach (FormulaClass _frm in Alignments.ByElements) {
                _frmcol.Alignments.ByElements.Add(_frm.Clone());
            }
            _frmcol.Alignments.ByPoints = new List<FormulaClass>();
            foreach (FormulaClass _frm in Alignments.ByPoints) {
                _frmcol.Alignments.ByPoints.Add(_frm.Clone());
            }
            _frmcol.Alignments.ByPIs = new List<FormulaClass>();
            foreach (FormulaClass _frm in Alignments.ByPIs) {
                _frmcol.Alignments.ByPIs.Add(_frm.Clone());
            }
            _frmcol.Profiles = new ProfileFormulaClass();
            _frmcol.Profiles.ByElements = new List<FormulaClass>();
            foreach (FormulaClass _frm in Profiles.ByElements) {
                _frmcol.Profiles.ByElements.Add(_frm.Clone());
            }
            _frmcol.Profiles.ByPVIs = new List<FormulaClass>();
            foreach (FormulaClass _frm in Profiles.ByPVIs) {
                _frmcol.Profiles.ByPVIs.Add(_frm.Clone());
            }
            _frmcol.Corridors = new CorridorFormulaClass();
            _frmcol.Corridors.ByStations = new List<FormulaClass>();
            foreach (FormulaClass _frm in Corridors.ByStations) {
                _frmcol.Corridors.ByStations.Add(_frm.Clone());
            }

            return _frmcol;
        }
        #endregion
    }

    /// <summary>
    /// Определяет объект <see cref="QUATALIA.AlignmentFormulaClass"/>
    /// которая хранит в себе формулы для трасс.
    /// </summary>
    public class AlignmentFormulaClass
    {
        #region Fields

        /// <summary>
        /// Three separate lists, one per alignment report type. AddFormula numbers each list on its
        /// own, so IDs are unique only within one list.
        /// </summary>
        [XmlIgnore]
        private List<FormulaClass> p_byelements = new List<FormulaClass>();
        [XmlIgnore]
        private List<FormulaClass> p_bypoints = new List<FormulaClass>();
        [XmlIgnore]
        private List<FormulaClass> p_bypis = new List<FormulaClass>();

        #endregion


        #region Properties

        /// <summary>
        /// Возвращает или задает список формул для трасс с расчетом По элементам.
        /// </summary>
        public List<FormulaClass> ByElements
        {
            get
            {
                return p_byelements;
            }
            set
            {
                p_byelements = value;
            }
        }

        /// <summary>
        /// Возвращает или задает список формул для трасс с расчетом По точкам.
        /// </summary>
        public List<FormulaClass> ByPoints
        {
            get
            {
                return p_bypoints;
            }
            set
            {
                p_bypoints = value;
            }
        }

        /// <summary>
        /// Возвращает или задает список формул для трасс с расчетом По вершинам углов поворота.
        /// </summary>
        public List<FormulaClass> ByPIs
        {
            get
            {
                return p_bypis;
            }
            set
            {
                p_bypis = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Определяет объект <see cref="QUATALIA.ProfileFormulaClass"/>
    /// которая хранит в себе формулы для продольных профилей.
    /// </summary>
    public class ProfileFormulaClass
    {
        #region Fields

        /// <summary>
        /// One list per profile report type. IDs are numbered separately in each list.
        /// </summary>
        [XmlIgnore]
        private List<FormulaClass> p_byelements = new List<FormulaClass>();
        [XmlIgnore]
        private List<FormulaClass> p_bypvis = new List<FormulaClass>();

        #endregion

        #region Properties

        /// <summary>
        /// Возвращает или задает список формул для профилей с расчетом По элементам.
        /// </summary>
        public List<FormulaClass> ByElements
        {
            get
            {
                return p_byelements;
            }
            set
            {
                p_byelements = value;
            }
        }

        /// <summary>
        /// Возвращает или задает список формул для профилей 
        /// с расчетом По Вершинам вертикальных кривых.
        /// </summary>
        public List<FormulaClass> ByPVIs
        {
            get
            {
                return p_bypvis;
            }
            set
            {
                p_bypvis = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Определяет объект <see cref="QUATALIA.CorridorFormulaClass"/>
    /// которая хранит в себе формулы для коридоров.
    /// </summary>
    public class CorridorFormulaClass
    {
        #region Fields

        /// <summary>
        /// Corridor formulas have a single list, for the by-stations report.
        /// </summary>
        [XmlIgnore]
        private List<FormulaClass> p_bystations = new List<FormulaClass>();

        #endregion

        #region Properties

        /// <summary>
        /// Возвращает или задает список формул 
        /// для коридоров с расчетом По Стейшенам.
        /// </summary>
        public List<FormulaClass> ByStations
        {
            get
            {
                return p_bystations;
            }
            set
            {
                p_bystations = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Определяет объект <see cref="QUATALIA.FormulaClass"/>.
    /// </summary>
    public class FormulaClass
    {
        #region Fields

        [XmlIgnore]
        private List<FormulaItemClass> p_items = new List<FormulaItemClass>();

        #endregion

        #region Properties

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - ID.
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - Name.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - Comments.
        /// </summary>
        public string Comments { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - ObjectType.
        /// </summary>
        public int ObjectType { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - ReportType.
        /// </summary>
        public int ReportType { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - Items.
        /// </summary>
        public List<FormulaItemClass> Items
        {
            get
            {
                return p_items;
            }
            set
            {
                p_items = value;
            }
        }

        #endregion

        /// <summary>
        /// Copies every field and clones each item, so the copy shares no lists with the original.
        /// </summary>
        public FormulaClass Clone()
        {
            FormulaClass _frm = new FormulaClass();
            _frm.ID = this.ID;
            _frm.Name = this.Name;
            _frm.Comments = this.Comments;
            _frm.ObjectType = this.ObjectType;
            _frm.ReportType = this.ReportType;
            _frm.Items = new List<FormulaItemClass>();
            foreach (FormulaItemClass _item in this.Items) {
                _frm.Items.Add(_item.Clone());
            }
            return _frm;
        }
    }

    /// <summary>
    /// Определяет объект <see cref="QUATALIA.FormulaItemClass"/>.
    /// </summary>
    public class FormulaItemClass
    {
        #region Constructors

        /// <summary>
        /// Parameterless constructor needed by XmlSerializer.
        /// </summary>
        public FormulaItemClass() { }

        /// <summary>
        /// For an item that refers to something by number. Value stays 0.
        /// </summary>
        public FormulaItemClass(FormulaItemEnum _type, int _id)
        {
            ItemType = _type;
            ItemID = _id;
        }

        /// <summary>
        /// For a constant item. ItemID stays 0.
        /// </summary>
        public FormulaItemClass(FormulaItemEnum _type, double _value)
        {
            ItemType = _type;
            Value = _value;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - ID.
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - ItemType.
        /// </summary>
        public FormulaItemEnum ItemType { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - ItemID.
        /// </summary>
        public int ItemID { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - Value.
        /// </summary>
        public double Value { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - SubItem1.
        /// </summary>
        public List<FormulaItemClass> SubItem1 { get; set; }

        /// <summary>
        /// Возвращает или задает имя поля для сериализации в XML - SubItem2.
        /// </summary>
        public List<FormulaItemClass> SubItem2 { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Always shows ItemID, so a constant item shows "[0]" rather than its Value.
        /// </summary>
        public override string ToString()
        {
            return this.ItemType.ToString() + " [" + this.ItemID.ToString() + "]";
        }

        /// <summary>
        /// Recursive deep copy. A null SubItem list stays null in the copy, and so does an empty
        /// SubItem2 (XmlSerializer reads a missing list back as an empty one).
        /// </summary>
        public FormulaItemClass Clone()
        {
            FormulaItemClass _itm = new FormulaItemClass();
            _itm.ID = this.ID;
            _itm.ItemID = this.ItemID;
            _itm.ItemType = this.ItemType;
            _itm.Value = this.Value;
            if (this.SubItem1 != null) {
                _itm.SubItem1 = new List<FormulaItemClass>();
                foreach (FormulaItemClass _item in this.SubItem1) {
                    _itm.SubItem1.Add(_item.Clone());
                }
            }
            if (this.SubItem2 != null && this.SubItem2.Count > 0) {
                _itm.SubItem2 = new List<FormulaItemClass>();
                foreach (FormulaItemClass _item in this.SubItem2) {
                    _itm.SubItem2.Add(_item.Clone());
                }
            }
            return _itm;
        }

        #endregion
    }
}
