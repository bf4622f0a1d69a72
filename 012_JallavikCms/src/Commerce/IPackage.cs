using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a packaging method available to the vendor when sending to a customer
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(PackageData))]
    [ServiceKnownType(typeof(PackageCriteria))]
    [ServiceKnownType(typeof(Criteria<PackageProperty>))]
    public interface IPackage : ICmsObject
    {
        /// <summary>
        /// Insert a package row
        /// </summary>
        /// <param name="packageData"></param>
        [OperationContract(Action = "Add")]
        PackageData Add(PackageData packageData);

        /// <summary>
        /// Update a package row
        /// </summary>
        /// <param name="packageData"></param>
        [OperationContract(Action = "Update")]
        PackageData Update(PackageData packageData);

        /// <summary>
        /// Removes a package
        /// </summary>
        /// <param name="id"></param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets a package
        /// </summary>
        [OperationContract(Action = "GetItem")]
        PackageData GetItem(long id);

        /// <summary>
        /// Gets a filtered list of packages
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<PackageData> GetList(Criteria<PackageProperty> criteria);
    } // End public interface
} // End Namespace
