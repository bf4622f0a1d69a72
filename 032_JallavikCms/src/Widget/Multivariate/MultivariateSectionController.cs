/*
 * Drives a multivariate section widget whose variations are columns of its widget host. The
 * constructor binds the view, reads or seeds the column Guids, ensures one exists, registers the
 * view in Shared and sets slider visibility. ConfigureColumns then shows every column to an
 * editing admin, and otherwise shows one per visitor, chosen at random and recorded in
 * Combination.Current. The variation methods change _selectedIndex and _columns, ShowColumns
 * builds display data from the nearest DropZone, and PreRender writes state back to the view.
 */
using System;
using System.Collections.Generic;
using System.Web;
using Jallavik.Cms;
using Jallavik.Cms.Widget;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.PageBuilder.UX;
using Newtonsoft.Json;

namespace Jallavik.Cms.Widget.Multivariate
{
    public class MultivariateSectionController
    {
        private IWidgetHost _host;
        private int _selectedIndex = 0;
        private bool _updateIndex = false;
        private long _targetPageID;
        private bool _columnsconfigured = false;
        /// <summary>
        /// Stored in the current request's items, so every controller in the request sees the same
        /// value.
        /// </summary>
        private static bool _firstToLoad
        {
            get { return (bool)HttpContext.Current.Items["ms_firstToLoad"]; }
            set { HttpContext.Current.Items["ms_firstToLoad"] = value; }
        } 
        /// <summary>
        /// Resolved lazily by walking up from the view to the nearest enclosing DropZone; it is
        /// null if the view is not a UserControl or has no DropZone ancestor.
        /// </summary>
        public DropZone dz
        {
            get
            {
                if (this._dz == null)
                    _dz = GetDropzone(this._view as System.Web.UI.UserControl);
                return this._dz;
            }
            set
            {
                this._dz = value;
            }
        }
        private DropZone GetDropzone(System.Web.UI.Control control)
        {
            if (control == null)
                return null;
            else if (control is DropZone)
                return control as DropZone;
            else
                return GetDropzone(control.Parent);
        }
        private DropZone _dz;
        private List<Guid> _columns = new List<Guid>();
        private IMultivariateSectionView _view;
        public MultivariateSectionController(IMultivariateSectionView view)
        {
            // Until the report controller marks itself loaded, the view is only queued in
            // Shared.CreateMyController and this instance keeps no view, a case PreRender's null
            // check allows for.
            if (!Shared.ReportControllerLoaded)
            {
                Shared.CreateMyController.Add(view);
                return;
            }
            _view = view;
            _host = WidgetHost.GetHost(view as System.Web.UI.UserControl);

            var pbHost = _host as Jallavik.Cms.PageBuilder.WidgetHost;

            _host.Title = "Multivariate Section";

            if (_host.WidgetInfo == null)
                return;

            // Column Guids persisted in the view seed the host only when the host has none, so
            // existing host columns take precedence.
            if (view.Columns.Count > 0 && pbHost.GetColumns().Count == 0)
            {
                view.Columns.ForEach(g => pbHost.AddColumn(g));
            }

            this._columns = pbHost.GetColumns().ConvertAll<Guid>(c => c.Guid);                   
            _selectedIndex = view.SelectedIndex;            

            // Guarantees at least one variation; the new column goes at index 0 and is saved at
            // once.
            if (_columns.Count == 0)
            {
                _selectedIndex = 0;
                _columns.Insert(0, pbHost.InsertColumn(0));
                _host.SaveWidgetDataMembers();
            }
                           
            Shared.MultivariateSectionViews.Add(view);


            // The slider shows only while the page is being edited by a multivariate admin.
            _view.IsSliderVisible =
                ((_view.ViewPage as Jallavik.Cms.PageBuilder.PageBuilder).Status == Jallavik.Cms.PageBuilder.Mode.Editing) &&
                ObjectFactory.GetMultivariateReportModel().IsMultivariateAdmin();

            ConfigureColumns();
        }

