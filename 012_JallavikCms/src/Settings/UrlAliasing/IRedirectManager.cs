using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Service contract for redirects. Delete and DeleteAll each have their own Action, so WCF
    /// exposes both as distinct operations.
    /// </summary>
    [ServiceContract]
    public interface IRedirectManager : ContractRoot
    {
        ///<summary>Get an entity that describes a given url and the content that it points to.</summary>
        [OperationContract(Action = "GetTarget", Name = "GetTarget")]
        RedirectData GetTarget(Uri url);
        /// <summary>Add a new redirect. </summary>
        /// <param name="data">Container object for the new redirect.</param>
        [OperationContract(Action = "Add")]
        RedirectData Add(RedirectData data);
        /// <summary>Update an existing redirect.</summary>
        /// <param name="data">Container object holding the redirect to be updated.</param>
        [OperationContract(Action = "Update")]
        RedirectData Update(RedirectData data);
        /// <summary>Delete an existing redirect.</summary>
        /// <param name="RedirectId">The id of the existing redirect to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(Int64 RedirectId);
        /// <summary>Delete all existing redirects.</summary>
        [OperationContract(Action = "DeleteAll")]
        void DeleteAll();
        /// <summary>Retrieve an existing redirect.</summary>
        [OperationContract(Action = "GetItem")]
        RedirectData GetItem(Int64 RedirectId);
        /// <summary>Retrieve a list of existing redirects.</summary>
        /// <param name="criteria">Instance of RedirectCriteria that defines the selection and sort criteria.</param>
        [OperationContract(Action = "GetList")]
        List<RedirectData> GetList(RedirectCriteria criteria);
    }
}
