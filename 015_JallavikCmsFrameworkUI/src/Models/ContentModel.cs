/*
 * Carries content rows, error text and an edit flag to views. Through IListSource it exposes
 * ContentList directly for data binding, and HasError reports whether a model carries error text.
 */
namespace Jallavik.Cms.Framework.UI.Models
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    using Jallavik.Cms.Framework.UI.MVC;

    [Serializable]
    public class ContentModel : ModelBase, IErrorModel, System.ComponentModel.IListSource
    {
        public List<ContentData> ContentList { get; set; }

        public string Error { get; set; }

        public bool CanEdit { get; set; }

        public bool ContainsListCollection
        {
            // Reports a plain list of rows, not a list of lists.
            get { return false; }
        }

        public IList GetList()
        {
            // Returns the ContentList instance itself, so binding sees the same rows the
            // controller set.
            return ContentList;
        }
    }

    public static class ErrorExtension
    {
        public static bool HasError(this IErrorModel model)
        {
            // A null Error and an empty Error both count as no error.
            return !string.IsNullOrEmpty(model.Error);
        }
    }
}
