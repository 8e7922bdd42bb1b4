/*
 * Reads one grid column top to bottom into a descriptor. Row 0 is the name, 1 the assembly, 2 the
 * subassembly, 3 the property, 4 the code, 5 the precision and 6 the width. Reading stops at the
 * first failing cell, and Correct records whether all seven rows were read; fields set before the
 * failure keep their values.
 */
using System;
using System.Windows.Forms;

namespace QUATALIA.CorridorData
{
    internal class CorridorTableDataClass
    {
        private bool p_correct;
        private string p_name;
        private object p_assembly;
        private object p_subassembly;
        private object p_property;
        private object p_code;
        private object p_precision;
        private double p_width;

        internal CorridorTableDataClass(DataGridViewColumn _column)
        {
            try
            {
                //컬럼값
                this.p_name = _column.DataGridView.Rows[0].Cells[_column.Index].Value.ToString();
                this.p_assembly = _column.DataGridView.Rows[1].Cells[_column.Index].Value;
                this.p_subassembly = _column.DataGridView.Rows[2].Cells[_column.Index].Value;
                this.p_property = _column.DataGridView.Rows[3].Cells[_column.Index].Value;
                this.p_code = _column.DataGridView.Rows[4].Cells[_column.Index].Value;
                this.p_precision = _column.DataGridView.Rows[5].Cells[_column.Index].Value;
                this.p_width = Convert.ToDouble(_column.DataGridView.Rows[6].Cells[_column.Index].Value);
                this.p_correct = true;
            }
            catch
            {
                this.p_correct = false;
            }
        }

        internal bool Correct
        {
            get { return this.p_correct; }
        }

        internal string Name
        {
            get { return this.p_name; }
        }

        internal object Assembly
        {
            get { return this.p_assembly; }
        }

        internal object Subassembly
        {
            get { return this.p_subassembly; }
        }

        internal object Property
        {
            get { return this.p_property; }
        }

        internal object Code
        {
            get { return this.p_code; }
        }

        internal object Precision
        {
            get { return p_precision; }
        }

        internal double Width
        {
            get { return this.p_width; }
        }

        #region 가변적요소값
        /// <summary>
        /// Every read builds a fresh instance, so nothing set on it survives to the next access.
        /// </summary>
        internal CorridorStationsClass Stations
        {
            get { return new CorridorStationsClass(); }
        }
        #endregion //가변적요소값
    }
}
