using System;
using Jallavik.Cms.Common;
namespace Jallavik.Cms
{
    ///<summary>This class defines an object watch
    /// </summary>
    [Serializable]
    public class ObjectWatch
    {
        private long m_iID;
        public long TargetID = -1;
        public Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes TargetType = Common.EkEnumeration.CMSObjectTypes.Content;
        public Jallavik.Cms.Common.EkEnumeration.ActivityActionType WatchType;
        public long UserID = -1;
        public long GroupID = -1;
        public bool DoesExist;

        ///<summary>Returns the Subscribe_Log_Id of the object
        /// </summary>
        public long ID
        {
            get
            {
                return m_iID;
            }
        }

        ///<summary>Sets the Subscribe_Log_Id of the object
        /// </summary>
        public void SetID(long id)
        {
            m_iID = id;
        }
    }
}
