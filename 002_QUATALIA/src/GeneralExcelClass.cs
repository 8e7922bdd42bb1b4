using System;
using Microsoft.Win32;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Excel = Microsoft.Office.Interop.Excel;

namespace QUATALIA
{
    /// <summary>
    /// This class provide some general functions to work with Excel documents.
    /// </summary>
    internal class GeneralExcelClass
    {
        /// <summary>
        /// This function proves if there is a Excel on the computer.
        /// </summary>
        /// <returns></returns>
        internal static bool IsExcel()
        {
            // Only the registration of the Excel.Application class is checked; the key is opened
            // to test for it and its value is never read.
            if (Registry.ClassesRoot.OpenSubKey("Excel.Application") == null)
            {return false;}
            return true;
        }

        /// <summary>
        /// This function will initialize a Excel application.
        /// </summary>
        internal static bool InitExcelApp(out Excel.Application _excelapp, 
                                          out Excel.Workbook    _excelwb, 
                                          out Excel.Worksheet   _excelws, 
                                          string _reportname)
        {
            // The out parameters must be assigned before any exit, so they start as null and stay
            // null if the constructor itself throws.
            _excelapp = null;
            _excelwb  = null;
            _excelws  = null;

            try
            {
                // Initializes the Excel Application.
                _excelapp = new Excel.Application();
                 _excelwb = _excelapp.Workbooks.Add(System.Reflection.Missing.Value);
                 // The new sheet is placed before the active one and becomes the sheet the report
                 // writes into.
                 _excelws = _excelwb.Worksheets.Add(
                    System.Reflection.Missing.Value,
                    System.Reflection.Missing.Value,
                    System.Reflection.Missing.Value,
                    System.Reflection.Missing.Value);

                // Rename the worksheet.
                if (_reportname != "" && _reportname.Length > 31){
                    // Names longer than 31 characters are cut to their first 30, so a 40 character
                    // name becomes 30 characters long.
                    _excelws.Name = _reportname.Substring(0, 30);
                }
                else{
                    // Names of 31 characters or fewer, and the empty name, are used as given; a
                    // name Excel rejects throws and ends in the catch below.
                    _excelws.Name = _reportname;
                }

                // Deletes all other worksheets in the workbook.
                System.Collections.Generic.List<Excel.Worksheet> wsdellist = new System.Collections.Generic.List<Excel.Worksheet>();

                // Fills a list with the worksheets that must be deleted.
                foreach (Excel.Worksheet ws in _excelwb.Worksheets)
                {
                    // Sheets are matched by name, so the report sheet must already carry its final
                    // name before this loop runs.
                    if (ws.Name != _excelws.Name){ wsdellist.Add(ws); }
                }

                // Deletes the worksheets that are in the list.
                foreach(Excel.Worksheet ws in wsdellist)
                { ws.Delete(); }

                // All is done sucessful.
                return true;
            }
            catch
            {
                // Any failure gives false, but whatever objects were assigned before it stay in
                // the out parameters and the Excel process is not closed here.
                return false;
            }
        }

        /// <summary>
        /// This function will set all borders.
        /// </summary>
        internal static void AllBorders(Excel.Worksheet _ws,
                                        Excel.Range     _cell1, 
                                        Excel.Range     _cell2,
                                        bool _head)
        {
            // Sets the borders.
            _ws.Range[_cell1, _cell2].Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle        =Excel.XlLineStyle.xlContinuous;
            // The same range is set up edge by edge, so the outer frame and the inner grid lines
            // all use a continuous line.
            _ws.Range[_cell1, _cell2].Borders[Excel.XlBordersIndex.xlEdgeBottom].LineStyle     =Excel.XlLineStyle.xlContinuous;
            _ws.Range[_cell1, _cell2].Borders[Excel.XlBordersIndex.xlEdgeLeft].LineStyle       =Excel.XlLineStyle.xlContinuous;
            _ws.Range[_cell1, _cell2].Borders[Excel.XlBordersIndex.xlEdgeRight].LineStyle      =Excel.XlLineStyle.xlContinuous;
            _ws.Range[_cell1, _cell2].Borders[Excel.XlBordersIndex.xlInsideHorizontal].LineStyle=Excel.XlLineStyle.xlContinuous;
            _ws.Range[_cell1, _cell2].Borders[Excel.XlBordersIndex.xlInsideVertical].LineStyle  =Excel.XlLineStyle.xlContinuous;

            // Sets the headers.
            if (_head){               
                // Header formatting is added on top of the borders and is only applied when _head
                // is true.
                _ws.Range[_cell1, _cell2].VerticalAlignment  =Excel.XlVAlign.xlVAlignCenter;
                _ws.Range[_cell1, _cell2].HorizontalAlignment=Excel.XlHAlign.xlHAlignCenter;
                _ws.Range[_cell1, _cell2].WrapText           =true;
                _ws.Range[_cell1, _cell2].Font.Bold          =true;
            }
        }

        /// <summary>
        /// This function will set the value at the "Title" cell in the worksheet.
        /// </summary>
        internal static void ReportTitle(Excel.Worksheet _ws, 
                                         Excel.Range     _cell1, 
                                         Excel.Range     _cell2,
                                         string _reportname)
        {
            // The cells are merged first so the alignment and the value below apply to one merged
            // cell.
            _ws.Range[_cell1, _cell2].Merge(System.Reflection.Missing.Value);
            _ws.Range[_cell1, _cell2].WrapText =true;
            _ws.Range[_cell1, _cell2].Font.Bold=true;

            _ws.Range[_cell1, _cell2].VerticalAlignment  =Excel.XlVAlign.xlVAlignCenter;
            _ws.Range[_cell1, _cell2].HorizontalAlignment=Excel.XlHAlign.xlHAlignCenter;
            // The value goes into _cell1, the top left cell of the merged area, which is the cell
            // Excel shows for the merge.
            _cell1.Value2 =_reportname;
        }

    }
}
