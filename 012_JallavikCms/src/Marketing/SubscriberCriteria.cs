using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.Cms.Marketing
{
    /// <summary>
    /// Represents values used to select subscribers from the data source.
    /// </summary>
    /// <remarks>
    /// <para>
    /// The <see cref="SubscriberProperty"/> property specifies the level of information returned for each <see cref="SubscriberData"/>.
    /// </para>
    /// </remarks>
    [Serializable, DataContract]
    public class SubscriberCriteria : Criteria<SubscriberProperty>
    {
        #region Constructors

        /// <summary>
        /// Serializes this <see cref="SubscriberCriteria"/> to an XML formatted string.
        /// </summary>
        /// <returns>An XML formatted string that contains all of the information from the SubscriberCriteria.</returns>
        public string Serialize()
        {
            // The serializer is built from the runtime type, so a derived criteria class is
            // written with its own members.
            XmlSerializer xs = new XmlSerializer(this.GetType());

            string xml = String.Empty;
            try
            {
                using (StringWriter sw = new StringWriter())
                {
                    xs.Serialize(sw, this);
                    xml = sw.ToString();
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // Any serialization failure is logged and reported as null rather than thrown, so
                // callers must check for null.
                return null;
            }

            return xml;
        }

        /// <summary>
        /// Deserializes the data from an XML formatted string.
        /// </summary>
        /// <param name="xml">The raw XML that contains the entire criteria.</param>
        /// <returns>A SubscriberCriteria containing all of the information from the XML.</returns>
        public static SubscriberCriteria Deserialize(string xml)
        {
            XmlSerializer xs = new XmlSerializer(typeof(SubscriberCriteria));

            SubscriberCriteria obj = null;

            try
            {
                using (StringReader sr = new StringReader(xml))
                {
                    // A null xml makes the StringReader constructor throw, which the catch below
                    // turns into a logged null result.
                    obj = (SubscriberCriteria)xs.Deserialize(sr);                     
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // Malformed XML or a different root type also yields null instead of an exception.
                return null;
            }
            return obj;
        }

        /// <summary>
        /// Initializes a new instance of the SubscriberCriteria class.
        /// </summary>
        public SubscriberCriteria() : this(SubscriberProperty.Id, EkEnumeration.OrderByDirection.Ascending)
        {
        }

        /// <summary>
        /// The list is created once and FieldGroups has no setter, so callers add to it but never
        /// replace it.
        /// </summary>
        private List<CriteriaFilterGroup<SubscriberCustomFieldProperty>> _fieldGroups = new List<CriteriaFilterGroup<SubscriberCustomFieldProperty>>();

        /// <summary>
        /// Initializes a new instance of the SubscriberCriteria class.
        /// </summary>
        /// <param name="orderByField">Specifies the subscriber property to use in sorting the returned subscribers.</param>
        /// <param name="orderByDirection">Specifies the direction to sort the returned subscribers in.</param>
        public SubscriberCriteria(SubscriberProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }

        /// <summary>
        /// Gets the collection of group filters for custom fields.
        /// </summary>
        public List<CriteriaFilterGroup<SubscriberCustomFieldProperty>> FieldGroups
        {
            get { return _fieldGroups; }
        }
        #endregion

        #region Properties

        #endregion

        #region Public Methods

        /// <summary>
        /// Creates a group filter for custom fields.
        /// </summary>
        /// <param name="FieldName">The name of the field to filter.</param>
        /// <param name="filterOperator">The comparision operator to use in filtering the custom field.</param>
        /// <param name="value">The value of the custom field to filter on.</param>
        /// <returns>The criteria filter group.</returns>
        public CriteriaFilterGroup<SubscriberCustomFieldProperty> AddFieldFilter(string FieldName, CriteriaFilterOperator filterOperator, object value)
        {
            // Each group pairs a name match with a value test, so the value condition applies only
            // to that one custom field.
            CriteriaFilterGroup<SubscriberCustomFieldProperty> filterGroup = new CriteriaFilterGroup<SubscriberCustomFieldProperty>();
            filterGroup.AddFilter(SubscriberCustomFieldProperty.CustomFieldName, CriteriaFilterOperator.EqualTo, FieldName);
            filterGroup.AddFilter(SubscriberCustomFieldProperty.Value, filterOperator, value);
            this.FieldGroups.Add(filterGroup);

            return filterGroup;
        }

        /// <summary>
        /// Creates a group filter for custom fields.
        /// </summary>
        /// <param name="FieldId">The ID of the field to filter.</param>
        /// <param name="filterOperator">The comparision operator to use in filtering the custom field.</param>
        /// <param name="value">The value of the custom field to filter on.</param>
        /// <returns>The criteria filter group.</returns>
        public CriteriaFilterGroup<SubscriberCustomFieldProperty> AddFieldFilter(long FieldId, CriteriaFilterOperator filterOperator, object value)
        {
            // Same pairing as the name overload, but the field is matched by its numeric ID.
            CriteriaFilterGroup<SubscriberCustomFieldProperty> filterGroup = new CriteriaFilterGroup<SubscriberCustomFieldProperty>();
            filterGroup.AddFilter(SubscriberCustomFieldProperty.CustomFieldId, CriteriaFilterOperator.EqualTo, FieldId);
            filterGroup.AddFilter(SubscriberCustomFieldProperty.Value, filterOperator, value);
            this.FieldGroups.Add(filterGroup);

            return filterGroup;
        }
        /// <summary>
        /// Finds the criteria filter for a specific field value.
        /// </summary>
        /// <param name="FieldName">The name of the custom field to find.</param>
        /// <returns>The criteria filter for the specified field value.</returns>
        public CriteriaFilter<SubscriberCustomFieldProperty> FindFieldValueFilter(string FieldName)
        {
            CriteriaFilter<SubscriberCustomFieldProperty> theFilter = null;
            foreach (CriteriaFilterGroup<SubscriberCustomFieldProperty> fg in this.FieldGroups)
            {
                CriteriaFilter<SubscriberCustomFieldProperty> filter = fg.FindFieldFilter(SubscriberCustomFieldProperty.CustomFieldName);
                // Only the first group whose name filter matches is used; later groups for the
                // same field are ignored. A filter with a null Value makes ToString throw here.
                if (filter != null && filter.Value.ToString() == FieldName)
                {
                    // Returns the value filter of that group, or null if the group has none; the
                    // name filter itself is never returned.
                    theFilter = fg.FindFieldFilter(SubscriberCustomFieldProperty.Value);
                    break;
                }
            }
            return theFilter;
        }

        /// <summary>
        /// Finds the criteria filter for a specific field value.
        /// </summary>
        /// <param name="FieldId">The ID of the custom field to find.</param>
        /// <returns>The criteria filter for the specified field value.</returns>
        public CriteriaFilter<SubscriberCustomFieldProperty> FindFieldValueFilter(long FieldId)
        {
            CriteriaFilter<SubscriberCustomFieldProperty> theFilter = null;
            foreach (CriteriaFilterGroup<SubscriberCustomFieldProperty> fg in this.FieldGroups)
            {
                CriteriaFilter<SubscriberCustomFieldProperty> filter = fg.FindFieldFilter(SubscriberCustomFieldProperty.CustomFieldId);
                long propId = 0;
                // The ID is compared after a round trip through text, so a value stored as int,
                // long or numeric string all match, e.g. "42" equals 42.
                if (filter != null && long.TryParse(filter.Value.ToString(), out propId) && propId == FieldId)
                {
                    theFilter = fg.FindFieldFilter(SubscriberCustomFieldProperty.Value);
                    break;
                }
            }
            return theFilter;
        }
        #endregion
    }
}
