namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>A postal address of a customer, or a shipping origin.</summary>
    [Serializable]
    [DataContract]
    public class AddressData : CmsData<AddressData>
    {
        public AddressData()
        {
            this.Country = new CountryData();
            this.Region = new RegionData();
        }

        /// <summary>The name of the person the address is for.</summary>
        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Company { get; set; }

        [DataMember]
        public string AddressLine1 { get; set; }

        [DataMember]
        public string AddressLine2 { get; set; }

        [DataMember]
        public string City { get; set; }

        [DataMember]
        public RegionData Region { get; set; }

        [DataMember]
        public CountryData Country { get; set; }

        [DataMember]
        public string PostalCode { get; set; }

        [DataMember]
        public string Phone { get; set; }

        /// <summary>Whether the address is a business's, which shipping rates may treat differently.</summary>
        [DataMember]
        public bool IsCommercial { get; set; }

        /// <summary>Whether an address check confirmed the address.</summary>
        [DataMember]
        public bool IsValidated { get; set; }
    }

    /// <summary>An order: its customer, currency, parts (shipments), payments, coupons and totals.</summary>
    [Serializable]
    [DataContract]
    public class OrderData : CmsData<OrderData>
    {
        public OrderData()
        {
            this.Parts = new List<OrderPartData>();
            this.Payments = new List<OrderPaymentData>();
            this.Coupons = new List<CouponData>();
        }

        [DataMember]
        public CustomerData Customer { get; set; }

        [DataMember]
        public EkEnumeration.CustomerType CustomerType { get; set; }

        [DataMember]
        public CurrencyData Currency { get; set; }

        [DataMember]
        public EkEnumeration.OrderStatus Status { get; set; }

        [DataMember]
        public List<OrderPartData> Parts { get; set; }

        [DataMember]
        public List<OrderPaymentData> Payments { get; set; }

        /// <summary>The coupons applied to the order.</summary>
        [DataMember]
        public List<CouponData> Coupons { get; set; }

        [DataMember]
        public bool CouponUsed { get; set; }

        [DataMember]
        public long BillingAddressId { get; set; }

        [DataMember]
        public decimal Subtotal { get; set; }

        [DataMember]
        public decimal CouponTotal { get; set; }

        [DataMember]
        public decimal TaxTotal { get; set; }

        [DataMember]
        public decimal ShippingTotal { get; set; }

        [DataMember]
        public decimal ShippingTaxTotal { get; set; }

        [DataMember]
        public decimal HandlingTotal { get; set; }

        [DataMember]
        public decimal OrderTotal { get; set; }

        [DataMember]
        public DateTime DateCreated { get; set; }

        [DataMember]
        public DateTime DateRequired { get; set; }

        [DataMember]
        public DateTime DateCompleted { get; set; }

        [DataMember]
        public string SpecialInstructions { get; set; }

        [DataMember]
        public bool HasTangibleItems { get; set; }

        /// <summary>The order's workflow instance; empty when none runs.</summary>
        [DataMember]
        public Guid WorkflowId { get; set; }

        /// <summary>The order workflow's stage the order is in (the order list and checkout show it).</summary>
        [DataMember]
        public long StageId { get; set; }

        [DataMember]
        public string StageName { get; set; }

        [DataMember]
        public string ClientIP { get; set; }

        [DataMember]
        public string HttpHost { get; set; }

        [DataMember]
        public string VisitorId { get; set; }
    }

    /// <summary>A coupon: a code that discounts a basket, by amount or percentage, within limits.</summary>
    [Serializable]
    [DataContract]
    public class CouponData : CmsData<CouponData>
    {
        [DataMember]
        public string Code { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public int CurrencyId { get; set; }

        [DataMember]
        public EkEnumeration.CouponType CouponType { get; set; }

        [DataMember]
        public EkEnumeration.CouponDiscountType DiscountType { get; set; }

        [DataMember]
        public decimal DiscountValue { get; set; }

        [DataMember]
        public DateTime StartDate { get; set; }

        [DataMember]
        public DateTime ExpirationDate { get; set; }

        [DataMember]
        public bool ApplyOneTime { get; set; }

        [DataMember]
        public int MaximumUses { get; set; }

        [DataMember]
        public int UseCount { get; set; }

        /// <summary>The least basket amount the coupon applies to.</summary>
        [DataMember]
        public decimal MinimumAmount { get; set; }

        /// <summary>The most the coupon takes off.</summary>
        [DataMember]
        public decimal MaximumAmount { get; set; }

        [DataMember]
        public bool AppliesToQuantity { get; set; }

        [DataMember]
        public bool IsActive { get; set; }

        [DataMember]
        public bool IsCombinable { get; set; }

        [DataMember]
        public bool IsRedeemable { get; set; }

        [DataMember]
        public bool IsApplicabletoSubscriptions { get; set; }
    }

    /// <summary>An object (such as a product or a catalog) that a coupon applies to, or excludes.</summary>
    [Serializable]
    [DataContract]
    public class CouponEntryData : CmsData<CouponEntryData>
    {
        [DataMember]
        public long CouponId { get; set; }

        [DataMember]
        public long ObjectId { get; set; }

        [DataMember]
        public EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        [DataMember]
        public string Title { get; set; }

        [DataMember]
        public string Path { get; set; }

        /// <summary>Whether the coupon applies to the object (true) or excludes it (false).</summary>
        [DataMember]
        public bool IsIncluded { get; set; }
    }

    /// <summary>A product that a coupon applies to, or excludes.</summary>
    [Serializable]
    [DataContract]
    public class ProductCouponEntryData : CouponEntryData
    {
    }

    /// <summary>The kit configuration (chosen options) of an order line.</summary>
    [Serializable]
    public class OrderKitConfigData : KitConfigData
    {
        /// <summary>The order line the configuration belongs to.</summary>
        public long OrderItemId { get; set; }

        /// <summary>The kit options chosen for the order line, as the order stored them.</summary>
        public List<OrderKitOptionData> KitOptions
        {
            get { return _kitOptions; }
            set { _kitOptions = value; }
        }
        private List<OrderKitOptionData> _kitOptions = new List<OrderKitOptionData>();
    }

    /// <summary>One chosen option of an ordered kit: its group, its name and its price change.</summary>
    [Serializable]
    public class OrderKitOptionData
    {
        public string GroupName { get; set; }
        public string GroupOptionName { get; set; }
        public long KitGroupId { get; set; }
        public long KitItemId { get; set; }
        public decimal PriceModification { get; set; }
    }

    [Serializable, DataContract]
    public class CouponEntryCriteria : Criteria<CouponEntryProperty>
    {
    }

    [Serializable, DataContract]
    public class CustomerCriteria : Criteria<CustomerProperty>
    {
    }
}
