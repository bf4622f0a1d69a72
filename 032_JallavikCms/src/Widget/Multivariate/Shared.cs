/*
 * Keeps multivariate state for one request in HttpContext.Items, so section controllers, views and
 * drop zones created during the request can reach each other. Each list getter puts a new empty
 * list in the slot whenever it holds anything else. Variant is the JSON record of which variation
 * a visitor sees in one widget slot.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Xml.Serialization;

using Jallavik.Cms;
using Jallavik.Cms.Widget;
using Jallavik.Cms.User;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Widget.Multivariate;
using Newtonsoft.Json;

namespace Jallavik.Cms.Widget.Multivariate
{
    public class Shared
    {
        public static bool IsABTester
        {
            get
            {
                // Asks IsMultivariateAdmin once per request and caches the answer; true is only
                // the fallback when neither the cached nor the fresh value is a Boolean.
                return HttpContext.Current.Items["mvt_isAbTester"] as Boolean? ?? (HttpContext.Current.Items["mvt_isAbTester"] = ObjectFactory.GetMultivariateReportModel().IsMultivariateAdmin()) as Boolean? ?? true;
            }
        }
        private static IUser _uapi
        {
            get
            {
                // Refetched on every access while GetUser yields something that is not an IUser.
                if (!(HttpContext.Current.Items["mvt_uapi"] is IUser))
                {
                    HttpContext.Current.Items["mvt_uapi"] = ObjectFactory.GetUser();
                }
                return (IUser)HttpContext.Current.Items["mvt_uapi"];
            }
        }
        public List<MultivariateWidgetData> PageVariations
        {
            get
            {
                var page = HttpContext.Current.CurrentHandler as Jallavik.Cms.PageBuilder.PageBuilder;                
                if (page == null)
                    throw new Exception("Must be on a PageBuilder Page");

                // Every widget with at least one child column counts as a variation container and
                // is paired with its child column Guids. Throws when the handler is not a
                // PageBuilder page.
                var widgets = page.Pagedata.Widgets.FindAll(w => w.ChildColumns.Count > 0);
                return widgets.ConvertAll<MultivariateWidgetData>(w => new MultivariateWidgetData(w, w.ChildColumns.ConvertAll<Guid>(c => c.Guid)));
            }
        }
        

        
        public static List<IMultivariateSectionView> MultivariateSectionViews
        {
            get
            {
                // A null or other value left by the setter is replaced here with a new empty list.
                if (!(HttpContext.Current.Items["mvt_multivariateWidgets"] is List<IMultivariateSectionView>))
                {
                    HttpContext.Current.Items["mvt_multivariateWidgets"] = new List<IMultivariateSectionView>();
                }
                return HttpContext.Current.Items["mvt_multivariateWidgets"] as List<IMultivariateSectionView>;
            }
            set
            {
                HttpContext.Current.Items["mvt_multivariateWidgets"] = value;
            }
        }
        public static List<DropZone> DropZones
        {
            get
            {
                if (!(HttpContext.Current.Items["mvt_dropZones"] is List<DropZone>))
                {
                    HttpContext.Current.Items["mvt_dropZones"] = new List<DropZone>();
                }
                return HttpContext.Current.Items["mvt_dropZones"] as List<DropZone>;
            }
            set
            {
                HttpContext.Current.Items["mvt_dropZones"] = value;
            }
        }
        /// <summary>
        /// Views whose controllers were deferred because ReportControllerLoaded was not yet set.
        /// </summary>
        public static List<IMultivariateSectionView> CreateMyController
        {
            get
            {
                if (!(HttpContext.Current.Items["mvt_sectionControllers"] is List<IMultivariateSectionView>))
                {
                    HttpContext.Current.Items["mvt_sectionControllers"] = new List<IMultivariateSectionView>();
                }
                return HttpContext.Current.Items["mvt_sectionControllers"] as List<IMultivariateSectionView>;
            }
            set
            {
                HttpContext.Current.Items["mvt_sectionControllers"] = value;
            }
        }
        public static bool ReportControllerLoaded
        {
            get
            {
                // Only the key's presence counts, so after false is assigned this still reads
                // true.
                if (!HttpContext.Current.Items.Contains("mvt_ReportControllerLoaded"))
                    return false;
                return true;
            }
            set
            {
                HttpContext.Current.Items["mvt_ReportControllerLoaded"] = value;
            }
        }
    }

    /// <summary>
    /// Serialized with the short JSON names dz, c, o and v. A variant matches a widget by
    /// DropZoneID, by ColumnIndex against the widget's ColumnID, and by SortOrder; VariationIndex
    /// indexes that widget's column list.
    /// </summary>
    [JsonObject]
    public class Variant
    {
        [JsonProperty("dz")]
        public string DropZoneID;
        [JsonProperty("c")]
        public long ColumnIndex;
        [JsonProperty("o")]
        public long SortOrder;
        [JsonProperty("v")]
        public long VariationIndex;
    }
}
