/*
 * Static helpers that move form field data between the stored FormFieldList shape and editable
 * FormFieldItem objects. CreateFieldsProperty wraps each stored definition in an item bound to its
 * named datalist. Callers then set item values, CreateDataItems collects the values that were set,
 * and CreateFormFieldList rebuilds a FormFieldList only when some item's datalist options differ
 * from those it was loaded with. Each helper logs its start at trace level.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.CompilerServices;
    using Jallavik.Cms;
    using Jallavik.Cms.Instrumentation;

    internal class FormFieldFactory
    {
        public FormFieldFactory()
        {
        }

        /// <summary>
        /// Builds one item per definition in stored order, passing the full datalist array so each
        /// item can find its own list by name; a null list yields an empty list, not null.
        /// </summary>
        internal static List<FormFieldItem> CreateFieldsProperty(FormFieldList fieldList)
        {
            Log.WriteMessage("Begin CreateFieldsProperty.", LogLevel.Trace);
            if (fieldList == null)
            {
                return new List<FormFieldItem>(0);
            }
            int length = fieldList.Fields.Length;
            List<FormFieldItem> list = new List<FormFieldItem>(length);
            for (int i = 0; i < length; i++)
            {
                FormFieldItem item = new FormFieldItem(fieldList.Fields[i], fieldList.Datalists);
                list.Add(item);
            }
            Log.WriteMessage("Finish CreateFieldsProperty.", LogLevel.Trace);
            return list;
        }

        /// <summary>
        /// Two passes: the first counts fields with a non-null value so the array can be sized
        /// exactly, the second fills it in field order. For values "a", null, "b" the result holds
        /// two entries, for the first and third fields. Returns null, not an empty array, when the
        /// list is null or no value is set.
        /// </summary>
        internal static FormFieldDataItem[] CreateDataItems(List<FormFieldItem> fields)
        {
            Log.WriteMessage("Begin CreateDataItems.", LogLevel.Trace);
            if (fields == null)
            {
                Log.WriteMessage("CreateDataItems fields null.", LogLevel.Trace);
                return null;
            }
            int filledCount = 0;
            for (int i = 0; i < fields.Count; i++)
            {
                if (fields[i].Value != null)
                {
                    filledCount++;
                }
            }
            if (filledCount == 0)
            {
                Log.WriteMessage("CreateDataItems field values null.", LogLevel.Trace);
                return null;
            }
            FormFieldDataItem[] itemArray = new FormFieldDataItem[filledCount];
            int index = 0;
            for (int j = 0; j < fields.Count; j++)
            {
                FormFieldItem item = fields[j];
                if (item.Value != null)
                {
                    itemArray[index] = new FormFieldDataItem();
                    itemArray[index].FieldName = item.FieldName;
                    itemArray[index].DataValue = item.Value;
                    index++;
                }
            }
            Log.WriteMessage("Finish CreateDataItems.", LogLevel.Trace);
            return itemArray;
        }

        internal static FormFieldList CreateFormFieldList(List<FormFieldItem> fields)
        {
            Log.WriteMessage("Begin CreateFormFieldList.", LogLevel.Trace);
            if (fields == null)
            {
                return null;
            }
            // length counts the fields that own a datalist and later sizes the Datalists array;
            // changed records whether any of those lists was edited.
            int length = 0;
            bool changed = false;
            for (int i = 0; i < fields.Count; i++)
            {
                FormFieldItem item = fields[i];
                if (item.OriginalDatalist != null)
                {
                    length++;
                    List<FormFieldItemDatalistItem> storedItems;
                    // Rebuilds the options the field was loaded with, falling back to an empty
                    // list if conversion throws, so the field then counts as changed unless its
                    // current option list is also empty.
                    try
                    {
                        storedItems = new List<FormFieldItemDatalistItem>(Array.ConvertAll<FormFieldDatalistItem, FormFieldItemDatalistItem>(item.OriginalDatalist.DatalistItems, new Converter<FormFieldDatalistItem, FormFieldItemDatalistItem>(FormFieldItemDatalistItem.Create)));
                    }
                    catch
                    {
                        storedItems = new List<FormFieldItemDatalistItem>();
                    }
                    // Lists differ when their lengths differ or when any pair at the same position
                    // differs in display or data value, so reordering options counts as a change.
                    if (storedItems.Count == item.DatalistItems.Count)
                    {
                        for (int j = 0; j < storedItems.Count; j++)
                        {
                            if (!storedItems[j].Equals(item.DatalistItems[j]))
                            {
                                changed = true;
                                break;
                            }
                        }
                    }
                    else
                    {
                        changed = true;
                    }
                }
            }
            // With no datalist edited there is nothing to save and the caller gets null; changes
            // to field definitions alone never trigger a rebuild.
            if (!changed)
            {
                return null;
            }
            FormFieldList fieldList = new FormFieldList();
            fieldList.Fields = new FormFieldDefinition[fields.Count];
            fieldList.Datalists = new FormFieldDatalist[length];
            int index = 0;
            for (int k = 0; k < fields.Count; k++)
            {
                FormFieldItem field = fields[k];
                fieldList.Fields[k] = (FormFieldDefinition)new FormFieldItemConverter().ConvertTo(field, typeof(FormFieldDefinition));
                if (field.OriginalDatalist != null)
                {
                    // Each datalist gets a new name made of the original name plus the field's
                    // position, so a list named "colors" on the fourth field becomes "colors3",
                    // and the definition is repointed to it, giving each field its own copy even
                    // when several fields loaded the same list.
                    string datalistName = string.Format("{0}{1}", field.OriginalDatalist.Name, k);
                    fieldList.Datalists[index] = new FormFieldDatalist();
                    FormFieldDatalist datalist = fieldList.Datalists[index];
                    fieldList.Fields[k].DatalistName = datalistName;
                    datalist.Name = datalistName;
                    datalist.Language = field.Language;
                    try
                    {
                        // A conversion failure is logged and leaves this one datalist empty
                        // instead of aborting the whole list.
                        datalist.DatalistItems = Array.ConvertAll<FormFieldItemDatalistItem, FormFieldDatalistItem>(field.DatalistItems.ToArray(), new Converter<FormFieldItemDatalistItem, FormFieldDatalistItem>(FormFieldItemDatalistItem.ConvertTo));
                    }
                    catch (Exception exception)
                    {
                        Log.WriteMessage(string.Format("CreateFormFieldListFailed: {0}.", exception.Message), LogLevel.Trace);
                        datalist.DatalistItems = new FormFieldDatalistItem[0];
                    }
                    index++;
                }
            }
            Log.WriteMessage("Finish CreateFormFieldList.", LogLevel.Trace);
            return fieldList;
        }
    }
}
