/*
 * Keeps corridor report settings and their column list as an XML template, using the same save
 * dialog, XmlSerializer and SetData path as the alignment and profile templates. Unlike those, it
 * stores a corridor handle and a baseline name instead of site and alignment handles. Its start
 * and end stations are integers, so a file holding a fractional station value fails to deserialize
 * and Read returns false.
 */
using System.Xml.Serialization;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;

namespace QUATALIA
{
	public class XMLCorridorClass
	{
        /// <summary>
        /// Ignored by the serializer so that only the Columns property writes the list.
        /// </summary>
        [XmlIgnore]
        public List<XMLCorridorColumnClass> p_columns = new List<XMLCorridorColumnClass>();

        /// <summary>
        /// XmlSerializer needs this public parameterless constructor to create the object in Read.
        /// </summary>
        public XMLCorridorClass()
        {
        }
        public void SetData(XMLCorridorClass _xml)
        {
            ReportObjectType = _xml.ReportObjectType;
            ReportName = _xml.ReportName;
            CorridorHandle = _xml.CorridorHandle;
            BaselineName = _xml.BaselineName;
            StationRange = _xml.StationRange;
            StartStation = _xml.StartStation;
            EndStation = _xml.EndStation;
            OutputType = _xml.OutputType;
            // Appends rather than clears, so columns accumulate if this instance already has some.
            foreach (XMLCorridorColumnClass xmlcolumn in _xml.Columns)
            {
                Columns.Add(xmlcolumn);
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
        public long CorridorHandle
        {
            get;
            set;
        }
        public string BaselineName
        {
            get;
            set;
        }
        public int StationRange
        {
            get;
            set;
        }
        public int StartStation
        {
            get;
            set;
        }
        public int EndStation
        {
            get;
            set;
        }
        public int OutputType
        {
            get;
            set;
        }
        public List<XMLCorridorColumnClass> Columns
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
			XmlSerializer serializer = new XmlSerializer(typeof(XMLCorridorClass));
			SaveFileDialog saveFileDialog = new SaveFileDialog();

            saveFileDialog.Title = "Сохранение шаблона";
            saveFileDialog.Filter = "Файл XML|*.XML";
            // An empty name opens the dialog with no suggested file; AddExtension lets the dialog
            // add .XML to a bare name.
            saveFileDialog.FileName = "";
			saveFileDialog.AddExtension = true;

			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				var fileStream = File.Create(saveFileDialog.FileName);
				serializer.Serialize(fileStream, this);
				fileStream.Close();
			}
		}
        /// <summary>
        /// Any failure, including unreadable or mismatched XML, is swallowed and reported only as
        /// false.
        /// </summary>
        public bool Read(string _filepath)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(XMLCorridorClass));

                StreamReader reader = new StreamReader(_filepath);
                var data = (XMLCorridorClass)serializer.Deserialize(reader);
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
    /// Serialized as one element per column inside Columns, with each property as a child element.
    /// </summary>
    public class XMLCorridorColumnClass
    {
        public XMLCorridorColumnClass()
        {

        }
        public string Name { get; set; }
        public string AssamblyName { get; set; }
        public string SubassemblyName { get; set; }
        public int PropertyID { get; set; }
        public string Code { get; set; }
        public string Precision { get; set; }
        public double Width { get; set; }
	}
}
