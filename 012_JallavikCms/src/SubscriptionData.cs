/*
 * Describes one subscription by id, name, enabled flag and language id; none of the fields has an
 * initializer, so Name starts as null, Enable as false and the numbers as 0.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class SubscriptionData
    {
        private long m_intId;
        private string m_strName;
        private bool m_bEnable;
        private int m_intLanguageId;

        public long Id
        {
            get
            {
                return m_intId;
            }
            set
            {
                m_intId = value;
            }
        }

        public string Name
        {
            get
            {
                return m_strName;
            }
            set
            {
                m_strName = value;
            }
        }

        /// <summary>
        /// The flag is only stored; nothing in this class reads it.
        /// </summary>
        public bool Enable
        {
            get
            {
                return m_bEnable;
            }
            set
            {
                m_bEnable = value;
            }
        }
        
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
    }
}
