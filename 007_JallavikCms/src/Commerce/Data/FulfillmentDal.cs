/*
 * Reads and writes commerce orders, their shipment parts, line items, kit options and payments,
 * and builds order reports from the same data. Most public methods first call IsCommerceEnabled
 * and, when commerce is off, return null, an empty list, zero or their input unchanged. Reads run
 * stored procedures or queries built from a Criteria object, then map rows through the private
 * reader helpers at the end. GetOrder and GetOrderByTransactionId fold a flat row set into one
 * order with parts and lines, then load kit options, payments and coupons with further queries.
 * Writes open their own connection or, when given a DbTransaction, run on that transaction's
 * connection, so a caller can create an order, its parts, lines and payments together and commit
 * once. The inherited Command and Connection members are reassigned on every call and disposed
 * when that call's using block ends.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Collections.Generic;

using Jallavik.Cms.Commerce;
using Jallavik.Cms.Commerce.Reporting;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Gets its connection, command, parameter and id helpers from CommerceDal and declares no
    /// fields here, so the only state kept between steps is in the inherited Command and Connection
    /// members and in the objects passed in.
    /// </summary>
    public class FulfillmentDal : CommerceDal
    {
        /// <summary>
        /// Passes the request information to CommerceDal; the methods below read the currency id,
        /// language ids and connection string from it through m_objRI and RequestInformation.
        /// </summary>
        public FulfillmentDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Loads one order with its parts, lines, kit options, payments and applied coupons. The
        /// order id is sent to the detail procedure together with the request's currency id and its
        /// current and default content language ids. GetOrderDetailFromReader does the folding and
        /// the follow-up queries, so this returns null when the procedure yields no rows.
        /// </summary>
        public OrderData GetOrder(long orderId)
        {
            // When commerce is disabled the result is null, the same value returned for an order
            // id that matches nothing.
            if (!IsCommerceEnabled())
            {
                return null;
            }
            OrderData orderData = null;
            DbDataReader reader = null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(dbConnection)))
                    {
                        Command.CommandText = Proc_Order_GetDetail;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("orderId", orderId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("currencyId", this.m_objRI.CommerceSettings.CurrencyId, DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("currentLanguageId", this.m_objRI.ContentLanguage, DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("defaultLanguageId", this.m_objRI.DefaultContentLanguage, DbType.Int32, 4));
                        dbConnection.Open();
                        reader = Command.ExecuteReader();
                        // GetOrderDetailFromReader consumes every row of this reader before it
                        // starts its follow-up queries, which run through their own connections
                        // while this one is still open.
                        orderData = this.GetOrderDetailFromReader(reader);
                    }
                }

            }
            catch (SqlException ex)
            {
                // Only SqlException is caught here, so other failures, such as an Enum.Parse error
                // while mapping a row, leave the method without being logged by it.
                EkException.LogException(ex);
                throw;
            }
            return orderData;
        }

        /// <summary>
        /// Follows the same path as GetOrder, but finds the order by the gateway's transaction id,
        /// its recurring transaction id and the gateway name, each sent as a string parameter of
        /// size 255. The result is null when commerce is off or no order matches.
        /// </summary>
        public OrderData GetOrderByTransactionId(string transactionId, string recurringTransactionId, string paymentGateway)
        {
            if (!IsCommerceEnabled())
            {
                return null;
            }
            OrderData orderData = null;
            DbDataReader reader = null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(dbConnection)))
                    {
                        Command.CommandText = Proc_Order_GetByTransactionId;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("transactionId", transactionId, DbType.String, 255));
                        Command.Parameters.Add(base.InParameter("recurringTransactionId", recurringTransactionId, DbType.String, 255));
                        Command.Parameters.Add(base.InParameter("paymentGateway", paymentGateway, DbType.String, 255));
                        Command.Parameters.Add(base.InParameter("currencyId", this.m_objRI.CommerceSettings.CurrencyId, DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("currentLanguageId", this.m_objRI.ContentLanguage, DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("defaultLanguageId", this.m_objRI.DefaultContentLanguage, DbType.Int32, 4));
                        dbConnection.Open();
                        reader = Command.ExecuteReader();
                        orderData = this.GetOrderDetailFromReader(reader);
                    }
                }

            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return orderData;
        }

        /// <summary>
        /// Returns one page of orders matching criteria and writes the total number of matches back
        /// into criteria.PagingInfo.TotalRecords, which GetReport reads after calling this. The
        /// column map turns OrderProperty values into view columns, with customer and currency
        /// columns under the customer_ and currency_ prefixes that GetOrderFromReader and its
        /// helpers read.
        /// </summary>
        public List<OrderData> GetOrderList(Criteria<OrderProperty> criteria)
        {
            if (!IsCommerceEnabled())
            {
                return new List<OrderData>();
            }
            List<OrderData> orderList = new List<OrderData>();

            Dictionary<OrderProperty, string> fieldMap = this.GetOrderColumnMap("customer_", "currency_");
            try
            {

                using (Connection = base.GetInitializedDBConnection())
                {
                    using (DbCommand command = base.GetInitializedDBCommand(Connection))
                    {
                        // PopulateCommand writes the query over View_OrderList into the command;
                        // the reader below expects two result sets back from it.
                        criteria.PopulateCommand(command, fieldMap, View_OrderList);

                        Connection.Open();

                        // CloseConnection closes the connection as soon as the reader is disposed,
                        // before the outer using disposes Connection.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                orderList.Add(this.GetOrderFromReader(reader, true));
                            }
                            // The second result set holds one row whose first column is the count
                            // of all matching orders across every page. For example, 57 matching
                            // orders at 20 per page give 20 rows above but TotalRecords of 57.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return orderList;
        }

        /// <summary>
        /// Works like GetOrderList, but over View_ProductOrders and limited to orders that contain
        /// productId. TotalRecords on criteria is set the same way.
        /// </summary>
        public List<OrderData> GetProductOrderList(long productId, Criteria<OrderProperty> criteria)
        {
            if (!IsCommerceEnabled())
            {
                return new List<OrderData>();
            }
            List<OrderData> orderList = new List<OrderData>();

            Dictionary<OrderProperty, string> fieldMap = this.GetOrderColumnMap("customer_", "currency_");
            // ProductId gets its own entry pointing at the view's Product_Id column.
            // Dictionary.Add throws if the map returned by GetOrderColumnMap already holds that
            // key.
            fieldMap.Add(OrderProperty.ProductId, "Product_Id");
            // The filter is added to the caller's criteria object and is still there after the
            // call returns.
            criteria.AddFilter(OrderProperty.ProductId, CriteriaFilterOperator.EqualTo, productId);
            try
            {

                using (Connection = base.GetInitializedDBConnection())
                {
                    using (DbCommand command = base.GetInitializedDBCommand(Connection))
                    {
                        criteria.PopulateCommand(command, fieldMap, View_ProductOrders);

                        Connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                orderList.Add(this.GetOrderFromReader(reader, true));
                            }
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return orderList;
        }

        /// <summary>
        /// Builds an OrderReportData from up to four queries plus a final GetOrderList call:
        /// per-date totals, a coupon count, a customer-type count and, optionally, the top
        /// products. It then reads the current page of orders and works out the opposite count of
        /// each split from the total. Along the way it changes criteria: the page size, the
        /// aggregation flags, temporary filters and a rewritten product filter.
        /// </summary>
        public OrderReportData GetReport(Criteria<OrderProperty> criteria, int topProducts, EkEnumeration.TopProductsSortType sortBy)
        {
            if (!IsCommerceEnabled())
            {
                return new OrderReportData();
            }
            // These flags record which side of each split was counted by a query, so that the
            // other side can be worked out from the total at the end.
            bool filteringByNewCustomer = false;
            bool filteringByReturningCustomer = false;
            // Saved here so the page size can be put back after the statistics query raises it to
            // 10000.
            int currentPageSize = criteria.PagingInfo.RecordsPerPage;

            List<CriteriaFilter<OrderProperty>> productIdFilters = null;
            CriteriaFilter<OrderProperty> couponFilter = null;
            OrderReportData report = new OrderReportData();
            Dictionary<OrderProperty, string> fieldMap = this.GetOrderColumnMap("customer_", "currency_");
            try
            {
                // A single ProductId filter is rewritten as an OrderId IN subquery over
                // order_parts and order_lineitems, because these queries run on View_OrderList
                // and, unlike in GetProductOrderList, no ProductId entry is added to the map. With
                // zero filters, several filters or a value that does not parse, criteria is left
                // as it is. The rewrite stays on the caller's criteria after the call.
                productIdFilters = criteria.FindAllFieldFilters(OrderProperty.ProductId);
                long productId;
                if (productIdFilters != null && productIdFilters.Count == 1)
                {
                    productId = 0;
                    // The value is put into the subquery only as the parsed long. For example, a
                    // filter value of "42" gives ... where l.product_id = 42.
                    if (long.TryParse(productIdFilters[0].Value.ToString(), out productId))
                    {
                        string subQueryProductCriteria = String.Concat("select p.order_id from order_parts p INNER JOIN order_lineitems l ON p.part_id = l.part_id where l.product_id = ", productId);
                        criteria.AddFilter(OrderProperty.OrderId, CriteriaFilterOperator.In, subQueryProductCriteria);
                        criteria.Filters.Remove(productIdFilters[0]);
                    }
                }

                // Build a list of orders only for the purpose of calculating statistics.
                criteria.PagingInfo.RecordsPerPage = 10000;
                // RecordsPerPage was raised to 10000 just above, so the page read by this query
                // can hold up to that many orders for the per-date statistics.
                using (Connection = base.GetInitializedDBConnection())
                {
                    using (DbCommand command = base.GetInitializedDBCommand(Connection))
                    {
                        // With UseAggregation off the command returns order rows. Each row is
                        // passed to report.Dates.AddOrder with its creation date, its order_total
                        // (0.00 when null, through the default given to ReadDbDecimal) and its
                        // currency id.
                        criteria.UseAggregation = false;
                        criteria.PopulateCommand(command, fieldMap, View_OrderList);

                        Connection.Open();

                        // CloseConnection is not used here; the connection closes when the
                        // surrounding using disposes it.
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                report.Dates.AddOrder((DateTime)EkFunctions.ReadDbDate(reader["created_date"]), EkFunctions.ReadDbDecimal(reader["order_total"], 0.00M), EkFunctions.ReadDbLong(reader["currency_id"]));
                            }
                        }
                    }
                }

                using (Connection = base.GetInitializedDBConnection())
                {
                    using (DbCommand command = base.GetInitializedDBCommand(Connection))
                    {
                        // Counts one side of the coupon split. With no caller filter on
                        // UsesCoupon, a temporary UsesCoupon = true filter is added and the count
                        // goes to WithCoupons. A caller filter of true also fills WithCoupons, and
                        // a caller filter of false fills WithoutCoupons instead.
                        couponFilter = criteria.FindFieldFilter(OrderProperty.UsesCoupon);
                        bool tempCouponFilterAdded = couponFilter == null;
                        if (couponFilter == null)
                        {
                            criteria.AddFilter(OrderProperty.UsesCoupon, CriteriaFilterOperator.EqualTo, true);
                            filteringByNewCustomer = true;
                        }
                        else if ((bool)couponFilter.Value)
                        {
                            filteringByNewCustomer = true;
                        }
                        // With UseAggregation on and AggregateField set, the command is read with
                        // ExecuteScalar as a single count. A null result becomes 0 through the
                        // default passed to ReadDbLong.
                        criteria.UseAggregation = true;
                        criteria.AggregateField = OrderProperty.UsesCoupon;

                        criteria.PopulateCommand(command, fieldMap, View_OrderList);

                        Connection.Open();
                        if (filteringByNewCustomer)
                        {
                            report.WithCoupons = EkFunctions.ReadDbLong(command.ExecuteScalar(), 0);
                        }
                        else
                        {
                            report.WithoutCoupons = EkFunctions.ReadDbLong(command.ExecuteScalar(), 0);
                        }
                        // Removing the last entry of Filters depends on AddFilter having appended
                        // the temporary filter at the end. The removal runs only when
                        // ExecuteScalar did not throw.
                        if (tempCouponFilterAdded)
                        {
                            criteria.Filters.RemoveAt(criteria.Filters.Count - 1);
                        }
                    }
                }

                using (Connection = base.GetInitializedDBConnection())
                {
                    using (DbCommand command = base.GetInitializedDBCommand(Connection))
                    {
                        // Same pattern for the customer-type split, with couponFilter now holding
                        // the CustomerType filter. A missing filter adds a temporary Returning
                        // filter and the count goes to ByReturningCustomers. A caller filter on
                        // Returning also fills ByReturningCustomers, and a caller filter on any
                        // other customer type fills ByNewCustomers.
                        couponFilter = criteria.FindFieldFilter(OrderProperty.CustomerType);
                        bool tempCouponFilterAdded = couponFilter == null;
                        if (couponFilter == null)
                        {
                            criteria.AddFilter(OrderProperty.CustomerType, CriteriaFilterOperator.EqualTo, EkEnumeration.CustomerType.Returning);
                            filteringByReturningCustomer = true;
                        }
                        else if ((EkEnumeration.CustomerType)couponFilter.Value == EkEnumeration.CustomerType.Returning)
                        {
                            filteringByReturningCustomer = true;
                        }
                        criteria.UseAggregation = true;
                        criteria.AggregateField = OrderProperty.CustomerType;

                        criteria.PopulateCommand(command, fieldMap, View_OrderList);

                        Connection.Open();
                        if (filteringByReturningCustomer)
                        {
                            report.ByReturningCustomers = EkFunctions.ReadDbLong(command.ExecuteScalar(), 0);
                        }
                        else
                        {
                            report.ByNewCustomers = EkFunctions.ReadDbLong(command.ExecuteScalar(), 0);
                        }
                        if (tempCouponFilterAdded)
                        {
                            criteria.Filters.RemoveAt(criteria.Filters.Count - 1);
                        }
                    }
                }

                // Top products are queried only when topProducts is positive; zero or a negative
                // value leaves report.TopProducts as the new OrderReportData set it.
                if (topProducts > 0)
                {
                    using (Connection = base.GetInitializedDBConnection())
                    {
                        using (DbCommand command = base.GetInitializedDBCommand(Connection))
                        {
                            List<OrderTopProductData> products = new List<OrderTopProductData>();
                            string conditions = "";
                            string order = "";

                            // GenerateSql supplies the criteria's WHERE conditions for a
                            // hand-written grouped query over View_ProductOrders. Its order output
                            // is not used, because sortBy fixes the ORDER BY.
                            criteria.GenerateSql(command, fieldMap, out conditions, out order);
                            command.CommandType = CommandType.Text;

                            // For example, topProducts 5 and sortBy Quantity give SELECT top 5 ...
                            // Group by product_id, product_title order by SUM(quantity) desc, and
                            // any other sortBy orders by sum(price_total). Empty conditions drop
                            // the where clause. The totalsold and totalvalue aliases are the
                            // column names GetTopProductFromReader reads.
                            command.CommandText = String.Format(@"SELECT top {0} product_id, product_title, SUM(quantity) as totalsold, SUM(price_total) as totalvalue 
                                        FROM {1} 
                                        {2}
                                        Group by product_id, product_title 
                                        order by {3} desc",
                                topProducts,
                                View_ProductOrders,
                                (conditions != "" ? "where " + conditions : ""),
                                sortBy == EkEnumeration.TopProductsSortType.Quantity ? "SUM(quantity)" : "sum(price_total)");
                            Connection.Open();
                            using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (reader.Read())
                                {
                                    products.Add(this.GetTopProductFromReader(reader));
                                }
                            }
                            report.TopProducts = products;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // The exception is logged and rethrown before any of the restore steps below run.
                EkException.LogException(ex);
                throw;
            }

            // restore a few things before we potentially return
            criteria.PagingInfo.RecordsPerPage = currentPageSize;
            // Aggregation is switched off again so that GetOrderList gets order rows, read with
            // the caller's original page size and any rewritten product filter.
            criteria.UseAggregation = false;

            report.Orders = this.GetOrderList(criteria);

            // TotalOrders comes from the TotalRecords that GetOrderList just set, with the
            // temporary filters already removed. The uncounted side of each split is TotalOrders
            // minus the counted side. For example, 40 orders with WithCoupons counted as 12 give
            // WithoutCoupons 28, and ByReturningCustomers 15 gives ByNewCustomers 25.
            report.TotalOrders = (long)criteria.PagingInfo.TotalRecords;
            if (filteringByNewCustomer)
            {
                report.WithoutCoupons = report.TotalOrders - report.WithCoupons;
            }
            else
            {
                report.WithCoupons = report.TotalOrders - report.WithoutCoupons;
            }
            if (filteringByReturningCustomer)
            {
                report.ByNewCustomers = report.TotalOrders - report.ByReturningCustomers;
            }
            else
            {
                report.ByReturningCustomers = report.TotalOrders - report.ByNewCustomers;
            }

            return report;
        }

        /// <summary>
        /// Inserts the order header inside the caller's transaction. transaction must not be null:
        /// its Connection is used directly and no connection is opened here. An Id of 0 is first
        /// replaced by the next id from GetTableMaxID for the orders table. The procedure's scalar
        /// result must equal that id, or a generic exception is thrown.
        /// </summary>
        public long CreateOrder(OrderData orderData, DbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return 0L;
            }
            long result = 0L;
            if (orderData.Id == 0L)
            {
                // The new id is written onto orderData before the insert, so the caller's object
                // carries it even if the insert then fails.
                orderData.Id = base.GetTableMaxID(TABLE_ORDERS, 1);
            }
            try
            {
                using (Command = (base.GetInitializedDBCommand(transaction.Connection)))
                {
                    Command.Transaction = transaction;
                    Command.CommandText = Proc_createOrder;
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.Add(base.InParameter("orderid", orderData.Id, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("customerid", orderData.Customer.Id, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("billingid", orderData.BillingAddressId, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("status", orderData.Status, DbType.Int32, 4));
                    Command.Parameters.Add(base.InParameter("specialinstrux", orderData.SpecialInstructions, DbType.String, 255));
                    Command.Parameters.Add(base.InParameter("httphost", orderData.HttpHost, DbType.String, 100));
                    Command.Parameters.Add(base.InParameter("visitor_id", orderData.VisitorId, DbType.String, 50));
                    Command.Parameters.Add(base.InParameter("client_ip", orderData.ClientIP, DbType.String, 50));
                    Command.Parameters.Add(base.InParameter("currencyId", orderData.Currency.Id, DbType.Int32, 4));
                    Command.Parameters.Add(base.InParameter("usescoupon", orderData.CouponUsed, DbType.Boolean, 4));
                    // CustomerType is sent as the Int32 given by GetHashCode; GetOrderFromReader
                    // turns the stored customer_type back into the enum with Enum.Parse.
                    Command.Parameters.Add(base.InParameter("customerType", orderData.CustomerType.GetHashCode(), DbType.Int32, 4));
                    result = EkFunctions.ReadDbLong(Command.ExecuteScalar(), 0);
                }
                // A scalar read as 0, or any id other than the one sent, counts as failure. The
                // exception thrown here is not a SqlException, so the catch below lets it pass
                // unchanged.
                if (result != orderData.Id)
                {
                    throw new Exception("Error");
                }
            }
            catch (SqlException ex)
            {
                // SqlExceptions are handed to EkException.ThrowException instead of being rethrown
                // here.
                EkException.ThrowException(ex);
            }
            return result;
        }

        /// <summary>
        /// Inserts one shipment part of an order on the caller's transaction, which must not be
        /// null. A new PartId is taken from GetTableMaxID on every call, replacing any id already
        /// on partData. That id is returned after ExecuteNonQuery; nothing the procedure returns is
        /// read.
        /// </summary>
        public long CreateOrderPart(OrderPartData partData, DbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return 0L;
            }

            partData.PartId = base.GetTableMaxID("order_parts", 1);
            try
            {
                using (Command = (base.GetInitializedDBCommand(transaction.Connection)))
                {
                    Command.Transaction = transaction;
                    Command.CommandText = Proc_createOrderPart;
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.Add(base.InParameter("partid", partData.PartId, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("orderid", partData.OrderId, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("shippingMethod", partData.ShippingMethod, DbType.String, 100));
                    Command.Parameters.Add(base.InParameter("subtotal", partData.Subtotal, DbType.Decimal, 4));
                    Command.Parameters.Add(base.InParameter("parttotal", partData.PartTotal, DbType.Decimal, 4));
                    Command.Parameters.Add(base.InParameter("status", partData.Status, DbType.Int32, 4));
                    Command.Parameters.Add(base.InParameter("taxcharge", partData.TaxTotal, DbType.Decimal, 4));
                    Command.Parameters.Add(base.InParameter("handlingCharge", partData.HandlingTotal, DbType.Decimal, 4));
                    Command.Parameters.Add(base.InParameter("shippingCharge", partData.ShippingTotal, DbType.Decimal, 4));
                    Command.Parameters.Add(base.InParameter("trackingNumber", partData.TrackingNumber, DbType.String, 100));
                    Command.Parameters.Add(base.InParameter("addressId", partData.ShippingAddressId, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("shippingtaxcharge", partData.ShippingTaxTotal, DbType.Decimal, 4));
                    // A DateShipped of DateTime.MinValue stands for a part with no ship date, so
                    // the dateShipped parameter is left off the command.
                    if (!(partData.DateShipped ==  DateTime.MinValue))
                    {
                        Command.Parameters.Add(base.InParameter("dateShipped", partData.DateShipped, DbType.DateTime, 4));
                    }
                    
                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return partData.PartId;
        }

        /// <summary>
        /// Inserts one line item under the part given by OrderPartId, on the caller's transaction.
        /// A LineItemId of 0 is filled from GetTableMaxID for the line-item table first. The
        /// procedure's scalar must return that same id; otherwise an exception is thrown inside the
        /// using, so the command is disposed as it propagates.
        /// </summary>
        public long CreateOrderLine(OrderLineData lineData, DbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return 0L;
            }

            long result = 0L;

            if (lineData.LineItemId == 0L)
            {
                lineData.LineItemId = base.GetTableMaxID(Table_Order_LineItems, 1);
            }
            try
            {
                using (Command = (base.GetInitializedDBCommand(transaction.Connection)))
                {
                    Command.Transaction = transaction;
                    Command.CommandText = Proc_Order_CreateLine;
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.Add(base.InParameter("lineitemid", lineData.LineItemId, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("partid", lineData.OrderPartId, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("productid", lineData.ProductId, DbType.Int64, 8));
                    Command.Parameters.Add(base.InParameter("productTitle", lineData.ProductTitle, DbType.String, 200));
                    // ItemType is sent as its int value; GetLineFromReader parses product_type
                    // back into CatalogEntryType.
                    Command.Parameters.Add(base.InParameter("productType", (int)lineData.ItemType, DbType.Int32, 4));
                    Command.Parameters.Add(base.InParameter("productLanguage", lineData.ProductLanguage, DbType.Int32, 4));
                    Command.Parameters.Add(base.InParameter("quantity", lineData.Quantity, DbType.Int32, 4));
                    Command.Parameters.Add(base.InParameter("priceeach", lineData.PriceEach, DbType.Decimal, 4));
                    Command.Parameters.Add(base.InParameter("pricetotal", lineData.PriceTotal, DbType.Decimal, 4));
                    // variantid is sent only when VariantId is positive; a VariantId of 0 or less
                    // leaves the parameter off.
                    if (lineData.VariantId > 0)
                    {
                        Command.Parameters.Add(base.InParameter("variantid", lineData.VariantId, DbType.Int64, 8));
                    }
                    result = EkFunctions.ReadDbLong(Command.ExecuteScalar(), 0);
                    if (result != lineData.LineItemId)
                    {
                        throw new Exception("An error occured while adding the line item.  A line Id was not returned.");
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return result;
        }

        /// <summary>
        /// Links a basket item's configuration to a created line item. hasTransaction is true when
        /// transaction is null; in that case the command runs on the connection opened here.
        /// Otherwise the command runs on the transaction's connection and joins the transaction,
        /// and the local connection is created but never opened.
        /// </summary>
        public void CreateOrderLineConfig(long basketItemId, long lineItemId, DbTransaction transaction)
        {
            bool hasTransaction = transaction == null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.CommandText = Proc_createOrderItemConfig;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("lineitemid", lineItemId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("basketitemid", basketItemId, DbType.Int64, 8));
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Writes the totals, status, ids and other fields of an order and returns the same
        /// orderData. An Id of 0 is first replaced by a new id from GetTableMaxID. A local
        /// connection is created only when no transaction is passed. C# accepts a null resource in
        /// using, and the transaction branch never touches dbConnection.
        /// </summary>
        public OrderData UpdateOrder(OrderData orderData, DbTransaction transaction = null)
        {
            if (!IsCommerceEnabled())
            {
                return orderData;
            }
            bool hasTransaction = transaction == null;
            if (orderData.Id == 0L)
            {
                orderData.Id = base.GetTableMaxID(TABLE_ORDERS, 1);
            }
            try
            {
                using (DbConnection dbConnection = hasTransaction ? base.GetInitializedDBConnection() : null)
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.CommandText = Proc_updateOrder;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("orderid", orderData.Id, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("customerid", orderData.Customer.Id, DbType.Int64, 8));
                        // billingid is sent only when BillingAddressId is positive; 0 leaves the
                        // parameter off.
                        if (orderData.BillingAddressId > 0L)
                        {
                            Command.Parameters.Add(base.InParameter("billingid", orderData.BillingAddressId, DbType.Int64, 8));
                        }
                        Command.Parameters.Add(base.InParameter("status", orderData.Status, DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("subtotal", orderData.Subtotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("totalTaxes", orderData.TaxTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("totalHandling", orderData.HandlingTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("totalShipping", orderData.ShippingTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("totalCoupons", orderData.CouponTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("total", orderData.OrderTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("visitor_id", orderData.VisitorId, DbType.String, 50));
                        Command.Parameters.Add(base.InParameter("client_ip", orderData.ClientIP, DbType.String, 50));
                        Command.Parameters.Add(base.InParameter("currencyId", orderData.Currency.Id, DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("usescoupon", orderData.CouponUsed, DbType.Boolean, 4));
                        Command.Parameters.Add(base.InParameter("customerType", orderData.CustomerType.GetHashCode(), DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("shippingtaxcharge", orderData.ShippingTaxTotal, DbType.Decimal, 4));
                        // completedDate is left off while DateCompleted is DateTime.MinValue, the
                        // value used here for an order with no completion date.
                        if (!(orderData.DateCompleted == DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("completedDate", orderData.DateCompleted, DbType.DateTime, 4));
                        }
                        Command.Parameters.Add(base.InParameter("specialinstrux", orderData.SpecialInstructions, DbType.String, 255));
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return orderData;
        }

        /// <summary>
        /// Sets only the status of one order, on its own connection and outside any transaction.
        /// The status enum is sent as the Int32 from GetHashCode. The connection is opened before
        /// the parameters are added, which has no effect on the result because the parameters are
        /// sent only when ExecuteNonQuery runs.
        /// </summary>
        public void UpdateOrderStatus(long orderId, EkEnumeration.OrderStatus status)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(dbConnection)))
                    {
                        Command.CommandText = Proc_updateOrderStatus;
                        Command.CommandType = CommandType.StoredProcedure;
                        dbConnection.Open();
                        Command.Parameters.Add(base.InParameter("orderid", orderId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("status", status.GetHashCode(), DbType.Int32, 4));
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Rewrites a part's supplier, shipping method, charges, totals, status, tracking number
        /// and shipping address by PartId, and returns the same partData. Unlike CreateOrderPart it
        /// also sends supplierid. It follows the same transaction or own-connection pattern as
        /// CreateOrderLineConfig, and a DateShipped of DateTime.MinValue leaves dateShipped off.
        /// </summary>
        public OrderPartData UpdateOrderPart(OrderPartData partData, DbTransaction transaction = null)
        {
            if (!IsCommerceEnabled())
            {
                return partData;
            }
            try
            {
                bool hasTransaction = transaction == null;
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.CommandText = Proc_updateOrderPart;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("partid", partData.PartId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("supplierid", partData.SupplierId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("shippingMethod", partData.ShippingMethod, DbType.String, 100));
                        Command.Parameters.Add(base.InParameter("subtotal", partData.Subtotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("shippingcharge", partData.ShippingTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("handlingcharge", partData.HandlingTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("taxcharge", partData.TaxTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("parttotal", partData.PartTotal, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("status", partData.Status, DbType.Int32, 4));
                        Command.Parameters.Add(base.InParameter("trackingNumber", partData.TrackingNumber, DbType.String, 100));
                        Command.Parameters.Add(base.InParameter("addressId", partData.ShippingAddressId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("shippingtaxcharge", partData.ShippingTaxTotal, DbType.Decimal, 4));
                        if (!(partData.DateShipped ==  DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("dateShipped", partData.DateShipped, DbType.DateTime, 4));
                        }
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                    }
                }

            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return partData;
        }

        /// <summary>
        /// Reads order_status for one order with an inline parameterized query, on the caller's
        /// transaction when one is given. ExecuteScalar returns null when no row matches, and the
        /// check below treats the -1 default passed to ReadDbLong as a missing order. The number
        /// goes through Enum.Parse as its decimal string: 3 becomes "3" and then the OrderStatus
        /// with value 3. Enum.Parse accepts numeric strings even for values the enum does not name.
        /// </summary>
        public EkEnumeration.OrderStatus GetOrderStatus(long orderId, IDbTransaction transaction = null)
        {
            long logCode = -1;
            bool hasTransaction = transaction == null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.CommandText = "SELECT order_status FROM orders WHERE order_id = @orderId";
                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(base.InParameter("orderId", orderId, DbType.Int64, 8));
                        if (!hasTransaction)
                        {
                            // The IDbTransaction is cast to DbTransaction for the DbCommand, so
                            // passing any other IDbTransaction type fails with an
                            // InvalidCastException.
                            Command.Transaction = (DbTransaction)transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        logCode = EkFunctions.ReadDbLong(Command.ExecuteScalar(), -1);
                        if (logCode == -1L)
                        {
                            // The message text comes from EkMessageHelper for the current request,
                            // looked up by the key "err order not found".
                            throw new Exception(new EkMessageHelper(this.m_objRI).GetMessage("err order not found"));
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // Exception is caught, not only SqlException, so the not-found exception thrown
                // above is also logged before it is rethrown.
                EkException.LogException(ex);
                throw;
            }

            return (EkEnumeration.OrderStatus)Enum.Parse(typeof(EkEnumeration.OrderStatus), logCode.ToString());
        }

        /// <summary>
        /// Returns the parts of one order, mapped by GetPartFromReader without their line items; an
        /// order with no parts gives an empty list. When a transaction is passed, the command runs
        /// on its connection and joins it.
        /// </summary>
        public List<OrderPartData> GetOrderPartList(long orderid, IDbTransaction transaction = null)
        {
            List<OrderPartData> list = new List<OrderPartData>();
            bool hasTransaction = transaction == null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.CommandText = "SELECT * FROM order_parts WHERE order_id = @orderId";
                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(base.InParameter("orderId", orderid, DbType.Int64, 8));
                        if (!hasTransaction)
                        {
                            Command.Transaction = (DbTransaction)transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        // CloseConnection is used only for the method's own connection, so a
                        // transaction's connection stays open when the reader is disposed.
                        using (DbDataReader dataReader = Command.ExecuteReader(hasTransaction ? CommandBehavior.CloseConnection : CommandBehavior.Default))
                        {
                            while (dataReader.Read())
                            {
                                list.Add(this.GetPartFromReader(dataReader));
                            }
                        }
                    }
                }

                return list;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Sends customerId, orderValue and orderTotal to the procedure named by
        /// Proc_updateCustomerValue. It uses the same transaction or own-connection pattern as the
        /// other update methods, and passes SqlExceptions to EkException.ThrowException.
        /// </summary>
        public void UpdateCustomerOrderTotal(long customerId, decimal orderValue, int orderTotal, DbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            bool hasTransaction = transaction == null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.CommandText = Proc_updateCustomerValue;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("userid", customerId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("ordervalue", orderValue, DbType.Decimal, 4));
                        Command.Parameters.Add(base.InParameter("orderTotal", orderTotal, DbType.Int32, 8));
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Runs the delete procedure for one order id, on the caller's transaction when one is
        /// given and otherwise on its own connection. SqlExceptions are passed to
        /// EkException.ThrowException.
        /// </summary>
        public void DeleteOrder(long orderId, DbTransaction transaction = null)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            bool hasTransaction = transaction == null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection))
                    {
                        Command.CommandText = Proc_Order_Delete;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("orderid", orderId, DbType.Int64, 8));
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Calls the procedure named by Proc_updateProductPurchased with one basket id. It runs on
        /// the caller's transaction when one is given and otherwise opens its own connection.
        /// </summary>
        public void UpdateProductPurchased(long basketId, DbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            bool hasTransaction = transaction == null;
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.CommandText = Proc_updateProductPurchased;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("basketId", basketId, DbType.Int64, 8));
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Inserts a payment record. paymentId is an in-out parameter: payment.Id goes in, and the
        /// value the procedure leaves in it comes back as both payment.Id and the return value. For
        /// example, sending 0 and getting 815 back sets payment.Id to 815. The captured,
        /// authorized, settled and voided dates are sent only when they are not DateTime.MinValue.
        /// </summary>
        public long CreateOrderPayment(OrderPaymentData payment, DbTransaction transaction = null)
        {
            bool hasTransaction = transaction == null;
            if (!IsCommerceEnabled())
            {
                return 0L;
            }
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.Transaction = transaction;
                        Command.CommandText = Proc_Order_CreatePayment;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InOutParameter("paymentId", payment.Id, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("orderId", payment.OrderId, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("paymentDate", payment.PaymentDate, DbType.DateTime, 8));
                        if (payment.CapturedOn != DateTime.MinValue)
                        {
                            Command.Parameters.Add(base.InParameter("capturedon", payment.CapturedOn, DbType.DateTime, 8));
                        }
                        Command.Parameters.Add(base.InParameter("paymentTotal", payment.PaymentTotal, DbType.Decimal, 8));
                        Command.Parameters.Add(base.InParameter("paymentType", payment.PaymentType, DbType.String, 100));
                        Command.Parameters.Add(base.InParameter("paymentgateway", payment.Gateway, DbType.String, 50));
                        Command.Parameters.Add(base.InParameter("transactionId", payment.TransactionId, DbType.String, 255));
                        Command.Parameters.Add(base.InParameter("recurringTransactionId", payment.RecurringTransactionId, DbType.String, 255));
                        if (!(payment.AuthorizedOn == DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("authreceived", payment.AuthorizedOn, DbType.DateTime, 4));
                        }
                        Command.Parameters.Add(base.InParameter("last4", payment.Last4Digits, DbType.String, 4));
                        Command.Parameters.Add(base.InParameter("currencyId", payment.Currency.Id, DbType.Int32, 4));
                        if (!(payment.SettledDate ==  DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("settledDate", payment.SettledDate, DbType.DateTime, 4));
                        }
                        if (!(payment.VoidedDate == DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("voidedDate", payment.VoidedDate, DbType.DateTime, 4));
                        }
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                        // The output value can be read right after ExecuteNonQuery. A null output
                        // becomes 0 through the default passed to ReadDbLong.
                        payment.Id = EkFunctions.ReadDbLong(Command.Parameters["paymentId"].Value, 0);
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return payment.Id;
        }
        /// <summary>
        /// Rewrites the fields of an existing payment, found by payment.Id, with the same
        /// optional-date rule as CreateOrderPayment. OrderId is not among the parameters sent.
        /// </summary>
        public void UpdateOrderPayment(OrderPaymentData payment, DbTransaction transaction = null)
        {
            bool hasTransaction = transaction == null;
            if (!IsCommerceEnabled())
            {
                return;
            }
            try
            {
                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(hasTransaction ? dbConnection : transaction.Connection)))
                    {
                        Command.Transaction = transaction;
                        Command.CommandText = Proc_Order_UpdatePayment;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("paymentId", payment.Id, DbType.Int64, 8));
                        Command.Parameters.Add(base.InParameter("paymentDate", payment.PaymentDate, DbType.DateTime, 8));
                        if (payment.CapturedOn != DateTime.MinValue)
                        {
                            Command.Parameters.Add(base.InParameter("capturedon", payment.CapturedOn, DbType.DateTime, 8));
                        }
                        Command.Parameters.Add(base.InParameter("paymentTotal", payment.PaymentTotal, DbType.Decimal, 8));
                        Command.Parameters.Add(base.InParameter("paymentType", payment.PaymentType, DbType.String, 100));
                        Command.Parameters.Add(base.InParameter("paymentgateway", payment.Gateway, DbType.String, 50));
                        Command.Parameters.Add(base.InParameter("transactionId", payment.TransactionId, DbType.String, 255));
                        Command.Parameters.Add(base.InParameter("recurringTransactionId", payment.RecurringTransactionId, DbType.String, 255));
                        if (!(payment.AuthorizedOn == DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("authreceived", payment.AuthorizedOn, DbType.DateTime, 4));
                        }
                        Command.Parameters.Add(base.InParameter("last4", payment.Last4Digits, DbType.String, 4));
                        Command.Parameters.Add(base.InParameter("currencyId", payment.Currency.Id, DbType.Int32, 4));
                        if (!(payment.SettledDate == DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("settledDate", payment.SettledDate, DbType.DateTime, 4));
                        }
                        if (!(payment.VoidedDate == DateTime.MinValue))
                        {
                            Command.Parameters.Add(base.InParameter("voidedDate", payment.VoidedDate, DbType.DateTime, 4));
                        }
                        if (!hasTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Wraps GetOrderPaymentList with one OrderId filter; paging is left at whatever a new
        /// Criteria starts with.
        /// </summary>
        public List<OrderPaymentData> GetPaymentsForOrder(long orderId)
        {
            Criteria<OrderPaymentProperty> criteria = new Criteria<OrderPaymentProperty>();
            criteria.AddFilter(OrderPaymentProperty.OrderId, CriteriaFilterOperator.EqualTo, orderId);
            return this.GetOrderPaymentList(criteria);
        }

        /// <summary>
        /// Uses the same two-result-set pattern as GetOrderList, over Table_OrderPayment with the
        /// payment column map. It fills criteria.PagingInfo.TotalRecords with the total count of
        /// matching payments.
        /// </summary>
        public List<OrderPaymentData> GetOrderPaymentList(Criteria<OrderPaymentProperty> criteria)
        {
            if (!base.IsCommerceEnabled())
            {
                return new List<OrderPaymentData>();
            }
            List<OrderPaymentData> orderPaymentList = new List<OrderPaymentData>();
            Dictionary<OrderPaymentProperty, string> columnMap = this.GetOrderPaymentColumnMap();
            try
            {
                using (this.Connection = base.GetInitializedDBConnection())
                {
                    using (DbCommand command = base.GetInitializedDBCommand(this.Connection))
                    {
                        criteria.PopulateCommand(command, columnMap, Table_OrderPayment);
                        this.Connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                orderPaymentList.Add(this.GetOrderPaymentFromReader(reader));
                            }
                            // The second result set's first column is the total count of matching
                            // payments, not only those on this page.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return orderPaymentList;
        }

        /// <summary>
        /// Stores a workflow Guid on one orders row. It uses SqlClient directly with the request's
        /// connection string, outside the base connection helpers and outside any transaction. An
        /// orderId that matches no row updates nothing and raises no error. GetOrderFromReader
        /// reads a null workflowid back as Guid.Empty.
        /// </summary>
        public void UpdateOrderWorkflowId(long orderId,Guid workflowId)
        {
            try
            {
                 using (SqlConnection sqlConnection = new SqlConnection(this.m_objRI.ConnectionString))
                    {
                        using (SqlCommand sqlCommand = new SqlCommand("update orders set workflowid=@workflowid where order_id=@orderid", sqlConnection))
                        {
                            sqlCommand.CommandType = CommandType.Text;
                            sqlCommand.Parameters.Add("@orderid", SqlDbType.BigInt).Value=orderId;
                            sqlCommand.Parameters.Add("@workflowid", SqlDbType.UniqueIdentifier).Value=workflowId;
                            sqlConnection.Open();
                            sqlCommand.ExecuteNonQuery();
                        }

                    }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }


        }

        public OrderData GetKitConfigsForOrder(OrderData order)
        {
            DbDataReader reader = null;
            try
            {

                using (DbConnection dbConnection = base.GetInitializedDBConnection())
                {
                    using (Command = (base.GetInitializedDBCommand(dbConnection)))
                    {
                        Command.CommandText = Proc_Order_GetKitConfigurations;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(base.InParameter("orderId", order.Id, DbType.Int64, 8));
                        dbConnection.Open();
                        using (reader = Command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                long orderItemId = EkFunctions.ReadDbLong(reader["order_item_id"], 0);
                                for (int i = 0; i < (order.Parts.Count); i++)
                                {
                                    for (int j = 0; j < order.Parts[i].Lines.Count; j++)
                                    {
                                        if (order.Parts[i].Lines[j].LineItemId == orderItemId)
                                        {
                                            order.Parts[i].Lines[j].Configuration.OrderItemId = order.Parts[i].Lines[j].LineItemId;
                                            order.Parts[i].Lines[j].Configuration.KitOptions.Add(GetOrderKitOptionFromReader(reader));
                                            // break leaves only the line loop; the part loop goes
                                            // on, so later parts are still searched for the same
                                            // item id.
                                            break;
                                        }
                                    }

                                }
                            }
                        }
                    }
                }

            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                // CloseReader gets the reader in finally, after the using block has already
                // disposed it on the normal path.
                CloseReader(ref reader);
            }

            return order;

        }


        #region Private


        private OrderData GetOrderDetailFromReader(DbDataReader reader)
        {
            OrderData orderData = null;
            OrderPartData partData = null;
            bool execSql = false;
            bool hasKit = false;
            long lastPartID = 0;

            while (reader.Read())
            {
                execSql = true;

                if (orderData == null)
                {
                    orderData = this.GetOrderFromReader(reader, true);
                }

                // lastPartID of 0 means no part has been read yet, so the first row always starts
                // the first part.
                if (lastPartID == 0)
                {
                    // first time we have gone through this loop
                    partData = this.GetPartFromReader(reader);
                    lastPartID = partData.PartId;
                }
                else if (lastPartID > 0 && lastPartID != Convert.ToInt64(reader["part_id"]))
                {
                    //a new part has started in the reader
                    orderData.Parts.Add(partData);
                    partData = this.GetPartFromReader(reader);
                    lastPartID = partData.PartId;
                }

                // A row with a null lineitem_id still keeps its part, but nothing is added to
                // Lines.
                if (reader["lineitem_id"] != DBNull.Value)
                {
                    // we don't have to worry about the part existing because we have atleast 1 lineitem
                    partData.Lines.Add(this.GetLineFromReader(reader));
                    if (!hasKit && partData.Lines[partData.Lines.Count - 1].ItemType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.Kit)
                    {
                        hasKit = true; // We are avoiding unncessary loading it the order does not have a kit
                    }
                }
            }

            // No rows means no order matched; null is returned before any follow-up query runs.
            if (orderData == null)
            {
                return null;
            }

            // The last part is still open when the loop ends, so it is added here. execSql is true
            // whenever orderData is set, because both are set on the first row.
            if (execSql)
            {
                orderData.Parts.Add(partData);
            }
            // Kit options need a separate query, which runs only when at least one line is a Kit.
            if (hasKit)
            {
                orderData = this.GetKitConfigsForOrder(orderData);
            }

            // Payments are loaded through GetOrderPaymentList, and applied coupons through a new
            // CouponDal built for the same request.
            orderData.Payments = this.GetPaymentsForOrder(orderData.Id);
            orderData.Coupons = new CouponDal(this.RequestInformation).GetCouponsAppliedToOrder(orderData.Id);

            return orderData;
        }

        /// <summary>
        /// Maps an order row with only Customer.Id filled in, not the full customer.
        /// </summary>
        private OrderData GetOrderFromReader(DbDataReader reader)
        {
            return this.GetOrderFromReader(reader, false);
        }

        /// <summary>
        /// Maps one order row. With fullCustomer, GetCustomerFromReader builds the customer from
        /// customer_-prefixed columns; otherwise only Customer.Id is read from customer_id. The
        /// list and detail readers in this class all pass true, so their queries must supply the
        /// prefixed customer columns and the currency_ columns.
        /// </summary>
        private OrderData GetOrderFromReader(DbDataReader reader, bool fullCustomer)
        {
            OrderData order = new OrderData();
            order.Id = EkFunctions.ReadDbLong(reader["order_id"], 0);
            order.Customer = new CustomerData();
            if (fullCustomer)
            {
                order.Customer = this.GetCustomerFromReader(reader, "customer_");
            }
            else
            {
                order.Customer.Id = EkFunctions.ReadDbLong(reader["customer_id"], 0);
            }
            order.BillingAddressId = EkFunctions.ReadDbLong(reader["billing_id"], 0);
            order.DateCreated = (DateTime)EkFunctions.ReadDbDate(reader["created_date"]);
            order.DateRequired = (DateTime)EkFunctions.ReadDbDate(reader["required_date"]);
            order.DateCompleted = (DateTime)EkFunctions.ReadDbDate(reader["completed_date"]);
            // order_status and customer_type are read as strings and parsed with Enum.Parse, which
            // accepts a member name or a number; any other value throws.
            order.Status = (EkEnumeration.OrderStatus)Enum.Parse(typeof(EkEnumeration.OrderStatus), EkFunctions.ReadDbString(reader["order_status"]));
            // These money columns go through Convert.ToDecimal with no null fallback, unlike in
            // GetPartFromReader, so Convert.ToDecimal throws InvalidCastException on a DBNull
            // value.
            order.OrderTotal = Convert.ToDecimal(reader["order_total"]);
            order.CouponTotal = Convert.ToDecimal(reader["coupon_discount"]);
            order.ShippingTotal = Convert.ToDecimal(reader["shipping_charge"]);
            order.HandlingTotal = Convert.ToDecimal(reader["handling_charge"]);
            order.TaxTotal = Convert.ToDecimal(reader["tax_charge"]);
            order.Subtotal = Convert.ToDecimal(reader["subtotal"]);
            order.ShippingTaxTotal = Convert.ToDecimal(reader["shippingtax_charge"]);
            order.SpecialInstructions = EkFunctions.ReadDbString(reader["special_instrux"]);
            order.HttpHost = EkFunctions.ReadDbString(reader["http_host"]);
            order.VisitorId = EkFunctions.ReadDbString(reader["visitor_id"]);
            order.ClientIP = EkFunctions.ReadDbString(reader["client_ip"]);
            order.Currency.Id = EkFunctions.ReadDbWholeNumber(reader["currency_id"], 0);
            order.Currency = this.GetCurrencyFromReader(reader, "currency_");
            order.CouponUsed = EkFunctions.ReadDbBool(reader["uses_coupon"]);
            order.CustomerType = (EkEnumeration.CustomerType)System.Enum.Parse(typeof(EkEnumeration.CustomerType), EkFunctions.ReadDbString(reader["customer_type"]));
            order.HasTangibleItems = EkFunctions.ReadDbBool(reader["HasTangibleItems"]);
            // The ordinal lookup is used for the null check, and a null workflowid becomes
            // Guid.Empty.
            order.WorkflowId = (reader.IsDBNull(reader.GetOrdinal("workflowid")) ? Guid.Empty : (Guid)reader["workflowid"]);
            return order;
        }

        /// <summary>
        /// Maps the part columns of a row. subtotal, shipping, handling, tax, part total and
        /// shipping tax fall back to 0.00 when null. Lines is not touched here;
        /// GetOrderDetailFromReader fills it separately.
        /// </summary>
        private OrderPartData GetPartFromReader(DbDataReader reader)
        {
            return new OrderPartData
            {
                PartId = EkFunctions.ReadDbLong(reader["part_id"], 0),
                OrderId = EkFunctions.ReadDbLong(reader["order_id"], 0),
                SupplierId = EkFunctions.ReadDbLong(reader["supplier_id"], 0),
                ShippingMethod = EkFunctions.ReadDbString(reader["shipping_method"]),
                Subtotal = (reader["subtotal"] != DBNull.Value ? Convert.ToDecimal(reader["subtotal"]) : 0.00M),
                ShippingTotal = (reader["shipping_charge"] != DBNull.Value ? Convert.ToDecimal(reader["shipping_charge"]) : 0.00M),
                HandlingTotal = EkFunctions.ReadDbDecimal(reader["handling_charge"], 0.00M),
                TaxTotal = EkFunctions.ReadDbDecimal(reader["tax_charge"], 0.00M),
                PartTotal = (reader["part_total"] != DBNull.Value ? Convert.ToDecimal(reader["part_total"]) : 0.00M),
                Status = EkFunctions.ReadDbWholeNumber(reader["part_status"]),
                ShippingAddressId = EkFunctions.ReadDbLong(reader["shipping_address_id"]),
                DateShipped = Convert.ToDateTime(EkFunctions.ReadDbDate(reader["date_shipped"])),
                TrackingNumber = EkFunctions.ReadDbString(reader["tracking_number"]),
                ShippingTaxTotal = EkFunctions.ReadDbDecimal(reader["shippingtax_charge"], 0.00M)
            };
        }

        /// <summary>
        /// Maps the line-item columns of a detail row. product_type is parsed back into
        /// CatalogEntryType from what CreateOrderLine stored, and null numbers fall back to the
        /// defaults given to the read helpers.
        /// </summary>
        private OrderLineData GetLineFromReader(DbDataReader reader)
        {
            return new OrderLineData
            {
                LineItemId = EkFunctions.ReadDbLong(reader["lineitem_id"], 0),
                OrderPartId = EkFunctions.ReadDbLong(reader["part_id"], 0),
                ProductId = EkFunctions.ReadDbLong(reader["product_id"], 0),
                ProductLanguage = EkFunctions.ReadDbLong(reader["product_language"], 0),
                ProductTitle = EkFunctions.ReadDbString(reader["product_title"]),
                Quantity = EkFunctions.ReadDbWholeNumber(reader["quantity"], 0),
                PriceEach = EkFunctions.ReadDbDecimal(reader["price_each"], 0.00M),
                PriceTotal = EkFunctions.ReadDbDecimal(reader["price_total"], 0.00M),
                ItemType = (EkEnumeration.CatalogEntryType)System.Enum.Parse(typeof(EkEnumeration.CatalogEntryType), EkFunctions.ReadDbString(reader["product_type"])),
                IsTangibleProduct = EkFunctions.ReadDbBool(reader["IsTangibleItem"]),
                VariantId = EkFunctions.ReadDbLong(reader["variant_id"], 0),
                FileName = EkFunctions.ReadDbString(reader["filename"])
            };
        }


        /// <summary>
        /// Maps one row from the kit-configuration procedure into a selected group, option and
        /// price change; GetKitConfigsForOrder attaches it to the matching line.
        /// </summary>
        private OrderKitOptionData GetOrderKitOptionFromReader(DbDataReader reader)
        {
            return new OrderKitOptionData
            {
                GroupName = EkFunctions.ReadDbString(reader["group_name"]),
                GroupOptionName = EkFunctions.ReadDbString(reader["item_name"]),
                KitGroupId = EkFunctions.ReadDbLong(reader["kit_group"], 0),
                KitItemId = EkFunctions.ReadDbLong(reader["kit_option"], 0),
                PriceModification = EkFunctions.ReadDbDecimal(reader["price_mod_val"], 0.00M)
            };
        }

        /// <summary>
        /// Maps a payment row. The dates are read with ReadDbDate with no fallback, and Currency
        /// carries only its id, not the full currency data that GetOrderFromReader builds for
        /// orders.
        /// </summary>
        private OrderPaymentData GetOrderPaymentFromReader(DbDataReader reader)
        {
            OrderPaymentData orderPayment = new OrderPaymentData();
            
            orderPayment.AuthorizedOn = EkFunctions.ReadDbDate(reader["auth_received"]);
            orderPayment.CapturedOn = EkFunctions.ReadDbDate(reader["captured_date"]);
            orderPayment.Currency = new CurrencyData();
            orderPayment.Currency.Id = EkFunctions.ReadDbWholeNumber(reader["currency_id"], 0);
            orderPayment.Gateway = EkFunctions.ReadDbString(reader["payment_gateway"]);
            orderPayment.Id = EkFunctions.ReadDbLong(reader["paymentId"], 0);
            orderPayment.Last4Digits = EkFunctions.ReadDbString(reader["last_4_digits"]);
            orderPayment.OrderId = EkFunctions.ReadDbLong(reader["orderId"], 0);
            orderPayment.PaymentDate = EkFunctions.ReadDbDate(reader["payment_date"]);
            orderPayment.PaymentTotal = EkFunctions.ReadDbDecimal(reader["payment_total"], 0.00M);
            orderPayment.PaymentType = EkFunctions.ReadDbString(reader["payment_type"]);
            orderPayment.TransactionId = EkFunctions.ReadDbString(reader["transaction_id"]);
            orderPayment.RecurringTransactionId = EkFunctions.ReadDbString(reader["recurring_transaction_id"]);
            orderPayment.SettledDate = EkFunctions.ReadDbDate(reader["settled_date"]);
            orderPayment.VoidedDate = EkFunctions.ReadDbDate(reader["voided_date"]);
            return orderPayment;
        }

        /// <summary>
        /// Reads the product_id, product_title, totalsold and totalvalue columns that GetReport's
        /// top-products query returns, with 0 and 0.00 as the null defaults.
        /// </summary>
        private OrderTopProductData GetTopProductFromReader(DbDataReader reader)
        {
            return new OrderTopProductData
            {
                ProductId = EkFunctions.ReadDbLong(reader["product_id"], 0),
                Title = EkFunctions.ReadDbString(reader["product_title"]),
                TotalSold = EkFunctions.ReadDbWholeNumber(reader["totalsold"], 0),
                TotalValue = EkFunctions.ReadDecimalValue(reader["totalvalue"], 0.00M)
            };
        }

        #endregion Private
    }
}