        public void ConfigureColumns()
        {
            // Runs once per controller; later calls do nothing.
            if (!_columnsconfigured)
            {
                _columnsconfigured = true;
                var pageID = (this._view.ViewPage as Jallavik.Cms.PageBuilder.PageBuilder).Pagedata.pageID;

                var host = _host as Jallavik.Cms.PageBuilder.WidgetHost;

                var experiments = ObjectFactory.GetMultivariateExperimentModel().FindByExperimentPageID(pageID);

                // Locates this widget's record by zone, column, column Guid and sort order, the
                // same slot keys used to match a Variant below.
                var widg = (_view.ViewPage as Jallavik.Cms.PageBuilder.PageBuilder).Pagedata.Widgets.Find(w => w.DropID == host.ZoneID && w.ColumnID == host.ColumnID && w.ColumnGuid == host.ColumnGuid && w.Order==host.SortOrder);
                if (widg == null)
                    throw new Exception("Cannot find current widget on page");

                if (!this._view.IsSliderVisible)
                {
                    // Outside admin editing, when the page has an experiment and a current
                    // combination, only one variation is shown.
                    if (experiments.Count > 0 && Combination.Current != null)
                    {
                        var experiment = experiments[0];
                        _view.IsSliderVisible = false;
                        var columns = new List<Guid>();
                        var current = Combination.Current;
                        // Reuses a variation already recorded for this widget slot, so a slot that
                        // has a choice keeps it.
                        var variant = current.Variants.Find(v => v.DropZoneID == widg.DropID && v.ColumnIndex == widg.ColumnID && v.SortOrder == widg.Order);
                        if (variant == null)
                        {
                            variant = new Variant();
                            variant.ColumnIndex = widg.ColumnID;
                            variant.DropZoneID = widg.DropID;
                            variant.SortOrder = widg.Order;
                            // Picks an index from 0 to Count-1, for example 0, 1 or 2 with three
                            // columns; the constructor has already ensured Count is at least one.
                            variant.VariationIndex = new Random().Next(_columns.Count);
                            current.Variants.Add(variant);
                            // Folds the chosen column's Guid into the combination Guid through
                            // GuidMath.Xor, then assigns the combination back to
                            // Combination.Current.
                            current.CombinationGuid = GuidMath.Xor(new Guid(current.CombinationGuid), _columns[(int)variant.VariationIndex]).ToString();
                            Combination.Current = current;
                        }
                        // A stored index outside the current column list throws rather than
                        // indexing past it.
                        if (variant.VariationIndex<0)
                            throw new Exception("Negative variant index");
                        if (variant.VariationIndex >= _columns.Count)
                            throw new Exception("Variant column index too great");
                        columns.Add(_columns[(int)variant.VariationIndex]);
                        var displayedColumns = new List<DisplayColumnData>();
                        ShowColumns(columns);
                        return;
                    }
                }
                // Reached during admin editing, or when there is no experiment or combination:
                // every variation is shown.
                ShowColumns(_columns);
            }
        }

        /// <summary>
        /// Finds the first page widget whose control path ends with multivariateexperiment.ascx,
        /// ignoring case; null when there is none.
        /// </summary>
        private PageBuilder.WidgetData FindMultivariateExperimentWidget()
        {
            return ((this._view as System.Web.UI.UserControl).Page as Jallavik.Cms.PageBuilder.PageBuilder).Pagedata.Widgets.Find(w => w.ControlURL.ToLower().EndsWith("multivariateexperiment.ascx"));
        }
                

        /// <summary>
        /// A new column gets id -1, 100 percent width and a fresh Guid, after which the drop zone's
        /// view state is updated.
        /// </summary>
        private ColumnData CreateColumn(DropZone dz)
        {
            var column = new ColumnData(-1, 100, Units.percent, string.Empty);
            column.Guid = Guid.NewGuid();
            dz.ZoneData.Columns.Add(column);
            dz.UpdateViewState();
            return column;
        }
        private void RemoveColumn(DropZone dz, ColumnData column)
        {
            dz.ZoneData.Columns.Remove(column);
            dz.UpdateViewState();
        }

