using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Content.DataIO;
using Microsoft.VisualBasic;

namespace Jallavik.Cms.BusinessObjects.Content
{
    /// <summary>
    /// The in-process metadata type business object (IMetadataTypeManager) that
    /// ObjectFactory.GetMetadataTypeManager hands out: types are read through MetadataTypeDal
    /// (cms_MetadataListView) and added, updated and deleted through 011's EkContent, which checks
    /// the caller's rights and the type's name and title.
    /// </summary>
    public class MetadataTypeManager : CmsBusinessObject, IMetadataTypeManager
    {
        public MetadataTypeManager() { }

        public MetadataTypeManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        private MetadataTypeDal Dal { get { return new MetadataTypeDal(RequestInformation); } }

        /// <summary>Adds the type in its language (else the request's); the data gets the new id.</summary>
        public ContentMetaData Add(ContentMetaData metadataType)
        {
            Collection type = ToCollection(metadataType);
            // EkContent answers false when the type was added, and puts its id in the collection.
            if (!Content.AddMetadataType(ref type))
            {
                metadataType.Id = EkFunctions.ReadDbLong(type["MetaTypeID"]);
            }
            return metadataType;
        }

        public ContentMetaData Update(ContentMetaData metadataType)
        {
            Content.UpdateMetadataTypeByID(ToCollection(metadataType));
            return metadataType;
        }

        public void Delete(long metadataTypeId) { Content.DeleteMetadataType(metadataTypeId); }

        /// <summary>The type with the id in the request's content language (else the default one), or null.</summary>
        public ContentMetaData GetItem(long metadataTypeId)
        {
            var criteria = new MetadataTypeCriteria();
            criteria.AddFilter(MetadataTypeProperty.Id, CriteriaFilterOperator.EqualTo, metadataTypeId);
            criteria.AddFilter(MetadataTypeProperty.Language, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage > 0 ? RequestInformation.ContentLanguage : RequestInformation.DefaultContentLanguage);
            List<ContentMetaData> types = Dal.GetList(criteria);
            return types.Count > 0 ? types[0] : null;
        }

        public List<ContentMetaData> GetList(MetadataTypeCriteria criteria) { return Dal.GetList(criteria); }

        public List<ContentMetaData> GetListRef(ref MetadataTypeCriteria criteria) { return Dal.GetList(criteria); }

        /// <summary>The type under the keys EkContent reads.</summary>
        private static Collection ToCollection(ContentMetaData metadataType)
        {
            var type = new Collection();
            type.Add(metadataType.Id, "MetaTypeID");
            type.Add(metadataType.Name, "MetaTypeName");
            type.Add(metadataType.Title, "MetaNameTitle");
            type.Add(metadataType.TagType, "MetaTagType");
            type.Add(metadataType.DefaultValue, "MetaDefault");
            type.Add(metadataType.SelectableText, "MetaSelectableText");
            type.Add(metadataType.Required, "MetaRequired");
            type.Add(metadataType.IsEditable, "MetaEditable");
            type.Add(metadataType.Separator, "MetaSeparator");
            type.Add(metadataType.RemoveDuplicate, "MetaRemoveDuplicates");
            type.Add(metadataType.IsSelectableOnly, "SelectableOnly");
            type.Add(metadataType.AllowMultiple, "AllowMulti");
            type.Add(metadataType.CaseSensitive, "MetaCaseSensitive");
            type.Add(metadataType.IsSearchAllowed, "MetaAllowSearch");
            type.Add(metadataType.MetaDisplayEE, "MetaDisplayEE");
            type.Add(metadataType.Language, "MetaLanguage");
            type.Add(metadataType.MetaDataObjectType, "ObjectType");
            return type;
        }
    }
}
