/*
 * Stores one saved link for a user: its id, name, description, URI text and the owning user's id.
 * Every value is kept exactly as assigned, with no validation.
 */
namespace Jallavik.Cms
{
    using System;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    [Serializable()]
    public class UriFavorite
    {
        #region member variables

        /// <summary>
        /// Both ids start at 0, but name, description and URI start null rather than empty, so
        /// readers should expect null until they are set.
        /// </summary>
        private long m_intFavoriteId = 0;
        private string m_strFavoriteName;
        private string m_strFavoriteDesc;
        private string m_strFavoriteUri;
        private long m_intUserId = 0;
        #endregion

        #region properties

        /// <summary>
        /// Get/Set the user Id.
        /// </summary>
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

        /// <summary>
        /// Get/Set the Favorite ID
        /// </summary>
        public long FavoriteId
        {
            get
            {
                return m_intFavoriteId;
            }
            set
            {
                m_intFavoriteId = value;
            }

        }

        /// <summary>
        /// Get/Set the Favorite name.
        /// </summary>
        public string FavoriteName
        {
            get
            {
                return m_strFavoriteName;
            }
            set
            {
                m_strFavoriteName = value;
            }
        }

        /// <summary>
        /// Get/Set the Favorite URI
        /// </summary>
        public string FavoriteUri
        {
            get
            {
                return m_strFavoriteUri;
            }
            // Accepts any string; nothing here checks that it parses as a URI.
            set
            {
                m_strFavoriteUri = value;
            }
        }

        /// <summary>
        /// Get/Set the Favorite description.
        /// </summary>
        public string FavoriteDesc
        {
            get
            {
                return m_strFavoriteDesc;
            }
            set
            {
                m_strFavoriteDesc = value;
            }
        }

        #endregion
    }
}
