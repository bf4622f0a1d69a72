/*
 * Builds query criteria for catalog entry attributes, ordered by EntryId ascending unless another
 * order is given. Each AddAttributeFilter call appends a new filter group that pairs an equality
 * test on the attribute name or id with a test on the attribute value using the caller's operator.
 * The FindAttributeValueFilter overloads walk FilterGroups to find the first group whose name or
 * id filter matches. They return that group's value filter, or null when no group matches.
 */
using System;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    [Serializable]
    [DataContractAttribute]
    public class EntryAttributeCriteria : Criteria<EntryAttributeCriteriaProperty>
    {
        public EntryAttributeCriteria()
            : this(EntryAttributeCriteriaProperty.EntryId, EkEnumeration.OrderByDirection.Ascending)
        { }

        public EntryAttributeCriteria(EntryAttributeCriteriaProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }

        private CriteriaFilterGroup<EntryAttributeCriteriaProperty> _entryFilterGroup = null;

        /// <summary>
        /// Passes straight through to the base AddFilter and creates no attribute group.
        /// </summary>
        public override CriteriaFilter<EntryAttributeCriteriaProperty> AddFilter(EntryAttributeCriteriaProperty field, CriteriaFilterOperator filterOperator, object value)
        {
            return base.AddFilter(field, filterOperator, value); 
        }

        public CriteriaFilterGroup<EntryAttributeCriteriaProperty> AddAttributeFilter(string attributeName, CriteriaFilterOperator filterOperator, object value)
        {
            // The group is returned so the caller can add more filters to the same attribute test;
            // a second call with the same name adds a second group instead of merging with the
            // first.
            CriteriaFilterGroup<EntryAttributeCriteriaProperty> searchGroup = new CriteriaFilterGroup<EntryAttributeCriteriaProperty>();
            searchGroup.AddFilter(EntryAttributeCriteriaProperty.AttributeName, CriteriaFilterOperator.EqualTo, attributeName);
            searchGroup.AddFilter(EntryAttributeCriteriaProperty.AttributeValue, filterOperator, value);
            this.FilterGroups.Add(searchGroup);
            return searchGroup;
        }

        public CriteriaFilterGroup<EntryAttributeCriteriaProperty> AddAttributeFilter(long attributeId, CriteriaFilterOperator filterOperator, object value)
        {
            CriteriaFilterGroup<EntryAttributeCriteriaProperty> searchGroup = new CriteriaFilterGroup<EntryAttributeCriteriaProperty>();
            searchGroup.AddFilter(EntryAttributeCriteriaProperty.AttributeId, CriteriaFilterOperator.EqualTo, attributeId);
            searchGroup.AddFilter(EntryAttributeCriteriaProperty.AttributeValue, filterOperator, value);
            this.FilterGroups.Add(searchGroup);
            return searchGroup;
        }


        public CriteriaFilter<EntryAttributeCriteriaProperty> FindAttributeValueFilter(string attributeName)
        {
            CriteriaFilter<EntryAttributeCriteriaProperty> filter = null;
            foreach (CriteriaFilterGroup<EntryAttributeCriteriaProperty> group in this.FilterGroups)
            {
                CriteriaFilter<EntryAttributeCriteriaProperty> nameFilter = group.FindFieldFilter(EntryAttributeCriteriaProperty.AttributeName);
                // Compares the stored value's text with ==, so the match is exact and
                // case-sensitive; the loop stops at the first matching group.
                if (null != nameFilter && nameFilter.Value.ToString() == attributeName)
                {
                    filter = group.FindFieldFilter(EntryAttributeCriteriaProperty.AttributeValue);
                    break;
                }
            }
            return filter;
        }

        public CriteriaFilter<EntryAttributeCriteriaProperty> FindAttributeValueFilter(long attributeId)
        {
            CriteriaFilter<EntryAttributeCriteriaProperty> filter = null;
            foreach (CriteriaFilterGroup<EntryAttributeCriteriaProperty> group in this.FilterGroups)
            {
                CriteriaFilter<EntryAttributeCriteriaProperty> nameFilter = group.FindFieldFilter(EntryAttributeCriteriaProperty.AttributeId);
                // Ids are parsed back from the stored value's text, so a stored 42, as a long or a
                // string, matches attributeId 42; a non-numeric value is skipped instead of
                // throwing.
                long attributeIdVal = 0;
                if (null != nameFilter && long.TryParse(nameFilter.Value.ToString(), out attributeIdVal) && attributeIdVal == attributeId)
                {
                    filter = group.FindFieldFilter(EntryAttributeCriteriaProperty.AttributeValue);
                    break;
                }
            }
            return filter;
        }
    }
}
