/*
 * Bundles a product list's inputs for event handlers: a source id with its kind from
 * ECommerceControl.SourceObjectType, a sort field and direction, and the entry list.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.API.Content;

namespace Jallavik.Cms.Controls
{
    public class ViewProductListEventArgs : System.EventArgs
    {
        public long SourceId
        {
            get;
            set;
        }

        public ECommerceControl.SourceObjectType SourceType
        {
            get;
            set;
        }

        public EntryProperty SortField
        {
            get;
            set;
        }

        public EkEnumeration.OrderByDirection SortDirection
        {
            get;
            set;
        }
        /// <summary>
        /// Each property has a public setter, so a handler can change the source, sort or entries
        /// after construction.
        /// </summary>
        public List<Jallavik.Cms.Commerce.EntryData> EntryList
        {
            get;
            set;
        }

        /// <summary>
        /// The five arguments are copied straight into the properties with no checks, so EntryList
        /// is null when null is passed.
        /// </summary>
        public ViewProductListEventArgs(long sourceId, ECommerceControl.SourceObjectType sourceType, Jallavik.Cms.Commerce.EntryProperty sortField, Jallavik.Cms.Common.EkEnumeration.OrderByDirection sortDirection, List<Jallavik.Cms.Commerce.EntryData> entryList)
        {
            this.SourceId = sourceId;
            this.SourceType = sourceType;
            this.SortField = sortField;
            this.SortDirection = sortDirection;
            this.EntryList = entryList;
        }
    }
}
