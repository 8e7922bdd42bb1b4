/*
 * Shared enumerations choose the report subject, the report layout and the output target. Others
 * name the parts of a formula: properties, functions, operators and values. Elements and Points
 * expose integer constants for code that works with plain indexes instead of enums.
 */
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;



namespace QUATALIA
{
    internal enum AlignmentReportTypeEnum
    {
        ByElements,
        ByPoints,
        ByPIs
    }

    /// <summary>
    /// Each formula item is one of these four kinds, which tells whether it holds a property, one
    /// of FunctionEnum, one of OperatorEnum or a literal value.
    /// </summary>
    public enum FormulaItemEnum
    {
        Property,
        Function,
        Operator,
        Value
    }

    public enum FunctionEnum
    {
        Abs,
        Sin,
        Cos,
        Tan,
        Cotan,
        ASin,
        ACos,
        ATan,
        Max,
        Min,
        Pow,
        Sqrt
    }

    public enum OperatorEnum
    {
        Equally,
        Plus,
        Minus,
        Multiply,
        Divide
    }

    internal enum ProfileReportTypeEnum
    {
        ByElements,
        ByPVIs
    }

    internal enum ReportTypeEnum
    {
        Alignment,
        Profile,
        Corridor
    }

    internal enum OutputTypeEnum
    {
        ToExcel,
        ToAutoCAD
    }

    internal enum FormulaObjectEnum
    {
        Alignment,
        Profile,
        Corridor
    }

    // FormulaDialog's combo indexes, passed to FormulaCollectionClass.AddFormula.
    internal static class Elements
    {
        /// <summary>
        /// Each constant equals the matching FormulaObjectEnum value, 0 to 2, so an index and the
        /// enum convert by a plain cast.
        /// </summary>
        internal const int Alignment = (int)FormulaObjectEnum.Alignment, Profile = (int)FormulaObjectEnum.Profile, Corridor = (int)FormulaObjectEnum.Corridor;
    }

    internal static class Points
    {
        /// <summary>
        /// Plain integer indexes 0 to 2; unlike Elements, they are not tied to any enum.
        /// </summary>
        internal const int Elements = 0, BreakPoints = 1, Integer = 2;
    }
}
