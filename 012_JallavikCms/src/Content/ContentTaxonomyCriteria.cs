namespace Jallavik.Cms.Content
{
    using System;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Runtime.Serialization;
    using System.Text;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Tests a content item's taxonomy: the item matches when a taxonomy it is in (or, for a
    /// recursive filter, a taxonomy above that) passes the test.
    /// </summary>
    [Serializable]
    public class ContentTaxonomyFilter : CriteriaFilter<ContentTaxonomyProperty>
    {
        /// <summary>Whether items in the taxonomy's descendants match too.</summary>
        public bool Recursive { get; set; }

        public override void GenerateSql(StringBuilder whereGroupBuilder, DbCommand command, string columnName)
        {
            string viewName = "cms_taxonomyitemlistview";
            if (this.Recursive)
            {
                viewName = "cms_taxonomyitemrecursivelistview";
                if (columnName == "taxonomy_id")
                {
                    columnName = "parent_taxonomy_id";
                }
                if (columnName == "taxonomy_path")
                {
                    columnName = "parent_taxonomy_path";
                }
            }
            whereGroupBuilder.AppendFormat("content_id IN (select taxonomy_item_id from {0} where \r\n", viewName);
            base.GenerateSql(whereGroupBuilder, command, columnName);
            whereGroupBuilder.Append(")");
        }

        /// <summary>Recursive is part of the key, as it changes the view the filter reads.</summary>
        public override string ToCacheKey()
        {
            return base.ToCacheKey() + " recursive:" + this.Recursive;
        }
    }

    [Serializable]
    public class ContentTaxonomyFilterGroup : CriteriaFilterGroup<ContentTaxonomyProperty>
    {
    }

    /// <summary>
    /// Selects content items by their properties (as <see cref="ContentCriteria"/>) and by the
    /// taxonomies they are in. Each taxonomy group is joined to the rest by
    /// <see cref="Criteria{T}.Condition"/>.
    /// </summary>
    [DataContract]
    [KnownType(typeof(ContentTaxonomyFilter))]
    [Serializable]
    public class ContentTaxonomyCriteria : ContentCriteria
    {
        private static readonly Dictionary<ContentTaxonomyProperty, string> TaxonomyColumnMap = new Dictionary<ContentTaxonomyProperty, string>
        {
            { ContentTaxonomyProperty.Id, "taxonomy_id" },
            { ContentTaxonomyProperty.Path, "taxonomy_path" }
        };

        public ContentTaxonomyCriteria()
        {
            this.TaxonomyGroupFilters = new List<ContentTaxonomyFilterGroup>();
        }

        [DataMember]
        public List<ContentTaxonomyFilterGroup> TaxonomyGroupFilters { get; set; }

        /// <summary>Items in the taxonomy <paramref name="taxonomyId"/> (and its descendants when <paramref name="recursive"/>).</summary>
        public ContentTaxonomyFilterGroup AddFilter(long taxonomyId, bool recursive = false)
        {
            return this.AddFilter(ContentTaxonomyProperty.Id, CriteriaFilterOperator.EqualTo, taxonomyId, recursive);
        }

        /// <summary>Items in a taxonomy whose <paramref name="taxonomyProperty"/> passes the test; one group per call.</summary>
        public ContentTaxonomyFilterGroup AddFilter(ContentTaxonomyProperty taxonomyProperty, CriteriaFilterOperator filterOperator, object value, bool recursive)
        {
            ContentTaxonomyFilter filter = new ContentTaxonomyFilter
            {
                Field = taxonomyProperty,
                Operator = filterOperator,
                Value = value,
                Recursive = recursive
            };
            ContentTaxonomyFilterGroup group = new ContentTaxonomyFilterGroup();
            group.Filters.Add(filter);
            this.TaxonomyGroupFilters.Add(group);
            return group;
        }

        public override void GenerateSql(DbCommand command, Dictionary<ContentProperty, string> columnMap, out string whereClause, out string orderByClause)
        {
            base.GenerateSql(command, columnMap, out whereClause, out orderByClause);
            whereClause = JoinGroups(whereClause, this.TaxonomyGroupFilters, TaxonomyColumnMap, command, this.Condition, "({0})");
        }

        /// <summary>
        /// Joins <paramref name="whereClause"/> and the test of each group (written into
        /// <paramref name="format"/>) by <paramref name="condition"/>; the groups put their values on
        /// <paramref name="command"/>.
        /// </summary>
        internal static string JoinGroups<P, G>(string whereClause, List<G> groups, Dictionary<P, string> columnMap, DbCommand command, LogicalOperation condition, string format)
            where G : CriteriaFilterGroup<P>
        {
            string joiner = condition == LogicalOperation.Or ? " OR " : " AND ";
            StringBuilder groupsWhere = new StringBuilder();
            foreach (G group in groups)
            {
                string groupSql = group.GenerateSql(command, columnMap);
                if (groupSql.Length > 0)
                {
                    if (groupsWhere.Length > 0)
                    {
                        groupsWhere.Append(joiner);
                    }
                    groupsWhere.AppendFormat(format, groupSql);
                }
            }
            if (groupsWhere.Length == 0)
            {
                return whereClause;
            }
            return whereClause.Length > 0 ? "(" + whereClause + ")" + joiner + groupsWhere : groupsWhere.ToString();
        }

        public override string ToCacheKey()
        {
            List<CriteriaFilterGroup<ContentTaxonomyProperty>> groups = this.TaxonomyGroupFilters.ConvertAll(g => (CriteriaFilterGroup<ContentTaxonomyProperty>)g);
            return this.GetFilterGroupCacheKey(groups) + ":" + base.ToCacheKey();
        }
    }

    /// <summary>A metadata test: the metadata type (by id or name) and a test on its value.</summary>
    [Serializable]
    public class ContentMetadataFilterGroup : CriteriaFilterGroup<ContentMetadataProperty>
    {
        internal static ContentMetadataFilterGroup Create(ContentMetadataProperty typeField, object type, CriteriaFilterOperator filterOperator, object value)
        {
            ContentMetadataFilterGroup group = new ContentMetadataFilterGroup();
            group.Filters.Add(new ContentMetadataFilter { Field = typeField, Operator = CriteriaFilterOperator.EqualTo, Value = type });
            group.Filters.Add(new ContentMetadataFilter { Field = ContentMetadataProperty.Value, Operator = filterOperator, Value = value });
            return group;
        }
    }

    /// <summary>
    /// Selects content items by their properties (as <see cref="ContentCriteria"/>) and by their
    /// metadata: an item matches a metadata group when one of its metadata rows has the type and
    /// passes the value test. Each group is joined to the rest by <see cref="Criteria{T}.Condition"/>.
    /// </summary>
    [DataContract]
    [KnownType(typeof(ContentMetadataFilter))]
    [KnownType(typeof(ContentMetadataFilterGroup))]
    [Serializable]
    public class ContentMetadataCriteria : ContentCriteria
    {
        private static readonly Dictionary<ContentMetadataProperty, string> MetadataColumnMap = new Dictionary<ContentMetadataProperty, string>
        {
            { ContentMetadataProperty.Id, "meta_type_id" },
            { ContentMetadataProperty.Name, "meta_name" },
            { ContentMetadataProperty.Value, "meta_value" }
        };

        public ContentMetadataCriteria()
        {
            this.MetadataFilterGroups = new List<ContentMetadataFilterGroup>();
        }

        [DataMember]
        public List<ContentMetadataFilterGroup> MetadataFilterGroups { get; set; }

        /// <summary>Items whose metadata named <paramref name="metadataName"/> passes the value test.</summary>
        public ContentMetadataFilterGroup AddFilter(string metadataName, CriteriaFilterOperator filterOperator, object value)
        {
            ContentMetadataFilterGroup group = ContentMetadataFilterGroup.Create(ContentMetadataProperty.Name, metadataName, filterOperator, value);
            this.MetadataFilterGroups.Add(group);
            return group;
        }

        /// <summary>Items whose metadata of type <paramref name="metadataTypeId"/> passes the value test.</summary>
        public ContentMetadataFilterGroup AddFilter(long metadataTypeId, CriteriaFilterOperator filterOperator, object value)
        {
            ContentMetadataFilterGroup group = ContentMetadataFilterGroup.Create(ContentMetadataProperty.Id, metadataTypeId, filterOperator, value);
            this.MetadataFilterGroups.Add(group);
            return group;
        }

        public override void GenerateSql(DbCommand command, Dictionary<ContentProperty, string> columnMap, out string whereClause, out string orderByClause)
        {
            base.GenerateSql(command, columnMap, out whereClause, out orderByClause);
            whereClause = ContentTaxonomyCriteria.JoinGroups(whereClause, this.MetadataFilterGroups, MetadataColumnMap, command, this.Condition,
                "content_id IN (select content_id from cms_contentmetadatalistview where {0})");
        }

        public override string ToCacheKey()
        {
            List<CriteriaFilterGroup<ContentMetadataProperty>> groups = this.MetadataFilterGroups.ConvertAll(g => (CriteriaFilterGroup<ContentMetadataProperty>)g);
            return this.GetFilterGroupCacheKey(groups) + ":" + base.ToCacheKey();
        }
    }

    /// <summary>Marks the criteria that select content revisions.</summary>
    public interface IContentRevisionCriteria
    {
    }
}

namespace Jallavik.Cms.StorableActions
{
    /// <summary>Something that gives a stored action the values of its tokens when it runs.</summary>
    public interface IStorableActionTokenSource
    {
    }
}
