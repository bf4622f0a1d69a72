/*
 * Serializable pairing of a numeric id with an email address, exposed through plain get/set
 * properties with no validation.
 */
using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Class for Email From
    /// </summary>    
    [Serializable()]
    public class EmailFromData
    {
        private long m_intId;

        /// <summary>
        /// Has no initializer, so Email reads as null until it is set.
        /// </summary>
        private string m_strEmail;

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

        public string Email
        {
            get
            {
                return m_strEmail;
            }
            set
            {
                m_strEmail = value;
            }
        }

    }
}
