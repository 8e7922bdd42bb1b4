/*
 * Passes a shape code through as the cell text. Precision is stored with Convert.ToString, which
 * gives an empty string for null instead of throwing, unlike the sibling classes.
 */
using System;

namespace QUATALIA.CorridorData
{
    internal class ShapeCodeClass: CorridorPropertyClass
    {
        internal string Precision;

        internal ShapeCodeClass(int _id, string _name, CodeTypeEnum _codetype,bool _isdouble): base(_id,  _name, SubassemblyElementEnum.Shape, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            this.Precision = Convert.ToString(_precision);
        }

        /// <summary>
        /// Returns its argument unchanged, null included; the catch has nothing here that could
        /// throw.
        /// </summary>
        internal string Value(string _code)
        {
            try
            {
                return _code;
            }
            catch
            {
                return "";
            }
        }
    }
}
