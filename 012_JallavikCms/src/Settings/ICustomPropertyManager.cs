namespace Jallavik.Cms.Settings
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Settings;

    using Microsoft.VisualBasic;

    #region ICustomPropertyManager

    /// <summary>
    /// Custom Property Manager Contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(UserCustomPropertyData))]
    [ServiceKnownType(typeof(User.CustomPropertyCriteria))]
    [ServiceKnownType(typeof(UserCustomProperty))]
    [ServiceKnownType(typeof(Collection))]
    public interface ICustomPropertyManager : ICmsObject
    {
        /// <summary>
        /// Adds new custom property
        /// </summary>
        /// <param name="userData">object represents new custom property</param>
        /// <returns>a UserCustomPropertyData</returns>
        [OperationContract(Action = "Add")]
        UserCustomPropertyData Add(UserCustomPropertyData userData);

        /// <summary>
        /// Updates an existing custom property
        /// </summary>
        /// <param name="userData">object represents Custom Property to update</param>
        [OperationContract(Action = "Update")]
        UserCustomPropertyData Update(UserCustomPropertyData userData);

        /// <summary>
        /// Delete custom property by id
        /// </summary>
        /// <param name="id">Custom Property Id</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves Custom Property by id
        /// </summary>
        /// <param name="id">Custom Property Id</param>
        /// <returns>a UserCustomPropertyData</returns>
        [OperationContract(Action = "GetItem")]
        UserCustomPropertyData GetItem(long id);
        
        /// <summary>
        /// Gets Custom Property by criteria
        /// </summary>
        /// <param name="criteria"> custom property criteria</param>
        /// <returns>a list of UserCustomPropertyData</returns>
        [OperationContract(Action = "GetList")]
        List<UserCustomPropertyData> GetList(User.CustomPropertyCriteria criteria);

        /// <summary>
        /// The criteria is passed by ref so changes made to it during the query reach the caller.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<UserCustomPropertyData> GetListRef(ref User.CustomPropertyCriteria criteria);
    }
    #endregion
}
