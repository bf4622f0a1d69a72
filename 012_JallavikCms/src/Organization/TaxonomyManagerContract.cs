/*
 * Declares the WCF service contract for taxonomy trees and the enums that name taxonomy and
 * taxonomy-item properties. Overloaded methods each carry their own Name, since WCF can't expose
 * two operations under one name. In both enums, alias members reuse a core member's value, and the
 * extra members after them restart numbering from an explicit anchor one past the last core
 * member.
 */
namespace Jallavik.Cms.Organization
{
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using EkEnumeration = Jallavik.Cms.Common.EkEnumeration;

    /// <summary>
    /// The known types let the data contract serializer accept these types where the declared type
    /// doesn't name them, and SessionMode.Allowed lets the binding run with or without a session.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaxonomyData))]
    [ServiceKnownType(typeof(TaxonomyCriteria))]
    [ServiceKnownType(typeof(TaxonomyCustomPropertyCriteria))]
    [ServiceKnownType(typeof(TaxonomyCustomProperty))]
    [ServiceKnownType(typeof(PagingInfo))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    [ServiceKnownType(typeof(EkEnumeration.TaxonomyType))]
    [ServiceKnownType(typeof(EkEnumeration.CustomPropertyItemDataType))]
    [ServiceKnownType(typeof(EkEnumeration.CustomPropertyStyleType))]
    [ServiceKnownType(typeof(EkEnumeration.TaxonomyItemsSortOrder))]
    public interface ITaxonomyManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        TaxonomyData Add(TaxonomyData taxonomyData);

        [OperationContract(Action = "Update")]
        TaxonomyData Update(TaxonomyData taxonomyData);

        [OperationContract(Action = "Delete")]
        void Delete(long contentId);

        [OperationContract(Action = "GetItem")]
        TaxonomyData GetItem(long id);

        [OperationContract(Action = "GetItemByPath", Name = "GetItemByPath")]
        TaxonomyData GetItem(string path);

        /// <summary>
        /// The C# compiler fills in these defaults at a direct call site, so omitting them asks for
        /// depth 1, no items, no paging, Category type and Ordinal order.
        /// </summary>
        [OperationContract(Action = "GetTree")]
        TaxonomyData GetTree(long taxonomyId,
            int depth = 1,
            bool includeItems = false,
            PagingInfo pagingInfo = null,
            EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.Category,
            EkEnumeration.TaxonomyItemsSortOrder sortOrder = EkEnumeration.TaxonomyItemsSortOrder.Ordinal);

        [OperationContract(Action = "GetTreeByPath2", Name = "GetItemByPath2")]
        TaxonomyData GetTree(string taxonomyPath,
            int depth = 1,
            bool includeItems = false,
            PagingInfo pagingInfo = null,
            EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.Category,
            EkEnumeration.TaxonomyItemsSortOrder sortOrder = EkEnumeration.TaxonomyItemsSortOrder.Ordinal);

        /// <summary>
        /// The ref variant below sends the criteria both ways, so any change the service makes to
        /// it reaches the caller; this plain version discards such changes.
        /// </summary>
        [OperationContract(Action = "GetList", Name = "GetListByCriteria")]
        List<TaxonomyData> GetList(TaxonomyCriteria criteria);
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<TaxonomyData> GetListRef(ref TaxonomyCriteria criteria);

        [OperationContract(Action = "GetListByCustomProperty", Name = "GetListByCustomPropertyCriteria")]
        List<TaxonomyData> GetList(TaxonomyCustomPropertyCriteria criteria);
        [OperationContract(Action = "GetListInternalGetListTaxCustRef", Name = "GetListInternalGetListTaxCustRef")]
        List<TaxonomyData> GetListTaxCustRef(ref TaxonomyCustomPropertyCriteria criteria);


        [OperationContract(Action = "GetTaxonomyConfigurationList")]
        List<EkEnumeration.TaxonomyConfiguration> GetTaxonomyConfigurationList(long taxonomyId);
        [OperationContract(Action = "UpdateTaxonomyConfigurations")]
        void UpdateTaxonomyConfigurations(long taxonomyId, List<EkEnumeration.TaxonomyConfiguration> configurationList);

        [OperationContract(Action = "ImportTaxonomy")]
        long ImportTaxonomy(string taxonomyXml, string title);

        /// <summary>
        /// Three Delete overloads share a method name, so this one and the array version need the
        /// distinct names DeleteById and DeleteByIds.
        /// </summary>
        [OperationContract(Action = "DeleteById", Name = "DeleteById")]
        void Delete(long contentId, int LanguageId);

        [OperationContract(Action = "Reorder the Taxonomy Category")]
        void Reorder(long taxonomyId, int position, bool forAllLanguages = false);

        [OperationContract(Action = "DeleteByIds", Name = "DeleteByIds")]
        void Delete(string[] ids, int LanguageId);

        [OperationContract(Action = "MoveTaxonomy", Name = "MoveTaxonomy")]
        void MoveTaxonomy(long sourceTaxonomyd, long destinationTaxonomyId);
    }

