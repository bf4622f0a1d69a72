/*
 * Records one sync conflict item: its object id, a SyncConflictTypes value brought in through the
 * static using, a name and a reviewed flag. The only constructor takes all four values, so every
 * instance starts with them set, and each can be changed later through its property.
 */
using System;
using Jallavik.Cms;
using static Jallavik.Cms.Common.EkEnumeration;

namespace Jallavik.Cms
{

    [Serializable()]
    public class SyncResolveData
    {
        private long m_objectId;
        private SyncConflictTypes m_objectTYpe;
        private bool m_reviewed;
        private string m_objectName = string.Empty;

        /// <summary>
        /// The parameters arrive in the order id, type, name, reviewed and are stored one to one,
        /// so the string.Empty initializer on m_objectName is replaced by the name passed in, even
        /// when that name is null.
        /// </summary>
        public SyncResolveData(long objectId, SyncConflictTypes objectType, string objectName, bool reviewed)
        {
            m_objectId = objectId;
            m_objectTYpe = objectType;
            m_reviewed = reviewed;
            m_objectName = objectName;
        }

        public long ObjectId
        {
            get
            {
                return m_objectId;
            }
            set
            {
                m_objectId = value;
            }
        }

        public string ObjectName
        {
            get
            {
                return m_objectName;
            }
            set
            {
                m_objectName = value;
            }
        }

        public SyncConflictTypes ObjectType
        {
            get
            {
                return m_objectTYpe;
            }
            set
            {
                m_objectTYpe = value;
            }
        }

        public bool Reviewed
        {
            get
            {
                return m_reviewed;
            }
            set
            {
                m_reviewed = value;
            }
        }
    }

}
