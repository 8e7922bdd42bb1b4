using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;

namespace QUATALIA
{
    /// <summary>
    /// This class provides general functions when working with AutoCAD Civil 3D.
    /// </summary>
    internal class GeneralAutoCADClass
    {
        /// <summary>
        /// This function set the value on a row and columns in an AutoCAD Civil 3D table object.
        /// </summary>
        internal static void SetAutoCADTableValue(ref Table _acadtable, 
                                                   int     _row,
                                                   int     _col,
                                                   string  _value, 
                                                   double  _width=-1)
        {
            // ParseOptionNone stores the text as it is given, with no parsing into another data
            // type.
            _acadtable.Cells[_row, _col].SetValue(_value, ParseOption.ParseOptionNone);
            _acadtable.Cells[_row, _col].TextHeight =2.5;
            _acadtable.Cells[_row, _col].Alignment  =CellAlignment.MiddleCenter;
            
            // Every written cell also sets the height of its whole row, so the last write in a row
            // decides that row's height.
            _acadtable.Rows[   _row].Height = 7.5;
            // -1 means keep the current column width; any other value, including 0, is applied.
            if (_width != -1){
                _acadtable.Columns[_col].Width =_width;
            }
        }

        /// <summary>
        /// This function returns a list with all corridors in the drawing.
        /// </summary>
        /// <param name="_civildoc"></param>
        internal static System.Collections.Generic.List<Corridor> GetAllCorridors(CivilDocument _civildoc)
        {
            // Each corridor is opened for read, so the caller needs an active transaction that is
            // still open while the objects are used.
            System.Collections.Generic.List<Corridor> corlist = new System.Collections.Generic.List<Corridor>();
            Corridor cor;

            foreach(ObjectId objid in _civildoc.CorridorCollection)
            {
                cor = (Corridor)objid.GetObject(OpenMode.ForRead);
                corlist.Add(cor);
            }
            return corlist;
        }

        /// <summary>
        /// This function returns a corridor defined by its name.
        /// </summary>
        internal static Corridor GetCorridor(CivilDocument _civildoc, string _name)
        {
            // The name is compared case sensitively and the first match is returned; all corridors
            // are opened before the search starts.
            foreach(Corridor cor in GetAllCorridors(_civildoc))
            {if (cor.Name == _name){ return cor; }}
            return null;
        }

        /// <summary>
        /// This function returns a baseline from a corridor defined by its name.
        /// </summary>
        internal static Baseline GetBaseline(string _name, Corridor _corridor)
        {
            foreach(Baseline bl in _corridor.Baselines)
            {if (bl.Name == _name){ return bl; }}
            return null;
        }

        /// <summary>
        /// This function returns a region from a baseline defined by its name.
        /// </summary>
        internal static BaselineRegion GetRegion(string _name, Baseline _baseline)
        {
            // Returns the first region whose name matches, or null when the baseline has no such
            // region.
            foreach(BaselineRegion br in _baseline.BaselineRegions)
            {if (br.Name == _name){ return br; }}
            return null;
        }

        /// <summary>
        /// This function returns a list with all assemblies from a region in a baseline.
        /// </summary>
        internal static System.Collections.Generic.List<AppliedAssembly> GetAppliedAssemblies(BaselineRegion _region)
        {
            System.Collections.Generic.List<AppliedAssembly> asblist
                               = new System.Collections.Generic.List<AppliedAssembly>();
            Assembly asb;
            System.Collections.Generic.List<string> asbnamelist = new System.Collections.Generic.List<string>();

            foreach (AppliedAssembly asb1 in _region.AppliedAssemblies)
            {
                // Applied assemblies with no points, links or shapes are skipped.
                if (asb1.Points.Count > 0 ||
                    asb1.Links.Count  > 0 ||
                    asb1.Shapes.Count > 0)
                {
                    asb = (Assembly)asb1.AssemblyId.GetObject(OpenMode.ForRead);

                    // Only one applied assembly per assembly name is kept, the first one in region
                    // order, so stations that share an assembly appear once.
                    if (asbnamelist.Contains(asb.Name) == false)
                    {
                        asblist.Add(asb1);
                        asbnamelist.Add(asb.Name);
                    }
                }
            }
            return asblist;
        }

        /// <summary>
        /// This function returns a list with all subassemblies  from a assembly in a region in a baseline.
        /// </summary>
        internal static System.Collections.Generic.List<AppliedSubassembly> GetAppliedSubassemblies(BaselineRegion _region, string _assemblyname)
        {
            System.Collections.Generic.List<AppliedSubassembly> asbsublist 
                   = new System.Collections.Generic.List<AppliedSubassembly>();

            // Iterate all assemblies in region.
            foreach (AppliedAssembly asb in _region.AppliedAssemblies)
            {
                // Iterate only the assembies with the wanted names.
                Assembly aasb = (Assembly)asb.AssemblyId.GetObject(OpenMode.ForRead);
                // Assemblies are matched by name, and every matching applied assembly in the
                // region adds its subassemblies.
                if (aasb.Name == _assemblyname)
                {
                    // Iterate all subassemblies in the assembly.
                    foreach (AppliedSubassembly appsubasb in asb.GetAppliedSubassemblies())
                    {
                        bool found =false;
                        foreach (AppliedSubassembly appsubasb1 in asbsublist){
                            // Subassemblies are deduplicated by SubassemblyId, so an entry that
                            // appears at several stations is listed only once.
                            if (appsubasb.SubassemblyId == appsubasb1.SubassemblyId){
                                found = true;
                                break;
                            }
                        }
                        
                        if (found == false){    
                            asbsublist.Add(appsubasb);
                        }
                    }
                }
            }
            return asbsublist;
        }

