namespace Jallavik.Cms.Common
{
    using System;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Represents the data to use to perform FindAndReplace on URL aliases.
    /// </summary>
    [Serializable()]
    public class UrlAliasInfo
    {
        private string m_PrevAliasName = string.Empty;
        private string m_CurrAliasName = string.Empty;
        private string m_PrevAliasExt = string.Empty;
        private string m_CurrAliasExt = string.Empty;
        private long m_AliasID = 0;

        /// <summary>
        /// Gets or sets the previous name of the alias.
        /// </summary>
        /// <value>The name of the prev alias.</value>
        public string PreviousAliasName
        {
            get
            {
                return m_PrevAliasName;
            }

            set
            {
                m_PrevAliasName = value;
            }
        }

        /// <summary>
        /// Gets or sets the name of the curr alias.
        /// </summary>
        /// <value>The name of the curr alias.</value>
        public string CurrentAliasName
        {
            get
            {
                return m_CurrAliasName;
            }

            set
            {
                m_CurrAliasName = value;
            }
        }

        /// <summary>
        /// Gets or sets the extension of the prev alias.
        /// </summary>
        /// <value>The prev alias extension.</value>
        public string PreviousAliasExtension
        {
            get
            {
                return m_PrevAliasExt;
            }

            set
            {
                m_PrevAliasExt = value;
            }
        }

        /// <summary>
        /// Gets or sets the curr alias extension.
        /// </summary>
        /// <value>The curr alias extension.</value>
        public string CurrentAliasExtension
        {
            get
            {
                return m_CurrAliasExt;
            }

            set
            {
                m_CurrAliasExt = value;
            }
        }

        /// <summary>
        /// Gets or sets the alias id.
        /// </summary>
        /// <value>The alias id.</value>
        public long AliasId
        {
            get
            {
                return m_AliasID;
            }

            set
            {
                m_AliasID = value;
            }
        }
    }
}