        public void NextVariation()
        {
            this._dz = this.GetDropzone(this._view as System.Web.UI.Control);
            // Stops at the last index rather than wrapping: with three columns, index 2 stays 2.
            // The view gets the new index, but the shown columns are not rebuilt here.
            _selectedIndex = (_selectedIndex + 1 >= _columns.Count) ? _selectedIndex : _selectedIndex + 1;
            _host.SaveWidgetDataMembers();
            _view.SelectedIndex = _selectedIndex;
        }

        public void PreviousVariation()
        {
            this._dz = this.GetDropzone(this._view as System.Web.UI.Control);
            _selectedIndex = (_selectedIndex <= 0) ? _selectedIndex : _selectedIndex - 1;
            _host.SaveWidgetDataMembers();
            _view.SelectedIndex = _selectedIndex;
        }

        public void AddVariation()
        {
            var host = _host as Jallavik.Cms.PageBuilder.WidgetHost;
            this._dz = this.GetDropzone(this._view as System.Web.UI.Control);
            // The old count is the index the new column gets after Add: two columns give index 2
            // for the third.
            _selectedIndex = _columns.Count;
            _view.SelectedIndex = _selectedIndex;
            // Tells the view at PreRender that the selection changed.
            _updateIndex = true;
            _columns.Add(host.AddColumn());
            _view.Columns = _columns;
            ShowColumns(_columns);
        }        

        public void RemoveVariation(DisplayColumnData columnData)
        {
            var host = _host as Jallavik.Cms.PageBuilder.WidgetHost;                
            // The last remaining variation is never removed.
            if (_columns.Count <= 1)
                return;

            this._dz = this.GetDropzone(this._view as System.Web.UI.Control);
            // After a removal the selection is set to 1, or to 0 when only one column remains.
            _selectedIndex = Math.Min(1, _columns.Count - 2);
            _view.SelectedIndex = _selectedIndex;
            _updateIndex = true;
            // The column is dropped from the host, the local Guid list and the view, and finally
            // from the drop zone's own data, before the list is redrawn.
            host.RemoveColumn(columnData.Column.Guid);
            _columns.Remove(columnData.Column.Guid);
            _view.Columns = _columns;
            _host.SaveWidgetDataMembers();

            RemoveColumn(_dz, columnData.Column);
            ShowColumns(_columns);
        }

        /// <summary>
        /// Columns whose Guid is missing from the drop zone's data are skipped, so the view may get
        /// fewer entries than Guids passed. Each entry holds a copy of the column and its widgets.
        /// </summary>
        private void ShowColumns(List<Guid> columns)
        {
            var displayedColumns = new List<DisplayColumnData>();
            columns.ForEach(guid =>
            {
                var dispCol = new DisplayColumnData();
                var columnSerialize = dz.ZoneData.Columns.Find(column => column.Guid == guid);
                dispCol.Column = columnSerialize == null ? null : ColumnData.ConvertFromColumnDataSerialize(columnSerialize);
                if (dispCol.Column != null)
                {
                    dispCol.Widgets = dz.getColumnWidgets(guid);
                    dispCol.DropZoneID = dz.ID;
                    displayedColumns.Add(dispCol);
                }
            });

            _view.DisplayedColumns = displayedColumns;

        }

        /// <summary>
        /// Copies the final column list and the update flag into the view; a queued controller with
        /// no view does nothing.
        /// </summary>
        public void PreRender()
        {
            if (_view != null)
            {
                if (_columns != null)
                    this._view.Columns = _columns;
                this._view.UpdateIndex = _updateIndex;
            }
        }
    }
}
