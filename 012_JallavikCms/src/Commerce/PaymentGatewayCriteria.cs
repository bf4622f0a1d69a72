namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Common;
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Enpapsulates the criteria used to query payment gateways.
    /// </summary>
    /// <remarks>You can add the properties encapsulated by this object to the parent object's (PaymentGatewayRequest) CriteriaCollection.</remarks>
    [Serializable]
    [DataContract]
    public class PaymentGatewayCriteria : Criteria<PaymentGatewayProperty>
    {
        /// <summary>
        /// Defaults to ordering by Id in ascending order.
        /// </summary>
        public PaymentGatewayCriteria()
            : this(PaymentGatewayProperty.Id, EkEnumeration.OrderByDirection.Ascending)
        {
        }

        public PaymentGatewayCriteria(PaymentGatewayProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
