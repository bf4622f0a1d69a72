/*
 * Reads and writes shopping baskets, their items, kit option choices and variant details through
 * the database, mostly by calling stored procedures named by inherited constants. Most public
 * methods first ask IsCommerceEnabled and return 0, null, an empty list or nothing when commerce
 * is off. The add, remove, quantity and save methods keep their connection and command in the
 * inherited Connection and Command members, and later calls replace what earlier calls left there.
 * The other methods open a connection per call. Reading methods turn joined rows into Basket
 * objects row by row. They then run follow-up queries that attach kit configurations and variant
 * data to the items that need them. Adding a kit first looks for an item in the basket with the
 * same chosen options and raises its quantity instead of adding a duplicate.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Web;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Data access for baskets, built on CommerceDal, whose inherited members (Provider, m_objRI,
    /// InParameter, OutParameter, GetTableMaxID and the procedure-name constants) every method here
    /// leans on.
    /// </summary>
    internal class BasketDal : CommerceDal
    {
        /// <summary>
        /// The request information is handed to the base class; m_objRI later supplies the
        /// connection string, content languages, currency id and host URL.
        /// </summary>
        public BasketDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        #region Add to Basket

        /// <summary>
        /// Reserves a fresh item id, passes it as basketitemid and returns whatever the procedure
        /// writes back into the itemid output parameter, so the result is the procedure's id rather
        /// than necessarily the reserved one.
        /// </summary>
        public long AddToBasket(long basketId, long productId, int productQuantity)
        {
            // With commerce off nothing is written and 0 is returned, which callers cannot tell
            // apart from a failed id.
            if (!this.IsCommerceEnabled())
                return 0;

            long id = 0;

            try
            {
                // The id is reserved before any connection is opened; every call in this class
                // passes 1 as the second argument.
                id = GetTableMaxID(Tbl_basket_item, 1);

                // The connection and command are stored on the instance rather than in locals, so
                // the finally block below can reach them after a failure.
                this.Connection = this.Provider.CreateConnection();
                this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                this.Command = this.Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                this.Command.CommandText = Proc_Basket_AddItem;
                this.Command.CommandType = CommandType.StoredProcedure;
                this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("basketitemid", id, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("productid", productId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("qty", productQuantity, DbType.Int32, 4));
                // The output parameter is seeded with the reserved id; its value after
                // ExecuteNonQuery is what gets returned.
                this.Command.Parameters.Add(this.OutParameter("itemid", id, DbType.Int64, 8));
                this.Connection.Open();
                this.Command.ExecuteNonQuery();
                // ReadDbLong turns the output parameter's object value into a long once the
                // procedure has run.
                id = EkFunctions.ReadDbLong(this.Command.Parameters["itemid"].Value);
            }
            catch (SqlException sqlErr)
            {
                // Only SqlException is logged before being rethrown unchanged; any other exception
                // type passes up without logging.
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                // The connection is closed and disposed only if it is still open, and the field is
                // cleared either way so a later call starts fresh.
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
            return id;
        }

        /// <summary>
        /// Adds a configured kit. It first searches the basket for an item whose stored kit rows
        /// match every group's chosen option, and increments that item by 1 if found; otherwise it
        /// adds a new item and stores one kit row per group.
        /// </summary>
        public long AddToBasket(long basketId, long productId, KitConfigData config, int productQuantity)
        {
            if (!this.IsCommerceEnabled())
                return 0;

            long id = 0;
            // The lookup is built as text: one condition per group, ORed together, then grouped
            // per basket item so each row reports how many of the chosen group/option pairs that
            // item has.
            string SQLStatement = "";

            try
            {

                // First check for existance
                SQLStatement = "SELECT i.basket_item_id, COUNT(i.basket_item_id) as count from basket_item i inner join catalog_kit_config_tbl k on i.basket_item_id = k.basket_item_id where i.basket_id = " + basketId.ToString() + " ";
                // Example: groups 5 (option 12) and 7 (option 30) give "AND ((k.kit_group = 5 AND
                // kit_option = 12) OR (k.kit_group = 7 AND kit_option = 30))", and an item holding
                // both rows yields count 2.
                if (config.Groups.Count > 0)
                {
                    SQLStatement += "AND (";
                    for (int i = 0; i < config.Groups.Count; i++)
                    {
                        // Only Options[0] of each group is used as the chosen option, so every
                        // group must carry at least one option or the indexer throws before any
                        // query runs.
                        SQLStatement += "(k.kit_group = " + config.Groups[i].Id.ToString() + " AND kit_option = " + config.Groups[i].Options[0].Id + ")";
                        // The OR separator is added between conditions but not after the last one,
                        // keeping the parenthesised list well formed.
                        if (i < (config.Groups.Count - 1))
                            SQLStatement += " OR ";
                    }
                    SQLStatement += ")";
                }
                // Grouping by item id means the reader returns one row per candidate item with its
                // number of matching kit rows.
                SQLStatement += " GROUP BY i.basket_item_id ";

                this.Connection = this.Provider.CreateConnection();
                this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                this.Command = this.Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                this.Command.CommandText = SQLStatement;
                this.Command.CommandType = CommandType.Text;
                this.Connection.Open();
                // The reader is disposed by its using block before the connection is closed below,
                // as a DbDataReader must be done with before its connection closes.
                using (DbDataReader objReader = this.Command.ExecuteReader())
                {
                    // Each grouped row is checked in turn until one item matches exactly.
                    while (id == 0 && objReader.Read())
                    {
                        // An item matches only when its count equals the number of groups; with
                        // zero groups no row can have count 0 (the inner join always yields at
                        // least one), so an empty configuration always falls through to adding a
                        // new item.
                        if (EkFunctions.ReadDbLong(objReader["count"], 0) == config.Groups.Count)
                        {
                            id = EkFunctions.ReadDbLong(objReader["basket_item_id"], 0);
                        }
                    }
                }
                // The lookup connection is closed here because the add or adjust branch below
                // opens a separate connection.
                this.Connection.Close();

                // No existing item matched, so the kit is added the same way as a plain product
                // before its options are saved.
                if (id == 0)
                {
                    // A new item id is reserved only on this branch; a reused item keeps its
                    // existing id.
                    id = GetTableMaxID(Tbl_basket_item, 1);

                    this.Connection = this.Provider.CreateConnection();
                    this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                    this.Command = this.Provider.CreateCommand();
                    this.Command.Connection = this.Connection;
                    this.Command.CommandText = Proc_Basket_AddItem;
                    this.Command.CommandType = CommandType.StoredProcedure;
                    this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                    this.Command.Parameters.Add(this.InParameter("basketitemid", id, DbType.Int64, 8));
                    this.Command.Parameters.Add(this.InParameter("productid", productId, DbType.Int64, 8));
                    this.Command.Parameters.Add(this.InParameter("qty", productQuantity, DbType.Int32, 4));
                    this.Command.Parameters.Add(this.OutParameter("itemid", id, DbType.Int64, 8));
                    this.Connection.Open();
                    this.Command.ExecuteNonQuery();
                    // The id read back here is the one the kit rows below are attached to.
                    id = EkFunctions.ReadDbLong(this.Command.Parameters["itemid"].Value);

                    // Each group's chosen option is saved through AddEditKitConfig, which opens
                    // its own connection and also replaces the shared Command, so the finally
                    // block disposes whatever command was assigned last.
                    for (var i = 0; i < config.Groups.Count; i++)
                    {
                        this.AddEditKitConfig(id, config.Groups[i].Id, config.Groups[i].Options[0].Id);
                    }

                }
                else // need to just increment the quantity
                {
                    // The matched item is raised by exactly 1, whatever productQuantity was
                    // passed; AdjustQuantity also clears the shared Connection, leaving the
                    // finally block nothing to close.
                    this.AdjustQuantity(basketId, id, 1);
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
            // Returns the reused item's id on the match path, the new item's id otherwise, or 0
            // only when commerce is off.
            return id;
        }

        /// <summary>
        /// Same flow as the plain AddToBasket, with the chosen variant passed to the same add
        /// procedure as an extra variantid parameter.
        /// </summary>
        public long AddVariantToBasket(long basketId, long productId, long variantId, int productQuantity)
        {
            if (!this.IsCommerceEnabled())
                return 0;

            long id = 0;

            try
            {
                // A fresh item id is reserved even though the returned id comes from the itemid
                // output parameter.
                id = GetTableMaxID(Tbl_basket_item, 1);

                this.Connection = this.Provider.CreateConnection();
                this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                this.Command = this.Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                this.Command.CommandText = Proc_Basket_AddItem;
                this.Command.CommandType = CommandType.StoredProcedure;
                this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("basketitemid", id, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("productid", productId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("variantid", variantId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("qty", productQuantity, DbType.Int32, 4));
                this.Command.Parameters.Add(this.OutParameter("itemid", id, DbType.Int64, 8));
                this.Connection.Open();
                this.Command.ExecuteNonQuery();
                // The returned id is the procedure's output, as in the plain overload.
                id = EkFunctions.ReadDbLong(this.Command.Parameters["itemid"].Value);
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
            return id;
        }

        #endregion Add to Basket

        /// <summary>
        /// Removes one item from a basket through the remove procedure; with commerce off it
        /// returns without touching the database.
        /// </summary>
        public void RemoveItem(long basketId, long basketItemId)
        {
            if (!this.IsCommerceEnabled())
                return;

            try
            {
                this.Connection = this.Provider.CreateConnection();
                this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                this.Command = this.Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                this.Command.CommandText = Proc_Basket_RemoveItem;
                this.Command.CommandType = CommandType.StoredProcedure;
                // Both ids are sent so the procedure can tie the item to its basket.
                this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("basketitemid", basketItemId, DbType.Int64, 8));
                this.Connection.Open();
                this.Command.ExecuteNonQuery();
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                // The exception is rethrown after logging, so callers still see the failure.
                throw;
            }
            finally
            {
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
        }

        /// <summary>
        /// Absolutely changes the quantity of this item in the basket
        /// </summary>
        /// <param name="basketId"></param>
        /// <param name="basketItemId"></param>
        /// <param name="productQuantity"></param>
        public void UpdateItemQuantity(long basketId, long basketItemId, int productQuantity)
        {
            // With commerce off the call returns silently, so callers get no sign that the
            // quantity was not written.
            if (!this.IsCommerceEnabled())
                return;

            try
            {
                this.Connection = this.Provider.CreateConnection();
                this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                this.Command = this.Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                this.Command.CommandText = Proc_Basket_Update;
                this.Command.CommandType = CommandType.StoredProcedure;
                this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("basketitemid", basketItemId, DbType.Int64, 8));
                // The value sent as qty replaces the stored quantity, unlike AdjustQuantity, which
                // sends a delta.
                this.Command.Parameters.Add(this.InParameter("qty", productQuantity, DbType.Int32, 4));
                this.Connection.Open();
                this.Command.ExecuteNonQuery();
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
        }

        /// <summary>
        /// Adjusts the quantity of this item in the basket by 'adjustQuantity'
        /// </summary>
        /// <param name="basketId"></param>
        /// <param name="basketItemId"></param>
        /// <param name="adjustQuantity"></param>
        public void AdjustQuantity(long basketId, long basketItemId, int adjustQuantity)
        {
            // Called by the kit AddToBasket with 1 when an identical kit is already in the basket;
            // the delta is sent as adjustqty and applied by the procedure.
            if (!this.IsCommerceEnabled())
                return;

            try
            {
                // Like the other methods here, it overwrites the shared Connection and Command,
                // which matters when it runs inside another method's try block.
                this.Connection = this.Provider.CreateConnection();
                this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                this.Command = this.Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                this.Command.CommandText = Proc_Basket_Adjust;
                this.Command.CommandType = CommandType.StoredProcedure;
                this.Command.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("basketitemid", basketItemId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("adjustqty", adjustQuantity, DbType.Int32, 4));
                this.Connection.Open();
                this.Command.ExecuteNonQuery();
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
        }

        /// <summary>
        /// Creates or updates a basket and returns its id: an Id of 0 means new, so a table id is
        /// reserved and the create procedure is used, while any other Id goes to the save
        /// procedure.
        /// </summary>
        public long SaveBasket(BasketData basket)
        {
            if (!this.IsCommerceEnabled())
                return 0;

            try
            {
                bool isNew = false;
                if (basket.Id == 0)
                {
                    // The reserved id is written onto the caller's object before the database
                    // call, so the object carries it even if the call then throws.
                    basket.Id = GetTableMaxID(TABLE_BASKET, 1);
                    isNew = true;
                }

                this.Connection = this.Provider.CreateConnection();
                this.Connection.ConnectionString = this.m_objRI.ConnectionString;

                this.Command = this.Provider.CreateCommand();
                this.Command.Connection = this.Connection;
                // Both procedures receive the same parameter set; only the procedure name differs
                // between new and existing baskets.
                this.Command.CommandText = isNew ? Proc_Basket_Create : Proc_Basket_Save;
                this.Command.CommandType = CommandType.StoredProcedure;
                this.Command.Parameters.Add(this.InParameter("userid", basket.UserId, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("shopperid", basket.ShopperId, DbType.String, 50));
                this.Command.Parameters.Add(this.InParameter("basketid", basket.Id, DbType.Int64, 8));
                this.Command.Parameters.Add(this.InParameter("basketname", basket.Name, DbType.String, 100));
                // The default flag is sent as 1 or 0 rather than as a boolean.
                this.Command.Parameters.Add(this.InParameter("defbasket", basket.IsDefault ? 1 : 0, DbType.Int32, 4));
                // Shipping address and method are sent only when positive; otherwise the
                // parameters are left off entirely rather than sent as 0.
                if (basket.ShippingAddressId > 0)
                    this.Command.Parameters.Add(this.InParameter("shipping_address_id", basket.ShippingAddressId, DbType.Int64, 8));
                if (basket.ShippingMethodId > 0)
                    this.Command.Parameters.Add(this.InParameter("shipping_method_id", basket.ShippingMethodId, DbType.Int64, 8));
                this.Connection.Open();
                this.Command.ExecuteNonQuery();
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                if (this.Connection != null && this.Connection.State == ConnectionState.Open)
                {
                    this.Connection.Close();
                    this.Connection.Dispose();
                }
                this.Connection = null;
                this.Command.Dispose();
            }
            // For a new basket this is the reserved id, since no output parameter is read back.
            return basket.Id;
        }

        /// <summary>
        /// Deletes outside any transaction by passing null, which makes the overload open its own
        /// connection.
        /// </summary>
        public void DeleteBasket(long basketId)
        {
            DeleteBasket(basketId, null);
        }

        /// <summary>
        /// Unlike most methods here this does not check IsCommerceEnabled. With a transaction, the
        /// command runs on the transaction's connection, which the caller must already have opened;
        /// without one, a fresh connection is opened.
        /// </summary>
        public void DeleteBasket(long basketId, DbTransaction transaction)
        {
            // A null transaction is the signal to run standalone.
            bool notInTransaction = transaction == null;
            try
            {
                // A new connection is always created and disposed by the using block, even when
                // the command runs on the transaction's connection and this one is never opened.
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(notInTransaction ? conn : transaction.Connection))
                {
                    cmd.CommandText = Proc_Basket_Delete;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(InParameter("basketid", basketId, DbType.Int64, 8));

                    // Only the standalone path opens the local connection; the transactional path
                    // must not, because the command is bound to the transaction's connection.
                    if (!notInTransaction)
                        cmd.Transaction = transaction;
                    else
                        conn.Open();

                    cmd.ExecuteNonQuery();
                }
            }
            catch (SqlException sqlErr)
            {
                // Errors are logged and rethrown, so a caller holding the transaction can still
                // roll it back.
                EkException.LogException(sqlErr);
                throw;
            }
        }

        /// <summary>
        /// Clears a basket's items through the empty procedure, with the same transaction handling
        /// as DeleteBasket; a null transaction runs it on its own connection.
        /// </summary>
        public void EmptyBasket(long basketId, DbTransaction transaction)
        {
            if (!this.IsCommerceEnabled())
                return;
            // As in DeleteBasket, null means the call is not part of a caller's transaction.
            bool notInTransaction = transaction == null;

            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(notInTransaction ? conn : transaction.Connection))
                {
                    // Only the procedure name and the commerce check differ from DeleteBasket.
                    cmd.CommandText = Proc_Basket_Empty;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(InParameter("basketid", basketId, DbType.Int64, 8));

                    if (!notInTransaction)
                        cmd.Transaction = transaction;
                    else
                        conn.Open();

                    cmd.ExecuteNonQuery();
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
        }

        /// <summary>
        /// Marks one basket as the user's default through the mark-default procedure; the user id
        /// is sent so the procedure can act on that user's baskets.
        /// </summary>
        public void MakeDefaultBasket(long userId, long basketId)
        {
            if (!this.IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(conn))
                {
                    cmd.CommandText = Proc_Basket_MarkDefault;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(InParameter("userid", userId, DbType.Int64, 8));
                    cmd.Parameters.Add(InParameter("basketid", basketId, DbType.Int64, 8));

                    // The connection is opened only after the parameters are set, and both are
                    // disposed by the using blocks.
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
        }

        /// <summary>
        /// Looks up a guest shopper's default basket by passing user id 0 and the shopper id.
        /// </summary>
        public Basket GetDefaultBasket(string shopperId)
        {
            // Only the first returned basket is used if several come back.
            List<Basket> baskets = GetUserBaskets(0, shopperId, (int)CatalogMarker.Default);

            if (baskets.Count > 0)
                return baskets[0];
            else
                return new CmsBasket(this.m_objRI);
        }
        /// <summary>
        /// Same as the shopper overload, but keyed by user id with an empty shopper id.
        /// </summary>
        public Basket GetDefaultBasket(long userId)
        {
            // Only the first basket in the list is used.
            List<Basket> baskets = GetUserBaskets(userId, "", (int)CatalogMarker.Default);

            if (baskets.Count > 0)
                return baskets[0];
            else
                return new CmsBasket(this.m_objRI);
        }

        /// <summary>
        /// Returns the user's baskets flagged as saved, with no shopper id.
        /// </summary>
        public List<Basket> GetSavedBasketsOnly(long userId)
        {
            return GetUserBaskets(userId, "", (int)CatalogMarker.Saved);
        }

        /// <summary>
        /// Passes -1 so the procedure returns every basket of the user.
        /// </summary>
        public List<Basket> GetBaskets(long userId)
        {
            return GetUserBaskets(userId, "", -1);
        }

        /// <summary>
        /// Grabs baskets from the DataBase based upon parameters:
        /// -1 for ALL baskets
        ///  0 for saved baskets (not default ones)
        ///  1 for the user's default cart
        /// </summary>
        /// <param name="userId"></param>
        /// <param name="iType"></param>
        /// <returns></returns>
        public List<Basket> GetUserBaskets(long userId, string shopperId, int iType)
        {
            // With commerce off an empty list is returned rather than null, unlike GetBasket.
            if (!this.IsCommerceEnabled())
                return new List<Basket>();

            List<Basket> baskets = new List<Basket>();
            // These flags record whether any kit or variant item was read, so the follow-up
            // queries run only when needed.
            bool foundKit = false;
            bool foundVariant = false;
            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(conn))
                {
                    cmd.CommandText = Proc_Basket_GetUser;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(this.InParameter("userid", userId, DbType.Int64, 8));
                    cmd.Parameters.Add(this.InParameter("shopperid", shopperId, DbType.String, 50));
                    cmd.Parameters.Add(this.InParameter("defbasket", iType, DbType.Int32, 4));
                    // Languages and currency are passed so the procedure can return item names and
                    // prices to match the request.
                    cmd.Parameters.Add(InParameter("entrylang", m_objRI.ContentLanguage, DbType.Int64, 8));
                    cmd.Parameters.Add(InParameter("defaultlang", m_objRI.DefaultContentLanguage, DbType.Int64, 8));
                    cmd.Parameters.Add(InParameter("currencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));

                    conn.Open();
                    // Rows come back one per item with the basket's own columns repeated; rows of
                    // the same basket must be adjacent, because a new basket starts whenever
                    // basket_id changes.
                    using (var reader = cmd.ExecuteReader())
                    {
                        // Example: rows for basket 4 with items A and B, then basket 9 with a null
                        // sku, give basket 4 holding two items and basket 9 holding none.
                        BasketItemCollection items = new BasketItemCollection();
                        Basket basket = null;
                        bool foundBasket = false;
                        long currentBasketId = 0;
                        while (reader.Read())
                        {
                            // Set on any row so the last basket is committed after the loop; an
                            // empty result leaves the list empty.
                            foundBasket = true;
                            //first time
                            if (currentBasketId == 0)
                            {
                                // The first row creates the first basket; currentBasketId stays 0
                                // until then.
                                basket = new CmsBasket(m_objRI);

                                basket.Id = EkFunctions.ReadDbLong(reader["basket_id"]);
                                currentBasketId = basket.Id;
                                basket.Name = reader["basket_name"].ToString();
                                basket.IsDefault = (Convert.ToInt32(reader["default_basket"]) == 1);
                                basket.DateCreated = Convert.ToDateTime(reader["date_created"]);
                                basket.DateModified = Convert.ToDateTime(reader["date_modified"]);
                                basket.ShippingAddressId = EkFunctions.ReadDbLong(reader["shipping_address_id"]);
                                basket.ShippingMethodId = EkFunctions.ReadDbLong(reader["shipping_method_id"]);
                                basket.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
                                basket.ShopperId = reader["Shopper_Id"].ToString();
                            }
                            //new basket
                            else if (currentBasketId <= 0 || currentBasketId != EkFunctions.ReadDbLong(reader["basket_id"]))
                            {
                                basket.Items = items;

                                //commit and start over
                                baskets.Add(basket);

                                items = new BasketItemCollection();
                                basket = new CmsBasket(m_objRI);

                                //initialize basket
                                basket.Id = EkFunctions.ReadDbLong(reader["basket_id"]);
                                currentBasketId = basket.Id;
                                basket.Name = reader["basket_name"].ToString();
                                basket.IsDefault = (Convert.ToInt32(reader["default_basket"]) == 1);
                                basket.DateCreated = Convert.ToDateTime(reader["date_created"]);
                                basket.DateModified = Convert.ToDateTime(reader["date_modified"]);
                                basket.ShippingAddressId = EkFunctions.ReadDbLong(reader["shipping_address_id"]);
                                basket.ShippingMethodId = EkFunctions.ReadDbLong(reader["shipping_method_id"]);

                                basket.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
                                basket.ShopperId = reader["Shopper_Id"].ToString();
                            }
                            // A null sku marks a basket row with no item, so the basket is kept
                            // but nothing is added to its items.
                            if (reader["sku"] != DBNull.Value)
                            {
                                items.Add(GetBasketItemFromReader(reader));
                                // Kit and variant flags are not raised for the saved-basket
                                // listing, so saved baskets skip the follow-up queries.
                                if (iType != (int)CatalogMarker.Saved &&
                                    !foundKit &&
                                    items[items.Count - 1].ProductType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.Kit)
                                {
                                    foundKit = true;
                                }
                                if (iType != (int)CatalogMarker.Saved &&
                                    !foundVariant &&
                                    items[items.Count - 1].ProductType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.ComplexProduct)
                                {
                                    foundVariant = true;
                                }
                            }

                        }
                        // The loop only commits a basket when the next one starts, so the last
                        // basket is added here.
                        if (foundBasket)
                        {
                            basket.Items = items;
                            baskets.Add(basket);
                            items = new BasketItemCollection();
                        }
                    }
                }
                // Runs after the reader and connection are disposed, since GetKitConfigsForBasket
                // opens its own connection; the break makes it run at most once per basket that
                // holds a kit.
                if (foundKit)
                {
                    foreach (CmsBasket b in baskets)
                    {
                        foreach (BasketItem bi in b.Items)
                        {
                            if (bi.ProductType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.Kit)
                            {
                                // The configurations are written onto the basket's items in place,
                                // so the return value is not needed.
                                GetKitConfigsForBasket(b);
                                break;
                            }
                        }
                    }
                }
                // Same pass for variant items; each basket with a complex product is queried once.
                if (foundVariant)
                {
                    foreach (CmsBasket b in baskets)
                    {
                        foreach (BasketItem bi in b.Items)
                        {
                            if (bi.ProductType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.ComplexProduct)
                            {
                                GetVariantsForBasket(b);
                                break;
                            }
                        }
                    }
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            return baskets;
        }

        /// <summary>
        /// Returns a single basket, or null when commerce is off or the procedure returns no rows;
        /// withItems also controls whether kit and variant details are loaded.
        /// </summary>
        public Basket GetBasket(long basketId, bool withItems)
        {
            if (!this.IsCommerceEnabled())
                return null;

            Basket basket = null;
            DbDataReader reader = null;
            bool foundKit = false;
            bool foundVariant = false;

            // The all-languages marker is not passed on; the default language replaces it, and any
            // specific language is passed as is.
            int entryLanguage = (this.m_objRI.ContentLanguage == EkConstants.ALL_CONTENT_LANGUAGES) ?
                this.m_objRI.DefaultContentLanguage : this.m_objRI.ContentLanguage;

            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(conn))
                {
                    cmd.CommandText = Proc_Basket_Get;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(this.InParameter("basketid", basketId, DbType.Int64, 8));

                    // The flag is sent as 1 or 0.
                    cmd.Parameters.Add(this.InParameter("includeitems", withItems ? 1 : 0, DbType.Int32, 4));
                    cmd.Parameters.Add(this.InParameter("entrylang", entryLanguage, DbType.Int32, 8));
                    cmd.Parameters.Add(this.InParameter("currencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));
                    cmd.Parameters.Add(this.InParameter("defaultLanguageId", m_objRI.DefaultContentLanguage, DbType.Int32, 8));

                    conn.Open();
                    using (reader = cmd.ExecuteReader())
                    {
                        // Without rows the basket stays null and the method returns null.
                        if (reader.HasRows)
                        {
                            BasketItemCollection items = new BasketItemCollection();
                            bool readFirstResult = false;
                            while (reader.Read())
                            {
                                //first time
                                if (!readFirstResult)
                                {
                                    basket = new CmsBasket(this.m_objRI);
                                    basket.Id = EkFunctions.ReadDbLong(reader["basket_id"]);
                                    basket.Name = reader["basket_name"].ToString();
                                    // Unlike GetUserBaskets, the default flag here is compared
                                    // with the CatalogMarker.Default value.
                                    basket.IsDefault = (Convert.ToInt32(reader["default_basket"]) == (int)CatalogMarker.Default);
                                    basket.DateCreated = Convert.ToDateTime(reader["date_created"]);
                                    basket.DateModified = Convert.ToDateTime(reader["date_modified"]);
                                    basket.ShippingAddressId = EkFunctions.ReadDbLong(reader["shipping_address_id"]);
                                    basket.ShippingMethodId = EkFunctions.ReadDbLong(reader["shipping_method_id"]);
                                    basket.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
                                    basket.ShopperId = reader["Shopper_Id"].ToString();

                                    readFirstResult = true;
                                }
                                // Rows with a null sku carry only basket columns, so no item is
                                // built from them.
                                if (reader["sku"] != DBNull.Value)
                                {
                                    BasketItem basketItem = GetBasketItemFromReader(reader);
                                    // The pricing built inside GetBasketItemFromReader is replaced
                                    // with the result of GetSinglePriceFromReader for this row.
                                    basketItem.Pricing = GetSinglePriceFromReader(reader);
                                    items.Add(basketItem);
                                    // Kit and variant flags are raised only when items were
                                    // requested.
                                    if (withItems && !foundKit && items[items.Count - 1].ProductType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.Kit)
                                        foundKit = true;
                                    if (withItems && !foundVariant && items[items.Count - 1].ProductType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.ComplexProduct)
                                        foundVariant = true;
                                }
                            }
                            // Items are attached once after the loop; the first row supplied the
                            // basket fields.
                            basket.Items = items;
                        }
                    }
                }

                // Both follow-ups are called with the basket read above and return that same
                // object after writing onto its items.
                if (foundKit && withItems)
                    basket = GetKitConfigsForBasket(basket);
                if (foundVariant && withItems)
                    basket = GetVariantsForBasket(basket);
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                // The reader is closed in finally, covering failures that happen after it is
                // opened.
                this.CloseReader(ref reader);
            }
            return basket;
        }

        /// <summary>
        /// Fills Variant on each basket item that has a variant row, matched by basket_item_id;
        /// returns the same cart object, or null when commerce is off.
        /// </summary>
        public Basket GetVariantsForBasket(Basket cart)
        {
            if (!this.IsCommerceEnabled())
                return null;

            DbDataReader reader = null;
            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(conn))
                {
                    cmd.CommandText = Proc_Basket_GetVariants;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(this.InParameter("basketid", cart.Id, DbType.Int64, 8));
                    cmd.Parameters.Add(InParameter("currencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));

                    conn.Open();
                    using (reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // GetItemIndex returns -1 for an id the cart does not hold, and such
                            // rows are skipped.
                            int idx = cart.GetItemIndex(EkFunctions.ReadDbLong(reader["basket_item_id"]));
                            //the 'PRODUCT' field is bad name. should be VARIANT
                            if (idx > -1)
                            {
                                // An item with no variant row keeps whatever Variant it already
                                // had.
                                cart.Items[idx].Variant = GetBasketVariantFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                this.CloseReader(ref reader);
            }
            return cart;
        }

        /// <summary>
        /// Attaches a kit configuration to each basket item that has kit rows and adds the option
        /// price changes to that item's ListPrice; unlike most methods here it does not check
        /// IsCommerceEnabled.
        /// </summary>
        public Basket GetKitConfigsForBasket(Basket cart)
        {
            DbDataReader reader = null;
            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(conn))
                {
                    cmd.CommandText = Proc_KitConfiguration_GetAll;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(this.InParameter("basketid", cart.Id, DbType.Int64, 8));

                    conn.Open();
                    // One row comes back per chosen option, and rows of the same basket item must
                    // be adjacent, because a new configuration starts whenever basket_item_id
                    // changes.
                    using (reader = cmd.ExecuteReader())
                    {
                        List<OptionGroupData> optionGroupDataList = new List<OptionGroupData>();
                        KitConfigData config = null;
                        // Despite its name this turns true on any row read, and tells the code
                        // after the loop that a final configuration is pending.
                        bool firstTime = false;
                        long currentConfigId = 0;
                        while (reader.Read())
                        {
                            firstTime = true;
                            // The first row starts the first configuration.
                            if (currentConfigId == 0)
                            {
                                config = GetKitConfigFromReader(reader);
                                currentConfigId = config.BasketItemId;
                            }
                            else if (currentConfigId <= 0 || currentConfigId != EkFunctions.ReadDbLong(reader["basket_item_id"]))
                            {
                                config.Groups = optionGroupDataList;

                                //commit and start over
                                optionGroupDataList = new List<OptionGroupData>();

                                // Configurations for items the cart does not hold are built but
                                // dropped.
                                int idx = cart.GetItemIndex(config.BasketItemId);
                                if (idx > -1)
                                {
                                    cart.Items[idx].Configuration = config;
                                    // The option changes are added onto the item's current
                                    // ListPrice, so this assumes the price is still the base value
                                    // read from the item row.
                                    cart.Items[idx].ListPrice = AdjustKitListPrice(cart.Items[idx].ListPrice,config);
                                }
                                config = GetKitConfigFromReader(reader);
                                currentConfigId = config.BasketItemId;
                            }
                            // Every row, including the first row of a new item, adds one group
                            // holding that row's single option.
                            optionGroupDataList.Add(GetKitConfigGroupFromReader(reader));

                        }
                        // The last configuration is attached here, since the loop attaches one
                        // only when the next item starts.
                        if (firstTime)
                        {
                            config.Groups = optionGroupDataList;
                            int idx = cart.GetItemIndex(config.BasketItemId);
                            if (idx > -1)
                            {
                                cart.Items[idx].Configuration = config;
                                // Example: base 20.00 with options +3.00 and +1.50 becomes 24.50.
                                cart.Items[idx].ListPrice = AdjustKitListPrice(cart.Items[idx].ListPrice, config);

                            }
                        }
                    }
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                this.CloseReader(ref reader);
            }
            return cart;
        }

        /// <summary>
        /// Adds every option's PriceModification in every group to the given price; with no groups
        /// the price comes back unchanged.
        /// </summary>
        public decimal AdjustKitListPrice(decimal listPrice,KitConfigData config)
        {
            for (var i=0; i<config.Groups.Count;i++)
            {
                for (var j=0; j<config.Groups[i].Options.Count;j++)
                {
                    // The modification type is not checked here; groups built by
                    // GetKitConfigGroupFromReader are always marked Actual.
                    listPrice = listPrice + config.Groups[i].Options[j].PriceModification; 
                }
            }
            return listPrice;
        }

        /// <summary>
        /// Reads the kit configuration of one basket item, passing the user and shopper ids to the
        /// procedure; returns null when commerce is off or no rows come back.
        /// </summary>
        public KitConfigData GetKitConfig(long basketItemId, long userId, string shopperId)
        {
            if (!this.IsCommerceEnabled())
                return null;

            KitConfigData config = null;
            DbDataReader reader = null;
            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(conn))
                {
                    cmd.CommandText = Proc_KitConfiguration_Get;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(this.InParameter("itemid", basketItemId, DbType.Int64, 8));
                    cmd.Parameters.Add(this.InParameter("userid", userId, DbType.Int64, 8));
                    cmd.Parameters.Add(this.InParameter("shopperid", shopperId, DbType.String, 50));

                    conn.Open();
                    using (reader = cmd.ExecuteReader())
                    {
                        List<OptionGroupData> optionGroupDataList = new List<OptionGroupData>();
                        while (reader.Read())
                        {
                            // The config ids come from the first row; each row, including that
                            // one, adds one group.
                            if (config == null)
                                config = GetKitConfigFromReader(reader);

                            optionGroupDataList.Add(GetKitConfigGroupFromReader(reader));
                        }
                        // Groups are assigned only if a row was read, so a null result never has a
                        // half-built object.
                        if (config != null)
                            config.Groups = optionGroupDataList;
                    }
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            finally
            {
                this.CloseReader(ref reader);
            }
            return config;
        }

        /// <summary>
        /// Saves one group/option choice for a basket item and returns the procedure's scalar
        /// result; configid is always sent as 0.
        /// </summary>
        public long AddEditKitConfig(long basketItemId, long kitGroup, long kitOption)
        {
            if (!this.IsCommerceEnabled())
                return 0;

            long id = 0;

            try
            {
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = this.Command = GetInitializedDBCommand(conn))
                {
                    cmd.CommandText = Proc_KitConfiguration_Save;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(this.InParameter("configid", id, DbType.Int64, 8));
                    cmd.Parameters.Add(this.InParameter("basketitemid", basketItemId, DbType.Int64, 8));
                    cmd.Parameters.Add(this.InParameter("kitgroup", kitGroup, DbType.Int64, 8));
                    cmd.Parameters.Add(this.InParameter("kitoption", kitOption, DbType.Int64, 8));
                    conn.Open();
                    // ExecuteScalar yields the first column of the first row, which ReadDbLong
                    // turns into the returned id.
                    id = EkFunctions.ReadDbLong(cmd.ExecuteScalar());
                }
            }
            catch (SqlException sqlErr)
            {
                EkException.LogException(sqlErr);
                throw;
            }
            return id;
        }

        /// <summary>
        /// Builds one basket item from the current row, including pricing, dimensions, weight,
        /// media and a quicklink.
        /// </summary>
        private BasketItem GetBasketItemFromReader(DbDataReader reader)
        {
            BasketItem item = new BasketItem();

            item.Id = EkFunctions.ReadDbLong(reader["basket_item_id"]);
            item.ProductId = EkFunctions.ReadDbLong(reader["entry_id"]);
            item.ProductLanguage = EkFunctions.ReadDbLong(reader["content_language"]);
            item.ProductSku = EkFunctions.ReadDbString(reader["sku"].ToString());
            item.ProductTitle = EkFunctions.ReadDbString(reader["sku_name"].ToString());
            item.Quantity = EkFunctions.ReadDbWholeNumber(reader["sku_qty"]);

            // The pricebook check uses the row's CurrencyId; when it applies, SalePrice becomes
            // the pricebook price.
            if (this.IsPricebookApplicabletoCurrentUser(EkFunctions.ReadDbLong(reader["entry_id"]), EkFunctions.ReadDbWholeNumber(reader["CurrencyId"])))
            {
                item.SalePrice = this.GetCurrentUserPricebookPrice(EkFunctions.ReadDbLong(reader["entry_id"]), EkFunctions.ReadDbWholeNumber(reader["CurrencyId"]));
            }
            else
            {
                item.SalePrice = EkFunctions.ReadDbDecimal(reader["sale_price"]);
            }
            // The sale price is the pricebook price when one applies, otherwise the row's sale_price.

            item.ListPrice = EkFunctions.ReadDbDecimal(reader["list_price"]);

            // Enum.Parse throws if the type column does not name a CatalogEntryType member.
            item.ProductType = (Jallavik.Cms.Common.EkEnumeration.CatalogEntryType)Enum.Parse(typeof(Jallavik.Cms.Common.EkEnumeration.CatalogEntryType), EkFunctions.ReadDbString(reader["type"]));
            item.TaxClassId = EkFunctions.ReadDbLong(reader["tax_class"]);
            item.IsInventoryManagementDisabled = EkFunctions.ReadDbBool(reader["inventory_disabled"]);
            item.Image = EkFunctions.ReadDbString(reader["image"]);
            // The thumbnail is derived from the image value rather than read from its own column.
            item.ImageThumbnail = EkFunctions.GetThumbnailForContent(item.Image);
            item.Media = this.GetMediaData(EkFunctions.ReadDbString(reader["media"]), item.ProductId);

            // Length, width, height and weight are unboxed straight to decimal, so these columns
            // must be non-null decimals or the cast throws.
            item.Dimensions = new Dimensions((LinearUnit)EkFunctions.ReadDbWholeNumber(reader["size_measure"]),
                                             Decimal.ToSingle((decimal)reader["length"]),
                                             Decimal.ToSingle((decimal)reader["width"]),
                                             Decimal.ToSingle((decimal)reader["height"]));
            item.Weight = new Weight((WeightUnit)EkFunctions.ReadDbWholeNumber(reader["weight_measure"]),
                                    Decimal.ToSingle((decimal)reader["weight"]));

            // The language is narrowed to int for this call; 21 and the host URL are passed
            // through as given.
            item.Quicklink = this.GetQuicklink(EkFunctions.ReadDbString(reader["filename"]), item.ProductId, (int)item.ProductLanguage,
                21, this.m_objRI.HostUrl, false);

            // This pricing uses the row's raw sale and list prices, not the pricebook price chosen
            // above.
            PricingData dtl = new PricingData((long)EkFunctions.ReadDbWholeNumber(reader["CurrencyId"]),
                                              EkFunctions.ReadDbDecimal(reader["Sale_Price"]),
                                              EkFunctions.ReadDbDecimal(reader["List_Price"]));

            // Recurrence is read only when the result set has a RecurrenceId column and it is not
            // null; RecurrenceType must then hold a boxed int for the cast.
            if (this.ColumnExists(reader, "RecurrenceId") && reader["RecurrenceId"] != DBNull.Value)
            {
                RecurrenceType recType = (RecurrenceType)(int)reader["RecurrenceType"];
                dtl.Recurrence = this.GetRecurrenceFromReader(reader, recType);
            }

            item.Pricing = dtl;
            return item;
        }

        /// <summary>
        /// Reads only the configuration and basket item ids; callers fill Groups from the rows that
        /// follow.
        /// </summary>
        private KitConfigData GetKitConfigFromReader(DbDataReader reader)
        {
            KitConfigData config = new KitConfigData
            {
                Id = EkFunctions.ReadDbLong(reader["config_id"]),
                BasketItemId = EkFunctions.ReadDbLong(reader["basket_item_id"])
            };

            return config;
        }

        /// <summary>
        /// Builds variant data from a variant row; unlike items, the pricebook check and price use
        /// the request's currency setting, not a row column.
        /// </summary>
        private BasketVariantData GetBasketVariantFromReader(DbDataReader reader)
        {
            BasketVariantData variant = new BasketVariantData();
            variant.Id = EkFunctions.ReadDbLong(reader["entry_id"]);
            variant.Language = EkFunctions.ReadDbLong(reader["content_language"]);
            variant.Sku = EkFunctions.ReadDbString(reader["sku_number"]);
            // An empty item_name falls back to the content title.
            if (EkFunctions.ReadDbString(reader["item_name"]) != "")
            {
                variant.Title = EkFunctions.ReadDbString(reader["item_name"]);
            }
            else
            {
                variant.Title = EkFunctions.ReadDbString(reader["content_title"]);
            }
            if (this.IsPricebookApplicabletoCurrentUser(EkFunctions.ReadDbLong(reader["entry_id"]), m_objRI.CommerceSettings.CurrencyId))
            {
                variant.SalePrice = this.GetCurrentUserPricebookPrice(EkFunctions.ReadDbLong(reader["entry_id"]), m_objRI.CommerceSettings.CurrencyId);
            }
            else
            {
                // A missing sale price reads as 0.00 instead of failing.
                variant.SalePrice = EkFunctions.ReadDecimalValue(reader["sale_price"], 0.00m);
            }
            // As with items, the pricebook price is kept when one applies.
            variant.ListPrice = EkFunctions.ReadDecimalValue(reader["list_price"], 0.00m);
            // Dimensions and weight are cast directly from decimal columns, as for items, so these
            // must not be null.
            variant.TaxClassId = EkFunctions.ReadDbLong(reader["tax_class"]);
            variant.Dimensions = new Dimensions((LinearUnit)EkFunctions.ReadDbWholeNumber(reader["size_measure"]),
                                             Decimal.ToSingle((decimal)reader["length"]),
                                             Decimal.ToSingle((decimal)reader["width"]),
                                             Decimal.ToSingle((decimal)reader["height"]));
            variant.Weight = new Weight((WeightUnit)EkFunctions.ReadDbWholeNumber(reader["weight_measure"]),
                                    Decimal.ToSingle((decimal)reader["weight"]));

            return variant;
        }

        /// <summary>
        /// Turns one kit row into a group holding exactly the row's one chosen option; callers
        /// collect one group per row.
        /// </summary>
        private OptionGroupData GetKitConfigGroupFromReader(DbDataReader reader)
        {
            OptionGroupData kitGroup = new OptionGroupData
            {
                Id = EkFunctions.ReadDbLong(reader["kit_group"]),
                Name = EkFunctions.ReadDbString(reader["group_name"]),
                GroupType = Jallavik.Cms.Common.EkEnumeration.EntryGroupType.Kit,
                DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["grp_disp_order"])
            };

            OptionGroupItemData kitOption = new OptionGroupItemData();
            kitOption.Id = EkFunctions.ReadDbLong(reader["kit_option"]);
            kitOption.GroupId = EkFunctions.ReadDbLong(reader["kit_group"]);
            kitOption.Name = EkFunctions.ReadDbString(reader["item_name"]);
            // The modification type is always set to Actual here, whatever the stored option uses,
            // and AdjustKitListPrice adds the value directly.
            kitOption.PriceModificationType = Jallavik.Cms.Common.EkEnumeration.PriceModificationType.Actual;
            kitOption.PriceModification = EkFunctions.ReadDbDecimal(reader["price_mod_val"]);
            kitOption.DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["itm_disp_order"]);
            kitGroup.Options.Add(kitOption);

            return kitGroup;
        }

    }
}
