using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.UrlAliasing
{
    using ContractRoot = ICmsObject;
    
    /// <summary>
    /// Service contract for manual aliases. The Collection known type allows VisualBasic
    /// collections to be serialized.
    /// </summary>
    [ServiceKnownType(typeof(UrlAliasManualData))]
    [ServiceKnownType(typeof(ManualAliasCriteria))]
    [ServiceKnownType(typeof(ManualAliasProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
   
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface IManualAliasManager : ContractRoot
    {
        /// <summary>Add a new manual alias</summary>
        /// <param name="data">Container object for the new url alias.</param>
        [OperationContract(Action = "Add")]
        UrlAliasManualData Add(UrlAliasManualData data);
        /// <summary>Update an existing manual url alias</summary>
        /// <param name="data">Container object holding the url alias to be updated.</param>
        [OperationContract(Action = "Update")]
        UrlAliasManualData Update(UrlAliasManualData data);
        /// <summary>Delete an existing manual url alias</summary>
        /// <param name="aliasId">The id of the existing url alias to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(Int64 aliasId);
        /// <summary>Retrieve an existing manual url alias</summary>
        [OperationContract(Action = "GetItem")]
        UrlAliasManualData GetItem(Int64 aliasId);
        /// <summary>Retrieve a list of manual url alias</summary>
        /// <param name="criteria">Instance of ManualAliasCriteria that defines the selection and sort criteria.</param>
        [OperationContract(Action = "GetList")]
        List<UrlAliasManualData> GetList(ManualAliasCriteria criteria);
        /// <summary>
        /// Clears the cached manual aliases.
        /// </summary>
        [OperationContract(Action = "ClearCache")]
        void ClearCache();
        /// <summary>
        /// Returns the default manual alias of a content item.
        /// </summary>
        [OperationContract(Action = "GetDefaultAlias")]
        UrlAliasManualData GetDefaultAlias(Int64 contentId);
    }
}
