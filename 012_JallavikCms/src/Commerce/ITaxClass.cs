/*
 * Defines a WCF service contract for tax classes with add, update, delete, lookup by id, a
 * criteria list query and an in-use check.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaxClassData))]
    [ServiceKnownType(typeof(Criteria<TaxClassProperty>))]
    [ServiceKnownType(typeof(TaxClassCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    public interface ITaxClass : ICmsObject
    {
        /// <summary>
        /// These OperationContract attributes set no Action, so WCF builds each action from the
        /// contract namespace, interface name and method name.
        /// </summary>
        [OperationContract]
        TaxClassData Add(TaxClassData taxClassData);

        [OperationContract]
        TaxClassData Update(TaxClassData taxClassData);

        [OperationContract]
        void Delete(long id);

        [OperationContract]
        bool IsUsed(long id);

        [OperationContract]
        TaxClassData GetItem(long id);

        [OperationContract]
        List<TaxClassData> GetList(Criteria<TaxClassProperty> criteria);
    }
}
