/*
 * Serves as the shared base for commerce data access. It extends EkDataAccess with the names of
 * the stored procedures, tables and views the commerce layer calls, plus helpers that turn the
 * current row of a DbDataReader into customer, address, price, recurrence, currency, product type
 * and group objects. Several readers call each other on the same row, so a result set must carry
 * every column of each nested reader; for example, addresses also need the region and country
 * columns. Column maps pair property enums with column names, and their optional prefixes match
 * those the customer and currency readers take. Media galleries go to and from a small XML format
 * written by GetMediaXml and parsed by GetMediaData, while EkContent and Pricebook helpers are
 * created lazily from the request information and reused for the instance's lifetime.
 */
using System;
using System.Text;
using System.Xml;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Provides access to the database for manipulating commerce information.
    /// </summary>
    public class CommerceDal : EkDataAccess
    {

        #region Members
        /// <summary>
        /// Backing field for the Content property; it stays null until the first quicklink request
        /// builds it.
        /// </summary>
        private Content.EkContent _content;
        /// <summary>
        /// Backing field for the Pricebook property, built lazily with the same request information
        /// as _content.
        /// </summary>
        private Pricebook _pricebook;
        #endregion

        #region Constants

        /// <summary>
        /// Stored procedure names for customer, address, payment, product, entry, basket, order,
        /// group, shipping, coupon, pricebook, warehouse, currency, contract, thumbnail and tax
        /// routines. They are protected so this class and its subclasses pass identical names to
        /// GetInitializedDBCommand(connection, proc).
        /// </summary>
        protected const string Proc_getCustomer = "ecom_getCustomer";
        protected const string Proc_getCustomerId = "ecom_getCustomerId";
        protected const string Proc_createCustomerId = "ecom_createCustomerId";
        protected const string Proc_updateCustomer = "ecom_updateCustomer";
        protected const string Proc_updateCustomerValue = "ecom_updateCustomerValue";
        protected const string Proc_updateProductPurchased = "ecom_updateProductPurchased";
        protected const string Proc_getCustomerAddresses = "ecom_getCustomerAddresses";
        protected const string Proc_addAddress = "ecom_addAddress";
        protected const string Proc_updateAddress = "ecom_updateAddress";
        protected const string Proc_updateOrderAddress = "ecom_updateOrderAddress";
        protected const string Proc_deleteAddress = "ecom_deleteAddress";
        protected const string Proc_DeleteCustomer = "ecom_DeleteCustomer";
        protected const string Proc_getAddress = "ecom_GetAddress";
        protected const string Proc_Customer_UpdateBilling = "ecom_updateCustomer_BillingAddress";
        protected const string Proc_Customer_UpdateShipping = "ecom_updateCustomer_ShippingAddress";
        protected const string Proc_AddressAssociateToCustomer = "ecom_AddressAssociateToCustomer";
        protected const string Proc_addCreditCardType = "ecom_addCCType";
        protected const string Proc_updateCreditCardType = "ecom_updateCCType";
        protected const string Proc_deleteCreditCardType = "ecom_deleteCCType";
        protected const string Proc_getCreditCardType = "ecom_getCCType";
        protected const string Proc_addGateway = "ecom_addGateway";
        protected const string Proc_updateGateway = "ecom_updateGateway";
        protected const string Proc_deleteGateway = "ecom_deleteGateway";
        protected const string Proc_getGateway = "ecom_getGateway";
        protected const string Proc_setDefaultGateway = "ecom_setDefaultGateway";
        protected const string Proc_addUnitMeasure = "ecom_addUnitMeasure";
        protected const string Proc_updateUnitMeasure = "ecom_updateUnitMeasure";
        protected const string Proc_delUnitMeasure = "ecom_delUnitMeasure";
        protected const string Proc_getUnitMeasure = "ecom_getUnitMeasure";
        protected const string Proc_getUnitMeasures = "ecom_getUnitMeasures";
        protected const string Proc_addProduct = "ecom_addProduct";
        protected const string Proc_updateProduct = "ecom_updateProduct";
        protected const string Proc_deleteProduct = "ecom_deleteProduct";
        protected const string Proc_getProduct = "ecom_getProduct";
        /// <summary>
        /// The product type routines call the cms_ XML configuration procedures, which fits
        /// GetProductTypeFromReader reading xml_collection_id and the XSLT and schema columns: a
        /// product type is stored as an XML configuration row.
        /// </summary>
        protected const string Proc_addProductType = "cms_addXmlConfig";
        protected const string Proc_updateProductType = "cms_updateXmlConfig";
        protected const string Proc_deleteProductType = "cms_deleteXmlConfig";
        protected const string Proc_getProductType = "cms_getProductType";
        protected const string Proc_getAllProductType = "cms_getAllXmlConfig";
        protected const string Proc_ProductType_GetForCatalog = "ecom_ProductType_GetForCatalog";
        protected const string Proc_ProductTypeAttribute_Create = "ecom_ProductTypeAttribute_Create";
        protected const string Proc_ProductTypeAttribute_Update = "ecom_ProductTypeAttribute_Update";
        protected const string Proc_ProductTypeAttribute_Delete = "ecom_ProductTypeAttribute_Delete";
        protected const string Proc_EntryAttribute_Create = "ecom_EntryAttribute_Create";
        protected const string Proc_EntryAttribute_Update = "ecom_EntryAttribute_Update";
        protected const string Proc_EntryAttribute_Delete = "ecom_EntryAttribute_Delete";
        protected const string Proc_EntryAttribute_Copy = "ecom_EntryAttribute_Copy";
        protected const string Proc_Entry_Delete = "ecom_deleteEntry";
        protected const string Proc_Entry_Get = "ecom_getEntry";
        protected const string Proc_Entry_GetEdit = "ecom_getEntryEdit";
        protected const string Proc_Entry_GetVersion = "ecom_getEntryVersion";
        protected const string Proc_Entry_GetAll = "ecom_getCatalogEntries";
        protected const string Proc_Entry_GetFiltered = "ecom_getFilteredCatalogEntries";
        protected const string Proc_Entry_GetWorkarea = "ecom_Entry_GetWorkarea";
        /// <summary>
        /// Entry lifecycle routines, named after the content workflow steps of save, check-in, undo
        /// checkout, submit and publish, along with status, version and ownership queries.
        /// </summary>
        protected const string Proc_Entry_Save = "ecom_Entry_Save";
        protected const string Proc_Entry_CheckIn = "ecom_Entry_CheckIn";
        protected const string Proc_Entry_UndoCheckOut = "ecom_Entry_UndoCheckOut";
        protected const string Proc_Entry_Submit = "ecom_Entry_Submit";
        protected const string Proc_Entry_Publish = "ecom_Entry_Publish";
        protected const string Proc_Entry_DeleteSavedAudit = "ecom_DeleteSavedEntryAuditRecord";
        protected const string Proc_Entry_UpdateStatus = "ecom_Entry_UpdateStatus";
        protected const string Proc_Entry_GetVersions = "ecom_Entry_GetVersions";
        protected const string Proc_Entry_GetStatus = "ecom_Entry_GetStatus";
        protected const string Proc_Entry_UpdateArchive = "ecom_Entry_UpdateArchive";
        protected const string Proc_Entry_UpdateBuyable = "ecom_Entry_UpdateBuyable";
        protected const string Proc_Entry_TakeOwnership = "ecom_Entry_TakeOwnership";
        protected const string Proc_EntryList = "ecom_EntryList";
        protected const string Proc_Entry_VariantList = "ecom_EntryVariantList";
        protected const string Proc_Update_Inventory = "ecom_EntryUpdateInventory";
        protected const string Proc_Subscription_MemberAdd = "ecom_Subscription_MemberAdd";
        protected const string Proc_Subscription_MemberGet = "ecom_Subscription_MemberGet";
        protected const string Proc_Subscription_MemberDelete = "ecom_Subscription_MemberDelete";
        protected const string Proc_Entry_AddCheckout = "ecom_Entry_AddCheckout";
        protected const string Proc_Entry_AddSave = "ecom_Entry_AddSave";
        protected const string Proc_Entry_CopySavedAttributes = "ecom_Entry_CopySavedAttributes";
        protected const string Proc_Entry_CreateCheckOutRecord = "ecom_Entry_CreateCheckOutRecord";
        protected const string Proc_Entry_CreateSaveRecord = "ecom_Entry_CreateSaveRecord";
        protected const string Proc_Entry_UpdateHistoryId = "ecom_Entry_UpdateHistoryId";
        protected const string Proc_Entry_SynchStatus = "ecom_Entry_SynchStatus";
        /// <summary>
        /// Basket routines cover a user's baskets, the default basket, item changes and variant
        /// lookups.
        /// </summary>
        protected const string Proc_Basket_GetUser = "ecom_getUserBaskets";
        protected const string Proc_Basket_Get = "ecom_getBasket";
        protected const string Proc_Basket_Create = "ecom_createBasket";
        protected const string Proc_Basket_MarkDefault = "ecom_makeDefaultBasket";
        protected const string Proc_Basket_Delete = "ecom_deleteBasket";
        protected const string Proc_Basket_Empty = "ecom_Basket_Empty";
        protected const string Proc_Basket_Save = "ecom_saveBasket";
        protected const string Proc_Basket_AddItem = "ecom_addToBasket";
        protected const string Proc_Basket_RemoveItem = "ecom_removeFromBasket";
        protected const string Proc_Basket_Update = "ecom_updateBasket";
        protected const string Proc_Basket_Adjust = "ecom_adjustBasket";
        protected const string Proc_Basket_GetVariants = "ecom_getBasketVariants";
        protected const string Proc_KitConfiguration_GetAll = "ecom_getKitConfigurations";
        protected const string Proc_KitConfiguration_Get = "ecom_getKitConfiguration";
        protected const string Proc_KitConfiguration_Save = "ecom_saveKitConfiguration";
        protected const string Proc_Order_GetKitConfigurations = "ecom_Order_GetKitConfigurations";
        /// <summary>
        /// Order routines create an order with its parts, lines, item configurations and payments,
        /// and update or delete them afterwards.
        /// </summary>
        protected const string Proc_Order_GetDetail = "ecom_GetOrderDetail";
        protected const string Proc_Order_GetByTransactionId = "ecom_GetOrderByTransactionId";
        protected const string Proc_createOrder = "ecom_Order_Create";
        protected const string Proc_createOrderPart = "ecom_createOrderPart";
        protected const string Proc_Order_CreateLine = "ecom_createOrderLine";
        protected const string Proc_createOrderItemConfig = "ecom_createOrderItemConfig";
        protected const string Proc_updateOrder = "ecom_Order_Update";
        protected const string Proc_updateOrderStatus = "ecom_updateOrderStatus";
        protected const string Proc_updateOrderPart = "ecom_updateOrderPart";
        protected const string Proc_Order_CreatePayment = "ecom_Order_CreatePayment";
        protected const string Proc_Order_UpdatePayment = "ecom_Order_UpdatePayment";
        protected const string Proc_Order_Delete = "ecom_deleteOrder";
        protected const string Proc_EntryGroup_Create = "ecom_EntryGroup_Create";
        protected const string Proc_EntryGroup_Update = "ecom_EntryGroup_Update";
        protected const string Proc_EntryGroup_DeleteById = "ecom_EntryGroup_DeleteById";
        protected const string Proc_EntryGroup_Delete = "ecom_EntryGroup_Delete";
        protected const string Proc_EntryGroup_Get = "ecom_EntryGroup_Get";
        protected const string Proc_BundleGroup_Get = "ecom_BundleGroup_Get";
        protected const string Proc_updBundleItem = "ecom_updBundleItem";
        protected const string Proc_VariantGroup_Get = "ecom_VariantGroup_Get";
        protected const string Proc_updVariant = "ecom_updVariant";
        protected const string Proc_EntryGroup_CheckRemoveKitGroup = "ecom_EntryGroup_CheckRemoveKitGroup";
        protected const string Proc_addEGrpItm = "ecom_addEGrpItm";
        protected const string Proc_updEGrpItm = "ecom_updEGrpItm";
        protected const string Proc_EntryGroupItem_DeleteById = "ecom_EntryGroupItem_DeleteById";
        protected const string Proc_EntryGroupItem_Delete = "ecom_EntryGroupItem_Delete";
        protected const string Proc_getEGrpItm = "ecom_getEGrpItm";
        protected const string Proc_getEGrpItmList = "ecom_getEGrpItmList";
        protected const string Proc_addGrpOption = "ecom_addGrpOption";
        protected const string Proc_updGrpOption = "ecom_updGrpOption";
        protected const string Proc_addShipOption = "ecom_addShippingMethod";
        protected const string Proc_updShipOption = "ecom_updateShippingMethod";
        protected const string Proc_delShipOption = "ecom_deleteShippingMethod";
        protected const string Proc_getShipOption = "ecom_getShippingMethod";
        protected const string Proc_getShipOptions = "ecom_getShippingMethodList";
        protected const string Proc_ShippingMethod_Unique = "ecom_ShippingMethod_Unique";
        protected const string Proc_getCrossSellGrp = "ecom_getCrossSellGrp";
        protected const string Proc_UpSellGroup_Get = "ecom_UpSellGroup_Get";
        protected const string Proc_getRecById = "ecom_getRecommendation";
        protected const string Proc_Recommendation_Get = "ecom_getRecommendations";
        /// <summary>
        /// Coupon routines run from creation and deactivation through validation to applying a
        /// coupon to a basket or an order.
        /// </summary>
        protected const string PROC_COUPON_CREATE = "ecom_addcoupon";
        protected const string PROC_COUPON_UPDATE = "ecom_updatecoupon";
        protected const string PROC_COUPON_DELETE = "ecom_deletecoupon";
        protected const string PROC_COUPON_DEACTIVATE = "ecom_Coupon_Deactivate";
        protected const string PROC_COUPON_APPLY = "ecom_applycoupon";
        protected const string PROC_COUPON_VALIDATE = "ecom_ValidateCoupon";
        protected const string PROC_COUPON_GETFORBASKET = "ecom_GetCouponsForBasket";
        protected const string PROC_COUPON_GETFORORDER = "ecom_GetCouponsForOrder";
        protected const string PROC_COUPON_APPLYTOBASKET = "ecom_ApplyCouponToBasket";
        protected const string Proc_Coupon_ApplyToOrder = "ecom_ApplyCouponToOrder";
        protected const string PROC_COUPON_REMOVEFROMBASKET = "ecom_RemoveCouponFromBasket";
        protected const string Proc_Coupon_AddToObject = "ecom_AddCouponToObject";
        protected const string Proc_Coupon_IsApplicableToSubscriptions = "ecom_IsCouponApplicableToSubscriptions";
        protected const string Proc_Pricebook_Create = "ecom_addpricebook";
        protected const string Proc_Pricebook_Update = "ecom_updatepricebook";
        protected const string Proc_Pricebook_Delete = "ecom_deletepricebook";
        protected const string PROC_WAREHOUSE_CREATE = "ecom_addWarehouse";
        protected const string PROC_WAREHOUSE_UPDATE = "ecom_updateWarehouse";
        protected const string PROC_WAREHOUSE_DELETE = "ecom_deleteWarehouse";
        protected const string PROC_WAREHOUSE_MARKASDEFAULT = "ecom_markasdefault";
        protected const string PROC_CURRENCY_CREATE = "ecom_addCurrency";
        protected const string PROC_CURRENCY_UPDATE = "ecom_updateCurrency";
        protected const string PROC_CURRENCY_DELETE = "ecom_deleteCurrency";
        protected const string Proc_Contract_Create = "ecom_Contract_Create";
        protected const string Proc_Contract_Update = "ecom_Contract_Update";
        protected const string Proc_Contract_Delete = "ecom_Contract_Delete";
        protected const string Proc_ThumbnailDefault_Create = "ecom_ThumbnailDefault_Create";
        protected const string Proc_ThumbnailDefault_Update = "ecom_ThumbnailDefault_Update";
        protected const string Proc_ThumbnailDefault_Delete = "ecom_ThumbnailDefault_Delete";
        protected const string Proc_Add_WorkToBeDone = "add_worktobedone";
        protected const string Proc_TaxClass_Save = "ecom_TaxClass_Save";
        protected const string Proc_TaxClass_Delete = "ecom_TaxClass_Delete";
        protected const string Proc_TaxClass_IsUsed = "ecom_isTaxClassUsed";
        protected const string Proc_RecurrenceForEntryList_Get = "ecom_getRecurrenceForEntryList";

        /// <summary>
        /// Raw table names, for command text that names a table directly rather than calling a
        /// stored procedure.
        /// </summary>
        protected const string Table_PaymentGateway = "payment_gateway_tbl";
        protected const string TABLE_BASKET = "basket";
        protected const string Tbl_basket_item = "basket_item";
        protected const string Tbl_catalog_kit_cnfg_tbl = "catalog_kit_config_tbl";
        protected const string Tbl_xml_collection_tbl = "xml_collection_tbl";
        protected const string TABLE_CATALOG_ENTRY = "catalog_entry_tbl";
        protected const string Tbl_catalog_grp_tbl = "catalog_group_tbl";
        protected const string Tbl_catalog_grp_item_tbl = "catalog_group_item_tbl";
        protected const string Table_ProductType_Attribute = "catalog_type_attribute_tbl";
        protected const string Table_Catalog_Attribute = "catalog_attribute_tbl";
        protected const string Table_Catalog_Attribute_Version = "catalog_attribute_version_tbl";
        protected const string TABLE_ORDERS = "orders";
        protected const string Tbl_shipping_tbl = "shipping_tbl";
        protected const string TBL_COUPON = "coupon_tbl";
        protected const string Tbl_CouponApplication = "coupon_application_tbl";
        protected const string Tbl_basket_coupon_tbl = "basket_coupon_tbl";
        protected const string Tbl_order_coupon_tbl = "order_coupon_tbl";
        protected const string TABLE_WAREHOUSES = "warehouses_tbl";
        protected const string TABLE_CURRENCY = "currency_tbl";
        protected const string Table_CmsAudit = "cms_audit_tbl";
        protected const string Table_Contract = "contract_tbl";
        protected const string Table_Media_Default = "media_default_tbl";
        protected const string Table_Order_LineItems = "order_lineitems";
        protected const string Table_TaxClass = "tax_class_tbl";
        protected const string Table_CreditCardType = "cc_type_tbl";
        protected const string Table_OrderPayment = "order_payment_tbl";
        protected const string Table_PasswordHistory = "PasswordHistory_tbl";
        protected const string Table_Inventroy = "inventory_tbl";
        protected const string Table_Content = "content";
        protected const string Table_Pricebook = "pricebooks_tbl";

        /// <summary>
        /// View names for list and lookup queries; like the tables, they are referenced by name in
        /// command text.
        /// </summary>
        protected const string View_Warehouses = "ecom_WarehousesView";
        protected const string View_CouponList = "ecom_CouponListView";
        protected const string View_CouponProduct = "ecom_CouponProductView";
        protected const string View_CouponCatalog = "ecom_CouponCatalogView";
        protected const string View_CouponTaxonomy = "ecom_CouponTaxonomyView";
        protected const string View_LanguageMin = "cms_LanguageMinView";
        protected const string View_LanguageMax = "cms_LanguageMaxView";
        protected const string View_ProductOrders = "ecom_ProductOrderListView";
        protected const string View_EntryList = "ecom_EntryListView";
        protected const string View_EntryListRating = "ecom_EntryListRatingView";
        protected const string View_EntryRecommendationList = "ecom_EntryRecommendationListView";
        protected const string View_TaxonomyEntryList = "ecom_TaxonomyEntryListView";
        protected const string View_EntryPriceListView = "ecom_EntryPriceListView";
        protected const string View_OrderList = "ecom_OrderListView";
        protected const string View_CustomerList = "ecom_CustomerListView";
        protected const string View_AddressList = "ecom_AddressListView";
        protected const string View_CommerceAudit = "ecom_CommerceAuditView";

        #endregion

        #region Constructors

        /// <summary>
        /// Hands the request information to EkDataAccess, which keeps it as m_objRI; nothing else
        /// is built here, since EkContent and Pricebook wait until first use.
        /// </summary>
        public CommerceDal (EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion

        #region Properties

        /// <summary>
        /// Exposes the inherited m_objRI under a readable name; it supplies the license context in
        /// IsCommerceEnabled and the user's time zone in GetProductTypeFromReader.
        /// </summary>
        protected EkRequestInformation RequestInformation
        {
            get { return m_objRI; }
        }
        #endregion

        #region Private properties

        /// <summary>
        /// Creates EkContent on first access with the current request information and returns that
        /// same instance afterwards, so all quicklink lookups on one CommerceDal share one content
        /// object.
        /// </summary>
        private Content.EkContent Content
        {
            get
            {
                if (_content == null)
                {
                    _content = new Content.EkContent(m_objRI);
                }
                return _content;
            }
        }

        /// <summary>
        /// Same lazy pattern for the Pricebook helper, which answers the two current-user pricebook
        /// questions below.
        /// </summary>
        private Pricebook Pricebook
        {
            get
            {
                if (_pricebook == null)
                {
                    _pricebook = new Pricebook (m_objRI);
                }
                return _pricebook;
            }
        }

        #endregion

        #region IsCommerceEnabled

        /// <summary>
        /// Asks the license manager whether the eCommerce feature is enabled for this request; the
        /// answer is not cached, so every call checks again.
        /// </summary>
        protected bool IsCommerceEnabled()
        {
            return LicenseManager.IsFeatureEnable(RequestInformation, Feature.eCommerce);
        }

        #endregion

        #region Column Exists
        private Dictionary <string, Boolean> _columnExists = new Dictionary<string, Boolean>();
        /// <summary>
        /// Tells whether the reader's current result set has a column with the given name. It
        /// applies a RowFilter on ColumnName to the schema table's default view and reports whether
        /// any schema row remains. This lets one reader helper serve queries with and without
        /// optional columns, as GetSinglePriceFromReader does for RecurrenceId.
        /// </summary>
        protected bool ColumnExists (DbDataReader reader, string columnName)
        {
            // A schema table holds one row per result column with its name in ColumnName, so the
            // filter leaves one row for each match.
            reader.GetSchemaTable().DefaultView.RowFilter = "ColumnName= '" + columnName + "'";
            return (reader.GetSchemaTable().DefaultView.Count > 0);
        }

        /// <summary>
        /// Delegates to the lazily built Pricebook to ask whether a pricebook applies to the
        /// current user for this entry in this currency.
        /// </summary>
        protected bool IsPricebookApplicabletoCurrentUser (long entryid, long currencyid)
        {
            return this.Pricebook.IsApplicabletoCurrentUser(entryid, currencyid);
        }

        /// <summary>
        /// Delegates to Pricebook for the current user's pricebook price of the entry in the given
        /// currency; it pairs with IsPricebookApplicabletoCurrentUser, which tells whether such a
        /// price applies.
        /// </summary>
        protected decimal GetCurrentUserPricebookPrice (long entryid, long currencyid)
        {
            return this.Pricebook.GetCurrentUserPricebookPrice(entryid, currencyid);
        }

        #endregion

        #region GetInitializedDBCommand

        /// <summary>
        /// Narrows the IDbConnection to DbConnection for the base method, so it works only with
        /// connections that derive from DbConnection, such as SqlConnection; any other
        /// IDbConnection fails the cast with InvalidCastException.
        /// </summary>
        protected DbCommand GetInitializedDBCommand(IDbConnection connection)
        {
            return base.GetInitializedDBCommand((DbConnection)connection);
        }

        /// <summary>
        /// As the one-argument form, with the command text set to the stored procedure's name.
        /// </summary>
        protected DbCommand GetInitializedDBCommand(IDbConnection connection, string proc)
        {
            return base.GetInitializedDBCommand((DbConnection)connection, proc);
        }

        #endregion

        #region Commerce Transaction

        /// <summary>
        /// Returns the manager from CmsTransactionManager.BeginTransaction for this request's
        /// information; it is internal, so only code in this assembly can begin one.
        /// </summary>
        internal CmsTransactionManager BeginTransaction()
        {
            return CmsTransactionManager.BeginTransaction(m_objRI);
        }

        #endregion

        #region GetQuicklink

        /// <summary>
        /// Builds a content quicklink through EkContent, passing empty strings for the two
        /// arguments between host and isPrivate and narrowing contentType from long to int.
        /// </summary>
        protected string GetQuicklink(string link, long contentId, int contentLanguage, long contentType, string host, bool isPrivate)
        {
            return this.Content.GetQuicklink(
                link,
                contentId,
                contentLanguage,
                (int)contentType,
                host,
                "",
                "",
                isPrivate);
        }

        #endregion

        #region GetFilterOperatorString

        /// <summary>
        /// Maps a criteria operator to a SQL comparison fragment with a {0} placeholder for
        /// string.Format. The equality and range forms leave quoting to the caller, so a string
        /// value must arrive already quoted, while the like forms supply their own quotes and
        /// wildcards. For example, GreaterThan with 5 gives "&gt; 5", and Contains with red gives
        /// "like '%red%'".
        /// </summary>
        protected string GetFilterOperatorString(CriteriaFilterOperator filterOperator)
        {
            // Stays empty for any operator not listed below, so formatting the result for such an
            // operator yields an empty fragment.
            string results = "";

            switch (filterOperator)
            {
                case CriteriaFilterOperator.EqualTo:
                    results = "= {0}";
                    break;
                case CriteriaFilterOperator.NotEqualTo:
                    results = "<> {0}";
                    break;
                case CriteriaFilterOperator.GreaterThan:
                    results = "> {0}";
                    break;
                case CriteriaFilterOperator.GreaterThanOrEqualTo:
                    results = ">= {0}";
                    break;
                case CriteriaFilterOperator.LessThan:
                    results = "< {0}";
                    break;
                case CriteriaFilterOperator.LessThanOrEqualTo:
                    results = "<= {0}";
                    break;
                // The three like cases differ only in where % goes: at both ends for Contains, at
                // the end for StartsWith and at the front for EndsWith.
                case CriteriaFilterOperator.Contains:
                    results = "like '%{0}%'";
                    break;
                case CriteriaFilterOperator.StartsWith:
                    results = "like '{0}%'";
                    break;
                case CriteriaFilterOperator.EndsWith:
                    results = "like '%{0}'";
                    break;
            }
            return results;
        }

        #endregion

        #region Common entities

        #region GetItemFromReader

        protected T GetItemFromReader<T>(DbDataReader reader)
        {
            return default(T);
        }

        #endregion

        #region GetEntryGroupFromReader

        /// <summary>
        /// Reads one catalog group row: its id, name, description, owning entry and group type.
        /// Missing ids read as 0.
        /// </summary>
        protected EntryGroupData GetEntryGroupFromReader(DbDataReader reader)
        {
            EntryGroupData entryGroupData = new EntryGroupData();
            entryGroupData.Id = EkFunctions.ReadDbLong(reader["group_id"], 0);
            entryGroupData.Name = EkFunctions.ReadDbString(reader["group_name"]);
            entryGroupData.Description = EkFunctions.ReadDbString(reader["description"]);
            entryGroupData.EntryId = EkFunctions.ReadDbLong(reader["entry_id"], 0);
            // type_id is read as text and parsed with Enum.Parse, so it may hold a member name or
            // a number; an empty value or an unknown name throws ArgumentException.
            entryGroupData.GroupType = (EkEnumeration.EntryGroupType)Enum.Parse(
                typeof(EkEnumeration.EntryGroupType), EkFunctions.ReadDbString(reader["type_id"]));
            return entryGroupData;
        }

        #endregion

        #region GetEntryGroupItemFromReader

        /// <summary>
        /// Reads the row that links a group to an entry, passing 0 as the fallback for each of the
        /// three ids.
        /// </summary>
        protected EntryGroupItemData GetEntryGroupItemFromReader(DbDataReader reader)
        {
            EntryGroupItemData data = new EntryGroupItemData();
            data.Id = EkFunctions.ReadDbLong(reader["item_id"], 0);
            data.GroupId = EkFunctions.ReadDbLong(reader["group_id"], 0);
            data.EntryId = EkFunctions.ReadDbLong(reader["entry_id"], 0);

            return data;
        }

        #endregion

        #region GetCustomerFromReader

        /// <summary>
        /// Reads the customer columns with no prefix; see the two-argument form.
        /// </summary>
        protected CustomerData GetCustomerFromReader(DbDataReader reader)
        {
            return this.GetCustomerFromReader(reader, "");
        }
        /// <summary>
        /// Builds a CustomerData from the current row. The prefix applies only to the order totals,
        /// the billing and shipping ids and IsDeleted, while identity and name columns are always
        /// read bare. For example, prefix "c_" reads c_total_orders and c_billing_id but still
        /// user_name, which matches the columns GetOrderColumnMap(customerPrefix, ...) prefixes.
        /// </summary>
        protected CustomerData GetCustomerFromReader(DbDataReader reader, string prefix)
        {
            CustomerData data = new CustomerData();

            data.Id = EkFunctions.ReadDbLong(reader["customer_id"], 0);

            // Id and UserId both come from customer_id, so the customer id doubles as the user id.
            data.UserId = EkFunctions.ReadDbLong(reader["customer_id"], 0);

            data.UserName = EkFunctions.ReadDbString(reader["user_name"]);

            data.EmailAddress = EkFunctions.ReadDbString(reader["email_address1"]);

            data.FirstName = EkFunctions.ReadDbString(reader["first_name"]);

            data.LastName = EkFunctions.ReadDbString(reader["last_name"]);

            data.DisplayName = EkFunctions.ReadDbString(reader["display_name"]);

            // 0 and 0.00M are passed as fallbacks, so a customer without orders gets zero totals.
            data.TotalOrders = EkFunctions.ReadDbWholeNumber(reader[prefix + "total_orders"], 0);

            data.TotalOrderValue = EkFunctions.ReadDbDecimal(reader[prefix + "order_value"], 0.00M);

            data.BillingAddressId = EkFunctions.ReadDbLong(reader[prefix + "billing_id"], 0);

            data.ShippingAddressId = EkFunctions.ReadDbLong(reader[prefix + "shipping_id"], 0);

            data.IsDeleted = EkFunctions.ReadDbBool(reader[prefix + "IsDeleted"]);

            data.DateCreated = EkFunctions.ReadDbDate(reader["date_created"]);

            return data;
        }

        /// <summary>
        /// Only reads the country id.  Appropriate when only the country Id is returned from the database staement.
        /// </summary>
        protected CountryData GetCountryIdFromReader(DbDataReader reader)
        {
            CountryData data = new CountryData();

            data.Id = EkFunctions.ReadDbWholeNumber(reader["Country_Id"], 0);

            return data;
        }

        /// <summary>
        /// Reads a full country with its id, name, both ISO codes and enabled flag, passing false
        /// as the fallback for the flag.
        /// </summary>
        protected CountryData GetCountryFromReader(DbDataReader reader)
        {
            CountryData data = new CountryData();

            data.Id = EkFunctions.ReadDbWholeNumber(reader["Country_Id"], 0);

            data.Name = EkFunctions.ReadDbString(reader["CountryName"]);

            data.ShortIsoCode = EkFunctions.ReadDbString(reader["ShortIsoCode"]);

            data.LongIsoCode = EkFunctions.ReadDbString(reader["LongIsoCode"]);

            data.Enabled = EkFunctions.ReadDbBool(reader["CountryEnabled"], false);

            return data;
        }

        /// <summary>
        /// Only reads the region id.  Appropriate when only the region Id is returned from the database staement.
        /// </summary>
        protected RegionData GetRegionIdFromReader(DbDataReader reader)
        {
            RegionData data = new RegionData();

            data.Id = EkFunctions.ReadDbLong(reader["Region_Id"], 0);

            return data;
        }

        /// <summary>
        /// Reads a full region including its country id, with false as the fallback for the enabled
        /// flag. On an address row, Country_Id therefore fills both RegionData.CountryId and
        /// CountryData.Id.
        /// </summary>
        protected RegionData GetRegionFromReader(DbDataReader reader)
        {
            RegionData data = new RegionData();

            data.Id = EkFunctions.ReadDbLong(reader["Region_Id"], 0);

            data.CountryId = EkFunctions.ReadDbLong(reader["Country_Id"], 0);

            data.Name = EkFunctions.ReadDbString(reader["RegionName"]);

            data.Code = EkFunctions.ReadDbString(reader["AlphaCode"]);

            data.Enabled = EkFunctions.ReadDbBool(reader["RegionEnabled"], false);

            return data;
        }

        /// <summary>
        /// Builds an address, its region and its country from one joined row. The query must return
        /// the address columns together with Region_Id, RegionName, AlphaCode, RegionEnabled,
        /// Country_Id, CountryName, ShortIsoCode, LongIsoCode and CountryEnabled, because the
        /// reader indexer throws on any missing column.
        /// </summary>
        protected AddressData GetAddressFromReader(DbDataReader reader)
        {
            AddressData data = new AddressData();

            data.Id = EkFunctions.ReadDbLong(reader["address_id"], 0);

            data.Name = EkFunctions.ReadDbString(reader["address_name"]);

            data.Company = EkFunctions.ReadDbString(reader["company"]);

            data.City = EkFunctions.ReadDbString(reader["city"]);

            data.AddressLine1 = EkFunctions.ReadDbString(reader["address_line_1"]);

            data.AddressLine2 = EkFunctions.ReadDbString(reader["address_line_2"]);

            data.PostalCode = EkFunctions.ReadDbString(reader["postal_code"]);

            data.Phone = EkFunctions.ReadDbString(reader["phone"]);

            data.IsValidated = EkFunctions.ReadDbBool(reader["validated"]);

            data.IsCommercial = EkFunctions.ReadDbBool(reader["iscommercial"]);

            data.Region = this.GetRegionFromReader(reader);

            data.Country = this.GetCountryFromReader(reader);

            return data;
        }

        /// <summary>
        /// Builds a price from CurrencyId, SalePrice and ListPrice, passed in that order, then
        /// attaches a recurrence when the row carries one.
        /// </summary>
        protected PricingData GetSinglePriceFromReader(DbDataReader reader)
        {
            PricingData pService = new PricingData(
                EkFunctions.ReadDbWholeNumber(reader["CurrencyId"]),
                EkFunctions.ReadDbDecimal(reader["SalePrice"]),
                EkFunctions.ReadDbDecimal(reader["ListPrice"]));

            // ColumnExists covers queries that select no recurrence columns at all, and the DBNull
            // test skips rows whose price has no recurrence; both tests must pass before any other
            // recurrence column is read.
            if (ColumnExists(reader, "RecurrenceId") && reader["RecurrenceId"] != System.DBNull.Value)
            {
                // The RecurrenceType value is unboxed straight to the enum, so the column must
                // come back as the enum's underlying integer type.
                RecurrenceType type = (RecurrenceType)reader["RecurrenceType"];
                pService.Recurrence = GetRecurrenceFromReader(reader, type);
            }

            return pService;
        }

        /// <summary>
        /// Builds a recurrence of the given type from the row's multiple, DayOfWeekMask, StartDate,
        /// EndDate, intervals and RecurrenceId columns. The monthly and yearly patterns take their
        /// day or month from StartDate rather than from columns of their own.
        /// </summary>
        protected RecurrenceData GetRecurrenceFromReader(DbDataReader reader, RecurrenceType type)
        {
            RecurrenceData data = null;


            // Both dates are read before the switch because three of the cases derive their
            // pattern from the start.
            DateTime start = EkFunctions.ReadDbDate(reader["StartDate"]);
            DateTime end = EkFunctions.ReadDbDate(reader["EndDate"]);

            switch (type)
            {
                // Daily takes only the multiple; StartDate still feeds the common fields set after
                // the switch.
                case RecurrenceType.Daily:
                    data = RecurrenceData.CreateDailyRecurrence(
                        EkFunctions.ReadDbWholeNumber(reader["multiple"]));
                    break;

                // DailyByWeekday is built through the weekly factory, with DayOfWeekMask cast to
                // the RecurrenceDaysOfWeek flags.
                case RecurrenceType.DailyByWeekday:
                    data = RecurrenceData.CreateWeeklyRecurrence(
                        EkFunctions.ReadDbWholeNumber(reader["multiple"]),
                        (RecurrenceDaysOfWeek)EkFunctions.ReadDbWholeNumber(reader["DayOfWeekMask"]));
                    break;

                // Only the day of the month is taken from the start; for example, multiple 2 with
                // a start on day 15 gives CreateMonthlyByDateRecurrence(2, 15).
                case RecurrenceType.MonthlyByDate:
                    data = RecurrenceData.CreateMonthlyByDateRecurrence(
                        EkFunctions.ReadDbWholeNumber(reader["multiple"]), start.Day);
                    break;

                // The whole start value is handed to the factory, not only its day.
                case RecurrenceType.MonthlyByDay:
                    data = RecurrenceData.CreateMonthlyByDayRecurrence(
                        EkFunctions.ReadDbWholeNumber(reader["multiple"]), start);
                    break;

                // Month and day both come from the start; a start with Month 3 and Day 15 gives
                // CreateYearlyRecurrence(multiple, 3, 15).
                case RecurrenceType.Yearly:
                    data = RecurrenceData.CreateYearlyRecurrence(
                        EkFunctions.ReadDbWholeNumber(reader["multiple"]), start.Month, start.Day);

                    break;

                // None and any unlisted type value fall to a non-recurrence, so data is never null
                // when the common fields are set below.
                case RecurrenceType.None:
                default:
                    data = RecurrenceData.CreateNonRecurrence();
                    break;
            }

            // These are assigned after the factory call for every type; the dates go into the UTC
            // properties as read, with no conversion here.
            data.EndDateUtc = end;
            data.StartDateUtc = start;
            // intervals is read without a fallback argument, while RecurrenceId falls back to 0.
            data.Intervals = EkFunctions.ReadDbWholeNumber(reader["intervals"]);
            data.Id = EkFunctions.ReadDbLong(reader["RecurrenceId"], 0);

            return data;
        }

        /// <summary>
        /// Reads the currency columns with no prefix.
        /// </summary>
        protected CurrencyData GetCurrencyFromReader(DbDataReader reader)
        {
            return this.GetCurrencyFromReader(reader, "");
        }

        /// <summary>
        /// Reads a currency, putting the prefix before each column name so the same reader works
        /// when currency columns are aliased in a joined row; prefix "cur_" reads cur_currencyid
        /// and cur_CultureCode. Enabled falls back to true, unlike the country and region flags.
        /// </summary>
        protected CurrencyData GetCurrencyFromReader(DbDataReader reader, string prefix)
        {
            CurrencyData data = new CurrencyData();

            data.Id = EkFunctions.ReadDbWholeNumber(reader[prefix + "currencyid"], 0);

            data.Name = EkFunctions.ReadDbString(reader[prefix + "name"]);

            data.AlphaIsoCode = EkFunctions.ReadDbString(reader[prefix + "alphaisocode"]);

            data.Enabled = EkFunctions.ReadDbBool(reader[prefix + "enabled"], true);

            data.CultureCode = EkFunctions.ReadDbString(reader[prefix + "CultureCode"]);

            return data;
        }
        #endregion
        #region GetProductTypeFromReader

        /// <summary>
        /// Reads a product type row on its own, without the is_default column and without a
        /// thumbnail result set.
        /// </summary>
        protected ProductTypeData GetProductTypeFromReader(DbDataReader reader)
        {
            return this.GetProductTypeFromReader(reader, false, false);
        }

        /// <summary>
        /// Builds a ProductTypeData from an XML configuration row and derives its physical XML path
        /// from the request paths. It can also read is_default and a following result set of
        /// default thumbnails.
        /// </summary>
        protected ProductTypeData GetProductTypeFromReader(DbDataReader reader, bool forFolder, bool withMedia)
        {
            // Stays empty unless withMedia is set, so DefaultThumbnails is an empty list and never
            // null.
            List<ThumbnailDefaultData> dt = new List<ThumbnailDefaultData>();

            ProductTypeData productTypeData = new ProductTypeData();

            productTypeData.Id = EkFunctions.ReadDbLong(reader["xml_collection_id"], 0);
            productTypeData.Title = EkFunctions.ReadDbString(reader["collection_title"]);
            productTypeData.Description = EkFunctions.ReadDbString(reader["collection_description"]);
            productTypeData.EditXslt = EkFunctions.ReadDbString(reader["edit_xslt"]);
            productTypeData.SaveXslt = EkFunctions.ReadDbString(reader["save_xslt"]);
            productTypeData.Xslt1 = EkFunctions.ReadDbString(reader["display_xslt1"]);
            productTypeData.Xslt2 = EkFunctions.ReadDbString(reader["display_xslt2"]);
            productTypeData.Xslt3 = EkFunctions.ReadDbString(reader["display_xslt3"]);
            productTypeData.Xslt4 = EkFunctions.ReadDbString(reader["display_xslt4"]);
            productTypeData.Xslt5 = EkFunctions.ReadDbString(reader["display_xslt5"]);
            productTypeData.XmlSchema = EkFunctions.ReadDbString(reader["xml_schema"]);
            productTypeData.XmlNameSpace = EkFunctions.ReadDbString(reader["xml_namespace"]);
            productTypeData.XmlAdvConfig = EkFunctions.ReadDbString(reader["xml_adv_config"]);
            // DateCreated keeps the date's ToString text and LastEditDate stays a DateTime, while
            // both display fields are formatted for the user's time zone.
            productTypeData.DateCreated = EkFunctions.ReadDbDate(reader["date_created"]).ToString();
            productTypeData.DisplayDateCreated = EkFunctions.FormatDisplayDate(reader["Date_Created"], RequestInformation.UserTimeZone);
            productTypeData.LastEditDate = EkFunctions.ReadDbDate(reader["last_edit_date"]);
            productTypeData.DisplayLastEditDate = EkFunctions.FormatDisplayDate(reader["Last_Edit_Date"], RequestInformation.UserTimeZone);
            productTypeData.UserId = EkFunctions.ReadDbLong(reader["user_id"], 0);
            productTypeData.EditorFirstName = EkFunctions.ReadDbString(reader["last_edit_fname"]);
            productTypeData.EditorLastName = EkFunctions.ReadDbString(reader["last_edit_lname"]);

            // The physical path strips the site's virtual folder from the physical site path and
            // then appends the XML path, both turned into backslash form.
            string sitePath = m_objRI.SitePath;
            // Slashes become backslashes so the site path can be found inside the Windows-style
            // physical path.
            sitePath = string.IsNullOrEmpty(sitePath) ? string.Empty : sitePath.Replace("/", "\\");
            // For example, SitePath /shop/, PhysicalSitePath C:\web\shop\ and XmlPath /shop/xml/
            // give C:\web plus \shop\xml\, which is C:\web\shop\xml\. When SitePath is / the
            // trailing backslash is trimmed instead, so C:\web\ with /xml/ gives C:\web\xml\.
            string physicalSitePath = (sitePath != "\\") ? m_objRI.PhysicalSitePath.Replace(sitePath, string.Empty) : m_objRI.PhysicalSitePath.TrimEnd("\\".ToCharArray());
            productTypeData.PhysicalPath = physicalSitePath + m_objRI.XmlPath.Replace("/", "\\");
            // LogicalPath comes straight from the row; only PhysicalPath is derived.
            productTypeData.LogicalPath = EkFunctions.ReadDbString(reader["logical_path"]);

            productTypeData.DefaultXslt = EkFunctions.ReadDbString(reader["default_xslt"]);
            productTypeData.PackageXslt = EkFunctions.ReadDbString(reader["package_xslt"]);
            productTypeData.PackageDisplayXslt = EkFunctions.ReadDbString(reader["package_display_xslt"]);

            productTypeData.FieldList = EkFunctions.ReadDbString(reader["fieldlist"]);
            // second_config_type holds the catalog entry class as a number, with 0 as the
            // fallback.
            productTypeData.EntryClass = (EkEnumeration.CatalogEntryType)EkFunctions.ReadDbWholeNumber(reader["second_config_type"], 0);
            productTypeData.SubscriptionProvider = EkFunctions.ReadDbString(reader["subscription_provider"]);
            // Only folder queries select is_default, and reading it from any other row would fail
            // on the missing column.
            if (forFolder)
            {
                productTypeData.IsDefault = EkFunctions.ReadDbBool(reader["is_default"], true);
            }
            // Moves the caller's reader to the next result set and drains it, so afterwards the
            // reader no longer points at the product type rows. Pass withMedia only when the
            // product type set holds a single row and the thumbnail rows follow it.
            if (withMedia)
            {
                reader.NextResult();
                while (reader.Read())
                {
                    // Each thumbnail row goes through GetThumbnailDefaultFromReader, so the second
                    // result set must carry file_name_format, height, mediaId, mime_type, title
                    // and width.
                    dt.Add(GetThumbnailDefaultFromReader(reader));
                }
            }
            productTypeData.DefaultThumbnails = dt;
            return productTypeData;
        }

        /// <summary>
        /// Reads one default thumbnail size; its Id comes from the mediaId column, and a missing
        /// height or width reads as 0.
        /// </summary>
        protected ThumbnailDefaultData GetThumbnailDefaultFromReader(DbDataReader reader)
        {
            ThumbnailDefaultData result = new ThumbnailDefaultData();
            result.FileNameFormat = EkFunctions.ReadDbString(reader["file_name_format"]);
            result.Height = EkFunctions.ReadDbWholeNumber(reader["height"], 0);
            result.Id = EkFunctions.ReadDbLong(reader["mediaId"], 0); ;
            result.MimeType = EkFunctions.ReadDbString(reader["mime_type"]);
            result.Title = EkFunctions.ReadDbString(reader["title"]);
            result.Width = EkFunctions.ReadDbWholeNumber(reader["width"], 0);
            return result;
        }
        #endregion

        #endregion
        #region Get Column Maps

        #region Get Warehouse Column Map

        /// <summary>
        /// Returns a fresh map from warehouse properties to the columns of a warehouse row joined
        /// with its address, region and country, so callers may change their copy. The warehouse
        /// Name is the address_name column. Adding the same property twice would throw
        /// ArgumentException when the map is built.
        /// </summary>
        protected Dictionary<WarehouseProperty, string> GetWarehouseColumnMap()
        {
            Dictionary<WarehouseProperty, string> columnMap = new Dictionary<WarehouseProperty, string>();
            columnMap.Add(WarehouseProperty.Id, "warehouse_id");
            columnMap.Add(WarehouseProperty.AddressId, "address_id");
            columnMap.Add(WarehouseProperty.Name, "address_name");
            columnMap.Add(WarehouseProperty.Company, "company");
            columnMap.Add(WarehouseProperty.AddressLine1, "address_line_1");
            columnMap.Add(WarehouseProperty.AddressLine2, "address_line_2");
            columnMap.Add(WarehouseProperty.City, "city");
            columnMap.Add(WarehouseProperty.PostalCode, "postal_code");
            columnMap.Add(WarehouseProperty.Phone, "phone");
            columnMap.Add(WarehouseProperty.Validated, "validated");
            columnMap.Add(WarehouseProperty.IsDefault, "default_warehouse");
            columnMap.Add(WarehouseProperty.RegionId, "region_id");
            columnMap.Add(WarehouseProperty.RegionCode, "AlphaCode");
            columnMap.Add(WarehouseProperty.RegionEnabled, "RegionEnabled");
            columnMap.Add(WarehouseProperty.RegionName, "RegionName");
            columnMap.Add(WarehouseProperty.CountryId, "country_id");
            columnMap.Add(WarehouseProperty.CountryEnabled, "CountryEnabled");
            columnMap.Add(WarehouseProperty.CountryLongCode, "LongIsoCode");
            columnMap.Add(WarehouseProperty.CountryName, "CountryName");
            columnMap.Add(WarehouseProperty.CountryShortCode, "ShortIsoCode");
            columnMap.Add(WarehouseProperty.IsCommercial, "iscommercial");

            return columnMap;
        }
        #endregion

        #region Get OrderColumnMap
        /// <summary>
        /// Uses bare column names for both the customer and the currency columns.
        /// </summary>
        protected Dictionary<OrderProperty, string> GetOrderColumnMap()
        {
            return GetOrderColumnMap("", "");
        }

        /// <summary>
        /// Maps order properties to the columns of an order row joined with customer and currency
        /// rows. customerPrefix covers the same customer columns that GetCustomerFromReader
        /// prefixes, and currencyPrefix covers the columns GetCurrencyFromReader reads, so one
        /// prefix pair serves both this map and those readers.
        /// </summary>
        protected Dictionary<OrderProperty, string> GetOrderColumnMap(string customerPrefix, string currencyPrefix)
        {
            Dictionary<OrderProperty, string> columnMap = new Dictionary<OrderProperty, string>();
            columnMap.Add(OrderProperty.Id, "order_id");
            columnMap.Add(OrderProperty.CustomerId, "customer_id");
            columnMap.Add(OrderProperty.BillingId, "billing_id");
            columnMap.Add(OrderProperty.CreateDate, "created_date");
            columnMap.Add(OrderProperty.RequiredDate, "required_date");
            columnMap.Add(OrderProperty.CompletedDate, "completed_date");
            columnMap.Add(OrderProperty.OrderStatus, "order_status");
            columnMap.Add(OrderProperty.OrderTotal, "order_total");
            columnMap.Add(OrderProperty.HttpHost, "http_host");
            columnMap.Add(OrderProperty.Instrux, "special_instrux");
            columnMap.Add(OrderProperty.VisitorId, "visitor_id");
            columnMap.Add(OrderProperty.ClientIp, "client_ip");
            columnMap.Add(OrderProperty.CurrencyId, "currency_id");
            columnMap.Add(OrderProperty.UsesCoupon, "uses_coupon");
            columnMap.Add(OrderProperty.CustomerType, "customer_type");
            columnMap.Add(OrderProperty.SubtotalAmount, "subtotal");
            columnMap.Add(OrderProperty.ShippingCharge, "shipping_charge");
            columnMap.Add(OrderProperty.ShippingTaxAmount, "shippingtax_charge");
            columnMap.Add(OrderProperty.HandlingCharge, "handling_charge");
            columnMap.Add(OrderProperty.TaxAmount, "tax_charge");
            columnMap.Add(OrderProperty.CouponAmount, "coupon_discount");
            columnMap.Add(OrderProperty.CustomerTotalOrders, customerPrefix + "total_orders");
            columnMap.Add(OrderProperty.CustomerOrderValue, customerPrefix + "order_value");
            // The order's own billing_id stays bare; with customerPrefix c_ the customer's billing
            // id is read as c_billing_id, which keeps the two apart in one row.
            columnMap.Add(OrderProperty.CustomerBillingId, customerPrefix + "billing_id");
            columnMap.Add(OrderProperty.CustomerShippingId, customerPrefix + "shipping_id");
            columnMap.Add(OrderProperty.CustomerIsDeleted, customerPrefix + "IsDeleted");
            columnMap.Add(OrderProperty.CustomerUserName, "user_name");
            columnMap.Add(OrderProperty.CustomerUserPassword, "user_pwd");
            columnMap.Add(OrderProperty.CustomerFirstName, "first_name");
            columnMap.Add(OrderProperty.CustomerLastName, "last_name");
            columnMap.Add(OrderProperty.CustomerEmail1, "email_address1");
            columnMap.Add(OrderProperty.CustomerEmail2, "email_address2");
            columnMap.Add(OrderProperty.CustomerEmail3, "email_address3");
            columnMap.Add(OrderProperty.CustomerMemberShipUser, "membership_user");
            columnMap.Add(OrderProperty.CustomerDisplayName, "display_name");
            columnMap.Add(OrderProperty.CustomerDateCreated, "date_created");
            // The Shadow entries are the joined currency row's columns, kept apart from the
            // order's own currency_id.
            columnMap.Add(OrderProperty.CurrencyIdShadow, currencyPrefix + "currencyid");
            columnMap.Add(OrderProperty.CurrencyNameShadow, currencyPrefix + "name");
            columnMap.Add(OrderProperty.CurrencyAlphaIsoCodeShadow, currencyPrefix + "alphaisocode");
            columnMap.Add(OrderProperty.CurrencyEnabledShadow, currencyPrefix + "enabled");
            columnMap.Add(OrderProperty.CurrencyCultureCodeShadow, currencyPrefix + "CultureCode");
            columnMap.Add(OrderProperty.WorkflowId, "WorkflowId");
            columnMap.Add(OrderProperty.HasTangibleItems, "HasTangibleItems");

            return columnMap;
        }
        #endregion

        #region Get Payment Gateway and OrderPayment ColumnMaps
        /// <summary>
        /// Maps payment properties to order payment columns; AuthCode comes from auth_received, and
        /// the two ids use the paymentId and orderId spellings.
        /// </summary>
        protected Dictionary<OrderPaymentProperty, string> GetOrderPaymentColumnMap()
        {
            Dictionary<OrderPaymentProperty, string> columnMap = new Dictionary<OrderPaymentProperty, string>();
            columnMap.Add(OrderPaymentProperty.PaymentId, "paymentId");
            columnMap.Add(OrderPaymentProperty.OrderId, "orderId");
            columnMap.Add(OrderPaymentProperty.PaymentDate, "payment_date");
            columnMap.Add(OrderPaymentProperty.CapturedDate, "captured_date");

            columnMap.Add(OrderPaymentProperty.PaymentTotal, "payment_total");
            columnMap.Add(OrderPaymentProperty.PaymentType, "payment_type");
            columnMap.Add(OrderPaymentProperty.PaymentGateway, "payment_gateway");
            columnMap.Add(OrderPaymentProperty.TransactionId, "transaction_id");
            columnMap.Add(OrderPaymentProperty.RecurringTransactionId, "recurring_transaction_id");
            columnMap.Add(OrderPaymentProperty.AuthCode, "auth_received");
            columnMap.Add(OrderPaymentProperty.Last4Digits, "last_4_digits");
            columnMap.Add(OrderPaymentProperty.CurrencyId, "currency_id");
            columnMap.Add(OrderPaymentProperty.SettledDate, "settled_date");
            columnMap.Add(OrderPaymentProperty.VoidedDate, "voided_date");
            return columnMap;
        }


        #endregion

        #region Get Content ColumnMap
        /// <summary>
        /// Maps entry properties to the columns of an entry list row, covering content fields,
        /// prices, SKU and tax class, sale flags, dates, ratings, view count and display order.
        /// </summary>
        protected Dictionary<EntryProperty, string> GetEntryColumnMap()
        {
            Dictionary<EntryProperty, string> result = new Dictionary<EntryProperty, string>();

            result.Add(EntryProperty.Id, "Entry_Id");
            result.Add(EntryProperty.ContentLanguage, "content_language");
            result.Add(EntryProperty.FolderId, "folder_id");
            result.Add(EntryProperty.XmlConfigId, "xml_config_Id");
            result.Add(EntryProperty.Title, "content_title");
            // EntryType reads the Type column, the same column the inventory map uses.
            result.Add(EntryProperty.EntryType, "Type");
            result.Add(EntryProperty.LastEditorFirstName, "Last_Edit_fName");
            result.Add(EntryProperty.LastEditorLastName, "Last_Edit_lName");
            result.Add(EntryProperty.CurrencyId, "CurrencyId");
            result.Add(EntryProperty.ListPrice, "ListPrice");
            result.Add(EntryProperty.SalePrice, "SalePrice");
            result.Add(EntryProperty.SKU, "sku_number");
            result.Add(EntryProperty.TaxClass, "tax_class");
            result.Add(EntryProperty.Discontinued, "discontinued");
            result.Add(EntryProperty.Buyable, "buyable");
            result.Add(EntryProperty.Published, "published");
            result.Add(EntryProperty.LastEditDate, "last_edit_date");
            result.Add(EntryProperty.ExpireDate, "end_date");
            result.Add(EntryProperty.DisplayDate, "go_live");
            result.Add(EntryProperty.ContentRatingCount, "content_rating_count");
            result.Add(EntryProperty.ContentRatingAverage, "content_rating_average");
            result.Add(EntryProperty.ContentStatus, "content_status");
            result.Add(EntryProperty.EntryStatus, "entry_status");
            result.Add(EntryProperty.ContentViewCount, "content_view_count");
            result.Add(EntryProperty.Html, "content_html");
            result.Add(EntryProperty.Teaser, "content_teaser");
            result.Add(EntryProperty.Media, "media");
            result.Add(EntryProperty.TaxonomyItemDisplayOrder, "taxonomy_item_display_order");
            // CategoryDisplayOrder reads order_loc, while TaxonomyItemDisplayOrder has its own
            // column.
            result.Add(EntryProperty.CategoryDisplayOrder, "order_loc");
            result.Add(EntryProperty.Searchable, "searchable");

            return result;
        }

        #endregion
        #region Get Inventory ColumnMap
        /// <summary>
        /// Maps inventory properties to the stock columns plus the entry's type, title and id.
        /// </summary>
        protected Dictionary<InventoryProperty, string> GetInventoryColumnMap()
        {
            Dictionary<InventoryProperty, string> result = new Dictionary<InventoryProperty, string>();

            result.Add(InventoryProperty.UnitsInStock, "UnitsInStock");
            result.Add(InventoryProperty.UnitsOnOrder, "UnitsOnOrder");
            result.Add(InventoryProperty.ReorderLevel, "ReorderLevel");
            result.Add(InventoryProperty.EntryType, "Type");
            result.Add(InventoryProperty.EntryTitle, "content_title");
            result.Add(InventoryProperty.EntryId, "EntryId");


            return result;
        }
        #endregion
        #region Get Pricebook ColumnMap

        /// <summary>
        /// Maps pricebook properties; Enabled reads IsEnabled and LastEditDate reads date_modified.
        /// </summary>
        protected Dictionary<PricebookProperty, string> GetPricebookColumnMap()
        {
            Dictionary<PricebookProperty, string> result = new Dictionary<PricebookProperty, string>();

            result.Add(PricebookProperty.Id, "PriceBookId");
            result.Add(PricebookProperty.Description, "Description");
            result.Add(PricebookProperty.LastEditDate, "date_modified");
            result.Add(PricebookProperty.Name, "Name");
            result.Add(PricebookProperty.Enabled, "IsEnabled");

            return result;
        }

        #endregion
        #endregion

        /// <summary>
        /// Serializes a gallery into the mediadata XML that GetMediaData parses, with one image
        /// element per image and its thumbnails nested under Thumbnails. Values are appended as
        /// given, and IncludedInGallery is written as 1 or 0. Images and each Thumbnails list must
        /// be non-null because foreach over null throws; an empty Images list gives only the
        /// mediadata element.
        /// </summary>
        public string GetMediaXml(MediaGalleryData mediaData)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("<mediadata>");
            foreach (ImageMediaData m in mediaData.Images)
            {
                sb.Append("<image>");
                sb.Append("<FileName>").Append(m.FileName).Append("</FileName>");
                sb.Append("<FilePath>").Append(m.FilePath).Append("</FilePath>");
                sb.Append("<Id>").Append(m.Id.ToString()).Append("</Id>");
                sb.Append("<MimeType>").Append(m.MimeType).Append("</MimeType>");
                sb.Append("<Sequence>").Append(m.Sequence.ToString()).Append("</Sequence>");
                sb.Append("<Title>").Append(m.Title).Append("</Title>");
                sb.Append("<AltText>").Append(m.Alt).Append("</AltText>");
                sb.Append("<GalleryImage>").Append(m.IncludedInGallery ? "1" : "0").Append("</GalleryImage>");
                sb.Append("<Thumbnails>");
                // Thumbnails are written inside their image, matching the Thumbnails/Thumbnail
                // path GetMediaData selects.
                foreach (ThumbnailData t in m.Thumbnails)
                {
                    sb.Append("<Thumbnail>");
                    sb.Append("<FileName>").Append(t.FileName).Append("</FileName>");
                    sb.Append("<FilePath>").Append(t.FilePath).Append("</FilePath>");
                    sb.Append("<Id>").Append(t.Id.ToString()).Append("</Id>");
                    sb.Append("<MimeType>").Append(t.MimeType).Append("</MimeType>");
                    sb.Append("<Sequence>").Append(t.Sequence.ToString()).Append("</Sequence>");
                    sb.Append("<Title>").Append(t.Title).Append("</Title>");
                    sb.Append("<Height>").Append(t.Height.ToString()).Append("</Height>");
                    sb.Append("<Width>").Append(t.Width.ToString()).Append("</Width>");
                    sb.Append("</Thumbnail>");
                }
                sb.Append("</Thumbnails>");
                sb.Append("</image>");
            }
            sb.Append("</mediadata>");
            return sb.ToString();
        }

        /// <summary>
        /// Parses mediadata XML back into a gallery for the given entry. An empty string yields a
        /// gallery with no images, and every child element is optional: a missing one leaves that
        /// field at its default.
        /// </summary>
        protected MediaGalleryData GetMediaData(string mediaXml, long entryId)
        {
            MediaGalleryData mediaData = new MediaGalleryData();
            // ObjectId is set even when there is no XML, so an empty gallery still names its
            // entry.
            mediaData.ObjectId = entryId;
            List<ImageMediaData> imageInfo = new List<ImageMediaData>();
            // Only the exact empty string skips parsing.
            if (mediaXml != "")
            {
                XmlDocument objData = new XmlDocument();
                // LoadXml throws XmlException on malformed text, and nothing here catches it.
                objData.LoadXml(mediaXml);
                // The path is relative to the document, so the root element must be mediadata.
                XmlNodeList objList = objData.SelectNodes("mediadata/image");
                if (objList != null)
                {
                    for (int i = 0; i < objList.Count; i++)
                    {
                        ImageMediaData imageData = new ImageMediaData();
                        XmlNode tempNode;
                        XmlNodeList thumbList;
                        List<ThumbnailData> thumbnails = new List<ThumbnailData>();
                        // FileName, Title and AltText take InnerXml, so escaped characters and
                        // child markup come back as written in the XML, while the other fields
                        // take the decoded InnerText.
                        tempNode = objList[i].SelectSingleNode("FileName");
                        if (tempNode != null)
                        {
                            imageData.FileName = EkFunctions.ReadDbString(tempNode.InnerXml);
                        }
                        tempNode = objList[i].SelectSingleNode("FilePath");
                        if (tempNode != null)
                        {
                            imageData.FilePath = EkFunctions.ReadDbString(tempNode.InnerText);
                        }
                        tempNode = objList[i].SelectSingleNode("Id");
                        if (tempNode != null)
                        {
                            imageData.Id = EkFunctions.ReadDbLong(tempNode.InnerText, 0);
                        }
                        tempNode = objList[i].SelectSingleNode("MimeType");
                        if (tempNode != null)
                        {
                            imageData.MimeType = EkFunctions.ReadDbString(tempNode.InnerText);
                        }
                        tempNode = objList[i].SelectSingleNode("Sequence");
                        if (tempNode != null)
                        {
                            // 0 is passed as the fallback for the sequence, as it is for the id
                            // and the thumbnail sizes.
                            imageData.Sequence = EkFunctions.ReadIntegerValue(tempNode.InnerText, 0);
                        }
                        tempNode = objList[i].SelectSingleNode("Title");
                        if (tempNode != null)
                        {
                            imageData.Title = EkFunctions.ReadDbString(tempNode.InnerXml);
                        }
                        tempNode = objList[i].SelectSingleNode("AltText");
                        if (tempNode != null)
                        {
                            imageData.Alt = EkFunctions.ReadDbString(tempNode.InnerXml);
                        }
                        tempNode = objList[i].SelectSingleNode("GalleryImage");
                        if (tempNode != null)
                        {
                            imageData.IncludedInGallery = EkFunctions.ReadDbBool(tempNode.InnerText);
                        }
                        // Thumbnails are looked up only under the image's own Thumbnails wrapper,
                        // so Thumbnail elements placed anywhere else are ignored.
                        thumbList = objList[i].SelectNodes("Thumbnails/Thumbnail");
                        if (thumbList != null)
                        {
                            if (thumbList.Count > 0)
                            {
                                for (int j = 0; j < thumbList.Count; j++)
                                {
                                    // Each thumbnail follows the same optional-element rules as
                                    // its image, with Height and Width added.
                                    ThumbnailData thumbData = new ThumbnailData();
                                    tempNode = thumbList[j].SelectSingleNode("FileName");
                                    if (tempNode != null)
                                    {
                                        thumbData.FileName = EkFunctions.ReadDbString(tempNode.InnerXml);
                                    }
                                    tempNode = thumbList[j].SelectSingleNode("FilePath");
                                    if (tempNode != null)
                                    {
                                        thumbData.FilePath = EkFunctions.ReadDbString(tempNode.InnerText);
                                    }
                                    tempNode = thumbList[j].SelectSingleNode("Id");
                                    if (tempNode != null)
                                    {
                                        thumbData.Id = EkFunctions.ReadDbLong(tempNode.InnerText, 0);
                                    }
                                    tempNode = thumbList[j].SelectSingleNode("MimeType");
                                    if (tempNode != null)
                                    {
                                        thumbData.MimeType = EkFunctions.ReadDbString(tempNode.InnerText);
                                    }
                                    tempNode = thumbList[j].SelectSingleNode("Sequence");
                                    if (tempNode != null)
                                    {
                                        thumbData.Sequence = EkFunctions.ReadIntegerValue(tempNode.InnerText, 0);
                                    }
                                    tempNode = thumbList[j].SelectSingleNode("Title");
                                    if (tempNode != null)
                                    {
                                        thumbData.Title = EkFunctions.ReadDbString(tempNode.InnerXml);
                                    }
                                    tempNode = thumbList[j].SelectSingleNode("Height");
                                    if (tempNode != null)
                                    {
                                        thumbData.Height = EkFunctions.ReadIntegerValue(tempNode.InnerText, 0);
                                    }
                                    tempNode = thumbList[j].SelectSingleNode("Width");
                                    if (tempNode != null)
                                    {
                                        thumbData.Width = EkFunctions.ReadIntegerValue(tempNode.InnerText, 0);
                                    }

                                    // Thumbnails and images are added in document order, which
                                    // keeps each Sequence paired with its position as written.
                                    thumbnails.Add(thumbData);
                                }
                            }
                        }
                        // The list is assigned even when empty, so a parsed image never has null
                        // Thumbnails.
                        imageData.Thumbnails = thumbnails;
                        imageInfo.Add(imageData);
                    }
                }
            }
            // Images is always assigned, and it is empty when there is no XML or no image
            // elements.
            mediaData.Images = imageInfo;
            return mediaData;
        }
    }
}
