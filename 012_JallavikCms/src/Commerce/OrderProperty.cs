/*
 * Names the order fields that criteria use to sort or filter orders, covering the order, its
 * totals, the customer and workflow. The first forty members take values 0 to 39 in order, the
 * shadow currency members follow, and the remaining names are aliases that reuse an earlier
 * member's value.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    public enum OrderProperty
    {
        Id,
        CustomerId,
        BillingId,
        DateCreated,
        DateRequired,
        DateCompleted,
        Status,
        StageId,
        Total,
        Site,
        SpecialInstructions,
        CouponUsed,
        CurrencyId,
        CustomerType,
        VisitorId,
        ClientIP,
        Subtotal,
        TotalShipping,
        TotalShippingTaxes,
        TotalHandling,
        TotalTaxes,
        TotalCoupons,
        CustomerTotalOrders,
        CustomerOrderValue,
        CustomerBillingId,
        CustomerShippingId,
        CustomerIsDeleted,
        CustomerUserName,
        CustomerUserPassword,
        CustomerFirstName,
        CustomerLastName,
        CustomerEmailAddress,
        CustomerEmailAddress2,
        CustomerEmailAddress3,
        CustomerMembershipUser,
        CustomerDisplayName,
        CustomerDateCreated,
        WorkflowId,
        ProductId,
        HasTangibleItems,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        CurrencyIdShadow,
        /// <summary>
        /// The shadow members keep counting: CurrencyIdShadow is 40 and CurrencyCultureCodeShadow
        /// 44, so they stay distinct from CurrencyId, 12.
        /// </summary>
        CurrencyNameShadow,
        CurrencyAlphaIsoCodeShadow,
        CurrencyEnabledShadow,
        CurrencyCultureCodeShadow,
        /// <summary>
        /// An alias shares its target's value, so OrderId equals Id, 0, and CreateDate, CreatedDate
        /// and SubmittedTime all equal DateCreated, 3; ToString on such a value may yield any of
        /// those names.
        /// </summary>
        OrderId = Id,
        CreateDate = DateCreated,
        CreatedDate = DateCreated,
        SubmittedTime = DateCreated,
        RequiredDate = DateRequired,
        CompletedDate = DateCompleted,
        OrderStatus = Status,
        OrderTotal = Total,
        HttpHost = Site,
        Instrux = SpecialInstructions,
        /// <summary>
        /// ClientIp differs from ClientIP only in letter case and both equal 15;
        /// CustomerMemberShipUser and CustomerMembershipUser match the same way.
        /// </summary>
        ClientIp = ClientIP,
        UsesCoupon = CouponUsed,
        SubtotalAmount = Subtotal,
        ShippingCharge = TotalShipping,
        ShippingTaxAmount = TotalShippingTaxes,
        HandlingCharge = TotalHandling,
        TaxAmount = TotalTaxes,
        CouponAmount = TotalCoupons,
        CustomerEmail1 = CustomerEmailAddress,
        CustomerEmail2 = CustomerEmailAddress2,
        CustomerEmail3 = CustomerEmailAddress3,
        CustomerMemberShipUser = CustomerMembershipUser
    }
}
