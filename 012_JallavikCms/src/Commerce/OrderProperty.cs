using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for orders, including fields that come from the ordering customer.
    /// Adding a member at the end keeps the existing numeric values unchanged.
    /// </summary>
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
        /// <summary>
        /// Filtering on this field reaches stored credential data.
        /// </summary>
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
        HasTangibleItems
    }
}
