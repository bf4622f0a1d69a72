using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Deserializes and serializes the fields requested by the custom form field object.
    /// </summary>
    internal class FormFieldFactory
    {
        /// <summary>
        /// Deserializes the custom form fields seraialized by the server.
        /// </summary>
        /// <param name="fieldList">Supplies the fields that require serialization.</param>
        /// <returns>Returns a field item list with deserialized field items.</returns>
        public static List<FormFieldItem> CreateFieldsProperty(global::Jallavik.Cms.FormFieldList fieldList)
        {
            // A null list yields an empty list rather than null, so callers can enumerate it
            // directly.
            if (fieldList == null)
                return new List<FormFieldItem>(0);

            int fieldCount = fieldList.Fields.Length;
            List<FormFieldItem> itemList = new List<FormFieldItem>(fieldCount);

            for (int i = 0; i < fieldCount; i++)
            {
                // Every item receives the whole datalist set, from which it can pick its own list.
                FormFieldItem item = new FormFieldItem(fieldList.Fields[i], fieldList.Datalists);

                itemList.Add(item);
            }

            return itemList;
        }

        /// <summary>
        /// Creates data items ready for serialization
        /// </summary>
        /// <param name="fields"></param>
        /// <returns></returns>
        public static global::Jallavik.Cms.FormFieldDataItem[] CreateDataItems(List<FormFieldItem> fields)
        {
            // Null is returned both for null input and when no field has a value. Callers must
            // handle null, not an empty array.
            if (fields == null)
                return null;

            int dataCount = 0;

            for (int i = 0; i < fields.Count; i++)
            {
                if (fields[i].Value != null)
                    dataCount++;
            }

            if (dataCount == 0)
                return null;

            global::Jallavik.Cms.FormFieldDataItem[] dataItems = new global::Jallavik.Cms.FormFieldDataItem[dataCount];

            // i walks all fields while j counts only the fields with values, so the array is
            // filled densely in field order.
            for (int i = 0, j = 0; i < fields.Count; i++)
            {
                FormFieldItem fieldItem = fields[i];

                if (fieldItem.Value != null)
                {
                    dataItems[j] = new global::Jallavik.Cms.FormFieldDataItem();
                    dataItems[j].FieldName = fieldItem.FieldName;
                    dataItems[j].DataValue = fieldItem.Value;

                    j++;
                }
            }

            return dataItems;
        }

        /// <summary>
        /// Creates the form field list based on changes.
        /// </summary>
        /// <param name="fields"></param>
        /// <returns></returns>
        public static global::Jallavik.Cms.FormFieldList CreateFormFieldList(List<FormFieldItem> fields)
        {
            if (fields == null)
                return null;

            int datalistCount = 0;
            bool hasChanges = false;

            for (int i = 0; i < fields.Count; i++)
            {
                FormFieldItem fieldItem = fields[i];

                if (fieldItem.OriginalDatalist != null)
                {
                    datalistCount++;

                    List<FormFieldItemDatalistItem> items;

                    try
                    {
                        // If the original items cannot be converted, they count as an empty list,
                        // so any non-empty edited list counts as a change.
                        items = new List<FormFieldItemDatalistItem>(Array.ConvertAll<global::Jallavik.Cms.FormFieldDatalistItem, FormFieldItemDatalistItem>(fieldItem.OriginalDatalist.DatalistItems, FormFieldItemDatalistItem.Create));
                    }
                    catch
                    {
                        items = new List<FormFieldItemDatalistItem>();
                    }

                    if (items.Count == fieldItem.DatalistItems.Count)
                    {
                        for (int j = 0; j < items.Count; j++)
                        {
                            if (items[j].Equals(fieldItem.DatalistItems[j]) == false)
                            {
                                hasChanges = true;

                                break;
                            }
                        }
                    }
                    else
                    {
                        hasChanges = true;
                    }
                }
            }

            if (hasChanges == false)
                return null;

            global::Jallavik.Cms.FormFieldList fieldList = new global::Jallavik.Cms.FormFieldList();

            fieldList.Fields = new global::Jallavik.Cms.FormFieldDefinition[fields.Count];
            fieldList.Datalists = new global::Jallavik.Cms.FormFieldDatalist[datalistCount];

            // j advances only for fields that have a datalist, which keeps Datalists dense and
            // sized by datalistCount.
            for (int i = 0, j = 0; i < fields.Count; i++)
            {
                FormFieldItem fieldItem = fields[i];

                fieldList.Fields[i] = (global::Jallavik.Cms.FormFieldDefinition)new FormFieldItemConverter().ConvertTo(fieldItem, typeof(global::Jallavik.Cms.FormFieldDefinition));

                if (fieldItem.OriginalDatalist != null)
                {
                    // set temp name for serializing on the server
                    string datalistName = String.Format("{0}{1}", fieldItem.OriginalDatalist.Name, i);
                    fieldList.Datalists[j] = new global::Jallavik.Cms.FormFieldDatalist();

                    global::Jallavik.Cms.FormFieldDatalist datalist = fieldList.Datalists[j];

                    // set temp name for serializing on the server
                    fieldList.Fields[i].DatalistName = datalistName;
                    datalist.Name = datalistName;
                    datalist.Language = fieldItem.Language;
                    try
                    {
                        datalist.DatalistItems = Array.ConvertAll<FormFieldItemDatalistItem, global::Jallavik.Cms.FormFieldDatalistItem>(fieldItem.DatalistItems.ToArray(), FormFieldItemDatalistItem.ConvertTo);
                    }
                    catch
                    {
                        // A conversion failure sends an empty choice list rather than aborting the
                        // whole save.
                        datalist.DatalistItems = new global::Jallavik.Cms.FormFieldDatalistItem[0];
                    }

                    j++;
                }
            }

            return fieldList;
        }
    }

    /// <summary>
    /// Represents a collection of form fields.
    /// </summary>
    public class FormFieldCollection : ReadOnlyCollection<FormFieldItem>
    {
        /// <summary>
        /// Creates a <see cref="FormFieldCollection"/> containing the specified underlining list of fields <see cref="FormFieldItem"/>.
        /// </summary>
        /// <param name="list">Supplies a list to be wrapped by a <see cref="FormFieldCollection"/> instance.</param>
        public FormFieldCollection(List<FormFieldItem> list) : base(list) { }

        /// <summary>
        /// Gets the form field with the supplied name.
        /// </summary>
        /// <param name="FieldName">Supplies the name of the form field to retrieve.</param>
        /// <returns>Returns a form field item that matches the field name, otherwise an exception is thrown.</returns>
        public virtual FormFieldItem this[string FieldName]
        {
            // The lookup ignores case and returns the first match. An unknown name throws rather
            // than returning null.
            get
            {
                if (FieldName == null)
                    throw new ArgumentNullException("FieldName");

                for (int i = 0; i < Count; i++)
                {
                    if (String.Compare(this[i].FieldName, FieldName, true) == 0)
                        return this[i];
                }

                throw new ArgumentOutOfRangeException("FieldName");
            }
        }
    }
}
