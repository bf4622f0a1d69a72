/*
 * Holds the descriptive fields of one user group as a plain serializable record with no validation
 * or derived values: a numeric id, a name and domain, a separate Ad-prefixed name and domain pair,
 * a display name, a path, a group-type enumeration value and a membership flag. Every property
 * reads and writes its own backing field directly, so whatever a caller assigns comes back
 * unchanged.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class GroupData
    {
        /// <summary>
        /// None of these fields has an initializer, so the string fields start as null, GroupId
        /// starts at 0 and IsMemberShipGroup at false until a caller sets them.
        /// </summary>
        private string m_strGroupName;        
        private string m_strGroupDomain;
        private bool   m_bIsMemberShipGroup;
        private long   m_intGroupId;
        /// <summary>
        /// The Ad-prefixed name and domain are stored apart from GroupName and GroupDomain, so
        /// setting one pair never changes the other.
        /// </summary>
        private string m_strAdGroupName;
        private string m_strAdGroupDomain;
		private string m_strDisplayGroupName;
		private string m_strGroupPath;
		private Jallavik.Cms.Common.EkEnumeration.GroupType m_enumGroupType;

		public string GroupPath
		{
			get
			{
				return m_strGroupPath;
			}
			set
			{
				m_strGroupPath = value;
			}
		}

		public string DisplayGroupName
		{
			get
			{
				return m_strDisplayGroupName;
			}
			set
			{
				m_strDisplayGroupName = value;
			}
		}

        public long GroupId
        {
            get
            {
                return m_intGroupId;
            }
            set
            {
                m_intGroupId = value;
            }

        }

        public string GroupName
        {
            get
            {
                return m_strGroupName;
            }
            set
            {
                m_strGroupName = value;
            }
        }


        public string GroupDomain
        {
            get
            {
                return m_strGroupDomain;
            }
            set
            {
                m_strGroupDomain = value;
            }
        }

        public string AdGroupName
        {
            get
            {
                return m_strAdGroupName;
            }
            set
            {
                m_strAdGroupName = value;
            }
        }

        public string AdGroupDomain
        {
            get
            {
                return m_strAdGroupDomain;
            }
            set
            {
                m_strAdGroupDomain = value;
            }
        }

        public bool IsMemberShipGroup
        {
            get
            {
                return m_bIsMemberShipGroup;
            }
            set
            {
                m_bIsMemberShipGroup = value;
            }

        }

        public Jallavik.Cms.Common.EkEnumeration.GroupType GroupType
        {
            get
            {
                return m_enumGroupType;
            }
            set
            {
                m_enumGroupType = value;
            }
        }
    }
}
