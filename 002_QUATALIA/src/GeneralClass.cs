/*
 * Static helpers for a Civil 3D add-in. They prompt the user to pick a point, alignment, profile
 * or corridor, and look up sites, alignments and profiles by name. They fill WinForms combo boxes,
 * grid combo cells and a checked list box with names read from the drawing. They also build
 * station lists for alignments and profiles, stepping a caller-supplied ToolStripProgressBar and
 * returning the lists sorted by station. Objects are opened for read through ObjectId.GetObject,
 * which reads through the top transaction, so callers need a transaction open. Name lookups return
 * the first exact match or null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

using acad = Autodesk.AutoCAD.ApplicationServices.Application;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace QUATALIA
{
    /// <summary>
    /// Holds no state: every member is static, and results pass only through return values, out
    /// parameters and the ref controls handed in.
    /// </summary>
    internal class GeneralClass
    {
        /// <summary>
        /// Widens a combo box's drop-down list to fit its longest item, never making it narrower
        /// than the box itself. Example: a box 120 px wide whose items measure 90 and 150 px gets a
        /// drop-down of 150; with 31 or more items it gets 171.
        /// </summary>
        internal static void DropDownWidth(ref object _cb)
        {
            // This placeholder is only kept if the cast below fails, and in that case the method
            // returns before touching it, so a non-ComboBox argument leaves the caller's object
            // unchanged.
            ComboBox cb = new ComboBox();
            try
            {
                cb = (ComboBox)_cb;
            }
            catch 
            {
                return;
            }

            int width = cb.Width;
            int temp = 0;
            // A single Label measures every item: setting its Text and reading PreferredWidth
            // gives the pixel width of that item's string.
            Label lbl = new Label();
            foreach (Object obj in cb.Items)
            {
                lbl.Text = obj.ToString();
                temp = lbl.PreferredWidth;
                if (temp > width)
                {
                    width = temp;
                }
            }
            lbl.Dispose();
            cb.DropDownWidth = width;
            // The extra 21 px is added only when the list holds more than 30 items.
            if (cb.Items.Count > 30) cb.DropDownWidth += 21;
            // ComboBox is a reference type, so the caller's object already sees the new width;
            // this assignment stores the same reference back.
            _cb = cb;
        }

        /// <summary>
        /// Asks the user for a point in the editor. On OK it returns true with the picked point. On
        /// cancel or any other status it returns false, with the out value set to a default Point3d
        /// at the origin.
        /// </summary>
        internal static bool PickPoint(out Point3d _point, Editor _ed)
        {
            PromptPointOptions ppo = new PromptPointOptions("\nУкажите точку вставки таблицы:");
            PromptPointResult ppr = _ed.GetPoint(ppo);
            if (ppr.Status == PromptStatus.OK)
            {
                _point = ppr.Value;
                return true;
            }
            _point = new Point3d();
            return false;
        }

        /// <summary>
        /// Prompts for a single entity and accepts only objects of exactly the Alignment class,
        /// because the second argument to AddAllowedClass is the exact-match flag. Other picks show
        /// the reject message and prompt again. On OK the alignment is opened for read; otherwise
        /// the out value is null and the result is false.
        /// </summary>
        internal static bool PickAlignment(out Alignment _al, Editor _ed)
        {
            PromptEntityOptions peo1 = new PromptEntityOptions("\nВыберите трассу:");
            // AllowNone false means pressing Enter without a pick does not return an OK result, so
            // a true return always comes with an object.
            peo1.AllowNone = false;
            peo1.SetRejectMessage("\nВыбранный объект долженбыть трассой!");
            peo1.AddAllowedClass(typeof(Alignment), true);
            PromptEntityResult per1 = _ed.GetEntity(peo1);
            if (per1.Status == PromptStatus.OK)
            {
                _al = (Alignment)per1.ObjectId.GetObject(OpenMode.ForRead);
                return true;
            }
            _al = null;
            return false;
        }

        /// <summary>
        /// Same pick pattern as PickAlignment, limited to exactly the Profile class; returns the
        /// profile opened for read, or null and false when the prompt does not end with OK.
        /// </summary>
        internal static bool PickProfile(out Profile _prf, Editor _ed)
        {
            PromptEntityOptions peo1 = new PromptEntityOptions("\nВыберите профиль:");
            peo1.AllowNone = false;
            peo1.SetRejectMessage("\nВыбранный объект долженбыть профилем!");
            peo1.AddAllowedClass(typeof(Profile), true);
            PromptEntityResult per1 = _ed.GetEntity(peo1);
            if (per1.Status == PromptStatus.OK)
            {
                _prf = (Profile)per1.ObjectId.GetObject(OpenMode.ForRead);
                return true;
            }
            _prf = null;
            return false;
        }

        /// <summary>
        /// Same pick pattern, limited to exactly the Corridor class; the corridor is opened for
        /// read only, so a caller that edits it must upgrade the open mode first.
        /// </summary>
        internal static bool PickCorridor(out Corridor _cor, Editor _ed)
        {
            PromptEntityOptions peo1 = new PromptEntityOptions("\nВыберите коридор:");
            peo1.AllowNone = false;
            peo1.SetRejectMessage("\nВыбранный объект долженбыть коридором!");
            peo1.AddAllowedClass(typeof(Corridor), true);
            PromptEntityResult per1 = _ed.GetEntity(peo1);
            if (per1.Status == PromptStatus.OK)
            {
                _cor = (Corridor)per1.ObjectId.GetObject(OpenMode.ForRead);
                return true;
            }
            _cor = null;
            return false;
        }

        /// <summary>
        /// Opens every site of the document for read and returns them in the order GetSiteIds
        /// yields their ids; an empty document gives an empty list.
        /// </summary>
        internal static List<Site> GetSiteList(CivilDocument _doc)
        {
            List<Site> sites = new List<Site>();
            foreach (ObjectId id in _doc.GetSiteIds())
            {
                Site site = (Site)id.GetObject(OpenMode.ForRead);
                sites.Add(site);
            }
            return sites;        
        }

        /// <summary>
        /// Linear search over all sites with case-sensitive string equality; the first site with
        /// that name wins, and null means no match.
        /// </summary>
        internal static Site GetSiteByName(CivilDocument _doc, string _sitename)
        {
            List<Site> sites = new List<Site>();
            sites = GetSiteList(_doc);

            foreach (Site site in sites)
            {
                if(site.Name == _sitename)
                {
                    return site;
                }
            }
            return null;
        }

        /// <summary>
        /// The combo always starts with the ConstantClass.SiteNone entry, followed by real site
        /// names, so its first item is selected even in a drawing with no sites. GetAlignmentList
        /// treats that same entry as a request for alignments that belong to no site.
        /// </summary>
        internal static void FillSiteNames(ref ComboBox _cb, CivilDocument _doc)
        {
            _cb.Items.Clear();
            List<Site> sites = new List<Site>();
            sites = GetSiteList(_doc);
            _cb.Items.Add(ConstantClass.SiteNone);
            foreach (Site site in sites)
            {
                _cb.Items.Add(site.Name);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Returns alignments for a site chosen by name. The ConstantClass.SiteNone value selects
        /// the document's siteless alignments. A name matching no site leaves the id collection
        /// empty, so the result is an empty list.
        /// </summary>
        internal static List<Alignment> GetAlignmentList(CivilDocument _doc, string _sitename)
        {
            List<Alignment> als = new List<Alignment>();
            ObjectIdCollection ids = new ObjectIdCollection();
            //список трасс
            if (_sitename == ConstantClass.SiteNone)
            {
                ids = _doc.GetSitelessAlignmentIds();
            }
            else
            {
                List<Site> sites = new List<Site>();
                sites = GetSiteList(_doc);
                // The loop does not stop at the first match, so if several sites share a name, the
                // alignments of the last one in document order are returned.
                foreach (Site site in sites)
                {
                    if (site.Name == _sitename)
                    {
                        ids = site.GetAlignmentIds();
                    }
                }
            }
            foreach (ObjectId id in ids)
            {
                Alignment al = (Alignment)id.GetObject(OpenMode.ForRead);
                als.Add(al);
            }
            return als;
        }

        /// <summary>
        /// Finds an alignment by name only among those of the given site, or among siteless ones
        /// for ConstantClass.SiteNone. It returns null when the site or the alignment is not found.
        /// </summary>
        internal static Alignment GetAlignmentByName(CivilDocument _doc, string _sitename, string _alignmentname)
        {
            List<Alignment> als = new List<Alignment>();
            als = GetAlignmentList(_doc, _sitename);
            foreach (Alignment al in als)
            {
                if (al.Name == _alignmentname)
                {
                    return al;
                }
            }
            return null;
        }

        /// <summary>
        /// Searches every alignment in the document, whatever its site. A null name returns null at
        /// once. With duplicate names, the first in document order is returned.
        /// </summary>
        internal static Alignment GetAlignmentByName(CivilDocument _doc, string _alignmentname)
        {
            if (_alignmentname == null) return null;
            ObjectIdCollection ids = _doc.GetAlignmentIds();
            foreach (ObjectId id in ids)
            {
                Alignment al = (Alignment)id.GetObject(OpenMode.ForRead);
                if (al.Name == _alignmentname)
                {
                    return al;
                }
            }
            return null;
        }

        /// <summary>
        /// Replaces the combo's items with the names of the site's alignments and selects the
        /// first; with no alignments the combo is left empty and unselected.
        /// </summary>
        internal static void FillAlignmentNames(ref ComboBox _cb, CivilDocument _doc, string _sitename)
        {
            _cb.Items.Clear();
            List<Alignment> als = new List<Alignment>();
            als = GetAlignmentList(_doc, _sitename);
            foreach (Alignment al in als)
            {
                _cb.Items.Add(al.Name);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of the same fill: a DataGridViewComboBoxCell has no SelectedIndex, so
        /// the first item is written into Value instead.
        /// </summary>
        internal static void FillAlignmentNames(ref DataGridViewComboBoxCell _cb, CivilDocument _doc, string _sitename)
        {
            _cb.Items.Clear();
            List<Alignment> als = new List<Alignment>();
            als = GetAlignmentList(_doc, _sitename);
            foreach (Alignment al in als)
            {
                _cb.Items.Add(al.Name);
            }
            if (_cb.Items.Count > 0) { _cb.Value = _cb.Items[0]; }
        }

        /// <summary>
        /// Lists the names of all profiles attached to the given alignment, in the order of
        /// GetProfileIds, and selects the first. The alignment must not be null.
        /// </summary>
        internal static void FillProfiles(ref ComboBox _cb, CivilDocument _doc, Alignment _al)
        {
            _cb.Items.Clear();
            ObjectIdCollection ids = _al.GetProfileIds();
            foreach (ObjectId id in ids)
            {
                Profile prf = (Profile)id.GetObject(OpenMode.ForRead);
                _cb.Items.Add(prf.Name);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of FillProfiles; the first profile name becomes the cell's Value when
        /// any exist.
        /// </summary>
        internal static void FillProfiles(ref DataGridViewComboBoxCell _cb, CivilDocument _doc, Alignment _al)
        {
            _cb.Items.Clear();
            ObjectIdCollection ids = _al.GetProfileIds();
            foreach (ObjectId id in ids)
            {
                Profile prf = (Profile)id.GetObject(OpenMode.ForRead);
                _cb.Items.Add(prf.Name);
            }
            if (_cb.Items.Count > 0) { _cb.Value = _cb.Items[0]; }
        }

        /// <summary>
        /// Scans only the profiles of one alignment; the first exact name match is returned, null
        /// if none.
        /// </summary>
        internal static Profile GetProfileByName(Alignment _align, string _profname)
        {
            foreach (ObjectId id in _align.GetProfileIds())
            {
                Profile prf = (Profile)id.GetObject(OpenMode.ForRead);
                if (prf.Name == _profname)
                {
                    return prf;
                }
            }
            return null;
        }

        /// <summary>
        /// Document-wide search: for each alignment in turn, every one of its profiles is checked.
        /// When two alignments carry profiles of the same name, the profile under the first
        /// alignment in document order is returned. An empty name returns null without scanning.
        /// </summary>
        internal static Profile GetProfileByName(CivilDocument _doc, string _profname)
        {
            if (_profname == "") { return null; }
            foreach (ObjectId id in _doc.GetAlignmentIds())
            {
                Alignment al = (Alignment)id.GetObject(OpenMode.ForRead);

                foreach (ObjectId idp in al.GetProfileIds())
                {
                    Profile prf = (Profile)idp.GetObject(OpenMode.ForRead);
                    if (prf.Name == _profname)
                    {
                        return prf;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Offers nine number formats, from no decimals up to eight. Index 2, the two-decimal
        /// format "0.00", becomes the default value.
        /// </summary>
        internal static void FillPrecisions(ref DataGridViewComboBoxCell _cb)
        {
            _cb.Items.Clear();
            _cb.Items.Add("0");
            _cb.Items.Add("0.0");
            _cb.Items.Add("0.00");
            _cb.Items.Add("0.000");
            _cb.Items.Add("0.0000");
            _cb.Items.Add("0.00000");
            _cb.Items.Add("0.000000");
            _cb.Items.Add("0.0000000");
            _cb.Items.Add("0.00000000");
            _cb.Value = _cb.Items[2];
        }

        /// <summary>
        /// Property IDs 9, 14 and 28 leave the cell with no items at all. Any other ID gets the
        /// same nine formats with "0.00" preselected.
        /// </summary>
        internal static void FillPrecisions(ref DataGridViewComboBoxCell _cb, QUATALIA.CorridorData.CorridorPropertyClass _prop)
        {
            _cb.Items.Clear();
            switch (_prop.ID)
            {
                case 9: 
                    break;
                case 14: 
                    break;
                case 28: 
                    break;
                default:
                    _cb.Items.Add("0");
                    _cb.Items.Add("0.0");
                    _cb.Items.Add("0.00");
                    _cb.Items.Add("0.000");
                    _cb.Items.Add("0.0000");
                    _cb.Items.Add("0.00000");
                    _cb.Items.Add("0.000000");
                    _cb.Items.Add("0.0000000");
                    _cb.Items.Add("0.00000000");
                    _cb.Value = _cb.Items[2];
                    break;

            }

        }




        #region Alignment Methods

        /// <summary>
        /// Returns the alignment's sub-entities that lie wholly inside [_start, _end], sorted by
        /// start station. A sub-entity that crosses either bound is left out: with a range of
        /// 100–500, an arc from 80 to 150 is dropped and a line from 150 to 300 is kept. The
        /// progress bar advances once per entity, not per sub-entity, so its maximum should be
        /// sized by entity count.
        /// </summary>
        internal static List<AlignmentSubEntity> GetAlignmentEnts(Alignment _al, double _start, double _end, ref ToolStripProgressBar _pb)
        {
            List<AlignmentSubEntity> ases = new List<AlignmentSubEntity>();
            foreach (AlignmentEntity ae in _al.Entities)
            {
                for (int i = 0; i < ae.SubEntityCount; i++)
                {
                    AlignmentSubEntity ase = ae[i];
                    if (ase.StartStation >= _start && ase.EndStation <= _end)
                    {
                        ases.Add(ase);
                    }
                }
                _pb.PerformStep();
            }
            //сортировка
            ases.Sort((AlignmentSubEntity a1, AlignmentSubEntity a2) =>
            {
                return a1.StartStation.CompareTo(a2.StartStation);
            });
            return ases;
        }

        /// <summary>
        /// Builds labelled stations for an alignment table. First come the alignment's own start
        /// and end stations, added whatever the range. Then, if _geometry is set, the ends of arcs
        /// and spirals lying wholly in range are added. Finally regular step points run from
        /// _start. Since AddAlignmentPoint keeps the first point at a station, earlier labels win
        /// over later ones at the same station.
        /// </summary>
        internal static List<AlignmentData.AlignmentPointClass> GetAlignmentStations(Alignment _al, double _start, double _end, double _step, bool _geometry, ref ToolStripProgressBar _pb)
        {
            List<AlignmentData.AlignmentPointClass> al_pnts = new List<AlignmentData.AlignmentPointClass>();
            // Added before all others, so a curve end or step point at exactly the starting
            // station cannot replace this label.
            AddAlignmentPoint(ref al_pnts, new QUATALIA.AlignmentData.AlignmentPointClass(_al.StartingStation, "НТ"));
            AddAlignmentPoint(ref al_pnts, new QUATALIA.AlignmentData.AlignmentPointClass(_al.EndingStation, "КТ"));

            if (_geometry)
            {
                foreach (AlignmentEntity ase in _al.Entities)
                {
                    for (int i = 0; i < ase.SubEntityCount; i++)
                    {
                        AlignmentSubEntity ent = ase[i];
                        if (ent.StartStation >= _start && ent.EndStation <= _end)
                        {
                            switch (ent.SubEntityType)
                            {
                                case AlignmentSubEntityType.Line:
                                    // Inside a switch, continue moves on to the next sub-entity of
                                    // the for loop, so straight segments add no points.
                                    continue;
                                case AlignmentSubEntityType.Arc:
                                    AddAlignmentPoint(ref al_pnts, new QUATALIA.AlignmentData.AlignmentPointClass(ent.StartStation, "НК"));
                                    AddAlignmentPoint(ref al_pnts, new QUATALIA.AlignmentData.AlignmentPointClass(ent.EndStation, "КК"));
                                    break;
                                case AlignmentSubEntityType.Spiral:
                                    AddAlignmentPoint(ref al_pnts, new QUATALIA.AlignmentData.AlignmentPointClass(ent.StartStation, "НПК"));
                                    AddAlignmentPoint(ref al_pnts, new QUATALIA.AlignmentData.AlignmentPointClass(ent.EndStation, "КПК"));
                                    break;
                            }
                        }
                    }
                }
            }
            //шаг
            for (double cur_stat = _start; cur_stat < _end; cur_stat += _step)
            {
                AddAlignmentPoint(ref al_pnts, new QUATALIA.AlignmentData.AlignmentPointClass(cur_stat, "ПК"));
                // The progress bar advances once per step point here, unlike the per-entity
                // stepping in the other builders.
                _pb.PerformStep();
            }
            //сортировка
            al_pnts.Sort((QUATALIA.AlignmentData.AlignmentPointClass a1, QUATALIA.AlignmentData.AlignmentPointClass a2) =>
            {
                return a1.Station.CompareTo(a2.Station);
            });
            return al_pnts;
        }

        /// <summary>
        /// Builds the list of intersection points for a station range. Each arc wholly inside the
        /// range yields one PI. The alignment's start and end each yield one. Every pair of
        /// adjacent in-range lines with nothing between them yields one more. The result is sorted
        /// by station and numbered from 0. Example: in-range sub-entities line, arc, line, line
        /// give one arc PI, one line–line PI and the two end PIs, numbered 0 to 3.
        /// </summary>
        internal static List<AlignmentData.AlignmentPIClass> GetAlignmentPIs(Alignment _align, double _start, double _end, ref ToolStripProgressBar _pb)
        {
            List<AlignmentData.AlignmentPIClass> pis = new List<AlignmentData.AlignmentPIClass>();

            List<AlignmentSubEntityArc> arcs = new List<AlignmentSubEntityArc>();
            List<AlignmentSubEntity> subents = new List<AlignmentSubEntity>();
            #region Filling lists
            foreach (AlignmentEntity ae in _align.Entities)
            {
                for (int i = 0; i < ae.SubEntityCount; i++)
                {
                    AlignmentSubEntity ase = ae[i];
                    if (ase.StartStation >= _start && ase.EndStation <= _end)
                    {
                        if (ase.SubEntityType == AlignmentSubEntityType.Arc)
                        {
                            // The cast is sound because the sub-entity type was just checked to be
                            // Arc.
                            arcs.Add((AlignmentSubEntityArc)ase);
                        }
                        subents.Add(ase);
                    }
                }
                _pb.PerformStep();
            }
            //sorting
            subents.Sort((AlignmentSubEntity a1, AlignmentSubEntity a2) =>
            {
                return a1.StartStation.CompareTo(a2.StartStation);
            });
            arcs.Sort((AlignmentSubEntityArc a1, AlignmentSubEntityArc a2) =>
            {
                return a1.StartStation.CompareTo(a2.StartStation);
            });
            #endregion
            //-----------------------------------------------------
            #region Arcs
            foreach (AlignmentSubEntityArc aseArc in arcs)
            {
                pis.Add(new AlignmentData.AlignmentPIClass(aseArc, _align, subents));
            }
            #endregion
            //-----------------------------------------------------
            #region StartEnd
            pis.Add(new QUATALIA.AlignmentData.AlignmentPIClass(_align.StartingStation));
            // The start and end PIs are taken from the whole alignment and are added even when the
            // range excludes them.
            pis.Add(new QUATALIA.AlignmentData.AlignmentPIClass(_align.EndingStation));
            #endregion
            //-----------------------------------------------------
            #region Lines
            //здесь выделяем только то, что соответсвтует следующим условиям:
            //текущий элемент - тангенс, следующий - тангенс
            //далее создаем элемет данного типа
            for (int i = 0; i < subents.Count - 1; i++)
            {
                if (subents[i].SubEntityType == AlignmentSubEntityType.Line &&
                    subents[i + 1].SubEntityType == AlignmentSubEntityType.Line)
                {
                    // Both casts are sound because the condition above tested each sub-entity for
                    // the Line type.
                    pis.Add(new QUATALIA.AlignmentData.AlignmentPIClass((AlignmentSubEntityLine)subents[i], (AlignmentSubEntityLine)subents[i + 1]));
                }
            }
            #endregion
            //-----------------------------------------------------
            //сортировка
            pis.Sort((QUATALIA.AlignmentData.AlignmentPIClass a, QUATALIA.AlignmentData.AlignmentPIClass b) =>
            {
                return a.Station.CompareTo(b.Station);
            });
            // PIs are numbered in station order, the start of the alignment being 0.
            for (int i = 0; i < pis.Count; i++) pis[i].Number = i;
            return pis;
        }

        /// <summary>
        /// Adds the point only if no point already in the list has exactly the same station,
        /// compared as doubles with ==. The first point at a station is kept and later ones are
        /// dropped. A step point that differs from a curve end only by rounding is kept as a
        /// separate entry. Each call scans the whole list.
        /// </summary>
        internal static void AddAlignmentPoint(ref List<AlignmentData.AlignmentPointClass> _points, AlignmentData.AlignmentPointClass _point)
        {
            bool exist = false;
            foreach (var p in _points)
            {
                if (p.Station == _point.Station)
                {
                    exist = true;
                    break;
                }
            }
            try
            {
                if (!exist)
                {
                    _points.Add(_point);
                }
            }
            catch (Exception er)
            {
                // An exception thrown while adding is shown in a message box with the list's count
                // and is not passed on to the caller.
                System.Windows.Forms.MessageBox.Show(er.Message + "\n" + _points.Count.ToString());
            }
        }

        #endregion

        #region Profile Methods

        /// <summary>
        /// Profile counterpart of GetAlignmentEnts: keeps entities lying wholly inside [_start,
        /// _end], advances the progress bar once per entity, and sorts the result by start station.
        /// </summary>
        internal static List<ProfileEntity> GetProfileEnts(Profile _prf, double _start, double _end, ref ToolStripProgressBar _pb)
        {
            List<ProfileEntity> ptes = new List<ProfileEntity>();
            foreach (ProfileEntity pe in _prf.Entities)
            {
                if (pe.StartStation >= _start && pe.EndStation <= _end)
                {
                    ptes.Add(pe);
                }
                _pb.PerformStep();
            }
            //сортировка
            ptes.Sort((ProfileEntity a, ProfileEntity b) =>
            {
                return a.StartStation.CompareTo(b.StartStation);
            });
            return ptes;
        }

        /// <summary>
        /// Collects profile stations: PVIs within the range, then vertical-curve ends if _g_p is
        /// set, then horizontal-curve ends if _g_a is set. Curve ends outside [_start, _end] are
        /// dropped, as PVIs are. The false/true flag passed to InsertToCollection differs between
        /// these points and the step points below.
        /// </summary>
        internal static List<ProfileData.ProfilePointClass> GetProfilePoints(Profile _prf, Alignment _al, double _start, double _end, double _step, bool _g_p, bool _g_a, ref ToolStripProgressBar _pb)
        {
            List<ProfileData.ProfilePointClass> prf_pnts = new List<ProfileData.ProfilePointClass>();
            #region PVI
            foreach (ProfilePVI ppvi in _prf.PVIs)
            {
                // Both range bounds are inclusive for PVIs, so a PVI exactly at _start or _end is
                // kept.
                if (_start <= ppvi.Station && ppvi.Station <= _end)
                {
                    ProfileData.ProfilePointClass ppc = new QUATALIA.ProfileData.ProfilePointClass(ppvi.Station, "ТВП");
                    ppc.InsertToCollection(ref prf_pnts, false);
                }
            }
            #endregion
            #region PROFILE
            if (_g_p == true)
            {
                // Vertical curve ends are collected here without a range test. The RemoveAll after
                // the alignment section trims them.
                foreach (ProfileEntity pe in _prf.Entities)
                {
                    // Circular, asymmetric parabola and symmetric parabola curves all produce the
                    // same pair of start and end labels. Tangent entities fall through the switch
                    // and add nothing.
                    switch (pe.EntityType)
                    {
                        case ProfileEntityType.Circular:
                            QUATALIA.ProfileData.ProfilePointClass ppc1 = new QUATALIA.ProfileData.ProfilePointClass(pe.StartStation, "НВК");
                            ppc1.InsertToCollection(ref prf_pnts, false);
                            QUATALIA.ProfileData.ProfilePointClass ppc2 = new QUATALIA.ProfileData.ProfilePointClass(pe.EndStation, "КВК");
                            ppc2.InsertToCollection(ref prf_pnts, false);
                            break;
                        case ProfileEntityType.ParabolaAsymmetric:
                            QUATALIA.ProfileData.ProfilePointClass ppc3 = new QUATALIA.ProfileData.ProfilePointClass(pe.StartStation, "НВК");
                            ppc3.InsertToCollection(ref prf_pnts, false);
                            QUATALIA.ProfileData.ProfilePointClass ppc4 = new QUATALIA.ProfileData.ProfilePointClass(pe.EndStation, "КВК");
                            ppc4.InsertToCollection(ref prf_pnts, false);
                            break;
                        case ProfileEntityType.ParabolaSymmetric:
                            QUATALIA.ProfileData.ProfilePointClass ppc5 = new QUATALIA.ProfileData.ProfilePointClass(pe.StartStation, "НВК");
                            ppc5.InsertToCollection(ref prf_pnts, false);
                            QUATALIA.ProfileData.ProfilePointClass ppc6 = new QUATALIA.ProfileData.ProfilePointClass(pe.EndStation, "КВК");
                            ppc6.InsertToCollection(ref prf_pnts, false);
                            break;
                    }
                }
            }
            #endregion
            #region ALIGNMENT
            if (_g_a == true)
            {
                // Horizontal curve ends come from the whole alignment, not from the profile's
                // entities, so they appear at alignment stations even where the profile has no
                // geometry.
                foreach (AlignmentEntity ase in _al.Entities)
                {
                    for (int i = 0; i < ase.SubEntityCount; i++)
                    {
                        switch (ase[i].SubEntityType)
                        {
                            case AlignmentSubEntityType.Arc:
                                QUATALIA.ProfileData.ProfilePointClass ppc1 = new QUATALIA.ProfileData.ProfilePointClass(ase[i].StartStation, "НКК");
                                ppc1.InsertToCollection(ref prf_pnts, false);
                                QUATALIA.ProfileData.ProfilePointClass ppc2 = new QUATALIA.ProfileData.ProfilePointClass(ase[i].EndStation, "ККК");
                                ppc2.InsertToCollection(ref prf_pnts, false);
                                break;
                            case AlignmentSubEntityType.Spiral:
                                QUATALIA.ProfileData.ProfilePointClass ppc3 = new QUATALIA.ProfileData.ProfilePointClass(ase[i].StartStation, "НПК");
                                ppc3.InsertToCollection(ref prf_pnts, false);
                                QUATALIA.ProfileData.ProfilePointClass ppc4 = new QUATALIA.ProfileData.ProfilePointClass(ase[i].EndStation, "КПК");
                                ppc4.InsertToCollection(ref prf_pnts, false);
                                break;
                        }
                    }
                }
            }
            // This trim runs before the step loop, so it removes only PVI and curve points. The
            // step points are kept inside the range by the loop bounds instead.
            prf_pnts.RemoveAll(p => p.Station < _start || p.Station > _end);
            #endregion
            #region Step
            // The step runs over [_start, _end] within the profile, as in the alignment
            // version. A step of zero or less never ends.
            for (double cur_stat = Math.Max(_start, _prf.StartingStation); cur_stat < Math.Min(_end, _prf.EndingStation); cur_stat += _step)
            {
                QUATALIA.ProfileData.ProfilePointClass ppc = new QUATALIA.ProfileData.ProfilePointClass(cur_stat, "ПК");
                ppc.InsertToCollection(ref prf_pnts, true);
                    _pb.PerformStep();
            }
            #endregion
            //сортировка
            prf_pnts.Sort((QUATALIA.ProfileData.ProfilePointClass a, QUATALIA.ProfileData.ProfilePointClass b) =>
            {
                return a.Station.CompareTo(b.Station);
            });
            return prf_pnts;
        }
        #endregion

        #region Corridor Mathods
        /// <summary>
        /// Opens every profile of the alignment for read, in the order of GetProfileIds.
        /// </summary>
        internal static List<Profile> GetProfiles(Alignment _al)
        {
            List<Profile> prfs = new List<Profile>();
            foreach (ObjectId id in _al.GetProfileIds())
            {
                Profile prf = (Profile)id.GetObject(OpenMode.ForRead);
                prfs.Add(prf);
            }
            return prfs;
        }

        /// <summary>
        /// Copies the corridors returned by GeneralAutoCADClass.GetAllCorridors into a new list.
        /// The caller can add to or remove from the result without changing the list that call
        /// returned.
        /// </summary>
        internal static List<Corridor> GetCorridors(CivilDocument _civildoc)
        {
            List<Corridor> corridors = new List<Corridor>();
            List<Corridor> allCorridors = GeneralAutoCADClass.GetAllCorridors(_civildoc);
            foreach (Corridor cor in allCorridors)
            {
                corridors.Add(cor);
            }
            return corridors;
        }

        /// <summary>
        /// Keeps only baselines whose NeedsProcessing flag is true, in the corridor's baseline
        /// order.
        /// </summary>
        internal static List<Baseline> GetBaseLines(Corridor _corridor)
        {
            List<Baseline> bls = new List<Baseline>();
            foreach (Baseline bl in _corridor.Baselines)
            {
                if (bl.NeedsProcessing)
                {
                    bls.Add(bl);
                }
            }
            return bls;
        }

        /// <summary>
        /// Lists every corridor name from GeneralAutoCADClass.GetAllCorridors and selects the first
        /// one.
        /// </summary>
        internal static void FillCorridors(ref ComboBox _cb, CivilDocument _civildoc)
        {
            List<Corridor> corridors = new List<Corridor>();
            corridors = GeneralAutoCADClass.GetAllCorridors(_civildoc);
            
            _cb.Items.Clear();
            foreach (Corridor cor in corridors)
            {
                _cb.Items.Add(cor.Name);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Uses the same NeedsProcessing filter and order as GetBaseLines. Because of that, the
        /// combo's item index matches the index into that method's list for the same corridor.
        /// </summary>
        internal static void FillBaseLines(ref ComboBox _cb, Corridor _corridor)
        {
            _cb.Items.Clear();
            foreach (Baseline bl in _corridor.Baselines)
            {
                if (bl.NeedsProcessing)
                {
                    _cb.Items.Add(bl.Name);
                }
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Lists the names of regions whose NeedsProcessing flag is true and then checks every
        /// listed item, so all shown regions start selected.
        /// </summary>
        internal static void FillRegions(ref CheckedListBox _chlb, Baseline _baseline)
        {
            _chlb.Items.Clear();
            foreach (BaselineRegion br in _baseline.BaselineRegions)
            {
                if (br.NeedsProcessing)
                {
                    _chlb.Items.Add(br.Name);
                }
            }
            for (int i = 0; i < _chlb.Items.Count; i++)
            {
                _chlb.SetItemChecked(i, true);
            }
        }

        /// <summary>
        /// Collects assembly names from the applied assemblies of all given regions, adding each
        /// name once, in order of first appearance. Items.Contains compares strings by value, so an
        /// assembly used in several regions shows up once.
        /// </summary>
        internal static void FillAssemblyNames(ref ComboBox _cb, List<BaselineRegion> _regions)
        {
            _cb.Items.Clear();
            foreach (BaselineRegion br in _regions)
            {
                List<AppliedAssembly> aapls = new List<AppliedAssembly>();
                aapls = GeneralAutoCADClass.GetAppliedAssemblies(br);
                foreach (AppliedAssembly aapl in aapls)
                {
                    Assembly asmbl = GeneralAutoCADClass.GetAssemblyByAppliedAssambly(aapl);
                    if (_cb.Items.Contains(asmbl.Name) == false)
                    {
                        _cb.Items.Add(asmbl.Name);
                    }
                }
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of FillAssemblyNames. A non-null _value is written into the cell's
        /// Value without checking that it is among the new items. Without one, the first name is
        /// used; an empty list leaves Value untouched.
        /// </summary>
        internal static void FillAssemblyNames(ref DataGridViewComboBoxCell _cb, List<BaselineRegion> _regions, object _value = null)
        {
            _cb.Items.Clear();
            foreach (BaselineRegion br in _regions)
            {
                List<AppliedAssembly> aapls = new List<AppliedAssembly>();
                aapls = GeneralAutoCADClass.GetAppliedAssemblies(br);
                foreach (AppliedAssembly aapl in aapls)
                {
                    Assembly asmbl = GeneralAutoCADClass.GetAssemblyByAppliedAssambly(aapl);
                    if (_cb.Items.Contains(asmbl.Name) == false)
                    {
                        _cb.Items.Add(asmbl.Name);
                    }
                }
            }
            if (_cb.Items.Count > 0) 
            {
                if (_value != null)
                {
                    _cb.Value = _value;
                }
                else
                {
                    _cb.Value = _cb.Items[0];
                }
            }
        }

        /// <summary>
        /// Lists distinct subassemblies of the named assembly across all regions. Two subassemblies
        /// count as the same when their names match and, if both have a side, their sides match
        /// too; if either has no side, the name alone decides. _appliedsubs is cleared and then
        /// gets the first applied subassembly for each kept one, so combo index i maps to
        /// _appliedsubs[i].
        /// </summary>
        internal static void FillSubassembly(ref ComboBox _cb, List<BaselineRegion> _regions, string _assemblyname, ref List<AppliedSubassembly> _appliedsubs)
        {
            _cb.Items.Clear();
            _appliedsubs.Clear();
            List<AppliedSubassembly> asbls = new List<AppliedSubassembly>();
            List<Subassembly> sasbls = new List<Subassembly>();
            bool test;
            foreach (BaselineRegion br in _regions)
            {
                
                List<AppliedSubassembly> aasbls = new List<AppliedSubassembly>();
                aasbls = GeneralAutoCADClass.GetAppliedSubassemblies(br, _assemblyname);
                foreach (AppliedSubassembly aasbl in aasbls)
                {
                    Subassembly sasbl = GeneralAutoCADClass.GetSubassemblyByAppliedSubassembly(aasbl);
                    test = false;
                    foreach(Subassembly item in sasbls)
                    {
                        // Example: a subassembly applied on the left and right under one name
                        // keeps both entries, since sides differ. Both appear in the combo under
                        // the same text.
                        if(item.HasSide && sasbl.HasSide){
                            if (item.Name == sasbl.Name && item.Side == sasbl.Side )
                            {
                                test = true;
                                break;
                            }
                        }
                        else
                        {
                            if (item.Name == sasbl.Name)
                            {
                                test = true;
                                break;
                            }
                        }
                    }
                    if ( test == false)
                    {
                        sasbls.Add(sasbl);
                        // Filled in step with the subassembly list, so _appliedsubs stays parallel
                        // to the combo items added below.
                        _appliedsubs.Add(aasbl);
                    }
                }
            }
            foreach (Subassembly sasbl in sasbls)
            {
                _cb.Items.Add(sasbl.Name);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of FillSubassembly with the same name-and-side dedup but no parallel
        /// list of applied subassemblies. The assembly name is passed as an object and converted
        /// with ToString; _value, when given, is set without a membership check.
        /// </summary>
        internal static void FillSubassembly(ref DataGridViewComboBoxCell _cb, List<BaselineRegion> _regions, object _assemblyname, object _value = null)
        {
            _cb.Items.Clear();
            List<AppliedSubassembly> asbls = new List<AppliedSubassembly>();
            List<Subassembly> sasbls = new List<Subassembly>();
            bool test;
            foreach (BaselineRegion br in _regions)
            {

                List<AppliedSubassembly> aasbls = new List<AppliedSubassembly>();
                aasbls = GeneralAutoCADClass.GetAppliedSubassemblies(br, _assemblyname.ToString());
                foreach (AppliedSubassembly aasbl in aasbls)
                {
                    Subassembly sasbl = GeneralAutoCADClass.GetSubassemblyByAppliedSubassembly(aasbl);
                    test = false;
                    foreach (Subassembly item in sasbls)
                    {
                        if (item.HasSide && sasbl.HasSide)
                        {
                            if (item.Name == sasbl.Name && item.Side == sasbl.Side)
                            {
                                test = true;
                                break;
                            }
                        }
                        else
                        {
                            if (item.Name == sasbl.Name)
                            {
                                test = true;
                                break;
                            }
                        }
                    }
                    if (test == false)
                    {
                        sasbls.Add(sasbl);
                    }
                }
            }
            foreach (Subassembly sasbl in sasbls)
            {
                _cb.Items.Add(sasbl.Name);
            }
            if (_cb.Items.Count > 0) 
            {
                if (_value != null)
                {
                    _cb.Value = _value;
                }
                else
                {
                    _cb.Value = _cb.Items[0];
                }
            }
        }

        /// <summary>
        /// Replaces the combo's items with the point codes GeneralAutoCADClass.GetPointCodes
        /// returns for this applied subassembly, in that order, and selects the first.
        /// </summary>
        internal static void FillPointCodes(ref ComboBox _cb, AppliedSubassembly _subassembly)
        {
            _cb.Items.Clear();
            List<string> pointCodes = new List<string>();
            pointCodes = GeneralAutoCADClass.GetPointCodes(_subassembly);
            foreach (string s in pointCodes)
            {
                _cb.Items.Add(s);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of FillPointCodes; a non-null _value takes priority over the first
        /// code as the cell's Value.
        /// </summary>
        internal static void FillPointCodes(ref DataGridViewComboBoxCell _cb, AppliedSubassembly _subassembly, object _value = null)
        {
            _cb.Items.Clear();
            List<string> pointCodes = new List<string>();
            pointCodes = GeneralAutoCADClass.GetPointCodes(_subassembly);
            foreach (string s in pointCodes)
            {
                _cb.Items.Add(s);
            }
            if (_cb.Items.Count > 0) 
            {
                if (_value != null)
                {
                    _cb.Value = _value;
                }
                else
                {
                    _cb.Value = _cb.Items[0];
                }
            }
        }

        /// <summary>
        /// Same fill pattern as FillPointCodes, using the link codes of the applied subassembly.
        /// </summary>
        internal static void FillLinkCodes(ref ComboBox _cb, AppliedSubassembly _subassembly)
        {
            _cb.Items.Clear();
            List<string> linkCodes = new List<string>();
            linkCodes = GeneralAutoCADClass.GetLinkCodes(_subassembly);
            foreach (string s in linkCodes)
            {
                _cb.Items.Add(s);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of FillLinkCodes; _value wins over the first code when it is not null.
        /// </summary>
        internal static void FillLinkCodes(ref DataGridViewComboBoxCell _cb, AppliedSubassembly _subassembly, object _value = null)
        {
            _cb.Items.Clear();
            List<string> linkCodes = new List<string>();
            linkCodes = GeneralAutoCADClass.GetLinkCodes(_subassembly);
            foreach (string s in linkCodes)
            {
                _cb.Items.Add(s);
            }
            if (_cb.Items.Count > 0) 
            {
                if (_value != null)
                {
                    _cb.Value = _value;
                }
                else
                {
                    _cb.Value = _cb.Items[0];
                }
            }
        }

        /// <summary>
        /// Same fill pattern as FillPointCodes, using the shape codes of the applied subassembly.
        /// </summary>
        internal static void FillShapeCodes(ref ComboBox _cb, AppliedSubassembly _subassembly)
        {
            _cb.Items.Clear();
            List<string> shapeCodes = new List<string>();
            shapeCodes = GeneralAutoCADClass.GetShapeCodes(_subassembly);
            foreach (string s in shapeCodes)
            {
                _cb.Items.Add(s);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of FillShapeCodes; _value wins over the first code when it is not
        /// null.
        /// </summary>
        internal static void FillShapeCodes(ref DataGridViewComboBoxCell _cb, AppliedSubassembly _subassembly, object _value = null)
        {
            _cb.Items.Clear();
            List<string> shapeCodes = new List<string>();
            shapeCodes = GeneralAutoCADClass.GetShapeCodes(_subassembly);
            foreach (string s in shapeCodes)
            {
                _cb.Items.Add(s);
            }
            if (_cb.Items.Count > 0) 
            {
                if (_value != null)
                {
                    _cb.Value = _value;
                }
                else
                {
                    _cb.Value = _cb.Items[0];
                }
            }
        }

        /// <summary>
        /// Creates a new CorridorStationsClass only to read the names of its Items, which are
        /// listed in their stored order with the first selected.
        /// </summary>
        internal static void FillProperties(ref ComboBox _cb)
        {
            _cb.Items.Clear();
            CorridorData.CorridorStationsClass csc = new QUATALIA.CorridorData.CorridorStationsClass();
            foreach (CorridorData.CorridorPropertyClass cpc in csc.Items)
            {
                _cb.Items.Add(cpc.Name);
            }
            if (_cb.Items.Count > 0) { _cb.SelectedIndex = 0; }
        }

        /// <summary>
        /// Grid-cell version of FillProperties; the names come from a fresh CorridorStationsClass,
        /// and _value, when given, replaces the default first item.
        /// </summary>
        internal static void FillProperties(ref DataGridViewComboBoxCell _cb, object _value = null)
        {
            _cb.Items.Clear();
            CorridorData.CorridorStationsClass csc = new QUATALIA.CorridorData.CorridorStationsClass();
            foreach (CorridorData.CorridorPropertyClass cpc in csc.Items)
            {
                _cb.Items.Add(cpc.Name);
            }
            if (_cb.Items.Count > 0) 
            {
                if (_value != null)
                {
                    _cb.Value = _value;
                }
                else
                {
                    _cb.Value = _cb.Items[0];
                }
            
            }
        }

        /// <summary>
        /// Chooses point, link or shape codes by element type. Any other enum value matches no
        /// case, so the combo keeps its previous items, since clearing happens only inside the
        /// chosen fill method.
        /// </summary>
        internal static void FillCodes(ref ComboBox _cb, CorridorData.SubassemblyElementEnum _type, AppliedSubassembly _subassembly)
        {
            switch (_type)
            {
                case QUATALIA.CorridorData.SubassemblyElementEnum.Point: FillPointCodes(ref _cb, _subassembly);
                    break;
                case QUATALIA.CorridorData.SubassemblyElementEnum.Link: FillLinkCodes(ref _cb, _subassembly);
                    break;
                case QUATALIA.CorridorData.SubassemblyElementEnum.Shape: FillShapeCodes(ref _cb, _subassembly);
                    break;
            }
        }

        /// <summary>
        /// Grid-cell dispatcher: passes _value through to the chosen fill. An unmatched element
        /// type leaves the cell's items and value as they were.
        /// </summary>
        internal static void FillCodes(ref DataGridViewComboBoxCell _cb, CorridorData.SubassemblyElementEnum _type, AppliedSubassembly _subassembly, object _value = null)
        {
            switch (_type)
            {
                case QUATALIA.CorridorData.SubassemblyElementEnum.Point: FillPointCodes(ref _cb, _subassembly, _value);
                    break;
                case QUATALIA.CorridorData.SubassemblyElementEnum.Link: FillLinkCodes(ref _cb, _subassembly, _value);
                    break;
                case QUATALIA.CorridorData.SubassemblyElementEnum.Shape: FillShapeCodes(ref _cb, _subassembly, _value);
                    break;
            }
        }
        #endregion

    }
}
