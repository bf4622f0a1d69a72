using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.UrlAliasing
{
    using ContractRoot = ICmsObject;
    
    /// <summary>
    /// The AutoAliasType known type is listed twice, and the Collection known type allows
    /// VisualBasic collections to be serialized.
    /// </summary>
    [ServiceKnownType(typeof(UrlAliasAutoData))]
    [ServiceKnownType(typeof(AutoAliasCriteria))]
    [ServiceKnownType(typeof(EkEnumeration.AutoAliasType))]
    [ServiceKnownType(typeof(EkEnumeration.AutoAliasType))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]

    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface IAutoAliasManager : ContractRoot
    {
        /// <summary>Add a new auto url alias</summary>
        /// <param name="data">Container object for the new url alias.</param>
        [OperationContract(Action = "Add")]
        UrlAliasAutoData Add(UrlAliasAutoData data);
        /// <summary>Update an existing auto url alias</summary>
        /// <param name="data">Container object holding the url alias to be updated.</param>
        [OperationContract(Action = "Update")]
        UrlAliasAutoData Update(UrlAliasAutoData data);
        /// <summary>Delete an existing auto url alias</summary>
        /// <param name="autoId">The id of the existing url alias to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(Int64 autoId);
        /// <summary>Retrieve an existing auto url alias</summary>
        [OperationContract(Action = "GetItem")]
        UrlAliasAutoData GetItem(Int64 autoId);
        /// <summary>Retrieve a list of auto url alias</summary>
        /// <param name="criteria">Instance of AutoAliasCriteria that defines the selection and sort criteria.</param>
        [OperationContract(Action = "GetList")]
        List<UrlAliasAutoData> GetList(AutoAliasCriteria criteria);

        /// <summary>
        /// Takes criteria by ref, so the implementation can write back into the caller's criteria.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<UrlAliasAutoData> GetListRef(ref AutoAliasCriteria criteria);

        /// <summary>
        /// Resolves an alias string for a host to its target.
        /// </summary>
        [OperationContract(Action = "GetTarget1", Name = "GetTarget1")]
        String GetTarget(String urlAlias, String host);
        /// <summary>
        /// Same lookup as above, restricted to one auto alias type.
        /// </summary>
        [OperationContract(Action = "GetTarget2", Name = "GetTarget2")]
        String GetTarget(String urlAlias, String host, EkEnumeration.AutoAliasType autoAliasType);

        /// <summary>
        /// Clears the cached auto aliases.
        /// </summary>
        [OperationContract(Action = "ClearCache")]
        void ClearCache();
    }
}
