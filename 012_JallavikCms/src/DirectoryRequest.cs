/*
 * Defines request objects for directory queries. DirectoryBaseRequest, itself a SortRequest,
 * carries the directory id, language, depth, user id and a community-type bookmark value shared by
 * the four subclasses. DirectoryRequest adds the directory's path, id path, parent id and type;
 * the user, content and group requests each add their own GetCount and GetItems switches, with an
 * analytics switch for content and search text for groups. All properties only store and return
 * fields, and none checks its value.
 */
using Jallavik.Cms.Common;
using System;


namespace Jallavik.Cms
{
    /// <summary>
    /// Object holds directory request data.
    /// </summary>
    [Serializable]
    public class DirectoryBaseRequest : SortRequest
    {
        private long m_intDirectoryId;
        private int m_intDirectoryLanguage;
        /// <summary>
        /// Depth starts at 1 while every other base field starts at zero, including
        /// DirectoryLanguage, which here defaults to 0 unlike the 1033 default in DirectoryData.
        /// </summary>
        private int m_intDepth = 1;
        private long m_intUserId;
        /// <summary>
        /// Typed as CommunityType; left unset, it holds that enum's zero value.
        /// </summary>
        private EkEnumeration.CommunityType m_eBookMark;

        public long DirectoryId
        {
            get
            {
                return m_intDirectoryId;
            }
            set
            {
                m_intDirectoryId = value;
            }
        }

        public int DirectoryLanguage
        {
            get
            {
                return m_intDirectoryLanguage;
            }
            set
            {
                m_intDirectoryLanguage = value;
            }
        }

        /// <summary>
        /// Stored without bounds; zero or negative depths pass through unchanged.
        /// </summary>
        public int Depth
        {
            get
            {
                return m_intDepth;
            }
            set
            {
                m_intDepth = value;
            }
        }

        public long UserId
        {
            get
            {
                return m_intUserId;
            }
            set
            {
                m_intUserId = value;
            }
        }

        public EkEnumeration.CommunityType BookMark
        {
            get
            {
                return m_eBookMark;
            }
            set
            {
                m_eBookMark = value;
            }
        }
    }

    /// <summary>
    /// Object holds directory request data.
    /// </summary>
    [Serializable]
    public class DirectoryRequest : DirectoryBaseRequest
    {
        /// <summary>
        /// Path to directory
        /// </summary>
        private string m_strDirectoryPath = string.Empty;
        /// <summary>
        /// Represents the ID path to the current data
        /// </summary>
        private string m_strDirectoryIdPath = string.Empty;
        /// <summary>
        /// Identification for the parent directory
        /// </summary>
        private long m_intDirectoryParentId;
        /// <summary>
        /// Directory type, used in Rendering only
        /// </summary>
        private int m_intDirectoryType;

        /// <summary>
        /// Directory path
        /// </summary>
        public string DirectoryPath
        {
            get
            {
                return m_strDirectoryPath;
            }
            set
            {
                m_strDirectoryPath = value;
            }
        }
        /// <summary>
        /// Represents the ID path to the current data
        /// </summary>
        public string DirectoryIDPath
        {
            get
            {
                return m_strDirectoryIdPath;
            }
            set
            {
                m_strDirectoryIdPath = value;
            }
        }
        /// <summary>
        /// Identification for the parent directory
        /// </summary>
        public long DirectoryParentId
        {
            get
            {
                return m_intDirectoryParentId;
            }
            set
            {
                m_intDirectoryParentId = value;
            }
        }
        /// <summary>
        /// Directory type, used in Rendering only
        /// </summary>
        public int DirectoryType
        {
            get
            {
                return m_intDirectoryType;
            }
            set
            {
                m_intDirectoryType = value;
            }
        }
    }

    /// <summary>
    /// Object holds the current users' directory request data.
    /// </summary>
    [Serializable]
    public class DirectoryUserRequest : DirectoryBaseRequest 
    {
        /// <summary>
        /// GetCount and GetItems are declared separately in each of the three subclasses rather
        /// than in the base, so code holding only a DirectoryBaseRequest cannot read them.
        /// </summary>
        private bool m_bGetCount;
        private bool m_bGetItems;

        /// <summary>
        /// Both flags start false and are independent of each other, so any of the four
        /// combinations can be sent.
        /// </summary>
        public bool GetCount
        {
            get
            {
                return m_bGetCount;
            }
            set
            {
                m_bGetCount = value;
            }
        }

        public bool GetItems
        {
            get
            {
                return m_bGetItems;
            }
            set
            {
                m_bGetItems = value;
            }
        }
    }

    /// <summary>
    /// Same shape as DirectoryUserRequest plus an analytics switch; the two types share no base
    /// beyond DirectoryBaseRequest, so neither can be passed where the other is expected.
    /// </summary>
    [Serializable]
    public class DirectoryContentRequest : DirectoryBaseRequest
    {
        private bool m_bGetCount;
        private bool m_bGetItems;
        private bool m_bGetAnalyticsData;

        public bool GetCount
        {
            get
            {
                return m_bGetCount;
            }
            set
            {
                m_bGetCount = value;
            }
        }

        public bool GetItems
        {
            get
            {
                return m_bGetItems;
            }
            set
            {
                m_bGetItems = value;
            }
        }

        /// <summary>
        /// Stored only; nothing here ties it to GetItems or GetCount.
        /// </summary>
        public bool GetAnalyticsData
        {
            get
            {
                return m_bGetAnalyticsData;
            }
            set
            {
                m_bGetAnalyticsData = value;
            }
        }
    }

    /// <summary>
    /// Group variant: the count and items switches plus search text.
    /// </summary>
    [Serializable]
    public class DirectoryGroupRequest : DirectoryBaseRequest
    {
        /// <summary>
        /// Starts as an empty string, not null, so reading SearchText on a fresh request yields
        /// empty text.
        /// </summary>
        private string m_strSearchText = string.Empty;
        private bool m_bGetCount;
        private bool m_bGetItems;

        public bool GetCount
        {
            get
            {
                return m_bGetCount;
            }
            set
            {
                m_bGetCount = value;
            }
        }

        public bool GetItems
        {
            get
            {
                return m_bGetItems;
            }
            set
            {
                m_bGetItems = value;
            }
        }

        public string SearchText
        {
            get
            {
                return m_strSearchText;
            }
            set
            {
                m_strSearchText = value;
            }
        }
    }
}
