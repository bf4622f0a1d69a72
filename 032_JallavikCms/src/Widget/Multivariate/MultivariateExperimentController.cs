/*
 * Runs a multivariate experiment on a page builder page. Each section widget offers several
 * variation columns, and a combination is the XOR of one column guid per section, so the set of
 * combinations is their product and a combination guid can be decoded back into its columns. The
 * constructor reads the experiment record and the per-combination reports, and outside edit mode
 * restores the visitor's combination from a cookie or starts a new one. Load must run afterwards,
 * since it reuses Combination.Current and the reports loaded there to draw a random enabled
 * combination, count a hit on a first visit and write the cookie. Start and Stop create or delete
 * the experiment record and its reports, Enable and Disable toggle single reports, and Promote
 * rewrites the page data so the chosen columns replace their sections and the experiment ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Web;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Widget.Multivariate
{
    public class MultivariateExperimentController
    {
        private IMultivariateReportModel _reportModel;
        private IMultivariateExperimentModel _model;
        private IMultivariateExperimentView _view;
        private Guid _promoteGuid = Guid.Empty;
        /// <summary>
        /// Report rows, one per combination guid; kept in step with the store by Start, Enable and
        /// Disable, and pushed to the view after each change.
        /// </summary>
        private List<MultivariateReportData> _reports = new List<MultivariateReportData>();
        private int _maxConversions;
        /// <summary>
        /// Set only when no cookie combination was found; Load then counts a hit for the
        /// combination it draws.
        /// </summary>
        private bool _isFirstHit;

        public MultivariateExperimentController(IMultivariateExperimentView view)
        {
            Shared.ReportControllerLoaded = true;
            _reportModel = ObjectFactory.GetMultivariateReportModel();
            _model = ObjectFactory.GetMultivariateExperimentModel();
            _view = view;
            // Reading MaxConversions from the view may throw; the catch stores
            // Defaults.MaxConversions into the view instead, leaving _maxConversions at zero.
            try
            {
                _maxConversions = _view.MaxConversions;
            }
            catch
            {
                _view.MaxConversions = Defaults.MaxConversions;
            }

            List<MultivariateExperimentData> experiments = _model.FindByExperimentPageID(_view.PageID);

            // Any stored experiment for this page makes the view active; target page and max
            // conversions come from the first record only.
            if (experiments.Count > 0)
            {
                view.Active = true;
                view.TargetPageID = experiments[0].TargetPageID;
                view.MaxConversions = experiments[0].MaxConversions;
            }
            else
            {
                view.Active = false;
            }

            if (view.Active)
            {
                Combination combination;
                _reports = _reportModel.FindByPageID(view.PageID);

                // Reports whose combination guid is no longer produced by the current sections are
                // dropped from the in-memory list; when there are no combinations at all, the list
                // is kept as loaded.
                List<Guid> allCombinations = this.FindAllCombinations(new Shared().PageVariations);
                if (allCombinations.Count > 0)
                {
                    _reports.RemoveAll(rd => !allCombinations.Contains(rd.CombinationGuid));
                }
                // The view must be a UserControl on a PageBuilder page; visitors outside edit mode
                // get a combination, while editors see the reports instead.
                if (((_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder).Status != Jallavik.Cms.PageBuilder.Mode.Editing)
                {

                    Combination.Current = MultivariateCookieHandler.GetPageCombination(view.PageID, view.TargetPageID);
                    if (Combination.Current == null)
                    {
                        // Placeholder with the empty combination guid and a fresh user guid; Load
                        // fills in the real combination and variants later.
                        combination = new Combination
                        {
                            ExperimentPageID = this._view.PageID,
                            IsConverted = false,
                            CombinationGuid = Guid.Empty.ToString(),
                            UserGuid = Guid.NewGuid().ToString(),
                            Variants = new List<Variant>()
                        };
                        Combination.Current = combination;
                        _isFirstHit = true;
                    }
                }
                else
                {
                    view.Reports = _reports;
                }
            }
            // Section views queued in Shared.CreateMyController each get a controller once the
            // experiment state above is set, and the queue is emptied so none is handled twice.
            Shared.CreateMyController.ForEach(msc =>
            {
                msc.Controller = new MultivariateSectionController(msc);
            });
            Shared.CreateMyController.Clear();
        }

        public bool started
        {
            get
            {
                // Queries the store on each read instead of using the view's Active flag.
                List<MultivariateExperimentData> experiments = _model.FindByExperimentPageID(_view.PageID);
                if (experiments.Count > 0)
                {
                    return true;
                }
                return false;
            }
        }
        public bool Start()
        {
            EkRequestInformation reqInfo = new EkRequestInformation(); EkMessageHelper messageHelper = new EkMessageHelper(reqInfo);
            List<MultivariateWidgetData> pageVariations = new Shared().PageVariations;
            // Start needs at least one section; otherwise the view shows an error and nothing is
            // stored.
            if (pageVariations.Count == 0)
            {
                _view.ErrorText = messageHelper.GetMessage("lbl cannot start an experiment without any sections");
                return false;
            }

            // Old reports are deleted before the experiment is created, then one report per
            // combination is stored with zero hits and conversions, so a restart resets all
            // counts. Example: sections with 2 and 3 columns give 6 reports.
            this._reportModel.RemoveByPageID(this._view.PageID);
            this._model.Create(this._view.PageID, this._view.TargetPageID, this._view.MaxConversions);
            this._reports.Clear();
            List<Guid> allCombinations = this.FindAllCombinations(pageVariations);
            allCombinations.ForEach(g =>
            {
                this._reports.Add(this._reportModel.Create(this._view.PageID, g, 0, 0));
            });
            this._view.Active = true;
            this._view.Reports = this._reports;
            this._view.MaxConversions = this._view.MaxConversions;

            // Each drop zone with an update panel is refreshed so the sections redraw in their
            // active state.
            foreach (DropZone zone in Shared.DropZones)
            {
                if (zone.UpdatePanel != null)
                {
                    zone.UpdatePanel.Update();
                }

            }
            return true;
        }
        public void Stop()
        {
            // Deletes the reports and the experiment record; page widgets are left untouched,
            // unlike Promote.
            this._reportModel.RemoveByPageID(this._view.PageID);
            this._model.Remove(this._view.PageID, this._view.TargetPageID);
            this._view.Active = false;
            foreach (DropZone zone in Shared.DropZones)
            {
                if (zone.UpdatePanel != null)
                {
                    zone.UpdatePanel.Update();
                }

            }
        }

        public void Disable(Guid combinationGuid)
        {
            // Persists the flag through the report model, then updates the list the view reads;
            // Load skips disabled combinations when it draws one.
            int index = _reports.FindIndex(r => r.CombinationGuid == combinationGuid);
            MultivariateReportData report = _reports[index];
            report.Disabled = true;
            _reportModel.Update(report.ID, report.PageID, report.CombinationGuid, report.Hits, report.Conversions, report.Disabled);

            if (index >= 0)
            {
                _reports[index].Disabled = true;
            }

            _view.Reports = _reports;
        }

        public void Enable(Guid combinationGuid)
        {
            // Counterpart of Disable: clears the flag so Load may draw this combination again.
            int index = _reports.FindIndex(r => r.CombinationGuid == combinationGuid);
            MultivariateReportData report = _reports[index];
            report.Disabled = false;
            _reportModel.Update(report.ID, report.PageID, report.CombinationGuid, report.Hits, report.Conversions, report.Disabled);

            if (index >= 0)
            {
                _reports[index].Disabled = false;
            }

            _view.Reports = _reports;
        }

        public void Load()
        {
            // Each report's combination is decoded and previewed, in both edit and visitor mode.
            foreach (MultivariateReportData report in this._reports)
            {
                this.Preview(report.CombinationGuid);
            }
            PageBuilder.PageBuilder pageBuilder = (_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder;
            if (this._view.Active && pageBuilder.Status != Jallavik.Cms.PageBuilder.Mode.Editing)
            {
                IMultivariateReportModel reportModel = ObjectFactory.GetMultivariateReportModel();
                List<MultivariateWidgetData> pageVariations = new Shared().PageVariations;

                Combination combination = Combination.Current;
                // Variants are rebuilt on every load, which relies on the constructor having set
                // Combination.Current outside edit mode.
                combination.Variants.Clear();
                List<Guid> disabled = this._reports.FindAll(w => w.Disabled).ConvertAll(w => w.CombinationGuid);
                List<Guid> allCombos = this.FindAllCombinations(pageVariations);
                // Disabled combinations are taken out before the draw.
                allCombos = allCombos.FindAll(g => !disabled.Contains(g));

                List<Guid> variantGuids = new List<Guid>();
                if (allCombos.Count() > 0)
                {
                    // One enabled combination is chosen uniformly at random, then decoded into one
                    // column guid per section, in section order.
                    Guid combinationGuid = allCombos[(new Random()).Next(allCombos.Count())];
                    combination.CombinationGuid = combinationGuid.ToString();
                    variantGuids = this.FindCombination(combinationGuid, 0, pageVariations);
                }
                else
                {
                    // With every combination disabled, the visitor gets the empty guid and no
                    // variants, because variantGuids stays empty.
                    combination.CombinationGuid = Guid.Empty.ToString();
                }
                for (int i = 0; i < variantGuids.Count; i++)
                {
                    Variant variant = new Variant();
                    // variantGuids[i] belongs to pageVariations[i], so VariationIndex is the
                    // chosen column's position in that section's Columns list, e.g. 1 for its
                    // second column.
                    variant.VariationIndex = pageVariations[i].Columns.IndexOf(variantGuids[i]);
                    variant.SortOrder = pageVariations[i].Order;
                    variant.ColumnIndex = pageVariations[i].ColumnID;
                    variant.DropZoneID = pageVariations[i].DropID;
                    combination.Variants.Add(variant);
                }
                Combination.Current = combination;
                // Hits are counted only on the request whose constructor created a new
                // combination; section controllers are then built for a snapshot array of the
                // registered section views.
                if (_isFirstHit && Combination.Current != null)
                {
                    reportModel.IncrementHits(this._view.PageID, new Guid(Combination.Current.CombinationGuid));
                    IMultivariateSectionView[] copy = Shared.MultivariateSectionViews.ToArray();
                    foreach (var item in copy)
                    {
                        var sectionController = new MultivariateSectionController(item);
                    }
                }
                // The combination is written back to the cookie on every visitor load.
                MultivariateCookieHandler.SetPageCombination(_view.TargetPageID, Combination.Current);
            }
        }

        /// <summary>
        /// Builds every combination by XOR-ing each guid so far with each column of the next
        /// section, so the count is the product of the column counts. Example: columns {a1,a2} and
        /// {b1,b2,b3} give a1^b1, a1^b2, a1^b3, a2^b1, a2^b2, a2^b3. With one section the result is
        /// that section's own Columns list, not a copy. A section with no columns empties the list,
        /// and the next section then starts afresh.
        /// </summary>
        private List<Guid> FindAllCombinations(List<MultivariateWidgetData> list)
        {
            List<Guid> combinations = new List<Guid>();

            foreach (MultivariateWidgetData widget in list)
            {
                if (combinations.Count == 0)
                {
                    combinations = widget.Columns;
                }
                else
                {
                    List<Guid> newList = new List<Guid>();

                    foreach (Guid exisiting in combinations)
                    {
                        foreach (Guid newGuid in widget.Columns)
                        {
                            newList.Add(GuidMath.Xor(exisiting, newGuid));
                        }
                    }
                    combinations = newList;
                }
            }

            return combinations;
        }
        /// <summary>
        /// Replaces one section widget by the widgets of its chosen variation column. shiftCount
        /// ends as the number of widgets in that column minus one, since the section's own slot is
        /// reused. Example: section at order 2 whose column holds widgets at orders 0, 1, 2: they
        /// move to 2, 3, 4, and a widget at order 3 after the section moves to 5. Then each
        /// non-empty column guid of the section is removed, including the promoted one, which by
        /// then holds no widgets, and the experiment records are deleted.
        /// </summary>
        private void PromoteMultivariateWidget(MultivariateWidgetData widg, Guid variantGuid)
        {
            PageBuilder.PageBuilder pb = (_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder;

            int shiftCount = -1;
            // The section widget is found by zone, column, column guid and order, and removed
            // before counting and renumbering.
            pb.Pagedata.Widgets.RemoveAt(
                pb.Pagedata.Widgets.FindIndex(w =>
                            w.DropID == widg.DropID
                            && w.ColumnID == widg.ColumnID
                            && w.ColumnGuid == widg.ColumnGuid
                            && w.Order == widg.Order
                ));
            pb.Pagedata.Widgets.ForEach(w =>
            {
                if (w.ColumnGuid != Guid.Empty
                    && w.ColumnGuid == variantGuid
                    && w.DropID == widg.DropID)
                {
                    shiftCount++;
                }
            });
            pb.Pagedata.Widgets = pb.Pagedata.Widgets.ConvertAll(w =>
                {
                    if (w.ColumnGuid != Guid.Empty
                        && w.ColumnGuid == variantGuid
                        && w.DropID == widg.DropID)
                    {
                        w.ColumnGuid = widg.ColumnGuid;
                        w.ColumnID = widg.ColumnID;
                        // The moved widgets' column is now the section's; the shift below is
                        // skipped for them, as their orders already start at the section's.
                        w.Order = widg.Order + w.Order;
                    }
                    else if (w.ColumnGuid == widg.ColumnGuid
                        && w.ColumnID == widg.ColumnID
                        && w.DropID == widg.DropID
                        && w.Order > widg.Order)
                    {
                        w.Order += shiftCount;
                    }
                    return w;
                });
            foreach (Guid col in widg.Columns)
            {
                if (col != Guid.Empty)
                {
                    RemoveColumn(widg.DropID, col);
                }
            }

            _model.RemoveByExperimentPageID(_view.PageID);
        }

        /// <summary>
        /// Drops each widget in the column and removes the column from the named zone's column
        /// list; both edits are to the in-memory page data.
        /// </summary>
        private void RemoveColumn(string zoneId, Guid column)
        {
            PageBuilder.PageBuilder pb = (_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder;

            pb.Pagedata.Widgets = pb.Pagedata.Widgets.FindAll(w => w.ColumnGuid != column);
            DropZoneData zone = pb.Pagedata.Zones.Find(d => d.DropZoneID == zoneId);
            zone.Columns = zone.Columns.FindAll(cd => cd.Guid != column);
        }

        /// <summary>
        /// Decodes the combination against the current sections and lets the view display the
        /// result.
        /// </summary>
        private void Preview(Guid combinationGuid)
        {
            List<Guid> variantGuids = FindCombination(combinationGuid, 0, new Shared().PageVariations);
            _view.Preview(combinationGuid, variantGuids);
        }

        public void Promote(Guid combinationGuid)
        {
            List<MultivariateWidgetData> pageVariations = new Shared().PageVariations;
            List<Guid> variantGuids = FindCombination(combinationGuid, 0, pageVariations);

            // Columns are promoted only when every section resolved to one; otherwise the page
            // layout is left as is, but the experiment still ends below.
            if (variantGuids.Count == pageVariations.Count)
            {
                for (int i = 0; i < variantGuids.Count; i++)
                {
                    PromoteMultivariateWidget(pageVariations[i], variantGuids[i]);
                }
            }

            _model.Remove(_view.PageID, _view.TargetPageID);
            _view.Active = false;
            _view.Reports = new List<MultivariateReportData>();
            PageBuilder.PageData p = ((_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder).Pagedata;
            long pid = p != null ? p.pageID : 0;
            // The rewritten page data is stored in session under the widget bag key for this page
            // id and marked dirty, then redrawn.
            HttpContext.Current.Session[EkFunctions.EkSessionWidgetBag + pid] = ((_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder).Pagedata;
            HttpContext.Current.Session[EkFunctions.EkSessionWidgetDirty + pid] = true;
            ((_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder).View(((_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder).Pagedata);

            // Walks up the parents to the first control whose template control is a DropZone,
            // refreshes its panel and stops; all zones are refreshed afterwards.
            System.Web.UI.Control control = _view as System.Web.UI.Control;
            while (control != null)
            {
                if (control.TemplateControl is DropZone)
                {
                    {
                        DropZone dropZone = (PageBuilder.DropZone)control.TemplateControl;
                        dropZone.UpdatePanel.Update();
                        break;
                    }
                }
                else
                {
                    control = control.Parent;
                }
            }
            foreach (DropZone zone in Shared.DropZones)
            {
                if (zone.UpdatePanel != null)
                {
                    zone.UpdatePanel.Update();
                }

            }
        }

        /// <summary>
        /// Decodes a combination guid: at each section it tries every column, XORs it out and
        /// recurses into the next section; at the last section, the column equal to the remainder
        /// (XOR giving the empty guid) closes the match. Returns the chosen column per section in
        /// order, taking the first match, or an empty list if none matches or there are no
        /// sections. Example: for a1^b2 with sections {a1,a2} and {b1,b2}, a1 leaves b2, which
        /// matches at the last section, giving [a1, b2].
        /// </summary>
        private List<Guid> FindCombination(Guid combinationGuid, int widgIndex, List<MultivariateWidgetData> pageVariations)
        {
            List<Guid> gList = new List<Guid>();

            if (widgIndex == pageVariations.Count - 1)
            {
                for (int i = 0; i < pageVariations[widgIndex].Columns.Count; i++)
                {
                    Guid g = GuidMath.Xor(combinationGuid, pageVariations[widgIndex].Columns[i]);
                    if (g == Guid.Empty)
                    {
                        gList.Add(pageVariations[widgIndex].Columns[i]);
                        break;
                    }
                }
            }
            else if (pageVariations.Count > widgIndex && widgIndex >= 0)
            {
                for (int i = 0; i < pageVariations[widgIndex].Columns.Count; i++)
                {
                    Guid g = GuidMath.Xor(combinationGuid, pageVariations[widgIndex].Columns[i]);
                    gList = FindCombination(g, widgIndex + 1, pageVariations);
                    if (gList.Count > 0)
                    {
                        gList.Insert(0, pageVariations[widgIndex].Columns[i]);
                        break;
                    }
                }
            }

            return gList;
        }

        private Guid XorGuids(Guid a, Guid b)
        {
            return GuidMath.Xor(a, b);
        }

        private List<PageBuilder.WidgetData> FindMultivariateSectionWidgets()
        {
            PageBuilder.PageBuilder pb = (_view as System.Web.UI.UserControl).Page as PageBuilder.PageBuilder;
            // Section widgets are recognised by a control URL ending in multivariatesection.ascx,
            // ignoring case.
            return pb.Pagedata.Widgets.FindAll(w => w.ControlURL.ToLower().EndsWith("multivariatesection.ascx"));
        }

        public delegate void ProcessWidgetFunc(PageBuilder.WidgetHost host);


        /// <summary>
        /// Loads a WidgetHost for the widget data inside a temporary DropZone added to the page
        /// under the widget's drop id, runs the host's WidgetHost_Load through reflection so its
        /// inner widget exists, hands the host to func, then detaches and disposes the zone.
        /// </summary>
        private void UseWidget(PageBuilder.WidgetData widget, ProcessWidgetFunc func)
        {
            PageBuilder.WidgetHost host = (_view as System.Web.UI.UserControl).Page.LoadControl(System.Web.HttpContext.Current.Request.ApplicationPath + "/Workarea/PageBuilder/PageControls/WidgetHost.ascx") as PageBuilder.WidgetHost;
            host.ColumnGuid = widget.ColumnGuid;
            host.ColumnID = widget.ColumnID;

            DropZone dropZone = new DropZone();
            (_view as System.Web.UI.UserControl).Page.Controls.Add(dropZone);
            dropZone.ID = widget.DropID;
            dropZone.Controls.Add(host);

            host.SortOrder = widget.Order;
            host.GetType().InvokeMember(
                "WidgetHost_Load",
                BindingFlags.InvokeMethod,
                null,
                host,
                new object[] { });

            func(host);

            dropZone.Controls.Remove(host);
            (_view as System.Web.UI.UserControl).Page.Controls.Remove(dropZone);
            dropZone.Dispose();
        }

        /// <summary>
        /// Builds a combination straight from the page's section widgets: each gets a random column
        /// index, bounded by its inner widget's Columns property read through reflection, and the
        /// chosen column guids are XOR-ed into CombinationGuid, the same encoding
        /// FindAllCombinations uses.
        /// </summary>
        private Combination CreateCombination()
        {
            Combination c = new Combination();
            Guid total = Guid.Empty;

            var multivariateSectionWidgets = this.FindMultivariateSectionWidgets();
            var variants = multivariateSectionWidgets.ConvertAll(widget =>
                {
                    Variant v = new Variant();
                    UseWidget(widget, host =>
                    {
                        v.DropZoneID = widget.DropID;
                        v.ColumnIndex = widget.ColumnID;
                        v.VariationIndex = this.RandomLong()
                                        % ((host.InternalWidget.GetType().GetProperty("Columns").GetValue(host.InternalWidget, null) as List<Guid>).Count);
                        total = XorGuids(total, (host.InternalWidget.GetType().GetProperty("Columns").GetValue(host.InternalWidget, null) as List<Guid>)[(int)v.VariationIndex]);
                        v.SortOrder = widget.Order;
                    });

                    return v;
                });
            c.Variants = variants;
            c.CombinationGuid = total.ToString();
            c.UserGuid = Guid.NewGuid().ToString();
            c.ExperimentPageID = this._view.PageID;
            c.IsConverted = false;
            return c;
        }

        /// <summary>
        /// Joins two Random.Next draws into one long, the first in the low 32 bits and the second
        /// in the high 32 bits.
        /// </summary>
        private long RandomLong()
        {
            Random rnd = new Random();
            return rnd.Next() | ((long)rnd.Next() << 32);
        }

        /// <summary>
        /// Fallback the constructor stores into the view when the view's MaxConversions cannot be
        /// read.
        /// </summary>
        public class Defaults
        {
            public static int MaxConversions = 1000;
        }
    }
}
