/*
 * Stores alignment report settings and a list of column definitions as an XML template. Write
 * picks a target file through a save dialog and serializes the whole object with XmlSerializer.
 * Read deserializes a file into a temporary instance and copies it into this one through SetData.
 * Property names become element names, so renaming a property changes the file layout, and older
 * files lose that value.
 */
using System.Xml.Serialization;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;

namespace QUATALIA
{
	public class XMLAlignmentClass
	{
        /// <summary>
        /// Kept out of the XML so the list is written once, under Columns; otherwise the serializer
        /// would also emit this public field.
        /// </summary>
        [XmlIgnore]
        public List<XMLAlignmentColumnClass> p_columns = new List<XMLAlignmentColumnClass>();

        public XMLAlignmentClass()
        {
        }
        /// <summary>
        /// Copies each setting from the source, but appends columns to the current list rather than
        /// replacing it, so reading two files into one object keeps both sets. The column objects
        /// are shared with the source, not cloned.
        /// </summary>
        public void SetData(XMLAlignmentClass _xml)
        {
            ReportObjectType = _xml.ReportObjectType;
            ReportName = _xml.ReportName;
            SiteHandle = _xml.SiteHandle;
            AlignmentHandle = _xml.AlignmentHandle;
            ReportType = _xml.ReportType;
            Interval = _xml.Interval;
            AlignmentGeometry = _xml.AlignmentGeometry;
            StationRange = _xml.StationRange;
            StartStation = _xml.StartStation;
            EndStation = _xml.EndStation;
            OutputType = _xml.OutputType;
            foreach (XMLAlignmentColumnClass xmlcoulumn in _xml.Columns)
            {
                Columns.Add(xmlcoulumn);
            }
        }
        public int ReportObjectType
        {
            get;
            set;
        }
        public string ReportName
        {
            get;
            set;
        }
        public long SiteHandle
        {
            get;
            set;
        }
        public long AlignmentHandle
        {
            get;
            set;
        }
        public int ReportType
        {
            get;
            set;
        }
        public double Interval
        {
            get;
            set;
        }
        public bool AlignmentGeometry
        {
            get;
            set;
        }
        public int StationRange
        {
            get;
            set;
        }
        public double StartStation
        {
            get;
            set;
        }
        public double EndStation
        {
            get;
            set;
        }
        public int OutputType
        {
            get;
            set;
        }
        public List<XMLAlignmentColumnClass> Columns
        {
            get
            {
                return p_columns;
            }
            set
            {
                p_columns = value;
            }
        }
        public void Write()
		{
			XmlSerializer serializer = new XmlSerializer(typeof(XMLAlignmentClass));
			SaveFileDialog saveFileDialog = new SaveFileDialog();

            saveFileDialog.Title = "Сохранение шаблона";
            saveFileDialog.Filter = "Файл XML|*.XML";
            saveFileDialog.FileName = "";
			saveFileDialog.AddExtension = true;

			// A cancelled dialog writes nothing; File.Create overwrites any existing file of the
			// chosen name.
			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				var fileStream = File.Create(saveFileDialog.FileName);
				serializer.Serialize(fileStream, this);
				fileStream.Close();
			}
		}
        /// <summary>
        /// Returns false on any exception, such as a missing file or XML that does not fit this
        /// type. A failure inside Deserialize happens before SetData, so it leaves this object
        /// unchanged.
        /// </summary>
        public bool Read(string _filepath)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(XMLAlignmentClass));

                StreamReader reader = new StreamReader(_filepath);
                var data = (XMLAlignmentClass)serializer.Deserialize(reader);
                SetData(data);
                reader.Close();
                return true;
            }
            catch
            {

            }
            return false;
        }
	}
    /// <summary>
    /// One column entry; fields missing from a file keep their default values (null or 0).
    /// </summary>
    public class XMLAlignmentColumnClass
    {
        public XMLAlignmentColumnClass()
        {

        }
        public string Name { get; set; }
        public int PropertyID { get; set; }
        public long Alignment2Handle { get; set; }
        public long Profile2Handle { get; set; }
        public string Precision { get; set; }
        public double Width { get; set; }
    }
}