        /// <summary>
        /// This function returns a applied subassembly defined by its assembly and subassembly names.
        /// </summary>
        internal static AppliedSubassembly GetAppliedSubassembly(System.Collections.Generic.List<BaselineRegion> _regions, 
                                                                               object _assemblyname, 
                                                                               object _subassemblyname)
        {
           // Searches every region in list order and returns the first subassembly whose assembly
           // name and subassembly name both match.
           foreach(BaselineRegion reg in _regions)
           {
                foreach (AppliedAssembly asb in reg.AppliedAssemblies)
                {
                    Assembly aasb = (Assembly)asb.AssemblyId.GetObject(OpenMode.ForRead);

                    // If the assembly name is used then get all subassemblies.
                    if (aasb.Name == _assemblyname.ToString())
                    {
                        foreach (AppliedSubassembly appsubasb in asb.GetAppliedSubassemblies())
                        {
                            Subassembly asub = (Subassembly)appsubasb.SubassemblyId.GetObject(OpenMode.ForRead);

                            // Filters for subassembly names.
                            if (asub.Name == _subassemblyname.ToString()){
                                return appsubasb;
                            }
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// This function returns a assembly defined by a applied assembly.
        /// </summary>
        internal static Assembly  GetAssemblyByAppliedAssambly(AppliedAssembly _appliedassambly)
        {
            return (Assembly)_appliedassambly.AssemblyId.GetObject(OpenMode.ForRead);
        }

        internal static Subassembly GetSubassemblyByAppliedSubassembly(AppliedSubassembly _appliedsubassembly)
        {
            return (Subassembly)_appliedsubassembly.SubassemblyId.GetObject(OpenMode.ForRead);
        }
 
        /// <summary>
        /// This function returns a list with all point codes in a subassembly.
        /// </summary>
        internal static System.Collections.Generic.List<string>
           GetPointCodes(AppliedSubassembly _subassembly)
        {
            System.Collections.Generic.List<string> pointcodelist = new System.Collections.Generic.List<string>();
            // Numbering restarts at 1 for each point but is tested against every code already in
            // the list. If A is already listed, the next A becomes "A (2)" and the one after that
            // becomes "A (3)".
            int cnt = 1;
            string codestr="";

            // The order of this loop and the numbering rule must stay the same as in
            // GetSubassemblyPoint, because the names built here are the ones searched for there.
            foreach (CalculatedPoint point in _subassembly.Points)
            {
                 cnt=1;
                 foreach (string code in point.CorridorCodes)
                 {
                     // Empty codes are skipped and never take a number.
                     if (code != ""){
                         while(true)
                         {
                             if (cnt==1){codestr=code;}
                             else      {codestr=code+" ("+cnt.ToString()+")";}

                             if (pointcodelist.Contains(codestr)==false){break;}
                             cnt+=1;
                         } 
                         pointcodelist.Add(codestr);
                     }
                 }
            }
            return pointcodelist;
        }

        /// <summary>
        /// This function returns a list with all link codes in a subassembly.
        /// </summary>
        internal static System.Collections.Generic.List<string>
           GetLinkCodes(AppliedSubassembly _subassembly)
        {
            System.Collections.Generic.List<string> linkcodelist = new System.Collections.Generic.List<string>();
            int cnt = 1;
            string codestr="";

            // Link codes get the same suffix numbering as point codes, and GetSubassemblyLink
            // depends on it.
            foreach (CalculatedLink link in _subassembly.Links)
            {
                 cnt=1;
                 foreach (string code in link.CorridorCodes)
                 {
                     if (code != ""){
                         while(true)
                         {
                             if (cnt==1){codestr=code;}
                             else      {codestr=code+" ("+cnt.ToString()+")";}

                             if (linkcodelist.Contains(codestr)==false){break;}
                             cnt+=1;
                         } 
                         linkcodelist.Add(codestr);
                     }
                 }
            }
            return linkcodelist;
        }

        /// <summary>
        /// This function returns a list with all shape codes in a subassembly.
        /// </summary>
        internal static System.Collections.Generic.List<string>
           GetShapeCodes(AppliedSubassembly _subassembly)
        {
            System.Collections.Generic.List<string> shapecodelist = new System.Collections.Generic.List<string>();
            int cnt = 1;
            string codestr="";

            // Shape codes get the same suffix numbering as point codes, and GetSubassemblyShape
            // depends on it.
            foreach (CalculatedShape shape in _subassembly.Shapes)
            {
                 cnt=1;
                 foreach (string code in shape.CorridorCodes)
                 {
                     if (code != ""){
                         while(true)
                         {
                             if (cnt==1){codestr=code;}
                             else      {codestr=code+" ("+cnt.ToString()+")";}

                             if (shapecodelist.Contains(codestr)==false){break;}
                             cnt+=1;
                         } 
                         shapecodelist.Add(codestr);
                     }
                 }
            }
            return shapecodelist;
        }

        /// <summary>
        /// This function returns a applied subassembly at a station in a baseline by its name.
        /// </summary>
        internal static AppliedSubassembly GetAppliedSubassemblyByName(Baseline _baseline, 
        
                                                                      double   _station, 
                                                                      string   _subassemblyname)
        {
            // Uses the applied assembly at the given station and returns its first subassembly
            // whose name matches exactly.
            foreach(AppliedSubassembly asb in _baseline.GetAppliedAssemblyAtStation(_station).GetAppliedSubassemblies())
            {
                Subassembly asb1 = (Subassembly)asb.SubassemblyId.GetObject(OpenMode.ForRead);

                // If the name is the wanted name then returns the applied subassembly object.
                if (asb1.Name == _subassemblyname.ToString())
                {
                    return asb;
                }
            }
            return null;
        }

        /// <summary>
        /// This function returns a calculated point defined by a point code from a applied subassembly.
        /// </summary>
        internal static CalculatedPoint GetSubassemblyPoint(AppliedSubassembly _subassembly, string _pointcode)
        {
            // The suffixed names are rebuilt in the same order as GetPointCodes, so a name like "A
            // (2)" from that list finds the same point here.
            int cnt = 1;
            string codestr="";
            System.Collections.Generic.List<string> codelist=new System.Collections.Generic.List<string>();

            foreach(CalculatedPoint point in _subassembly.Points)
            {
                 cnt=1;
                 foreach (string code in point.CorridorCodes)
                 {
                     if (code != ""){
                         while(true)
                         {
                             if (cnt==1){codestr=code;}
                             else      {codestr=code+" ("+cnt.ToString()+")";}

                             if (codelist.Contains(codestr)==false){break;}
                             cnt+=1;
                         }

                         // The match is tested before the name is added, so the first point whose
                         // built name equals _pointcode is returned.
                         if (codestr==_pointcode){
                             return point;
                         }

                         codelist.Add(codestr);
                     }
                 }
            }
            return null;
        }

        /// <summary>
        /// This function returns a calculated link defined by a link code from a applied subassembly.
        /// </summary>
        internal static CalculatedLink GetSubassemblyLink(AppliedSubassembly _subassembly, string _linkcode)
        {
            // The suffixed names are rebuilt in the same order as GetLinkCodes, so a name from
            // that list finds the same link here.
            int cnt = 1;
            string codestr="";
            System.Collections.Generic.List<string> codelist=new System.Collections.Generic.List<string>();

            foreach(CalculatedLink link in _subassembly.Links)
            {
                 cnt=1;
                 foreach (string code in link.CorridorCodes)
                 {
                     if (code != ""){
                         while(true)
                         {
                             if (cnt==1){codestr=code;}
                             else      {codestr=code+" ("+cnt.ToString()+")";}

                             if (codelist.Contains(codestr)==false){break;}
                             cnt+=1;
                         }

                         if (codestr==_linkcode){
                             return link;
                         }

                         codelist.Add(codestr);
                     }
                 }
            }
            return null;
        }

        /// <summary>
        /// This function returns a calculated Shape defined by a Shape code from a applied subassembly.
        /// </summary>
        internal static CalculatedShape GetSubassemblyShape(AppliedSubassembly _subassembly, string _shapecode)
        {
            // The suffixed names are rebuilt in the same order as GetShapeCodes, so a name from
            // that list finds the same shape here.
            int cnt = 1;
            string codestr="";
            System.Collections.Generic.List<string> codelist=new System.Collections.Generic.List<string>();

            foreach(CalculatedShape shape in _subassembly.Shapes)
            {
                 cnt=1;
                 foreach (string code in shape.CorridorCodes)
                 {
                     if (code != ""){
                         while(true)
                         {
                             if (cnt==1){codestr=code;}
                             else      {codestr=code+" ("+cnt.ToString()+")";}

                             if (codelist.Contains(codestr)==false){break;}
                             cnt+=1;
                         }

                         if (codestr==_shapecode){
                             return shape;
                         }

                         codelist.Add(codestr);
                     }
                 }
            }
            return null;
        }

        /// <summary>
        /// This function returns a ProfilePVI point defined by its location.
        /// </summary>
        internal static ProfilePVI GetPVI(double _station, Profile _prf)
        {
            // The elevation is taken from the profile at the station, so the PVI is searched for
            // at a point that lies on the profile.
            double elev        = _prf.ElevationAt(_station);
            ProfilePVICollection pvis = _prf.PVIs;
            return pvis.GetPVIAt(_station, elev);
        }


    }
}
