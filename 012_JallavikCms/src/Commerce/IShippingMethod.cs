/*
 * Defines a WCF service contract for shipping methods: add and update return the resulting data,
 * delete and lookup work by id, and GetList filters through a criteria over
 * ShippingMethodProperty.
 */
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// ShippingMethodCriteria is registered beside the generic Criteria type so the serializer
    /// accepts either in a GetList payload.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ShippingMethodData))]
    [ServiceKnownType(typeof(Criteria<ShippingMethodProperty>))]
    [ServiceKnownType(typeof(ShippingMethodCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IShippingMethod : ICmsObject
    {
        [OperationContract(Action = "Add")]
        ShippingMethodData Add(ShippingMethodData shippingMethod);

        [OperationContract(Action = "Update")]
        ShippingMethodData Update(ShippingMethodData shippingMethod);

        [OperationContract(Action = "Delete")]
        void Delete(long id);

        [OperationContract(Action = "GetItem")]
        ShippingMethodData GetItem(long id);

        [OperationContract(Action = "GetList")]
        List<ShippingMethodData> GetList(Criteria<ShippingMethodProperty> criteria);
    }
}
