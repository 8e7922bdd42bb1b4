/*
 * Reads the area of one named shape, inside one named subassembly, at a single station. Value
 * formats the area with the Precision string set by SetSelectedData, while ValueD returns it
 * unformatted. Both give "" or NaN when the subassembly or shape cannot be found or a call throws.
 */
using System;

namespace QUATALIA.CorridorData
{
    internal class ShapeAreaClass: CorridorPropertyClass
    {
        internal string Precision;

        internal ShapeAreaClass(int _id, string _name, CodeTypeEnum _codetype,bool _isdouble): base(_id,  _name, SubassemblyElementEnum.Shape, _codetype, _isdouble)
        {
        }

        internal void SetSelectedData(Object _precision)
        {
            // A null precision throws here, because ToString is called on the argument directly.
            this.Precision = _precision.ToString();
        }

        internal string Value(Autodesk.Civil.DatabaseServices.Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                //구하고자 하는 하위단면정보
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());

                if (assembly_data != null)
                {
                    // The shape is matched by the code's text inside that subassembly.
                    Autodesk.Civil.DatabaseServices.CalculatedShape s1_shape = GeneralAutoCADClass.GetSubassemblyShape(assembly_data, _code.ToString());

                    if (s1_shape != null)
                    {
                        double shape_area = s1_shape.Area;

                        // The area is taken as the shape reports it; Precision only controls how
                        // it is printed, e.g. 12.3456 with "F2" gives "12.35".
                        return shape_area.ToString(this.Precision);
                    }
                }
            }
            catch
            {
                return "";
            }

            // Reached when the subassembly or shape is missing at this station.
            return "";
        }

        /// <summary>
        /// Unformatted twin of Value; NaN stands for "not found or failed", so callers summing
        /// areas must skip it.
        /// </summary>
        internal double ValueD(Autodesk.Civil.DatabaseServices.Baseline _baseline, double _station, Object _subassemblyname, Object _code)
        {
            try
            {
                //구하고자 하는 하위단면정보
                Autodesk.Civil.DatabaseServices.AppliedSubassembly assembly_data = GeneralAutoCADClass.GetAppliedSubassemblyByName(_baseline, _station, _subassemblyname.ToString());

                if (assembly_data != null)
                {
                    Autodesk.Civil.DatabaseServices.CalculatedShape s1_shape = GeneralAutoCADClass.GetSubassemblyShape(assembly_data, _code.ToString());

                    if (s1_shape != null)
                    {
                        return s1_shape.Area;
                    }
                }
            }
            catch
            {
                return double.NaN;
            }

            return double.NaN;
        }
    }
}
