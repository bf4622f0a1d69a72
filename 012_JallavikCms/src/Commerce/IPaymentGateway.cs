using System.Collections.Generic;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Describes the integration endpoints for an online gateway payment system
    /// </summary>
    public interface IPaymentGateway : ICmsObject
    {
        /// <summary>
        /// Inserts a payment gateway row
        /// </summary>
        /// <param name="gatewayData"></param>
        PaymentGatewayData Add(PaymentGatewayData gatewayData);

        /// <summary>
        /// Updates a payment gateway row
        /// </summary>
        /// <param name="gatewayData"></param>
        PaymentGatewayData Update(PaymentGatewayData gatewayData);

        /// <summary>
        /// Marks a payment gateway row as deleted
        /// </summary>
        /// <param name="gatewayId"></param>
        void Delete(long gatewayId);

        /// <summary>
        /// Returns a single payment gateway row
        /// </summary>
        /// <param name="gatewayId"></param>
        /// <returns></returns>
        PaymentGatewayData GetItem(long gatewayId);

        /// <summary>
        /// Returns all payment gateway rows
        /// </summary>
        /// <returns></returns>
        List<PaymentGatewayData> GetList();

        /// <summary>
        /// Returns a filtered list of payment gateways
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<PaymentGatewayData> GetList(Criteria<PaymentGatewayProperty> criteria);

        /// <summary>
        /// Returns the default payment gateway row
        /// </summary>
        /// <returns></returns>
        PaymentGatewayData GetDefaultGateway();

        /// <summary>
        /// Makes the given gateway the one that GetDefaultGateway returns.
        /// </summary>
        void MarkAsDefault(long gatewayId);

    } // End Public Interface


} // End Namespace
