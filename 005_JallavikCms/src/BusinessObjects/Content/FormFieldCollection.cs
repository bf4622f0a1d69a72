/*
 * Read-only list of form field items that adds lookup by field name on top of positional access.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    internal class FormFieldCollection : ReadOnlyCollection<FormFieldItem>
    {
        public FormFieldCollection(List<FormFieldItem> list) : base(list)
        {
        }

        /// <summary>
        /// Scans in order and returns the first item whose FieldName matches ignoring case, so
        /// "Email" finds a field named "email"; a null name throws ArgumentNullException, and a
        /// name with no match throws ArgumentOutOfRangeException rather than returning null.
        /// </summary>
        public virtual FormFieldItem this[string FieldName]
        {
            get
            {
                if (FieldName == null)
                {
                    throw new ArgumentNullException("FieldName");
                }
                for (int i = 0; i < this.Count; i++)
                {
                    if (string.Compare(base[i].FieldName, FieldName, true) == 0)
                    {
                        return base[i];
                    }
                }
                throw new ArgumentOutOfRangeException("FieldName");
            }
        }
    }
}
