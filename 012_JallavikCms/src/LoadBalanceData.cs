/*
 * Stores one load-balance entry: a path, a type string, an id, a relative setting held as an int,
 * and a library type id. Path and Type start as empty strings, Id as -1 and LibTypeID as 0.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class LoadBalanceData
    {
        private string m_strPath = "";
        private string m_strType = "";
        private long m_intId = -1;
        private int m_intRelative;
        private int m_intLibTypeID =0;

        public string Path
        {
            get
            {
                return m_strPath;
            }
            set
            {
                m_strPath = value;
            }
        }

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

        public string Type
        {
            get
            {
                return m_strType;
            }
            set
            {
                m_strType = value;
            }
        }

        /// <summary>
        /// MakeRelative is backed by m_intRelative and is an int rather than a bool, so any integer
        /// a caller stores comes back unchanged; it starts at 0.
        /// </summary>
        public int MakeRelative
        {
            get
            {
                return m_intRelative;
            }
            set
            {
                m_intRelative = value;
            }
        }

        public int LibTypeID
        {
            get
            {
                return m_intLibTypeID;
            }
            set
            {
                m_intLibTypeID = value;
            }
        }
    }
}
