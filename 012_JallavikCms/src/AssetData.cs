using System;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using WcfValidation = System.ServiceModel;

using System.Collections.Generic;

namespace Jallavik.Cms
{
    /// <summary>
    /// Class for AssetData
    /// </summary>    
    [Serializable]
    public class AssetUpdateData
    {
        #region members
       

        private long m_intContentId = 0;
        /// <summary>
        /// Asset ContentId
        /// </summary>
        public long ContentId
        {
            get
            {
                return m_intContentId;
            }
            set
            {
                m_intContentId = value;
            }
        }


        private string m_strAssetId = "";
        /// <summary>
        /// Asset Id used in external systems
        /// </summary>
        public string AssetId
        {
            get
            {
                return m_strAssetId;
            }          
            set
            {
                m_strAssetId = value;
            }
        }

        private long m_externaltypeid = 0;
        /// <summary>
        /// Asset External Type Id
        /// </summary>
        public long ExternalTypeId
        {
            get
            {
                return m_externaltypeid;
            }
            set
            {
                m_externaltypeid = value;
            }
        }

        private long m_folderId;
        /// <summary>
        /// Folder the asset belongs to
        /// </summary>
        public long FolderId
        {
            get
            {
                return m_folderId;
            }
            set
            {
                m_folderId = value;
            }
        }

        private string m_strTitle = string.Empty;
        /// <summary>
        /// Represents the title of the asset
        /// </summary>
        public string Title
        {
            get
            {
                return m_strTitle;
            }
            set
            {
                m_strTitle = value;
            }
        }

        private string m_strTeaser = string.Empty;
        /// <summary>
        /// Represents the teaser information of the asset
        /// </summary>
        public string Teaser
        {
            get
            {
                return m_strTeaser;
            }
            set
            {
                m_strTeaser = value;
            }
        }

        private string m_strFileName = "";

        /// <summary>
        /// File Name 
        /// </summary>
        public string FileName
        {
            get
            {
                return m_strFileName;
            }
            set
            {
                m_strFileName = value;
            }
        }

        private int m_intLanguageId = 0;
        /// <summary>
        /// Asset LanguageId
        /// </summary>
        public int LanguageId
        {
            get
            {
                return m_intLanguageId;
            }
            set
            {
                m_intLanguageId = value;
            }
        }

        private string m_strComment = "";
        /// <summary>
        /// Description of Asset Update
        /// </summary>
        public string Comment
        {
            get
            {
                return m_strComment;
            }
            set
            {
                m_strComment = value;
            }
        }

        private string m_strGoLive = "";
        /// <summary>
        /// Asset Go Live Data
        /// </summary>
        public string GoLive
        {
            get
            {
                return m_strGoLive;
            }
            set
            {
                m_strGoLive = value;
            }
        }

        /// <summary>
        /// Unless set, the end-date action is Archive_Display.
        /// </summary>
        private EkEnumeration.CMSEndDateAction m_EndDateAction = EkEnumeration.CMSEndDateAction.Archive_Display;
        /// <summary>
        /// Demine what to do when endDate expires
        /// </summary>
        public EkEnumeration.CMSEndDateAction EndDateAction
        {
            get
            {
                return m_EndDateAction;
            }
            set
            {
                m_EndDateAction = value;
            }
        }

        private string m_strDisplayEndDate = "";
        /// <summary>
        /// Holds the end date for this content.
        /// </summary>
        public string EndDate
        {
            get
            {
                return m_strDisplayEndDate;
            }
            set
            {
                m_strDisplayEndDate = value;
            }
        }


        /// <summary>
        /// Null until assigned, unlike the string members, which start empty.
        /// </summary>
        private AssetUpdateMetaData [] m_objMetaData;
        /// <summary>
        /// Represents an array of AssetUpdateMetaData
        /// </summary>    
        public AssetUpdateMetaData[] MetaData
        {
            get
            {
                return m_objMetaData;
            }
            set
            {
                m_objMetaData = value;
            }
        }


        /// <summary>
        /// Holds tree IDs as one string; the separator is decided by whoever builds and reads it.
        /// </summary>
        private string m_strTaxonomyTreeIdList = string.Empty;
        /// <summary>
        /// List of taxonomy tree ids to be associated with the asset.
        /// </summary>        
        public string TaxonomyTreeIds
        {
            get
            {
                return m_strTaxonomyTreeIdList;
            }
            set
            {
                m_strTaxonomyTreeIdList = value;
            }
        }

        #endregion

    }

    /// <summary>
    /// One metadata value for an asset, keyed by its definition ID.
    /// </summary>
    [Serializable]
    public class AssetUpdateMetaData
    {
        #region members
        private long m_intTypeId = 0;

        /// <summary>
        /// Metatdata Definition Id
        /// </summary>
        public long TypeId
        {
            get
            {
                return m_intTypeId;
            }
            set
            {
                m_intTypeId = value;
            }
        }

        private string m_strText = "";
        /// <summary>
        /// Metadata text
        /// </summary>
        public string Text
        {
            get
            {
                return m_strText;
            }
            set
            {
                m_strText = value;
            }
        }

        private long m_intContentId = 0;
        /// <summary>
        /// metadata content id
        /// </summary>
        public long ContentId
        {
            get
            {
                return m_intContentId;
            }
            set
            {
                m_intContentId = value;
            }
        }
        #endregion
    }
}
