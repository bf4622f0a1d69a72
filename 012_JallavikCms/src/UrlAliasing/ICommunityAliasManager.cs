using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Obsolete community alias contract. The known types still have to stay so that existing
    /// callers can be deserialized.
    /// </summary>
    [Obsolete]
    [ServiceKnownType(typeof(UrlAliasCommunityData))]
    [ServiceKnownType(typeof(CommunityAliasCriteria))]
    [ServiceKnownType(typeof(CommunityAliasProperty))]   
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
   
    [ServiceKnownType(typeof(EkEnumeration.CommunityAliasType))]

    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface ICommunityAliasManager : ContractRoot
    {
        /// <summary>Add a new community  alias</summary>
        /// <param name="data">Container object for the new url alias.</param>
        [OperationContract(Action = "Add")]
        UrlAliasCommunityData Add(UrlAliasCommunityData data);
        /// <summary>Update an existing community url alias</summary>
        /// <param name="data">Container object holding the url alias to be updated.</param>
        [OperationContract(Action = "Update")]
        UrlAliasCommunityData Update(UrlAliasCommunityData data);
        /// <summary>Delete an existing community url alias</summary>
        /// <param name="id">The id of the existing url alias to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(Int64 id);
        /// <summary>Retrieve an existing community url alias</summary>
        [OperationContract(Action = "GetItem")]
        UrlAliasCommunityData GetItem(Int64 id);
        /// <summary>Retrieve a list of community url alias</summary>
        /// <param name="criteria">Instance of CommunityAliasCriteria that defines the selection and sort criteria.</param>
        [OperationContract(Action = "GetList")]
        List<UrlAliasCommunityData> GetList(CommunityAliasCriteria criteria);

        /// <summary>
        /// Takes criteria by ref, so the implementation can write back into the caller's criteria.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<UrlAliasCommunityData> GetListRef(ref CommunityAliasCriteria criteria);

        /// <summary>
        /// Returns the alias path for a community group.
        /// </summary>
        [OperationContract(Action = "GetCommunityGroupAlias")]
        String GetCommunityGroupAlias(Int64 groupId);

        /// <summary>
        /// Returns the alias path for a user.
        /// </summary>
        [OperationContract(Action = "GetUserAlias")]
        String GetUserAlias(Int64 userId);
    }
}
