/*
 * Manages user custom property definitions: writes go straight through the User member, while
 * reads go through a CustomPropertyDal that is built on first use from the request information.
 * GetItem is a thin wrapper over GetList that filters on ID and takes the first match. Each public
 * method brackets its work with start and end log calls, the end call sitting in a finally block
 * so it is written even when the call throws.
 */
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;
using Jallavik.Cms.Instrumentation;
namespace Jallavik.Cms.BusinessObjects.Settings
{
    public class CustomProperty : CmsBusinessObject, ICustomPropertyManager
    {
        private CustomPropertyDal _customPropertyDal;
        public CustomProperty() : base()
        {
        }
        public CustomProperty(EkRequestInformation requestInformation) : base(requestInformation) 
        {
        }
        /// <summary>
        /// Creates the data access object once per instance and reuses it. If RequestInformation is
        /// still null at first use it throws, so an instance built without request information must
        /// have it set before any read.
        /// </summary>
        private CustomPropertyDal CustomPropertyDal
        {
            get
            {
                if (_customPropertyDal == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _customPropertyDal = new CustomPropertyDal(RequestInformation);
                }
                return _customPropertyDal;
            }
        }
        public UserCustomPropertyData Add(UserCustomPropertyData UCPData)
        {
            Log.WriteStartMethod();
            try
            {
                // The identifier returned by AddCustomProperty is written back into the caller's
                // object, so the returned instance is the same one passed in, now carrying its new
                // ID.
                UCPData.ID = User.AddCustomProperty(UCPData);
                return UCPData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        public UserCustomPropertyData Update(UserCustomPropertyData UCPData)
        {
            Log.WriteStartMethod();
            try
            {
                User.UpdateCustomProperty(UCPData);
                return UCPData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                User.DeleteCustomProperty(id, false);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        public UserCustomPropertyData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                CustomPropertyCriteria myCriteria = new CustomPropertyCriteria();
                // A lookup by ID should match at most one row; when nothing matches, the empty
                // list leads to a null return instead of an exception.
                myCriteria.AddFilter(UserCustomProperty.ID, CriteriaFilterOperator.EqualTo, id);
                List<UserCustomPropertyData> userCustomPropertyDataList = GetList(myCriteria);

                if (userCustomPropertyDataList.Count > 0)
                {
                    return userCustomPropertyDataList[0];
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        public List<UserCustomPropertyData> GetList(CustomPropertyCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return CustomPropertyDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        /// <summary>
        /// Explicit interface member. The criteria is taken by ref to match the interface but is
        /// never reassigned here, so this just forwards to GetList.
        /// </summary>
        List<UserCustomPropertyData> ICustomPropertyManager.GetListRef(ref CustomPropertyCriteria criteria)
        {
            return this.GetList(criteria);
        }
    }
}
