/*
 * Converts a posted form's name/value collection into a FormSubmittedData whose DataItems array
 * holds one FormFieldDataItem per kept field, in the collection's key order.
 */
using System;
using System.Collections.Specialized;
using System.Linq;

namespace Jallavik.Cms.Framework.UI
{
    public static class HtmlFormExtensions
    {
        public static FormSubmittedData ToFormSubmittedData (this NameValueCollection AspDotNetForm)
        {
            FormSubmittedData formSubmittedData = new FormSubmittedData ();

            string formParam = null;
            int arrayCount = 0;
            arrayCount = 0;
            // Starts as an empty array, so a form where every key is filtered out still yields a
            // zero-length DataItems rather than null.
            FormFieldDataItem[] DataItems = new FormFieldDataItem[arrayCount];
            foreach (string key in AspDotNetForm)
            {
                formParam = key;
                // Skips null keys, keys starting with applicationapi in any case, ASP.NET hidden
                // fields starting with __, keys starting with NOVIEWSTATE, and keys containing
                // JallavikClientManager.
                if (formParam != null &&
                                               (formParam.StartsWith("applicationapi", StringComparison.OrdinalIgnoreCase)) == false &
                                               (formParam.StartsWith("__") == false) &
                                                (formParam.IndexOf("NOVIEWSTATE") != 0) &&
                                                (!formParam.Contains("JallavikClientManager")))
                {
                    // Grows the array by exactly one slot per kept key, so arrayCount always
                    // equals the array length after each step.
                    Array.Resize(ref DataItems, arrayCount + 1);
                    DataItems[ arrayCount ] = new FormFieldDataItem ();
                    FormFieldDataItem dataItem = DataItems[ arrayCount ];
                    dataItem.FieldName = formParam;
                    // For a field posted more than once, the NameValueCollection indexer returns
                    // all its values joined by commas, so they land in one DataValue.
                    dataItem.DataValue = AspDotNetForm[ formParam ];
                    ++arrayCount;
                }
            }
            formSubmittedData.DataItems = DataItems;
            return formSubmittedData;
        }
    }
}