    /// <summary>
    /// Core members are numbered 0 to 11, for example Name = 4, and the Taxonomy-prefixed aliases
    /// reuse those values. Because names share a value, ToString may return either name.
    /// </summary>
    public enum TaxonomyProperty
    {
        Id,
        ParentId,
        Level,
        LanguageId,
        Name,
        Path,
        Type,
        TemplateId,
        DateCreated,
        ItemCount,
        HasChildren,
        TaxonomyDisplayOrder,
        /// <summary>
        /// The names the taxonomy DAL uses: the first ones name the members above, the others are columns of its views.
        /// </summary>
        BaseId = Id,
        TaxonomyParentId = ParentId,
        TaxonomyLevel = Level,
        TaxonomyLanguage = LanguageId,
        TaxonomyName = Name,
        TaxonomyPath = Path,
        TaxonomyType = Type,
        TaxonomyCreateDate = DateCreated,
        TaxonomyItemCount = ItemCount,
        /// <summary>
        /// Anchors the extra columns one past TaxonomyDisplayOrder, so RecursiveParentId = 12,
        /// TaxonomyIdPath = 13 and so on up to Visible = 20, and none of them collides with a core
        /// value.
        /// </summary>
        RecursiveParentId = TaxonomyDisplayOrder + 1,
        TaxonomyIdPath,
        TaxonomyDescription,
        TemplateInherited,
        TemplateInheritedFrom,
        FolderId,
        Image,
        CategoryUrl,
        Visible,
        /// <summary>
        /// Title reuses Name's value 4. A member appended after it without an initializer would
        /// take 5 and collide with Path.
        /// </summary>
        Title = Name
    }

    /// <summary>
    /// Core members run from TaxonomyId = 0 to TaxonomyItemDisplayOrder = 12, and ContentLanguage
    /// and the other aliases reuse them, for example ReferenceOrder = 12.
    /// </summary>
    public enum TaxonomyItemProperty
    {
        TaxonomyId,
        TaxonomyLanguageId,
        TaxonomyName,
        TaxonomyPath,
        TaxonomyType,
        LanguageId,
        ItemId,
        ItemType,
        AssignedByUserId,
        DateCreated,
        DateModified,
        Title,
        TaxonomyItemDisplayOrder,
        /// <summary>
        /// The names the taxonomy item DAL uses: the first ones name the members above; ParentId is the item's taxonomy apart from TaxonomyId, which the recursive list maps to the ancestor.
        /// </summary>
        ContentLanguage = LanguageId,
        AddedByUserId = AssignedByUserId,
        TaxonomyTitle = TaxonomyName,
        TaxonomyContentLanguage = TaxonomyLanguageId,
        ReferenceOrder = TaxonomyItemDisplayOrder,
        /// <summary>
        /// Restarts numbering at 13 after the aliases, which gives ContentType 14 and
        /// ContentSubtype 15.
        /// </summary>
        ParentId = TaxonomyItemDisplayOrder + 1,
        ContentType,
        ContentSubtype,
        /// <summary>
        /// Filters the asset manager sets on an item's content.
        /// </summary>
        ContentId = ContentSubtype + 1,
        Status,
        AssignmentLanguageId
    }
}
