/*
 * Holds the criteria a caller fills in before asking for collection data: which collection (by id
 * or title), language, folder, domain, ordering, and flags for preview, staging, paging, random
 * order, HTML, items and analytics. Every property is a plain get/set over a private field with no
 * validation, so whatever is assigned is kept unchanged. The constructor sets the starting values
 * that any unset property reports, after the base PageRequestData constructor has run.
 */
using System;
using System.Web.UI;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    /// <summary>
    /// Contains criteria when requesting collection data
    /// </summary>
    [Serializable]
    public class CollectionRequest : PageRequestData
    {
        private long m_intColId;
        private string m_strColTitle;
        private bool m_bRandom;
        private bool m_bHtml;
        private int m_intLanguage;
        private bool m_bPreview;
        private bool m_bEnablePaging;
        private bool m_bPrivateExists = false;
        private bool m_bItems;
        private bool m_bStaging;
        private long m_intFolderId;
        private string m_strDomain;
        private Page m_objPage;
        private bool m_bGetAnalyticsData;
        private string m_strOrderDirection;
        private string m_strOrderBy;
        /// <summary>
        /// Sets the defaults: id 0, empty title and domain, language 1033, folder -1, no Page, and
        /// every flag false. OrderBy and OrderDirection are not assigned here, so a new request
        /// reports null for both, unlike the empty-string title and domain.
        /// </summary>
        public CollectionRequest() : base()
        {
            this.m_intColId = 0;
            this.m_strColTitle = "";
            this.m_bRandom = false;
            this.m_bHtml = false;
            this.m_intLanguage = 1033;
            this.m_bPreview = false;
            this.m_bEnablePaging = false;
            this.m_bPrivateExists = false;
            this.m_bItems = false;
            this.m_bStaging = false;
            // The folder default is -1 rather than 0, so -1 is the value a caller sees when
            // FolderId was never set.
            this.m_intFolderId = -1;
            this.m_strDomain = "";
            this.m_objPage = null;
            this.m_bGetAnalyticsData = false;
        }

        /// <summary>
        /// Zero after construction. Nothing here ties CollectionId to CollectionTitle, so both are
        /// kept exactly as set and are never reconciled.
        /// </summary>
        public long CollectionId
        {
            get
            {
                return (this.m_intColId);
            }
            set
            {
                this.m_intColId = value;
            }
        }
        public string CollectionTitle
        {
            get
            {
                return (this.m_strColTitle);
            }
            set
            {
                this.m_strColTitle = value;
            }
        }
        public int Language
        {
            get
            {
                return (this.m_intLanguage);
            }
            set
            {
                this.m_intLanguage = value;
            }
        }
        public long FolderId
        {
            get
            {
                return (this.m_intFolderId);
            }
            set
            {
                this.m_intFolderId = value;
            }
        }
        public bool Preview
        {
            get
            {
                return (this.m_bPreview);
            }
            set
            {
                this.m_bPreview = value;
            }
        }
        public bool RetrieveHtml
        {
            get
            {
                return (this.m_bHtml);
            }
            set
            {
                this.m_bHtml = value;
            }
        }
        public bool GetAnalyticsData
        {
            get
            {
                return (this.m_bGetAnalyticsData);
            }
            set
            {
                this.m_bGetAnalyticsData = value;
            }
        }
        public bool RetrieveItems
        {
            get
            {
                return (this.m_bItems);
            }
            set
            {
                this.m_bItems = value;
            }
        }
        public bool RetrieveStaging
        {
            get
            {
                return (this.m_bStaging);
            }
            set
            {
                this.m_bStaging = value;
            }
        }
        public bool Random
        {
            get
            {
                return (this.m_bRandom);
            }
            set
            {
                this.m_bRandom = value;
            }
        }
        public bool EnablePaging
        {
            get
            {
                return (this.m_bEnablePaging);
            }
            set
            {
                this.m_bEnablePaging = value;
            }
        }
        /// <summary>
        /// Starts false from both its field initializer and the constructor. Like the other flags,
        /// it is only a stored value with no logic attached.
        /// </summary>
        public bool PrivateExists
        {
            get
            {
                return this.m_bPrivateExists;
            }
            set
            {
                this.m_bPrivateExists = value;
            }
        }
        public string Domain
        {
            get
            {
                return (this.m_strDomain);
            }
            set
            {
                this.m_strDomain = value;
            }
        }
        /// <summary>
        /// XmlSerializer skips this property, so a request written to XML and read back has a null
        /// Page. The page reference stays only with the live object.
        /// </summary>
        [XmlIgnore]
        public Page Page
        {
            get
            {
                return (this.m_objPage);
            }
            set
            {
                this.m_objPage = value;
            }
        }
        /// <summary>
        /// Accepts any string with no check on its value, and stays null until assigned.
        /// </summary>
        public string OrderDirection
        {
            get
            {
                return this.m_strOrderDirection;
            }
            set
            {
                this.m_strOrderDirection = value;
            }
        }
        public string OrderBy
        {
            get
            {
                return this.m_strOrderBy;
            }
            set
            {
                this.m_strOrderBy = value;
            }
        }
    }    
}
