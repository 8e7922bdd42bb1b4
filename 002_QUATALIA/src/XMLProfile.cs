/*
 * Holds profile report settings, which add a profile handle and a profile-geometry flag to the
 * alignment fields, together with column definitions, and saves or loads them as XML. The caller
 * calls Write to save through a dialog, or calls Read with a path to load, and Read returns a flag
 * instead of throwing. A loaded file is merged in through SetData, so load into a fresh instance
 * when only that file's columns are wanted.
 */
using System.Xml.Serialization;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;

namespace QUATALIA
{
	public class XMLProfileClass
	{
        /// <summary>
        /// XmlIgnore keeps this backing field out of the file; the Columns property is what gets
        /// written and read.
        /// </summary>
        [XmlIgnore]
        public List<XMLProfileColumnClass> p_columns = new List<XMLProfileColumnClass>();

        public XMLProfileClass()
        {
        }
        /// <summary>
        /// Scalar values are overwritten, while columns from the source are added after any
        /// existing ones. The same column objects end up in both instances, so editing one affects
        /// the other.
        /// </summary>
        public void SetData(XMLProfileClass _xml)
        {
            ReportObjectType = _xml.ReportObjectType;
            ReportName = _xml.ReportName;
            SiteHandle = _xml.SiteHandle;
            AlignmentHandle = _xml.AlignmentHandle;
            ProfileHandle = _xml.ProfileHandle;
            ReportType = _xml.ReportType;
            Interval = _xml.Interval;
            AlignmentGeometry = _xml.AlignmentGeometry;
            ProfileGeometry = _xml.ProfileGeometry;
            StationRange = _xml.StationRange;
            StartStation = _xml.StartStation;
            EndStation = _xml.EndStation;
            OutputType = _xml.OutputType;

            foreach (XMLProfileColumnClass xmlcoulumn in _xml.Columns)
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
        public long ProfileHandle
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
        public bool ProfileGeometry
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
        public List<XMLProfileColumnClass> Columns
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
			XmlSerializer serializer = new XmlSerializer(typeof(XMLProfileClass));
			SaveFileDialog saveFileDialog = new SaveFileDialog();

            saveFileDialog.Title = "Сохранение шаблона";
            saveFileDialog.Filter = "Файл XML|*.XML";
            saveFileDialog.FileName = "";
			saveFileDialog.AddExtension = true;

			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				var fileStream = File.Create(saveFileDialog.FileName);
				// Serializes the current state, including Columns, straight into the new file; the
				// stream is closed after writing.
				serializer.Serialize(fileStream, this);
				fileStream.Close();
			}
		}
        /// <summary>
        /// A true result means this object now holds the file's settings. The exception is
        /// discarded, so the caller cannot tell a missing file from bad XML.
        /// </summary>
        public bool Read(string _filepath)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(XMLProfileClass));

                StreamReader reader = new StreamReader(_filepath);
                var data = (XMLProfileClass)serializer.Deserialize(reader);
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
    public class XMLProfileColumnClass
    {
        public XMLProfileColumnClass()
        {

        }
        /// <summary>
        /// Each property maps to a child element of the column entry; absent elements leave null, 0
        /// or 0.0.
        /// </summary>
        public string Name { get; set; }
        public int PropertyID { get; set; }
        public long Profile2Handle { get; set; }
        public string Precision { get; set; }
        public double Width { get; set; }
	}
}
