/*
 * Defines a WCF service contract for regions. Add and Update return a RegionData, items are read
 * by id or filtered through a criteria over RegionProperty, and deletion can be checked first with
 * CanDelete.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce
{
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(RegionData))]
    [ServiceKnownType(typeof(Criteria<RegionProperty>))]
    [ServiceKnownType(typeof(RegionCriteria))]
    [ServiceKnownType(typeof(ValidationResults))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IRegion : ICmsObject
    {
        [OperationContract(Action = "Add")]
        RegionData Add(RegionData regionData);

        [OperationContract(Action = "Delete")]
        void Delete(long id);

        [OperationContract(Action = "GetItem")]
        RegionData GetItem(long id);

        [OperationContract(Action = "GetList")]
        List<RegionData> GetList(Criteria<RegionProperty> criteria);

        [OperationContract(Action = "Update")]
        RegionData Update(RegionData regionData);

        /// <summary>
        /// CanDelete returns whether the region may be removed and hands back the reasons through
        /// an out ValidationResults, which is why that type is registered as known.
        /// </summary>
        [OperationContract(Action = "CanDelete")]
        bool CanDelete(long regionId, out ValidationResults result);
    }
}
