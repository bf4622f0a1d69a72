/*
 * Adds collection filters to content criteria: ContentCollectionCriteria keeps the base content
 * filters plus a list of filter groups over collection fields. GenerateSql lets the base build its
 * WHERE and ORDER BY text first. It then wraps each non-empty collection group in parentheses,
 * joins the groups and appends them to the base clause. GenerateAdditionalCommandParameters has
 * the same groups add their parameters to the command. Both paths turn collection fields into
 * column names through the same lazily built map, and ToCacheKey puts the collection groups' key
 * in front of the base key.
 */
namespace Jallavik.Cms.Content
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data.Common;
    using System.Runtime.Serialization;
    using System.Text;
    using Jallavik.Cms.Common;

    [Serializable]
    public class ContentCollectionFilter : CriteriaFilter<ContentCollectionProperty>
    {
        /// <summary>
        /// Adds nothing to the base filter's SQL; it passes the builder, command and column name
        /// straight through.
        /// </summary>
        public override void GenerateSql(StringBuilder whereGroupBuilder, DbCommand command, string columnName)
        {
            base.GenerateSql(whereGroupBuilder, command, columnName);
        }
    }

    /// <summary>
    /// Declares no members, but it fixes the group's field type to ContentCollectionProperty, which
    /// types the criteria's list and the AddFilter results.
    /// </summary>
    [Serializable]
    public class ContentCollectionFilterGroup : CriteriaFilterGroup<ContentCollectionProperty>
    {
    }

    /// <summary>
    /// Used for filtering content items by the collections they belong to, using criteria of the filter types specified.
    /// </summary>
    [DataContract]
    [KnownType(typeof(ContentCollectionFilter))]
    [Serializable]
    public class ContentCollectionCriteria : ContentCriteria
    {
        /// <summary>
        /// Stays null until CollectionColumnMap is first read, and from then on holds the filled
        /// map for the life of the instance.
        /// </summary>
        private Dictionary<ContentCollectionProperty, string> _collectionColumnMap = null;

        public ContentCollectionCriteria()
        {
            this.CollectionGroupFilters = new List<ContentCollectionFilterGroup>();
            // Only the parameterless constructor sets descending order; the other constructor
            // keeps whatever direction is passed to it.
            this.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
        }

        public ContentCollectionCriteria(ContentProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
            this.CollectionGroupFilters = new List<ContentCollectionFilterGroup>();
        }

        /// <summary>
        /// Both constructors start this as an empty list. If it is set to null, GenerateSql,
        /// GenerateAdditionalCommandParameters and ToCacheKey throw when they walk it.
        /// </summary>
        [DataMember]
        public List<ContentCollectionFilterGroup> CollectionGroupFilters { get; set; }

        [DataMember]
        public bool OrderByCollectionOrder { get; set; }

        /// <summary>
        /// Maps twelve collection fields to column names. Each group receives this map when it
        /// writes SQL and parameters, so a field that filters use needs an entry here.
        /// </summary>
        private Dictionary<ContentCollectionProperty, string> CollectionColumnMap
        {
            get
            {
                if (_collectionColumnMap == null)
                {
                    _collectionColumnMap = new Dictionary<ContentCollectionProperty, string>();
                    _collectionColumnMap.Add(ContentCollectionProperty.Id, "nav_id");
                    _collectionColumnMap.Add(ContentCollectionProperty.Title, "nav_name");
                    _collectionColumnMap.Add(ContentCollectionProperty.IsPublished, "published_col");
                    _collectionColumnMap.Add(ContentCollectionProperty.Template, "nav_template");
                    _collectionColumnMap.Add(ContentCollectionProperty.Description, "nav_description");
                    _collectionColumnMap.Add(ContentCollectionProperty.FolderId, "folder_id_col");
                    _collectionColumnMap.Add(ContentCollectionProperty.UserId, "user_id_col");
                    _collectionColumnMap.Add(ContentCollectionProperty.DateCreated, "date_created_col");
                    _collectionColumnMap.Add(ContentCollectionProperty.LastEditDate, "last_edit_date_col");
                    _collectionColumnMap.Add(ContentCollectionProperty.Status, "status");
                    _collectionColumnMap.Add(ContentCollectionProperty.IsApprovalRequired, "approval_method");
                    _collectionColumnMap.Add(ContentCollectionProperty.HasBeenPublished, "has_been_published");
                }

                return _collectionColumnMap;
            }
        }

        /// <summary>
        /// Each call wraps one filter in a new group and appends that group. Two calls therefore
        /// give two groups that GenerateSql joins by Condition, not one group with two filters.
        /// </summary>
        public ContentCollectionFilterGroup AddFilter(ContentCollectionProperty field, CriteriaFilterOperator @operator, object value)
        {
            ContentCollectionFilter filter = new ContentCollectionFilter
            {
                Field = field,
                Operator = @operator,
                Value = value
            };
            ContentCollectionFilterGroup group = new ContentCollectionFilterGroup();
            group.Filters.Add(filter);
            this.CollectionGroupFilters.Add(group);
            return group;
        }

        /// <summary>
        /// Shorthand for an equal-to test of the collection Title against the given name.
        /// </summary>
        public ContentCollectionFilterGroup AddFilter(string collectionName)
        {
            ContentCollectionFilter filter = new ContentCollectionFilter
            {
                Field = ContentCollectionProperty.Title,
                Operator = CriteriaFilterOperator.EqualTo,
                Value = collectionName
            };
            ContentCollectionFilterGroup group = new ContentCollectionFilterGroup();
            group.Filters.Add(filter);
            this.CollectionGroupFilters.Add(group);
            return group;
        }

        /// <summary>
        /// Shorthand for an equal-to test of the collection Id against the given id.
        /// </summary>
        public ContentCollectionFilterGroup AddFilter(long collectionId)
        {
            ContentCollectionFilter filter = new ContentCollectionFilter
            {
                Field = ContentCollectionProperty.Id,
                Operator = CriteriaFilterOperator.EqualTo,
                Value = collectionId
            };
            ContentCollectionFilterGroup group = new ContentCollectionFilterGroup();
            group.Filters.Add(filter);
            this.CollectionGroupFilters.Add(group);
            return group;
        }

        /// <summary>
        /// Every collection group adds its parameters to the command, resolving its fields through
        /// the collection column map.
        /// </summary>
        protected override void GenerateAdditionalCommandParameters(DbCommand command)
        {
            foreach (ContentCollectionFilterGroup filterGroup in this.CollectionGroupFilters)
            {
                filterGroup.GenerateCommandParameters(command, CollectionColumnMap);
            }
        }

        public override void GenerateSql(DbCommand command, Dictionary<ContentProperty, string> columnMap, out string whereClause, out string orderByClause)
        {
            // The base fills both out parameters first. Only whereClause is extended below, so the
            // ordering comes from the base alone.
            base.GenerateSql(command, columnMap, out whereClause, out orderByClause);
            StringBuilder collectionWhereClause = new StringBuilder();
            // Example with two filled groups and Condition Or: the first adds "(" + its SQL + ")"
            // and a line break, and the second adds "OR (" + its SQL + ")". The text therefore
            // reads (g1), then OR (g2) on the next line.
            foreach (ContentCollectionFilterGroup filterGroup in this.CollectionGroupFilters)
            {
                // A group with no filters gets no parentheses and no joiner, but its GenerateSql
                // result is still appended below.
                if (filterGroup.Filters.Count > 0)
                {
                    if (collectionWhereClause.Length > 0)
                    {
                        // Only Or gives OR here; And and any other value give AND. The joiner
                        // needs no leading space because each earlier group ends with a line
                        // break.
                        switch (this.Condition)
                        {
                            case LogicalOperation.Or:
                                collectionWhereClause.Append("OR (");
                                break;
                            case LogicalOperation.And:
                            default:
                                collectionWhereClause.Append("AND (");
                                break;
                        }
                    }
                    else
                    {
                        collectionWhereClause.Append("(");
                    }
                }

                collectionWhereClause.Append(filterGroup.GenerateSql(command, CollectionColumnMap));

                if (filterGroup.Filters.Count > 0)
                {
                    collectionWhereClause.AppendLine(")");
                }
            }

            // Here only And gives " AND "; every other value gives " OR ". This step runs only when
            // both the base clause and the collection clause are not empty.
            if (whereClause.Length > 0 && collectionWhereClause.Length > 0)
            {
                if (this.Condition == LogicalOperation.And)
                {
                    whereClause += " AND ";
                }
                else
                {
                    whereClause += " OR ";
                }
            }

            // If the base clause was empty, whereClause becomes just the collection text. If the
            // collection text is empty, whereClause stays as the base produced it.
            whereClause += collectionWhereClause.ToString();
        }

        /// <summary>
        /// Builds, on each call, a new dictionary holding the same twelve pairs as
        /// CollectionColumnMap.
        /// </summary>
        private Dictionary<ContentCollectionProperty, string> GetColumnMap()
        {
            Dictionary<ContentCollectionProperty, string> columnMap = new Dictionary<ContentCollectionProperty, string>
                                                                  {
                                                                      { ContentCollectionProperty.Id, "nav_id" },
                                                                      { ContentCollectionProperty.Title, "nav_name" },
                                                                      { ContentCollectionProperty.IsPublished, "published_col" },
                                                                      { ContentCollectionProperty.Template, "nav_template" },
                                                                      { ContentCollectionProperty.Description, "nav_description" },
                                                                      { ContentCollectionProperty.FolderId, "folder_id_col" },
                                                                      { ContentCollectionProperty.UserId, "user_id_col" },
                                                                      { ContentCollectionProperty.DateCreated, "date_created_col" },
                                                                      { ContentCollectionProperty.LastEditDate, "last_edit_date_col" },
                                                                      { ContentCollectionProperty.Status, "status" },
                                                                      { ContentCollectionProperty.IsApprovalRequired, "approval_method" },
                                                                      { ContentCollectionProperty.HasBeenPublished, "has_been_published" }
                                                                  };

            return columnMap;
        }

        public override string ToCacheKey()
        {
            // ConvertAll is needed because a List of the derived group type cannot be passed where
            // a List of the base group type is expected.
            var filters = this.CollectionGroupFilters.ConvertAll(f => (CriteriaFilterGroup<ContentCollectionProperty>)f);
            // The collection groups' key comes first, then a colon, then the ContentCriteria key,
            // which ends with the returnMetadata and folderRecursive values.
            return this.GetFilterGroupCacheKey(filters) + ":" + base.ToCacheKey();
        }
    }
}
