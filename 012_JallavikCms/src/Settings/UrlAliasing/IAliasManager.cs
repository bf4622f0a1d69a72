using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Service contract for friendly URL aliases. WCF dispatches on the Action strings, so renaming
    /// an Action or Name changes the wire contract that existing clients call.
    /// </summary>
    [ServiceContract]
    public interface IAliasManager : ContractRoot
    {
        ///<summary>Get an entity that describes a given url and the content that it points to.</summary>
        [OperationContract(Action = "GetTarget", Name = "GetTarget")]
        AliasData GetTarget(Uri url, Int64 LanguageId);
        /// <summary>Add a new alias. </summary>
        /// <param name="data">Container object for the new alias.</param>
        [OperationContract(Action = "Add")]
        AliasData Add(AliasData data);
        /// <summary>Update an existing alias.</summary>
        /// <param name="data">Container object holding the alias to be updated.</param>
        [OperationContract(Action = "Update")]
        AliasData Update(AliasData data);
        /// <summary>Delete an existing alias.</summary>
        /// <param name="AliasId">The id of the existing alias to delete.</param>
        [OperationContract(Action = "DeleteByAliasId", Name = "DeleteByAliasId")]
        void Delete(Int64 AliasId);
        /// <summary>Delete all existing aliases.</summary>
        [OperationContract(Action = "Delete")]
        void DeleteAll();
        /// <summary>Retrieve an existing alias.</summary>
        [OperationContract(Action = "GetItem")]
        AliasData GetItem(Int64 AliasId);
        /// <summary>Retrieve a list of existing alias's.</summary>
        /// <param name="criteria">Instance of AliasCriteria that defines the selection and sort criteria.</param>
        [OperationContract(Action = "GetList")]
        List<AliasData> GetList(AliasCriteria criteria);
        /// <summary>Retrieve a list of existing alias's.</summary>
        /// <param name="criteria">Instance of AliasCriteria that defines the selection and sort criteria.</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<AliasData> GetListRef(ref AliasCriteria criteria);
        /// <summary>
        /// Looks up the alias for a target in one language and target type. The language here is an
        /// int, while GetTarget takes an Int64.
        /// </summary>
        [OperationContract(Action = "GetAlias")]
        AliasData GetAlias(Int64 TargetId, int LanguageId, Common.EkEnumeration.TargetType targetType);
        /// <summary>
        /// Marks defaultAliasId as the default alias for the given target, language and type.
        /// </summary>
        [OperationContract(Action = "SetDefault")]
        void SetDefault(Int64 TargetId, int LanguageId, Common.EkEnumeration.TargetType targetType, Int64 defaultAliasId);
        /// <summary>
        /// Reports whether AliasName is acceptable as an alias name.
        /// </summary>
        [OperationContract(Action = "IsValidJallavikAlias")]
        bool IsValidJallavikAlias(string AliasName);
        /// <summary>
        /// Adjusts aliases when content expires. With isRestored true it handles the content coming
        /// back. The optional parameter has a default only for .NET callers, and WCF clients still
        /// send the value.
        /// </summary>
        [OperationContract(Action = "UpdateAliasForContentExpire")]
        void UpdateAliasForContentExpire(Int64 theTargetId, int theLanguageId, bool isRestored = false);
    }
}
