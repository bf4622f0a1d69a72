/*
 * Loads and stores shopping baskets, their line items, kit configurations and variant details
 * through stored procedures, and maps the result rows into basket objects. GetUserBaskets and
 * GetBasket read a flat result set in which every row carries basket columns and, when sku is not
 * null, one item. They group those rows into baskets and build items with GetBasketItemFromReader.
 * If a kit or complex product was seen, they then call GetKitConfigsForBasket or
 * GetVariantsForBasket, which run a second query and attach results to items by basket item id.
 * Every database method reassigns the inherited Command field, so calls on one instance must run
 * one after another. Most public methods return an empty value when IsCommerceEnabled is false.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Basket data access built on CommerceDal, whose Connection and Command fields, stored
    /// procedure names, table constants and reader helpers it uses. The Command field is shared
    /// state that each method overwrites, which is why follow-up queries are issued only after the
    /// outer command's using block has ended.
    /// </summary>
    internal class BasketBaseDal : CommerceDal
    {
        #region Constructor

        /// <summary>
        /// The methods later read the connection string, content languages, commerce currency and
        /// host URL from m_objRI.
        /// </summary>
        public BasketBaseDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        #region Basket Methods

        /// <summary>
        /// Creates or updates one basket and returns its id, or 0 without touching the database
        /// when commerce is disabled. A basket with Id 0 counts as new: it gets an id from
        /// GetTableMaxID and goes to Proc_Basket_Create, while any other id goes to
        /// Proc_Basket_Save. For example, a basket with Id 0 may receive id 41, be created under
        /// 41, and 41 is returned. A basket with Id 41 is saved in place, and 41 is returned.
        /// </summary>
        public long SaveBasket(BasketData basket)
        {
            if (!IsCommerceEnabled())
            {
                return 0; // basket not saved
            }
            try
            {
                bool isNewBasket = false;
                if (basket.Id == 0)
                {
                    // The new id is written into the caller's object before the insert runs, so
                    // the caller's basket carries it afterwards. The same id is also sent as the
                    // basketid parameter to the create procedure.
                    basket.Id = GetTableMaxID(TABLE_BASKET, 1);
                    isNewBasket = true;
                }

                // This method builds its own connection from the request's connection string
                // instead of using GetInitializedDBConnection, and it stores the connection in the
                // shared field so the finally block can close it.
                this.Connection = Provider.CreateConnection();
                this.Connection.ConnectionString = m_objRI.ConnectionString;
                this.Command = Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                this.Command.CommandText = isNewBasket ? Proc_Basket_Create : Proc_Basket_Save;
                this.Command.CommandType = CommandType.StoredProcedure;
                this.Command.Parameters.Add(this.InParameter("userid", basket.UserId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("shopperid", basket.ShopperId, DbType.String, 50));
                this.Command.Parameters.Add(this.InParameter("basketid", basket.Id, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("basketname", basket.Name, DbType.String, 100));
                // The default flag travels as an integer, 1 for default and 0 otherwise, matching
                // how readers compare default_basket to 1.
                this.Command.Parameters.Add(this.InParameter("defbasket", basket.IsDefault ? 1 : 0, DbType.Int32, 4));
                // The shipping ids are added only when positive. A basket with no shipping address
                // or method, which has id 0, sends no parameter for it at all.
                if (basket.ShippingAddressId > 0)
                {
                    this.Command.Parameters.Add(this.InParameter("shipping_address_id", basket.ShippingAddressId, DbType.Int64, 8));
                }
                if (basket.ShippingMethodId > 0)
                {
                    this.Command.Parameters.Add(this.InParameter("shipping_method_id", basket.ShippingMethodId, DbType.Int64, 8));
                }
                this.Connection.Open();
                this.Command.ExecuteNonQuery();
            }
            catch (SqlException dbException)
            {
                // Only SqlException is logged, and the bare throw keeps the original stack trace.
                // Other exception types pass up without logging.
                EkException.LogException(dbException);
                throw;
            }
            finally
            {
                // The connection is closed and disposed only when it reached the Open state. The
                // field is then cleared so later methods do not see a stale connection.
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
            return basket.Id;
        }

        public void DeleteBasket(long basketId)
        {
            // Passing a null transaction makes the overload below open and use its own connection.
            DeleteBasket(basketId, null);
        }

        /// <summary>
        /// Deletes a basket, either on its own or as part of the caller's transaction. With a
        /// transaction, the command uses transaction.Connection, which the caller must already have
        /// opened. The locally created connection is then disposed without being opened. Unlike
        /// most methods here, this one has no commerce check.
        /// </summary>
        public void DeleteBasket(long basketId, DbTransaction transaction)
        {
            // A null transaction means the method must open its own connection.
            bool connectionNull = (transaction == null);
            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(connectionNull ? dbConnection : transaction.Connection))
                    {
                        this.Command.CommandText = Proc_Basket_Delete;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                        // Binding the command to the transaction is needed on top of using its
                        // connection, or an open transaction on that connection would reject the
                        // command.
                        if (!connectionNull)
                        {
                            this.Command.Transaction = transaction;
                        }
                        else
                        {
                            // The local connection is opened only in the no-transaction case,
                            // because in the other case it is not the connection the command uses.
                            dbConnection.Open();
                        }
                        this.Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
        }

        /// <summary>
        /// Removes a basket's contents using the same transaction handling as DeleteBasket. When
        /// commerce is disabled, it returns silently and nothing is changed.
        /// </summary>
        public void EmptyBasket(long basketId, DbTransaction transaction)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            bool connectionNull = (transaction == null);
            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    // When a transaction is supplied, the command runs on the transaction's
                    // connection, and the connection created here is only disposed.
                    using (Command = GetInitializedDBCommand(connectionNull ? dbConnection : transaction.Connection))
                    {
                        this.Command.CommandText = Proc_Basket_Empty;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                        if (!connectionNull)
                        {
                            this.Command.Transaction = transaction;
                        }
                        else
                        {
                            dbConnection.Open();
                        }
                        this.Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
        }

        /// <summary>
        /// Marks the specified basket as the default basket for the user
        /// </summary>
        /// <param name="userId">user to mark basket for</param>
        /// <param name="basketId">basket to mark default</param>
        public void MakeDefaultBasket(long userId, long basketId)
        {
            // With commerce disabled, no basket is marked and no error is raised.
            if (!IsCommerceEnabled())
            {
                return;
            }
            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    // The command always runs on its own new connection, so this update cannot
                    // join a caller's transaction.
                    using (Command = GetInitializedDBCommand(dbConnection))
                    {
                        this.Command.CommandText = Proc_Basket_MarkDefault;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("userid", userId, DbType.Int64, 8));
                        this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                        dbConnection.Open();
                        this.Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
        }

        /// <summary>
        /// Returns the basket data (without items) for the shopper id's default basket if it exists
        /// </summary>
        /// <param name="shopperId">Shopper to get default basket for</param>
        /// <returns>Basket data for the shopper's default basket</returns>
        public BasketData GetDefaultBasket(string shopperId)
        {
            // The shopper's baskets are queried with user id 0 and type 1, and the first match is
            // returned. When nothing matches, or commerce is off, the result is a new BasketData
            // rather than null.
            List<BasketData> custBaskets = GetUserBaskets(0, shopperId, 1);
            if (custBaskets.Count > 0)
            {
                return custBaskets[0];
            }
            else
            {
                return new BasketData();
            }
        }

        /// <summary>
        /// Returns the basket data (without items) for the user id's default basket if it exists
        /// </summary>
        /// <param name="userId">User to get default basket for</param>
        /// <returns>Basket data for the user's default basket</returns>
        public BasketData GetDefaultBasket(long userId)
        {
            // This is the same lookup as the shopper version but keyed by user id, with an empty
            // shopper id.
            List<BasketData> custBaskets = GetUserBaskets(userId, "", 1);
            if (custBaskets.Count > 0)
            {
                return custBaskets[0];
            }
            else
            {
                return new BasketData();
            }
        }

        /// <summary>
        /// Returns a list of all the saved baskets for a user
        /// </summary>
        /// <param name="userId">Id of the user</param>
        /// <returns>List of saved baskets</returns>
        public List<BasketData> GetSavedBasketsOnly(long userId)
        {
            // Type 0 also turns off the kit and variant follow-up loads in GetUserBaskets. Saved
            // baskets therefore come back without item configurations, variants or kit-adjusted
            // list prices.
            return GetUserBaskets(userId, "", 0);
        }

        /// <summary>
        /// Returns a list of all the baskets for a user
        /// </summary>
        /// <param name="userId">Id of the user</param>
        /// <returns>List of baskets</returns>
        /// <remarks>Contains both saved baskets and non saved baskets</remarks>
        public List<BasketData> GetBaskets(long userId)
        {
            // Type -1 is passed through as the defbasket parameter, and because it is not 0, kit
            // configurations and variants are loaded.
            return GetUserBaskets(userId, "", -1);
        }

        /// <summary>
        /// Returns baskets for a user id or shopper id, with iType sent as the defbasket filter.
        /// Rows are grouped by watching basket_id change, so one basket's rows must arrive
        /// together. For example, rows for baskets 5, 5 and 7 give basket 5 with two rows' items,
        /// then basket 7. If rows came as 5, 7, 5, basket 5 would appear twice. The result is an
        /// empty list when commerce is off or no rows are returned.
        /// </summary>
        public List<BasketData> GetUserBaskets(long userId, string shopperId, int iType)
        {
            // These flags record whether any basket holds a kit or a complex product, so that the
            // extra queries run only when needed.
            bool bHasKitItems = false;
            bool bHasVariantItems = false;
            if (!IsCommerceEnabled())
            {
                return new List<BasketData>();
            }
            List<BasketData> userBasketList = new List<BasketData>();

            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConnection))
                    {
                        this.Command.CommandText = Proc_Basket_GetUser;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("userid", userId, DbType.Int64, 8));
                        this.Command.Parameters.Add(this.InParameter("shopperid", shopperId, DbType.String, 50));
                        this.Command.Parameters.Add(this.InParameter("defbasket", iType, DbType.Int32, 4));
                        //entrylang entry language
                        this.Command.Parameters.Add(this.InParameter("entrylang", m_objRI.ContentLanguage, DbType.Int64, 8));
                        //defaultlang default language, if entry language dont match entry language
                        this.Command.Parameters.Add(this.InParameter("defaultlang", m_objRI.DefaultContentLanguage, DbType.Int64, 8));
                        // Prices in the result are requested in the currency from the request's
                        // commerce settings.
                        this.Command.Parameters.Add(this.InParameter("currencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));
                        dbConnection.Open();
                        using (DbDataReader dataReader = this.Command.ExecuteReader())
                        {
                            // This collection holds the items of the basket currently being built,
                            // and a fresh one is started for each basket.
                            BasketItemCollection basketItems = new BasketItemCollection();
                            BasketData basketData = null;
                            // This flag is set on any row, even one without an item, and it is
                            // what triggers adding the last basket after the loop.
                            bool bHasItems = false;
                            // A value of 0 here means no basket has been started yet, so the first
                            // row takes the branch below.
                            long currBasketId = 0;
                            while (dataReader.Read())
                            {
                                bHasItems = true;
                                if (currBasketId == 0)
                                {
                                    basketData = new BasketData();
                                    basketData.Id = EkFunctions.ReadDbLong(dataReader["basket_id"], 0);
                                    currBasketId = basketData.Id;
                                    basketData.Name = dataReader["basket_name"].ToString();
                                    basketData.IsDefault = (Convert.ToInt32(dataReader["default_basket"]) == 1);
                                    basketData.DateCreated = Convert.ToDateTime(dataReader["date_created"]);
                                    basketData.DateModified = Convert.ToDateTime(dataReader["date_modified"]);
                                    basketData.ShippingAddressId = EkFunctions.ReadDbLong(dataReader["shipping_address_id"], 0);
                                    basketData.ShippingMethodId = EkFunctions.ReadDbLong(dataReader["shipping_method_id"], 0);
                                    basketData.UserId = EkFunctions.ReadDbLong(dataReader["user_id"], 0);
                                    basketData.ShopperId = dataReader["Shopper_Id"].ToString();
                                }
                                else if ((currBasketId <= 0) || (currBasketId != EkFunctions.ReadDbLong(dataReader["basket_id"], 0)))
                                {
                                    basketData.Items = basketItems;
                                    userBasketList.Add(basketData);
                                    basketItems = new BasketItemCollection();

                                    basketData = new BasketData();
                                    basketData.Id = EkFunctions.ReadDbLong(dataReader["basket_id"], 0);
                                    currBasketId = basketData.Id;
                                    basketData.Name = dataReader["basket_name"].ToString();
                                    basketData.IsDefault = (Convert.ToInt32(dataReader["default_basket"]) == 1);
                                    basketData.DateCreated = Convert.ToDateTime(dataReader["date_created"]);
                                    basketData.DateModified = Convert.ToDateTime(dataReader["date_modified"]);
                                    basketData.ShippingAddressId = EkFunctions.ReadDbLong(dataReader["shipping_address_id"], 0);
                                    basketData.ShippingMethodId = EkFunctions.ReadDbLong(dataReader["shipping_method_id"], 0);
                                    basketData.UserId = EkFunctions.ReadDbLong(dataReader["user_id"], 0);
                                    basketData.ShopperId = dataReader["Shopper_Id"].ToString();
                                }
                                // A row with a null sku carries basket columns only. An empty
                                // basket therefore still appears, with an empty Items collection.
                                if (dataReader["sku"] != DBNull.Value)
                                {
                                    basketItems.Add(GetBasketItemFromReader(dataReader));
                                    // The newly added item is the last one in the collection. The
                                    // check is skipped for iType 0 and stops once a kit has been
                                    // found.
                                    if (iType != 0 && !bHasKitItems && basketItems[basketItems.Count - 1].ProductType == EkEnumeration.CatalogEntryType.Kit)
                                    {
                                        bHasKitItems = true;
                                    }
                                    if (iType != 0 && !bHasVariantItems && basketItems[basketItems.Count - 1].ProductType == EkEnumeration.CatalogEntryType.ComplexProduct)
                                    {
                                        bHasVariantItems = true;
                                    }
                                }
                            }
                            // The last basket is never ended by a change of id inside the loop, so
                            // it is added here when at least one row was read.
                            if (bHasItems)
                            {
                                basketData.Items = basketItems;
                                userBasketList.Add(basketData);
                                basketItems = new BasketItemCollection();
                            }
                        }
                    }
                }

                // These follow-up loads run after the reader, command and connection above are
                // disposed, because GetKitConfigsForBasket reassigns the shared Command and opens
                // its own connection. The inner break means each basket is queried at most once,
                // however many kit items it holds.
                if (bHasKitItems)
                {
                    foreach (BasketData basket in userBasketList)
                    {
                        foreach (BasketItem basketItem in basket.Items)
                        {
                            if (basketItem.ProductType == EkEnumeration.CatalogEntryType.Kit)
                            {
                                GetKitConfigsForBasket(basket);
                                break;
                            }
                        }
                    }
                }
                // This works the same way as the kit pass: one variant query for each basket that
                // holds at least one complex product.
                if (bHasVariantItems)
                {
                    foreach (BasketData basket in userBasketList)
                    {
                        foreach (BasketItem basketItem in basket.Items)
                        {
                            if (basketItem.ProductType == EkEnumeration.CatalogEntryType.ComplexProduct)
                            {
                                GetVariantsForBasket(basket);
                                break;
                            }
                        }
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
            return userBasketList;
        }

        /// <summary>
        /// Loads one basket, with or without items. It returns null when commerce is off or when
        /// the procedure returns no rows. With withItems false, no items are expected, and the kit
        /// and variant loads are skipped.
        /// </summary>
        public BasketData GetBasket(long basketId, bool withItems)
        {
            if (!IsCommerceEnabled())
            {
                return null;
            }
            BasketData basketData = null;
            DbDataReader dataReader = null;
            bool bHasKitItems = false;
            bool bHasVariantItems = false;

            // A content language of -1 falls back to the default language. For example, with
            // ContentLanguage -1 and DefaultContentLanguage 2, languageId is 2, while
            // ContentLanguage 3 stays 3.
            int languageId = m_objRI.ContentLanguage == -1 ? m_objRI.DefaultContentLanguage : m_objRI.ContentLanguage;

            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConnection))
                    {
                        this.Command.CommandText = Proc_Basket_Get;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                        this.Command.Parameters.Add(this.InParameter("includeitems", withItems ? 1 : 0, DbType.Int32, 4));
                        this.Command.Parameters.Add(this.InParameter("entrylang", languageId, DbType.Int32, 8));
                        this.Command.Parameters.Add(this.InParameter("currencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));
                        this.Command.Parameters.Add(this.InParameter("defaultLanguageId", m_objRI.DefaultContentLanguage, DbType.Int32, 8));
                        dbConnection.Open();
                        using (dataReader = this.Command.ExecuteReader())
                        {
                            // Without rows, basketData stays null, and that null is what the
                            // method returns.
                            if (dataReader.HasRows)
                            {
                                BasketItemCollection items = new BasketItemCollection();

                                // Every row belongs to the same basket, so the basket columns are
                                // read from the first row only.
                                bool basketAssigned = false;

                                while (dataReader.Read())
                                {
                                    if (!basketAssigned)
                                    {
                                        basketData = new BasketData();
                                        basketData.Id = EkFunctions.ReadDbLong(dataReader["basket_id"], 0);
                                        basketData.Name = dataReader["basket_name"].ToString();
                                        basketData.IsDefault = (Convert.ToInt32(dataReader["default_basket"]) == 1);
                                        basketData.DateCreated = Convert.ToDateTime(dataReader["date_created"]);
                                        basketData.DateModified = Convert.ToDateTime(dataReader["date_modified"]);
                                        basketData.ShippingAddressId = EkFunctions.ReadDbLong(dataReader["shipping_address_id"], 0);
                                        basketData.ShippingMethodId = EkFunctions.ReadDbLong(dataReader["shipping_method_id"], 0);
                                        basketData.UserId = EkFunctions.ReadDbLong(dataReader["user_id"], 0);
                                        basketData.ShopperId = dataReader["Shopper_Id"].ToString();

                                        basketAssigned = true;
                                    }
                                    if (dataReader["sku"] != DBNull.Value)
                                    {
                                        BasketItem item = GetBasketItemFromReader(dataReader);
                                        // This replaces the Pricing that GetBasketItemFromReader
                                        // built for the item with the single price read from this
                                        // row.
                                        item.Pricing = GetSinglePriceFromReader(dataReader);
                                        items.Add(item);
                                        if (withItems && !bHasKitItems && items[items.Count - 1].ProductType == EkEnumeration.CatalogEntryType.Kit)
                                        {
                                            bHasKitItems = true;
                                        }
                                        if (withItems && !bHasVariantItems && items[items.Count - 1].ProductType == EkEnumeration.CatalogEntryType.ComplexProduct)
                                        {
                                            bHasVariantItems = true;
                                        }
                                    }
                                }
                                basketData.Items = items;
                            }
                        }
                    }
                }

                // As in GetUserBaskets, these calls run after the first command is disposed. They
                // fill in and return the same basket object that they receive.
                if (bHasKitItems && withItems)
                {
                    basketData = GetKitConfigsForBasket(basketData);
                }
                if (bHasVariantItems && withItems)
                {
                    basketData = GetVariantsForBasket(basketData);
                }
            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
            finally
            {
                // CloseReader runs whether the query succeeded or threw.
                CloseReader(ref dataReader);
            }

            return basketData;
        }

        /// <summary>
        /// Attaches variant details to a basket's items. Each row from Proc_Basket_GetVariants is
        /// matched to an item by basket_item_id, and rows with no matching item are skipped. Items
        /// must already be loaded, as GetUserBaskets and GetBasket do before calling it. The basket
        /// is changed in place and returned, or null is returned when commerce is off.
        /// </summary>
        public BasketData GetVariantsForBasket(BasketData basketData)
        {
            if (!IsCommerceEnabled())
            {
                return null;
            }
            DbDataReader reader = null;
            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConnection))
                    {
                        this.Command.CommandText = Proc_Basket_GetVariants;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("basketid", basketData.Id, DbType.Int64, 8));
                        this.Command.Parameters.Add(this.InParameter("currencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));

                        dbConnection.Open();
                        using (reader = this.Command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // FindIndex gives -1 when no item has the row's basket item id. If
                                // two rows name the same item, the later row's variant replaces
                                // the earlier one.
                                int idx = basketData.Items.FindIndex(match => match.Id == EkFunctions.ReadDbLong(reader["basket_item_id"], 0));

                                if (idx > -1)
                                {
                                    basketData.Items[idx].Variant = GetBasketVariantFromReader(reader);
                                }
                            }
                        }
                    }
                }

            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
            finally
            {
                CloseReader(ref reader);
            }
            return basketData;
        }

        /// <summary>
        /// Attaches kit configurations to a basket's items and raises their list prices by the
        /// chosen options' price changes. Each row is one chosen option, and consecutive rows with
        /// the same basket_item_id form one configuration. For example, rows for item 8 with
        /// options +10 and -5 give item 8 a two-group configuration, and a list price of 100
        /// becomes 105. There is no commerce check here, and ListPrice is adjusted in place, so
        /// running this twice on one basket adds the changes twice.
        /// </summary>
        public BasketData GetKitConfigsForBasket(BasketData basketData)
        {
            DbDataReader reader = null;
            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConnection))
                    {
                        this.Command.CommandText = Proc_KitConfiguration_GetAll;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("basketid", basketData.Id, DbType.Int64, 8));
                        dbConnection.Open();
                        using (reader = this.Command.ExecuteReader())
                        {
                            // These are the groups of the configuration currently being built, one
                            // for each row read.
                            List<OptionGroupData> groups = new List<OptionGroupData>();
                            KitConfigData Config = null;
                            // This is set on the first row so that the final configuration is
                            // attached after the loop.
                            bool ConfigsAssigned = false;
                            long currConfigId = 0;
                            while (reader.Read())
                            {
                                ConfigsAssigned = true;
                                if (currConfigId == 0)
                                {
                                    Config = GetKitConfigFromReader(reader);
                                    currConfigId = Config.BasketItemId;
                                }
                                else if ((currConfigId <= 0) || (currConfigId != EkFunctions.ReadDbLong(reader["basket_item_id"], 0)))
                                {
                                    Config.Groups = groups;
                                    groups = new List<OptionGroupData>();
                                    // The lambda reads Config when FindIndex runs, which is before
                                    // Config is reassigned below, so it matches the configuration
                                    // just completed.
                                    int idx = basketData.Items.FindIndex(match => match.Id == Config.BasketItemId);
                                    if (idx > -1)
                                    {
                                        basketData.Items[idx].Configuration = Config;
                                        basketData.Items[idx].ListPrice = AdjustKitListPrice(basketData.Items[idx].ListPrice, Config);
                                    }

                                    Config = GetKitConfigFromReader(reader);
                                    currConfigId = Config.BasketItemId;
                                }
                                groups.Add(GetKitConfigGroupFromReader(reader));
                            }

                            // The last configuration is never ended by an id change inside the
                            // loop, so it is attached here if any row was read.
                            if (ConfigsAssigned)
                            {
                                Config.Groups = groups;
                                int idx = basketData.Items.FindIndex(match => match.Id == Config.BasketItemId);
                                if (idx > -1)
                                {
                                    basketData.Items[idx].Configuration = Config;
                                    basketData.Items[idx].ListPrice = AdjustKitListPrice(basketData.Items[idx].ListPrice, Config);
                                }
                            }
                        }
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
            finally
            {
                CloseReader(ref reader);
            }
            return basketData;
        }

        /// <summary>
        /// Adds every option's PriceModification in every group to the list price and returns the
        /// total. PriceModificationType is not consulted, so each value is added as an amount. For
        /// example, 50 with options 5 and 2.5 gives 57.5, and a configuration with no groups
        /// returns the price unchanged.
        /// </summary>
        public decimal AdjustKitListPrice(decimal listPrice, KitConfigData config)
        {
            for (int groupIndex = 0; groupIndex < config.Groups.Count; groupIndex++)
            {
                for (int optIndex = 0; optIndex < config.Groups[groupIndex].Options.Count; optIndex++)
                {
                    listPrice += config.Groups[groupIndex].Options[optIndex].PriceModification;
                }
            }
            return listPrice;
        }

        /// <summary>
        /// Loads the configuration of one basket item for the given user or shopper. The
        /// configuration ids come from the first row, and every row adds one group. It returns null
        /// when commerce is off or no rows come back.
        /// </summary>
        public KitConfigData GetKitConfig(long basketItemId, long userId, string shopperId)
        {
            if (!IsCommerceEnabled())
            {
                return null;
            }
            KitConfigData config = null;
            DbDataReader reader = null;
            try
            {
                using (DbConnection dbConnection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConnection))
                    {
                        this.Command.CommandText = Proc_KitConfiguration_Get;
                        this.Command.CommandType = CommandType.StoredProcedure;
                        this.Command.Parameters.Add(this.InParameter("itemid", basketItemId, DbType.Int64, 8));
                        this.Command.Parameters.Add(this.InParameter("userid", userId, DbType.Int64, 8));
                        this.Command.Parameters.Add(this.InParameter("shopperid", shopperId, DbType.String, 50));
                        dbConnection.Open();
                        using (reader = this.Command.ExecuteReader())
                        {
                            List<OptionGroupData> groups = new List<OptionGroupData>();
                            while (reader.Read())
                            {
                                if (config == null)
                                {
                                    config = GetKitConfigFromReader(reader);
                                }
                                groups.Add(GetKitConfigGroupFromReader(reader));
                            }
                            // Groups are attached only when at least one row produced a
                            // configuration, so an empty result gives null and never an empty
                            // configuration.
                            if (config != null)
                            {
                                config.Groups = groups;
                            }
                        }
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.LogException(dbException);
                throw;
            }
            finally
            {
                CloseReader(ref reader);
            }
            return config;
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Maps one result row to a basket item. The type column must hold the name of a
        /// CatalogEntryType member, or Enum.Parse throws. The length, width, height and weight
        /// columns are unboxed with a decimal cast, so they must be non-null decimals. The
        /// recurrence columns are optional, which lets the same mapper serve result sets that do
        /// not include them.
        /// </summary>
        private BasketItem GetBasketItemFromReader(DbDataReader reader)
        {
            BasketItem item = new BasketItem();
            item.Id = EkFunctions.ReadDbLong(reader["basket_item_id"], 0);
            item.ProductId = EkFunctions.ReadDbLong(reader["entry_id"], 0);
            item.ProductLanguage = EkFunctions.ReadDbLong(reader["content_language"], 0);
            // Converting to a string first turns a database null into an empty string before
            // ReadDbString sees it.
            item.ProductSku = EkFunctions.ReadDbString((object)reader["sku"].ToString());
            item.ProductTitle = EkFunctions.ReadDbString((object)reader["sku_name"].ToString());
            item.Quantity = EkFunctions.ReadDbWholeNumber(reader["sku_qty"], 0);
            // The sale price is the pricebook price when one applies, otherwise the row's sale_price.
            if (IsPricebookApplicabletoCurrentUser(EkFunctions.ReadDbLong(reader["entry_id"]), EkFunctions.ReadDbWholeNumber(reader["CurrencyId"])))
            {
                // The pricebook check and lookup both use the row's entry id and the row's own
                // CurrencyId.
                item.SalePrice = GetCurrentUserPricebookPrice(EkFunctions.ReadDbLong(reader["entry_id"]), EkFunctions.ReadDbWholeNumber(reader["CurrencyId"]));
            }
            else
            {
                item.SalePrice = EkFunctions.ReadDbDecimal(reader["sale_price"], 0m);
            }
            item.ListPrice = EkFunctions.ReadDbDecimal(reader["list_price"], 0M);
            item.ProductType = (EkEnumeration.CatalogEntryType)Enum.Parse(typeof(EkEnumeration.CatalogEntryType), EkFunctions.ReadDbString(reader["type"]));
            item.TaxClassId = EkFunctions.ReadDbLong(reader["tax_class"], 0);
            item.IsInventoryManagementDisabled = EkFunctions.ReadDbBool(reader["inventory_disabled"]);
            item.Image = EkFunctions.ReadDbString(reader["image"]);
            // The thumbnail path is derived from the image path, not read from the row.
            item.ImageThumbnail = EkFunctions.GetThumbnailForContent(item.Image);

            item.Media = GetMediaData(EkFunctions.ReadDbString(reader["media"]), item.ProductId);

            item.Dimensions = new Dimensions((LinearUnit)EkFunctions.ReadDbWholeNumber(reader["size_measure"], 0),
                            Convert.ToSingle((decimal)reader["length"]),
                            Convert.ToSingle((decimal)reader["width"]),
                            Convert.ToSingle((decimal)reader["height"]));

            item.Weight = new Weight((WeightUnit)EkFunctions.ReadDbWholeNumber(reader["weight_measure"], 0),
                            Convert.ToSingle((decimal)reader["weight"]));

            item.Quicklink = GetQuicklink(EkFunctions.ReadDbString(reader["filename"]), item.ProductId, (int)item.ProductLanguage, 21, m_objRI.HostUrl, false);

            // The Pricing object uses the row's sale and list prices even when SalePrice above
            // came from a pricebook, so the two can differ.
            PricingData p = new PricingData(EkFunctions.ReadDbWholeNumber(reader["CurrencyId"]), EkFunctions.ReadDbDecimal(reader["Sale_Price"]), EkFunctions.ReadDbDecimal(reader["List_Price"]));

            // Recurrence is read only when the result set has a RecurrenceId column and the value
            // is not null. In that case, RecurrenceType must be present and castable.
            if (ColumnExists(reader, "RecurrenceId") && reader["RecurrenceId"] != DBNull.Value)
            {
                RecurrenceType r = (RecurrenceType)reader["RecurrenceType"];
                p.Recurrence = GetRecurrenceFromReader(reader, r);
            }
            item.Pricing = p;
            return item;
        }

        private KitConfigData GetKitConfigFromReader(DbDataReader reader)
        {
            KitConfigData kitData = new KitConfigData();
            kitData.Id = EkFunctions.ReadDbLong(reader["config_id"], 0);
            kitData.BasketItemId = EkFunctions.ReadDbLong(reader["basket_item_id"], 0);
            return kitData;
        }

        /// <summary>
        /// Maps one variant row. The title falls back to content_title when item_name is empty.
        /// Unlike basket items, the pricebook check uses the commerce settings currency rather than
        /// a currency column in the row. Missing prices read as 0.00, while the size and weight
        /// columns must be non-null decimals because of the decimal casts.
        /// </summary>
        private BasketVariantData GetBasketVariantFromReader(DbDataReader reader)
        {
            BasketVariantData variantData = new BasketVariantData();
            variantData.Id = EkFunctions.ReadDbLong(reader["entry_id"], 0);
            variantData.Language = EkFunctions.ReadDbLong(reader["content_language"], 0);
            variantData.Sku = EkFunctions.ReadDbString(reader["sku_number"]);
            if (EkFunctions.ReadDbString(reader["item_name"]) != "")
            {
                variantData.Title = EkFunctions.ReadDbString(reader["item_name"]);
            }
            else
            {
                variantData.Title = EkFunctions.ReadDbString(reader["content_title"]);
            }
            // As with basket items, the pricebook price is kept when one applies.
            if (IsPricebookApplicabletoCurrentUser(EkFunctions.ReadDbLong(reader["entry_id"]), m_objRI.CommerceSettings.CurrencyId))
            {
                variantData.SalePrice = GetCurrentUserPricebookPrice(EkFunctions.ReadDbLong(reader["entry_id"]), m_objRI.CommerceSettings.CurrencyId);
            }
            else
            {
                variantData.SalePrice = EkFunctions.ReadDecimalValue(reader["sale_price"], 0.00M);
            }
            variantData.ListPrice = EkFunctions.ReadDecimalValue(reader["list_price"], 0.00M);
            variantData.TaxClassId = EkFunctions.ReadDbLong(reader["tax_class"], 0);
            variantData.Dimensions = new Dimensions((LinearUnit)EkFunctions.ReadDbWholeNumber(reader["size_measure"], 0),
                Convert.ToSingle((decimal)reader["length"]),
                Convert.ToSingle((decimal)reader["width"]),
                Convert.ToSingle((decimal)reader["height"]));

            variantData.Weight = new Weight((WeightUnit)EkFunctions.ReadDbWholeNumber(reader["weight_measure"], 0),
                Convert.ToSingle((decimal)reader["weight"]));
            return variantData;
        }

        /// <summary>
        /// Builds one option group holding exactly the single option on this row. A kit group
        /// chosen with two options therefore arrives as two groups with the same Id. The group type
        /// and price modification type are fixed values rather than read from the row, which is why
        /// AdjustKitListPrice can add each PriceModification directly.
        /// </summary>
        private OptionGroupData GetKitConfigGroupFromReader(DbDataReader reader)
        {
            OptionGroupData group = new OptionGroupData();
            group.Id = EkFunctions.ReadDbLong(reader["kit_group"], 0);
            group.Name = EkFunctions.ReadDbString(reader["group_name"]);
            group.GroupType = EkEnumeration.EntryGroupType.OneToMany;
            group.DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["grp_disp_order"], 0);

            OptionGroupItemData item = new OptionGroupItemData();
            item.Id = EkFunctions.ReadDbLong(reader["kit_option"], 0);
            // The option's GroupId repeats kit_group, so it always equals the Id of the group that
            // holds it.
            item.GroupId = EkFunctions.ReadDbLong(reader["kit_group"], 0);
            item.Name = EkFunctions.ReadDbString(reader["item_name"]);
            item.PriceModificationType = EkEnumeration.PriceModificationType.None;
            item.PriceModification = EkFunctions.ReadDbDecimal(reader["price_mod_val"], 0.00M);
            item.DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["itm_disp_order"], 0);
            group.Options.Add(item);
            return group;
        }
        #endregion
    }
}
