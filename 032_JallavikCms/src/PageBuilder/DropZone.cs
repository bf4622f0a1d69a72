/*
 * A drop zone control that edits the layout data of its PageBuilder page: the zone's columns in
 * ZoneData.Columns, and the widgets in Pagedata.Widgets that belong to it through DropID, a column
 * ID or column Guid, and Order. Add, Move and DeleteWidget insert, move or remove widgets. They
 * use MakeSpace to push later Orders up by one, and ResetOrder or an inline loop to renumber a
 * column from 0. RemoveColumn, ResizeColumn and SetDropZoneType change the column list. Most edits
 * end with UpdateViewState, which writes the page data to session and marks it dirty, and several
 * also call the overridable ZoneUpdated hook.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Widget;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.PageBuilder
{
    /// <summary>
    /// ParseChildren(true) makes nested markup set properties of the control, and
    /// PersistChildren(false) keeps them from being persisted as child controls.
    /// </summary>
    [
    PersistChildren(false),
    ParseChildren(true)
    ]
    public class DropZone : UserControl
    {
        private bool _bAllowAddColumn = true;
        /// <summary>
        /// Both flags default to true. Only AllowColumnResize is read in this class, where it gates
        /// the edit in ResizeColumn.
        /// </summary>
        private bool _bAllowColumnResize = true;

        public bool AllowAddColumn
        {
            get { return _bAllowAddColumn; }
            set { _bAllowAddColumn = value; }
        }
        public bool AllowColumnResize
        {
            get { return _bAllowColumnResize; }
            set { _bAllowColumnResize = value; }
        }
        /// <summary>
        /// True only while the page is in Editing mode, unless the page has a positive masterID and
        /// this zone's ID is in MasterZonesIDList. For example, with masterID 5 and this ID in the
        /// list, the zone reads as not editable.
        /// </summary>
        public bool isZoneEditable
        {
            get
            {
                PageBuilder page = Page as PageBuilder;
                if (page.Status == Mode.Editing)
                {
                    if (page.Pagedata.masterID>0)
                    {
                        if (page.Pagedata.MasterZonesIDList != null)
                        {
                            if (page.Pagedata.MasterZonesIDList.Contains(this.ID))
                            {
                                return false;
                            }
                        }
                    }

                    return true;
                }
                return false;
            }
        }
        /// <summary>
        /// The base returns null; a derived zone can override this to supply its own panel.
        /// </summary>
        public virtual UpdatePanel UpdatePanel
        {
            get
            {
                // this is a place holder; normally it should return its own updatepanel
                return null;
            }
        }
        /// <summary>
        /// Holds the last list assigned through Columns. While it is null, the getter builds a new
        /// list from ZoneData.Columns on every call, so edits to that returned list are not stored
        /// back.
        /// </summary>
        private List<ColumnData> _columns;

        /// <summary>
        /// Each zone adds itself to the shared DropZones list as soon as it is constructed, before
        /// Init runs.
        /// </summary>
        public DropZone()
        {
            Init += DropZone_Init;
            Jallavik.Cms.Widget.Multivariate.Shared.DropZones.Add(this);
        }
        /// <summary>
        /// On Init, a page without page data is asked to ClearView.
        /// </summary>
        void DropZone_Init(object sender, EventArgs e)
        {
            PageBuilder p = Page as PageBuilder;
            if (p.Pagedata == null)
            {
                p.ClearView();
            }
        }
        protected List<ColumnData> Columns
        {
            get
            {
                if (_columns != null)
                    return _columns;
                else
                    return ColumnData.ConvertFromColumnDataSerializeList(ZoneData.Columns);
            }
            // The flag is set to true when the new list differs from the stored one. That happens
            // when there are no stored columns, when the counts differ, or when an incoming column
            // has no stored match on columnID, unit and width. Only then are the cache and
            // ZoneData replaced and ZoneUpdated raised. For example, stored 50/50 and incoming
            // 50/50 changes nothing, while incoming 30/70 updates.
            set
            {
                bool isColumnsEqual = false;
                if (ZoneData.Columns != null && ZoneData.Columns.Count == value.Count)
                {
                    foreach (ColumnData column in value)
                    {
                        ColumnDataSerialize foundMatch = ZoneData.Columns.Find(c => column.columnID == c.columnID && column.unit == c.unit && column.width == c.width);
                        if (foundMatch == null)
                        {
                            isColumnsEqual = true;
                            break;
                        }
                    }

                }
                else
                {
                    isColumnsEqual = true;
                }
                
                if (isColumnsEqual)
                    {                    
                _columns = value;
                    ZoneData.Columns = ColumnData.ConvertToColumnDataSerializeList(value);
                    ZoneUpdated();
                }
            }
        }

        /// <summary>
        /// Finds this zone's data by matching DropZoneID to the control ID, and can return null
        /// when zones exist but none matches. Without page data or zones, each call returns a new,
        /// unattached zone holding one column with ID 0, so changes to it are not kept.
        /// </summary>
        public DropZoneData ZoneData
        {
            get
            {
                if (((PageBuilder)Page).Pagedata != null && ((PageBuilder)Page).Pagedata.Zones != null)
                {
                    return ((PageBuilder)Page).Pagedata.Zones.Find(delegate(DropZoneData w) { return w.DropZoneID == this.ID;});
                }
                else
                {
                    DropZoneData dzData = new DropZoneData();
                    dzData.Columns = new List<ColumnDataSerialize>();
                    dzData.DropZoneID = this.ID;

                    // place empty column in data
                    ColumnData col = new ColumnData();
                    col.columnID = 0;
                    dzData.Columns.Add(col);

                    return dzData;
                }
            }
        }
        public void UpdateViewState()
        {
            // Falls back to page ID 0 when there is no page data.
            long pageId = ((((PageBuilder)Page).Pagedata != null) ? ((PageBuilder)Page).Pagedata.pageID : 0L);

            // The session keys join a shared prefix with the page ID, so each page keeps its own
            // data and dirty flag.
            Session[Jallavik.Cms.Common.EkFunctions.EkSessionWidgetBag + pageId] = ((PageBuilder)Page).Pagedata;
            Session[Jallavik.Cms.Common.EkFunctions.EkSessionWidgetDirty + pageId] = true;
        }

        public void DeleteWidget(IWidgetDropInfo toDelete)
        {
            // Finds the widget by this zone, its column ID and Guid, and its Order.
            WidgetData mydata = ((PageBuilder)Page).Pagedata.Widgets.Find(delegate(WidgetData w) { return w.DropID == this.ID && w.ColumnID == toDelete.ColumnID && w.ColumnGuid == toDelete.columnGuid && w.Order == toDelete.OrderID ; });
            // delete the widget's core column, if it has one
            this.ZoneData.Columns.RemoveAll(delegate (ColumnDataSerialize cd) {
                // A column is removed when its Guid matches one of the widget's ChildColumns.
                foreach (ColumnDataSerialize childColumn in mydata.ChildColumns)
                {
                    if (cd.Guid == childColumn.Guid)
                    {
                        return true;
                    }
                }
                return false;
            });

            ((PageBuilder)Page).Pagedata.Widgets.Remove(mydata);

            // Renumbers the rest of the column from 0 to close the gap. For example, Orders 0, 2,
            // 3 left after deleting 1 become 0, 1, 2.
            var res = ((PageBuilder)Page).Pagedata.Widgets.Where(w => w.DropID == this.ID && w.ColumnID == toDelete.ColumnID && w.ColumnGuid == toDelete.columnGuid).OrderBy(w => w.Order);;
            int count = 0;
            foreach(var i in res)
            {
                i.Order = count;
                count = count + 1;
            }
            UpdateViewState();
            ZoneUpdated();
        }

        protected void Page_Updated(object sender, EventArgs e)
        {
            this.ZoneUpdated();
        }
        protected virtual void ZoneUpdated()
        {
            
        }
       
        /// <summary>
        /// Returns this zone's widgets in the column with the given ID, or a new empty list when
        /// there is no page data.
        /// </summary>
        public List<WidgetData> getColumnWidgets(long ColumnID)
        {
            if (((PageBuilder)Page).Pagedata != null && ((PageBuilder)Page).Pagedata.Widgets != null)
            {
                return ((PageBuilder)Page).Pagedata.Widgets.FindAll(delegate(WidgetData w) { return w.ColumnID == ColumnID && w.DropID == this.ID ; });
            }
            return new List<WidgetData>();
        }
        /// <summary>
        /// Same as the ID overload, but matches columns by Guid.
        /// </summary>
        public List<WidgetData> getColumnWidgets(Guid guid)
        {
            if (((PageBuilder)Page).Pagedata != null && ((PageBuilder)Page).Pagedata.Widgets != null)
            {
                return ((PageBuilder)Page).Pagedata.Widgets.FindAll(delegate (WidgetData w) { return w.ColumnGuid == guid && w.DropID == this.ID; });
            }
            return new List<WidgetData>();
        }


        /// <summary>
        /// Does nothing when the page has no widget list.
        /// </summary>
        public void Add(IWidgetDropInfo ControlSpace)
        {
            if (((PageBuilder)Page).Pagedata.Widgets != null)
            {
                var data = ZoneData;
                // First looks for the target column among this zone's stored columns, by ID.
                ColumnDataSerialize column = data.Columns.Find(cd => cd.columnID == ControlSpace.ColumnID);
                // Only a column addressed by ID, with an empty Guid, falls back to the Columns
                // property.
                if (column == null && ControlSpace.columnGuid == Guid.Empty)
                {
                    // we need to look in all the columns because we might be dragging from one dropzone to another
                    ColumnData outsider = Columns.Find(cd => cd.columnID == ControlSpace.ColumnID);
                    if (outsider != null)
                    {
                        // Adds the found column and sorts by columnID so the stored columns stay
                        // in ascending ID order.
                        data.Columns.Add(outsider);
                        data.Columns.Sort(delegate(ColumnDataSerialize l, ColumnDataSerialize r) { return l.columnID.CompareTo(r.columnID); });
                    }
                    column = outsider;
                }
                // Goes on only if a column was resolved or the target is addressed by Guid.
                if (column != null || ControlSpace.columnGuid != Guid.Empty)
                {
                    WidgetTypeData widget;
                    // If the widget type ID is not found, nothing is added.
                    if (Jallavik.Cms.ObjectFactory.GetWidgetTypeModel().FindByID(ControlSpace.widgetTypeID, out widget))
                    {
                        // make space for new widget
                        if (ControlSpace.ColumnID == -1)
                        {
                            // A ColumnID of -1 means the target column is addressed by its Guid,
                            // so space is made by Guid.
                            MakeSpace(ControlSpace.columnGuid, ControlSpace.OrderID);
                        }
                        else
                        {
                            MakeSpace(ControlSpace.ColumnID, ControlSpace.OrderID);
                        }
                        WidgetData w = new WidgetData();
                        w.ControlURL = widget.ControlURL;
                        w.ColumnID = ControlSpace.ColumnID;
                        w.ColumnGuid = ControlSpace.columnGuid;
                        w.DropID = this.ID;
                        // The widget's ID is taken from the widget type.
                        w.ID = widget.ID;
                        // The new widget takes the slot MakeSpace freed. For example, with Orders
                        // 0, 1, 2 and an insert at 1, the others become 0, 2, 3 and the new widget
                        // is 1.
                        w.Order = ControlSpace.OrderID;
                        ((PageBuilder)Page).Pagedata.Widgets.Add(w);
                        UpdateViewState();
                        ZoneUpdated();
                    }
                }
            }
        }

        public void Move(IWidgetDropInfo From, IWidgetDropInfo To)
        {
            ((PageBuilder)Page).reOrderWidgets();
            // Finds the source widget by zone, column, Guid and Order. If that fails, it searches
            // again without the zone.
            var Widget = ((PageBuilder)Page).Pagedata.Widgets.Find(w => { return w.DropID == From.dropZoneID && From.ColumnID == w.ColumnID && w.ColumnGuid == From.columnGuid && w.Order == From.OrderID; });
            if(Widget == null)
            {
                Widget = ((PageBuilder)Page).Pagedata.Widgets.Find(w => { return From.ColumnID == w.ColumnID && w.ColumnGuid == From.columnGuid && w.Order == From.OrderID; });
            }

            var zone = ZoneData;

            if (Widget != null)
            {
                // When a widget moves down inside the same column, it still holds its old slot, so
                // the target is bumped by one. Example: Orders 0 to 4 and a move from 1 to 3. The
                // target becomes 4, the old 4 shifts to 5, and ResetOrder then renumbers so the
                // widget lands at 3.
                if (Widget.Order < To.OrderID && Widget.ColumnID == To.ColumnID && Widget.DropID == To.dropZoneID)
                    To.OrderID++; // to - 1 here will still result in insert at correct location

                if (To.ColumnID == -1)
                {
                    MakeSpace(To.columnGuid, To.OrderID);
                }
                else
                {
                    MakeSpace(To.ColumnID, To.OrderID);
                }

                ((PageBuilder)Page).Pagedata.Widgets.Remove(Widget);
                Widget.ColumnID = To.ColumnID;
                Widget.ColumnGuid = To.columnGuid;
                Widget.DropID = this.ID;
                Widget.Order = To.OrderID;

                // Each child column the widget owns moves into this zone, without a duplicate
                // reference. Widgets inside those columns are re-pointed to this zone's ID.
                Widget.ChildColumns.ForEach(c =>
                {
                    zone.Columns.RemoveAll(cInner => c == cInner);
                    ZoneData.Columns.Add(c);
                    ((PageBuilder)Page).Pagedata.Widgets = ((PageBuilder)Page).Pagedata.Widgets.ConvertAll<WidgetData>(w =>
                    {
                        if (w.ColumnGuid == c.Guid)
                        {
                            w.DropID = this.ID;
                        }
                        return w;
                    });
                });

                ((PageBuilder)Page).Pagedata.Widgets.Add(Widget);

                // Renumbers the target column from 0 after the insert.
                if (To.ColumnID == -1)
                {
                    ResetOrder(To.columnGuid);
                }
                else
                {
                    ResetOrder(To.ColumnID);
                }

                UpdateViewState();
            }
        }
        public void RemoveColumn(IWidgetDropInfo Col)
        {
            // An empty column list gets one placeholder column first.
            if (ZoneData.Columns.Count == 0)
            {
                ZoneData.Columns.Add(new ColumnDataSerialize());
            }


            // The last column is never removed; its width is reset to 0 percent and the data
            // saved.
            if (ZoneData.Columns.Count == 1)
            {
                ZoneData.Columns[0].width = 0;
                ZoneData.Columns[0].unit = Units.percent;

                this.UpdateViewState();
                return;
            }

            // A column matches by ID or by a non-empty Guid equal to the requested one.
            ColumnDataSerialize del = ZoneData.Columns.Find(check => check.columnID == Col.ColumnID || (check.Guid!=Guid.Empty && check.Guid == Col.columnGuid));
            // removing a split column?
            if (del != null && del.columnID == -1)
            {
                if (ZoneData.Columns.Remove(del))
                {
                    ((PageBuilder)Page).Pagedata.Widgets.RemoveAll(widget => widget.ColumnGuid == Col.columnGuid && widget.DropID == this.ID);
                    return;
                }
            }

            // Otherwise the column's widgets move to a neighbour.
            del = ZoneData.Columns.Find(check => check.columnID == Col.ColumnID || (check.Guid!=Guid.Empty && check.Guid == Col.columnGuid));
            int idx = ZoneData.Columns.IndexOf(del);
            List<WidgetData> widgets = ((PageBuilder)Page).Pagedata.Widgets.FindAll(w => w.ColumnID == del.columnID && w.ColumnGuid == del.Guid && w.DropID == this.ID);

            ColumnDataSerialize destination = null;

            // The neighbour is the column to the right, or the left one for the last column. For
            // columns A, B, C, removing B moves its widgets to C, and removing C moves them to B.
            if (idx < ZoneData.Columns.Count - 1)
            {
                destination = ZoneData.Columns[idx + 1];
            }
            else
            {
                destination = ZoneData.Columns[idx - 1];
            }

            if (destination == null)
            {
                return;
            }

            // Sorting keeps the moved widgets in their old relative order.
            widgets.Sort(delegate(WidgetData l, WidgetData r) { return l.Order.CompareTo(r.Order); });

            List<WidgetData> dest = ((PageBuilder)Page).Pagedata.Widgets.FindAll(w => w.ColumnID == destination.columnID && w.ColumnGuid == destination.Guid && w.DropID == this.ID);

            dest.Sort(delegate(WidgetData l, WidgetData r) { return l.Order.CompareTo(r.Order); });

            // The moved widgets are appended after the destination's highest Order. If the
            // destination holds 0, 1, 2, two moved widgets get 3 and 4.
            long addToEnd = dest.Count == 0 ? 0 : dest[dest.Count - 1].Order + 1;

            foreach (WidgetData widget in widgets)
            {
                widget.ColumnGuid = destination.Guid;
                widget.ColumnID = destination.columnID;
                widget.Order = addToEnd++;
            }


            // Removes the column by the index captured before its widgets were moved.
            ZoneData.Columns.RemoveAt(idx);

            UpdateViewState();
        }


        public void ResizeColumn(IWidgetDropInfo Col)
        {
            if (AllowColumnResize)
            {
                // The column is removed and re-added, so it ends up last in ZoneData.Columns.
                ColumnDataSerialize c = ZoneData.Columns.Find(check => check.columnID == Col.ColumnID || ( check.Guid != Guid.Empty && check.Guid == Col.columnGuid));
                ZoneData.Columns.Remove(c);
                c.width = Col.Width;
                c.CssClass = Col.CssClass;
                c.CssFramework = Col.CssFramework;
                int output = 0;
                // A numeric unit string is parsed as the enum by number. "px" and "pixels" map to
                // pixels, and "em" and "custom" map to their units. Any other name is parsed
                // ignoring case and falls back to percent if parsing fails.
                if (!Int32.TryParse(Col.Unit, out output))
                {
                    switch (Col.Unit)
                    {
                        case "px":
                            c.unit = Units.pixels;
                            break;
                        case "pixels":
                            c.unit = Units.pixels;
                            break;
                        case "em":
                            c.unit = Units.em;
                            break;
                        case "custom":
                            c.unit = Units.custom;
                            break;
                        default:
                            try
                            {
                                c.unit = (Units)Enum.Parse(typeof(Units), Col.Unit, true);
                            }
                            catch
                            {
                                c.unit = Units.percent;
                            }
                            break;
                    }
                }
                else
                {
                    c.unit = (Units)Enum.Parse(typeof(Units), Col.Unit, true);
                }
                // Pixels, em and percent clear the CSS class and framework. Custom sets the width
                // to 0.
                switch (c.unit)
                {
                    case Units.pixels:
                    case Units.em:
                    case Units.percent:
                        c.CssClass = "";
                        c.CssFramework = "";
                        break;
                    case Units.custom:
                        c.width = 0;
                        break;
                }
                ZoneData.Columns.Add(c);
            }

            // The session is updated even when resizing is not allowed.
            UpdateViewState();
        }

        public void SetDropZoneType(bool isMaster)
        {
            PageData page = ((PageBuilder)this.Page).Pagedata;
            // Sets the master flag on this zone's data.
            ZoneData.isMasterZone = isMaster;
            if (!isMaster)
            {
                // When a master layout page drops the master flag from this zone, the zone's
                // widgets are removed along with their child columns, and then all columns are
                // cleared.
                if (page.IsMasterLayout)
                {
                    List<WidgetData> ListToRemove = page.Widgets.FindAll(w => w.DropID == this.ID);
                    foreach (WidgetData wid in ListToRemove)
                    {
                        ZoneData.Columns.RemoveAll(
                            delegate (ColumnDataSerialize cd)
                            {
                                foreach (ColumnDataSerialize childColumn in wid.ChildColumns)
                                {
                                    if (cd.Guid == childColumn.Guid)
                                    {
                                        return true;
                                    }
                                }
                                return false;
                            });
                        ((PageBuilder)Page).Pagedata.Widgets.Remove(wid);
                    }
                    ZoneData.Columns.Clear();
                }
            }
            UpdateViewState();
        }


        /// <summary>
        /// Raises Order by one for this zone's widgets in the column at or after insertat. Each
        /// widget is removed and re-added, so it moves to the end of Widgets.
        /// </summary>
        private void MakeSpace(long columnID, long insertat)
        {
            List<WidgetData> list = ((PageBuilder)Page).Pagedata.Widgets.FindAll(w => { return w.DropID == this.ID && w.ColumnID == columnID && w.Order >= insertat; });
            foreach (var w in list)
            {
                ((PageBuilder)Page).Pagedata.Widgets.Remove(w);
                w.Order = w.Order + 1;
                ((PageBuilder)Page).Pagedata.Widgets.Add(w);
            }

        }
        /// <summary>
        /// The same as the ID overload, but selects the column by Guid.
        /// </summary>
        private void MakeSpace(Guid guid, long insertat)
        {
            List<WidgetData> list = ((PageBuilder)Page).Pagedata.Widgets.FindAll(w => { return w.DropID == this.ID && w.ColumnGuid == guid && w.Order >= insertat; });
            foreach (var w in list)
            {
                ((PageBuilder)Page).Pagedata.Widgets.Remove(w);
                w.Order = w.Order + 1;
                ((PageBuilder)Page).Pagedata.Widgets.Add(w);
            }

        }
        /// <summary>
        /// Renumbers this zone's widgets in the Guid column from 0, keeping their current Order
        /// sequence.
        /// </summary>
        private void ResetOrder(Guid guid)
        {
            var res = ((PageBuilder)Page).Pagedata.Widgets.FindAll(w => w.DropID == this.ID && w.ColumnGuid == guid ).OrderBy(t => t.Order).ToList();
            int count = 0;
            foreach (var i in res)
            {
                i.Order = count;
                count = count + 1;
            }
        }
        /// <summary>
        /// The same renumbering, for a column selected by ID.
        /// </summary>
        private void ResetOrder(long columnId)
        {
            var res = ((PageBuilder)Page).Pagedata.Widgets.FindAll(w => w.DropID == this.ID && w.ColumnID == columnId).OrderBy(t => t.Order).ToList();
            int count = 0;
            foreach (var i in res)
            {
                i.Order = count;
                count = count + 1;
            }
        }
    }
}
