/*
 * Reads and writes entry pricing: tier prices grouped per currency, price-book prices tied to a
 * tier, and the workflow procedures that check in, submit, publish, undo a checkout of, or delete
 * an entry's prices. Readers turn flat rows into one CurrencyPricingData per currency and then run
 * one more query per currency to attach its price-book list. SaveEntryPricing is the main write
 * path. It loads the current edit pricing, lets ComparePricingDataSets stamp a DataState on every
 * tier, then calls the add, update and delete methods inside one transaction. Each write method
 * takes an optional DbTransaction and opens and closes its own connection when that is null.
 * Methods that run a procedure or query first check IsCommerceEnabled and return 0, nothing or an
 * empty list when it is off.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce.Data;

    /// <summary>
    /// An implementation of the <see cref="PricingProvider"/> class. See Jallavik.Cms.Commerce.Data.CommerceDal for additional methods.
    /// </summary>
    internal class PricingDal : CommerceDal
    {
        /// <summary>
        /// The ecom_ProductPriceListView view to grab special Currency South Price data.
        /// </summary>
        private const string View_ProductPriceList = "ecom_ProductPriceListView";

        /// <summary>
        /// The stored procedure to add new Currency South Pricing
        /// </summary>
        private const string Proc_CreateEntryPrice = "ecom_CreateEntryPrice";

        /// <summary>
        /// The stored procedure to Save new Currency South Pricing
        /// </summary>
        private const string Proc_UpdatePrice = "ecom_UpdatePrice";

        /// <summary>
        /// The stored procedure to delete a Currency South Pricing
        /// </summary>
        private const string Proc_DeletePrice = "ecom_DeletePrice";

        /// <summary>
        /// Procedure run by CheckinEntryPrices; its only argument is the entry id.
        /// </summary>
        private const string Proc_CheckinEntryPrices = "ecom_CheckinEntryPrices";

        /// <summary>
        /// Procedure run by PublishEntryPrices; its only argument is the entry id.
        /// </summary>
        private const string Proc_PublishEntryPrices = "ecom_PublishEntryPrices";

        /// <summary>
        /// Procedure run by SubmitEntryPrices; its only argument is the entry id.
        /// </summary>
        private const string Proc_SubmitEntryPrices = "ecom_SubmitEntryPrices";

        /// <summary>
        /// Procedure run by DeleteEntryPriceList with an entry id, whereas Proc_DeletePrice takes
        /// the id of one tier price.
        /// </summary>
        private const string Proc_DeleteEntryPriceList = "ecom_DeleteEntryPriceList";

        /// <summary>
        /// Procedure read by GetEntryEditPricing; its rows must carry the CurrencyId, ListPrice,
        /// AlphaIsoCode, IsFloatedPrice, PriceId, TierQuantity, SalePrice and RecurrenceId columns
        /// that GetCurrencyPriceListFromReader and GetTierPriceFromReader read.
        /// </summary>
        private const string Proc_GetEntryEditPrices = "ecom_GetEditEntryPrices";

        /// <summary>
        /// Procedure read by GetEntryVersionPricing; it is keyed by an entry audit id rather than
        /// an entry id, and its rows need the same columns as the edit procedure.
        /// </summary>
        private const string Proc_GetEntryVersionPrices = "ecom_GetEntryVersionPrices";

        /// <summary>
        /// Procedure run by UndoEntryPriceCheckout; its only argument is the entry id.
        /// </summary>
        private const string Proc_UndoEntryPriceCheckout = "ecom_UndoEntryPriceCheckout";

        ///Price Book////

        private const string Proc_GetEntryPricebooklist = "ecom_GetentryPricebooklist";
        /// <summary>
        /// Edit and version counterparts of Proc_GetEntryPricebooklist, used by
        /// GetEntryEditPricebookData and GetEntryversionPricebookData; all three must return
        /// PriceBookPriceId, PriceBookId and PricebookPrice for GetEntryPricebookDataFromReader.
        /// </summary>
        private const string Proc_GetEntryEditPricebooklist = "ecom_GetentryeditPricebooklist";
        private const string Proc_GetEntryversionPricebooklist = "ecom_GetentryversionPricebooklist";

        /// <summary>
        /// Write procedures for price-book prices; the create procedure must hand the new key back
        /// through its pricebookpriceId output parameter, which AddEntryPricebookprice reads.
        /// </summary>
        private const string Proc_CreateEntrypricebookPrice = "ecom_CreateEntrypricebookPrice";
        private const string Proc_UpdateEntrypricebookPrice = "ecom_UpdateEntrypricebookPrice";
        private const string Proc_DeleteEntrypricebookPrice = "ecom_DeleteEntrypricebookPrice";

        /// <summary>
        /// Initializes a new instance of the PriceDal class.
        /// </summary>
        /// <param name="requestInformation">The Jallavik request information for the request.</param>
        public PricingDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

       

        #region Tier Pricing

        /// <summary>
        /// Adds new tier pricing.
        /// </summary>
        /// <param name="priceData">The <see cref="TierPriceData"/> to save.</param>
        /// <param name="currencyId">The Id of the Currency required by the pricing.</param>
        /// <param name="entryId">The id of the Entry associated to the pricing.</param>
        /// <returns>The new Id of the pricing.</returns>
        public long AddEntryTierPrice(TierPriceData priceData, long currencyId, decimal listPrice, long entryId)
        {
            // Passing a null transaction makes the full overload open and close its own
            // connection, so the insert runs outside any caller transaction.
            return this.AddEntryTierPrice(priceData, currencyId, listPrice, entryId, null);
        }

        /// <summary>
        /// Adds new tier pricing.
        /// </summary>
        /// <param name="priceData">The <see cref="TierPriceData"/> to save.</param>
        /// <param name="currencyId">The Id of the Currency required by the pricing.</param>
        /// <param name="entryId">The id of the Entry associated to the pricing.</param>
        /// <param name="transaction">The transaction to use for database operations. If a null value is given, the method will open and close its own connection.</param>
        /// <returns>The new Id of the pricing.</returns>
        public long AddEntryTierPrice(TierPriceData priceData, long currencyId, decimal listPrice, long entryId, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                // With commerce off nothing is written, 0 is returned and priceData.Id keeps
                // whatever value it had.
                return 0;
            }

            // A null transaction means this call owns its connection. Otherwise the connection
            // created below is never opened and is only disposed, and the command runs on
            // transaction.Connection. The same pattern is repeated in every write method of this
            // class.
            bool useNewConnection = transaction == null;
            try
            {
                // Connection and Command are members of the instance rather than locals, and every
                // call in this class reassigns them before use.
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_CreateEntryPrice;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The priceId output parameter is seeded with 0; the procedure replaces
                        // it, and the value is read back after ExecuteNonQuery.
                        Command.Parameters.Add(this.OutParameter("priceId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("currencyId", currencyId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("EntryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("salePrice", priceData.SalePrice, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("listPrice", listPrice, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("tierQuantity", priceData.Quantity, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("recurrenceId", priceData.RecurrenceId, DbType.Int64, 8));

                        // SqlClient refuses to run a command on a connection that has an open
                        // local transaction unless Command.Transaction is set, so a caller's
                        // transaction is attached here. Only an owned connection needs opening.
                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
                        }

                        Command.ExecuteNonQuery();

                        // Writing the new key back into priceData.Id is what lets SaveEntryPricing
                        // later attach price-book rows to this tier. The cast to long expects the
                        // procedure to set the output to a non-null 64-bit value.
                        priceData.Id = (long)Command.Parameters["priceId"].Value;
                    }
                }
            }
            catch (SqlException ex)
            {
                // Only SqlException is caught and logged; throw; rethrows it with its original
                // stack, and other exception types pass through unlogged.
                EkException.LogException(ex);
                throw;
            }

            // On success this is the key just assigned by the database.
            return priceData.Id;
        }

        /// <summary>
        /// Links a price-book price to an existing tier price identified by priceid, running
        /// outside any caller transaction.
        /// </summary>
        public long AddEntryPricebookprice(long priceid, long pricebookid, decimal pricebookprice)
        {
            return this.AddEntryPricebookprice(priceid, pricebookid, pricebookprice, null);
        }

        public long AddEntryPricebookprice(long priceid, long pricebookid, decimal pricebookprice, DbTransaction transaction)
        {
            // Stays 0 when commerce is off; otherwise it is replaced by the procedure's output
            // value.
            long pricebookpriceid = 0;
            
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return 0;
            }

            bool useNewConnection = transaction == null;
            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    // Same connection choice as AddEntryTierPrice: with a caller transaction the
                    // freshly created connection is only disposed.
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_CreateEntrypricebookPrice;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Output parameter carrying the new price-book price key back from the
                        // procedure.
                        Command.Parameters.Add(this.OutParameter("pricebookpriceId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("priceid", priceid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("pricebookid", pricebookid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("pricebookprice", pricebookprice, DbType.Decimal, 4));

                        // A caller's transaction is attached to the command; otherwise the owned
                        // connection is opened.
                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
                        }

                        Command.ExecuteNonQuery();
                         
                        // The cast to long expects a non-null 64-bit output; a SqlException from
                        // the procedure is logged and rethrown before this point is reached.
                        pricebookpriceid= (long)Command.Parameters["pricebookpriceId"].Value;
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // The new key is only returned, and nothing on the price-book data object is updated
            // here.
            return pricebookpriceid;
        }

        /// <summary>
        /// Updates one price-book price outside any caller transaction.
        /// </summary>
        public void UpdateEntryPricebookPrice(long pricebookpriceid, long priceid, long pricebookid, decimal pricebookprice)
        {
            this.UpdateEntryPricebookPrice(pricebookpriceid, priceid, pricebookid, pricebookprice, null);
        }

        /// <summary>
        /// With commerce off the method returns without writing.
        /// </summary>
        public void UpdateEntryPricebookPrice(long pricebookpriceid, long priceid, long pricebookid, decimal pricebookprice, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }

            bool useNewConnection = transaction == null;
            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_UpdateEntrypricebookPrice;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The row is found by pricebookpriceid; priceid and pricebookid are sent
                        // as well, so the same call can point the row at another tier or price
                        // book.
                        Command.Parameters.Add(this.InParameter("pricebookpriceid", pricebookpriceid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("priceid", priceid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("pricebookid", pricebookid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("pricebookprice", pricebookprice, DbType.Decimal, 4));

                        // A caller's transaction is attached; otherwise the owned connection is
                        // opened here.
                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Deletes one price-book price by its own key, outside any caller transaction.
        /// </summary>
        public void DeleteEntryPricebookPrice(long pricebookpriceid)
        {
            this.DeleteEntryPricebookPrice(pricebookpriceid, null);
        }

        /// <summary>
        /// With commerce off the method returns without deleting.
        /// </summary>
        public void DeleteEntryPricebookPrice(long pricebookpriceid, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }
            // Only the price-book price key is sent; the tier it belongs to is not needed to find
            // the row.
            bool useNewConnection = transaction == null;
            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_DeleteEntrypricebookPrice;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("pricebookpriceid", pricebookpriceid, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Runs the whole save in a transaction that this method starts and commits itself.
        /// </summary>
        public void SaveEntryPricing(PricingData pricingData, long entryId)
        {
            this.SaveEntryPricing(pricingData, entryId, null);
        }

        /// <summary>
        /// Order matters here: the current state is read first, the two sets are compared, and then
        /// every write is made. An exception in any write rolls back an owned transaction, so the
        /// entry's tiers and price-book rows change together or not at all.
        /// </summary>
        public void SaveEntryPricing(PricingData pricingData, long entryId, DbTransaction transaction)
        {
            // Decided before the current-state read, because transaction is reassigned below when
            // this method starts its own.
            bool useNewConnection = transaction == null;

            // Get current savedStatus for comparison.
            PricingData currentSavedStatus = new PricingData(this.GetEntryEditPricing(entryId, transaction));

            // Compare the saved status to the current and update the state of all prices.
            this.ComparePricingDataSets(currentSavedStatus, pricingData);

            // The current-state read above has already finished, so with no caller transaction it
            // saw committed data on its own connection. When commerce is off, the read returns an
            // empty list and every write call returns early, but an owned transaction is still
            // begun and committed.
            using (Connection = GetInitializedDBConnection())
            {
                 // Begin and return the transaction if we are not already in one.
                if (useNewConnection)
                {
                    Connection.Open();
                    // From here on the same transaction object goes to every nested call, so they
                    // all run on this connection.
                    transaction = Connection.BeginTransaction();
                }

                try
                {
                    // This list also includes any currency entries that ComparePricingDataSets
                    // appended for currencies dropped or switched from fixed to floated.
                    foreach (CurrencyPricingData currencyData in pricingData.CurrencyPricelist)
                    {
                        // Do the actual work now.
                        currencyData.TierPrices.Sort(delegate(TierPriceData t1,
                                                                        TierPriceData t2) {
                                                                            if (t1.DataState != Common.EkEnumeration.DataState.Removed)
                                                                            {
                                                                                if (t2.DataState == Common.EkEnumeration.DataState.Removed)
                                                                                {
                                                                                    return 1;
                                                                                }
                                                                                else
                                                                                {
                                                                                    return 0;
                                                                                }
                                                                            }
                                                                            else
                                                                            {
                                                                                if (t2.DataState != Common.EkEnumeration.DataState.Removed)
                                                                                {
                                                                                    return -1;
                                                                                }
                                                                                else
                                                                                {
                                                                                    return 0;
                                                                                }
                                                                            }
                                                                        });
                        // Unchanged tiers match no case and are skipped, so untouched floated
                        // tiers cause no database call.
                        foreach (TierPriceData tierPrice in currencyData.TierPrices)
                        {
                            switch (tierPrice.DataState)
                            {
                                case Common.EkEnumeration.DataState.Added:
                                    // AddEntryTierPrice writes the new key into tierPrice.Id, so
                                    // after this call the tier object holds its database id.
                                    this.AddEntryTierPrice(tierPrice, currencyData.CurrencyId, currencyData.ListPrice, entryId, transaction);
                                    break;
                                case Common.EkEnumeration.DataState.Changed:
                                    // UpdateTierPrice rejects a tier whose Id is 0 or less; only
                                    // tiers that came from the stored set reach this case with a
                                    // real Id.
                                    this.UpdateTierPrice(tierPrice, currencyData.CurrencyId, currencyData.ListPrice, transaction);
                                    break;
                                case Common.EkEnumeration.DataState.Removed:
                                    // A Removed tier is deleted by its id alone; the currency and
                                    // entry are not sent.
                                    this.Delete(tierPrice.Id, transaction);
                                    break;
                            }
                        }
                        // Price-book entries are written once per currency, after the tiers,
                        // following the state of the last tier and against that tier's Id.
                        // Removed tiers sort first, so that tier is one that stays whenever any
                        // does.
                        if (currencyData.TierPrices.Count > 0 && currencyData.PricebookPriceList.Count > 0)
                        {
                            // Because of the sort, this is the last tier in the list after any
                            // Removed ones, and its DataState alone decides what happens to every
                            // price-book price of the currency.
                            TierPriceData lastTier = currencyData.TierPrices[currencyData.TierPrices.Count - 1];
                            foreach (EntryPricebookData price in currencyData.PricebookPriceList)
                            {
                                // An Unchanged last tier matches no case, so price-book prices are
                                // not written at all in that case. For example, if the last tier
                                // is Changed, each price-book price is updated by its own Id and
                                // pointed at lastTier.Id.
                                switch (lastTier.DataState)
                                {
                                    case Common.EkEnumeration.DataState.Added:
                                        // The tier's Id is only known here because
                                        // AddEntryTierPrice above writes the new key back into
                                        // lastTier.Id. The two calls must stay in this order.
                                        this.AddEntryPricebookprice(lastTier.Id, price.PricebookId, price.PricebookPrice, transaction);
                                        break;
                                    case Common.EkEnumeration.DataState.Changed:
                                        // price.Id must be the existing price-book price key here;
                                        // the row is re-pointed at lastTier.Id with the current
                                        // price book and amount.
                                        this.UpdateEntryPricebookPrice(price.Id, lastTier.Id, price.PricebookId, price.PricebookPrice, transaction);
                                        break;
                                    case Common.EkEnumeration.DataState.Removed:
                                        // Deletes by the price-book price key, regardless of which
                                        // tier it hangs from.
                                        this.DeleteEntryPricebookPrice(price.Id, transaction);
                                        break;
                                }
                            }
                        }
                    }
                    // Commit the transaction since we started it.
                    if (useNewConnection)
                    {
                        // A caller-supplied transaction is never committed here; committing it is
                        // left to the caller.
                        transaction.Commit();
                    }
                }
                catch (Exception ex)
                {
                    // Rollback the transaction since we started it.
                    if (useNewConnection && transaction != null)
                    {
                        // Only a transaction this method started is rolled back. A caller's
                        // transaction is left as it is, and the exception is logged and rethrown
                        // in both cases.
                        transaction.Rollback();
                    }
                    EkException.LogException(ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Updates tier pricing.
        /// </summary>
        /// <param name="priceData">The <see cref="TierPriceData"/> for save.</param>
        /// <param name="currencyId">The Id of the Currency required by the pricing.</param>
        public void UpdateTierPrice(TierPriceData priceData, long currencyId, decimal listPrice)
        {
            this.UpdateTierPrice(priceData, currencyId, listPrice, null);
        }

        /// <summary>
        /// Updates tier pricing.
        /// </summary>
        /// <param name="priceData">The <see cref="T:TierPriceData"/> for save.</param>
        /// <param name="currencyId">The Id of the Currency required by the pricing.</param>
        /// <param name="transaction">The transaction to use for database operations. If a null value is given, the method will open and close its own connection.</param>
        public void UpdateTierPrice(TierPriceData priceData, long currencyId, decimal listPrice, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                // With commerce off the method returns before the id check, so even an unsaved
                // tier raises no error.
                return;
            }

            // entry is required for update
            if (priceData.Id <= 0)
            {
                // The id check happens before any connection is created; the ArgumentException is
                // passed to EkException.ThrowException.
                EkException.ThrowException(new ArgumentException("A valid priceData.Id is required for update."));
            }

            bool useNewConnection = transaction == null;
            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_UpdatePrice;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The row is found by priceId. No entry id is passed, so this call cannot
                        // move a tier to another entry.
                        Command.Parameters.Add(this.InParameter("priceId", priceData.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("currencyId", currencyId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("salePrice", priceData.SalePrice, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("listPrice", listPrice, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("tierQuantity", priceData.Quantity, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("recurrenceId", priceData.RecurrenceId, DbType.Int64, 8));

                        // A caller's transaction is attached to the command; otherwise the owned
                        // connection is opened here.
                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Runs the check-in procedure for the entry outside any caller transaction.
        /// </summary>
        public void CheckinEntryPrices(long entryId)
        {
            this.CheckinEntryPrices(entryId, null);
        }

        /// <summary>
        /// With commerce off the method returns without running the procedure.
        /// </summary>
        public void CheckinEntryPrices(long entryId, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }

            bool useNewConnection = transaction == null;

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    // Same connection choice as the other write methods: a caller transaction's
                    // connection, or the owned connection opened below.
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_CheckinEntryPrices;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// There is no overload without a transaction; pass null to run on an owned connection.
        /// </summary>
        public void UndoEntryPriceCheckout(long entryId, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }

            bool useNewConnection = transaction == null;

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    // With a caller transaction the command runs on its connection and enlists in
                    // it; otherwise the owned connection is opened below.
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_UndoEntryPriceCheckout;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Runs the publish procedure for the entry outside any caller transaction.
        /// </summary>
        public void PublishEntryPrices(long entryId)
        {
            this.PublishEntryPrices(entryId, null);
        }

        /// <summary>
        /// With commerce off the method returns without running the procedure.
        /// </summary>
        public void PublishEntryPrices(long entryId, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }

            bool useNewConnection = transaction == null;

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    // A caller transaction's connection is used when one is given; otherwise the
                    // owned connection is opened below.
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_PublishEntryPrices;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Runs the submit procedure for the entry outside any caller transaction.
        /// </summary>
        public void SubmitEntryPrices(long entryId)
        {
            this.SubmitEntryPrices(entryId, null);
        }

        /// <summary>
        /// With commerce off the method returns without running the procedure.
        /// </summary>
        public void SubmitEntryPrices(long entryId, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }

            bool useNewConnection = transaction == null;

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    // A caller transaction's connection is used when one is given; otherwise the
                    // owned connection is opened below.
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_SubmitEntryPrices;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Deletes a single tier price by its id, outside any caller transaction; SaveEntryPricing
        /// calls the overload that takes a transaction instead.
        /// </summary>
        public void Delete(long tierPriceId)
        {
            this.Delete(tierPriceId, null);
        }

        /// <summary>
        /// With commerce off the method returns without deleting.
        /// </summary>
        public void Delete(long tierPriceId, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }

            bool useNewConnection = transaction == null;

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_DeletePrice;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Only the tier price id is sent. Price-book rows that point at this tier
                        // are not removed by this call.
                        Command.Parameters.Add(this.InParameter("priceId", tierPriceId, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Runs the entry-wide price-list delete outside any caller transaction.
        /// </summary>
        public void DeleteEntryPriceList(long entryId)
        {
            this.DeleteEntryPriceList(entryId, null);
        }

        /// <summary>
        /// With commerce off the method returns without running the procedure.
        /// </summary>
        public void DeleteEntryPriceList(long entryId, DbTransaction transaction)
        {
            // commerce must be enabled to proceed
            if (!IsCommerceEnabled())
            {
                return;
            }

            bool useNewConnection = transaction == null;

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(useNewConnection ? Connection : transaction.Connection))
                    {
                        Command.CommandText = Proc_DeleteEntryPriceList;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The whole list is identified by the entry id alone.
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open();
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
        /// Returns a list of <see cref="List{PricingData}"/> with pagination.
        /// </summary>
        /// <param name="criteria">The <see cref="Criteria{T}"/> object.</param>
        /// <returns>A list of <see cref="List{PricingData}"/>.</returns>
        public List<CurrencyPricingData> GetCurrencyPricing(Criteria<TierPriceProperty> criteria)
        {
            // With commerce off an empty list is returned and criteria.PagingInfo.TotalRecords is
            // left untouched.
            if (!this.IsCommerceEnabled())
            {
                return new List<CurrencyPricingData>();
            }

            List<CurrencyPricingData> priceList = new List<CurrencyPricingData>();
            // The map translates criteria properties into view columns, for example
            // TierPriceProperty.Quantity into TierQuantity.
            Dictionary<TierPriceProperty, string> columnMap = this.GetColumnMap();

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = this.GetInitializedDBCommand(Connection))
                    {
                        // The criteria object fills in the command text and parameters against
                        // View_EntryPriceListView, using the column map for filtering and sorting.
                        criteria.PopulateCommand(command, columnMap, View_EntryPriceListView);

                        // Get the results
                        Connection.Open();
                        // CloseConnection closes the connection as soon as the reader is disposed,
                        // ahead of the connection's own using block.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Rows are grouped per currency, and each new group with a positive
                            // EntryId triggers its own price-book query while this reader is still
                            // open.
                            priceList = this.GetEntryCurrencyPriceListFromReader(reader);
                            // The first result set holds the page of price rows; the second holds
                            // one row whose first column is the total match count used for paging.
                            reader.NextResult(); // move the TotalRows to the first row
                            reader.Read();
                            // TotalRecords counts every matching row, not only the rows on this
                            // page.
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

            return priceList;
        }
        /// <summary>
        /// Gets the pricing by entry Type
        /// </summary>
        /// <param name="entryId">The entry identifier.</param>
        /// <returns></returns>
        /// 
        public List<CurrencyPricingData> GetEntryPricing(long entryId)
        {
            // Reads the current tier prices of one entry through ecom_EntryPriceListView, one
            // CurrencyPricingData per currency found.
            List<CurrencyPricingData> priceList = new List<CurrencyPricingData>();
            if (!this.IsCommerceEnabled())
            {
                return priceList;
            }

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = GetInitializedDBCommand(Connection))
                    {
                        // Inline parameterized SQL rather than a stored procedure; the view's rows
                        // must carry every column GetCurrencyPriceListFromReader reads.
                        command.CommandText = "Select * FROM ecom_EntryPriceListView where entryId = @entryId";

                        command.CommandType = CommandType.Text;

                        command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        Connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Groups rows by CurrencyId; currencies with no rows for this entry
                            // are absent from the result.
                            priceList = this.GetCurrencyPriceListFromReader(reader);

                        }
                    }
                }
                // Runs after the reader has closed, with one extra price-book query per currency:
                // an entry priced in three currencies costs four queries in all.
                foreach (CurrencyPricingData currencydata in priceList)
                {
                    currencydata.PricebookPriceList = GetEntryPricebookData(entryId, currencydata.CurrencyId);
                }
                    
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

        
            return priceList;
        }

        /// <summary>
        /// Reads the edit-state pricing of an entry. SaveEntryPricing uses it as the baseline for
        /// its comparison, so its ids must match those of the tiers being saved.
        /// </summary>
        public List<CurrencyPricingData> GetEntryEditPricing(long entryId, IDbTransaction transaction)
        {
            if (!this.IsCommerceEnabled())
            {
                return new List<CurrencyPricingData>();
            }

            // With a null transaction the method owns its connection; otherwise it reads on the
            // caller's connection inside that transaction.
            bool useNewConnection = transaction == null;
            List<CurrencyPricingData> priceList = new List<CurrencyPricingData>();

            try
            {
                
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = GetInitializedDBCommand(useNewConnection
                                                                 ? Connection
                                                                 : transaction.Connection))
                    {
                        command.CommandText = Proc_GetEntryEditPrices;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        if (!useNewConnection)
                        {
                            // The cast requires the caller's IDbTransaction to be a DbTransaction,
                            // and any other implementation fails it with InvalidCastException.
                            command.Transaction = (DbTransaction)transaction;
                        }
                        else
                        {
                            Connection.Open();
                        }

                        // CloseConnection is not used, so a caller's connection stays open after
                        // the read; an owned connection is closed when its using block disposes
                        // it.
                        using (DbDataReader reader = command.ExecuteReader())
                        {
                            priceList = this.GetCurrencyPriceListFromReader(reader);
                        }
                    }
                }
                

                // Each lookup opens its own connection, so price-book rows are read outside the
                // caller's transaction even when one was given.
                foreach (CurrencyPricingData currencydata in priceList)
                {
					currencydata.PricebookPriceList = GetEntryEditPricebookData(entryId, currencydata.CurrencyId);
                }
                   
            
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return priceList;
        }

        /// <summary>
        /// Gets PricingData for an Entry.
        /// </summary>
        /// <param name="entryAuditId">EntryAudit identifier</param>
        /// <returns>an <see cref="CurrencyPricingData"/> per selected currency</returns>
        public List<CurrencyPricingData> GetEntryVersionPricing(long entryAuditId)
        {
            // With commerce off an empty list is returned without querying.
            if (!this.IsCommerceEnabled())
            {
                return new List<CurrencyPricingData>();
            }

            List<CurrencyPricingData> priceList = new List<CurrencyPricingData>();

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = GetInitializedDBCommand(Connection))
                    {
                        // The version procedure is keyed by entryAuditId, so it returns the prices
                        // as they were stored for that audit record.
                        command.CommandText = Proc_GetEntryVersionPrices;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(this.InParameter("entryAuditId", entryAuditId, DbType.Int64, 8));

                        Connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            priceList = this.GetCurrencyPriceListFromReader(reader);
                        }
                    }
                }
                foreach (CurrencyPricingData currencydata in priceList)
                {
                    
                    // The price-book lookup uses the same audit id, so tiers and price-book prices
                    // come from the same version.
                    currencydata.PricebookPriceList = GetEntryversionPricebookData(entryAuditId, currencydata.CurrencyId);
                }
                
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return priceList;
        }
        /// <summary>
        /// Returns a list of <see cref="List{PricingData}"/> with pagination.
        /// </summary>
        /// <param name="criteria">The <see cref="Criteria{T}"/> object.</param>
        /// <returns>A list of <see cref="List{PricingData}"/>.</returns>
        public List<TierPriceData> GetTierPriceList(Criteria<TierPriceProperty> criteria)
        {
            // With commerce off an empty list is returned and criteria.PagingInfo.TotalRecords is
            // left untouched.
            if (!this.IsCommerceEnabled())
            {
                return new List<TierPriceData>();
            }

            List<TierPriceData> priceList = new List<TierPriceData>();
            Dictionary<TierPriceProperty, string> columnMap = this.GetColumnMap();

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = this.GetInitializedDBCommand(Connection))
                    {
                        // Unlike GetCurrencyPricing, the query runs against View_ProductPriceList
                        // and the rows are kept as a flat tier list with no grouping by currency.
                        criteria.PopulateCommand(command, columnMap, View_ProductPriceList);

                        // Get the results
                        Connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Every row in the first result set becomes one TierPriceData;
                            // currency-level columns are not read here.
                            while (reader.Read())
                            {
                                priceList.Add(this.GetTierPriceFromReader(reader));
                            }

                            // The second result set holds one row whose first column is the total
                            // number of matching rows.
                            reader.NextResult(); // move the TotalRows to the first row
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

            return priceList;
        }

        /// <summary>
        /// Returns the price-book prices of an entry in one currency. Unlike the other readers, it
        /// logs failures and does not rethrow them.
        /// </summary>
        public List<EntryPricebookData> GetEntryPricebookData(long entryid, long currencyid)
        {
            if (!this.IsCommerceEnabled())
            {
                return new List<EntryPricebookData>();
            }
            List<EntryPricebookData> priceList = new List<EntryPricebookData>();

            try
            {
                // The connection is a local, but the command is still assigned to the shared
                // Command member.
                using (DbConnection conn = GetInitializedDBConnection())
                {
                    // The two-argument GetInitializedDBCommand overload receives the procedure
                    // name directly, so no CommandText is set here.
                    using (Command = GetInitializedDBCommand(conn, Proc_GetEntryPricebooklist))
                    {

                        Command.Parameters.Add(this.InParameter("entryid", entryid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("currencyid", currencyid, DbType.Int64, 8));

                        // The connection is opened explicitly here, and CloseConnection below
                        // closes it when the reader is disposed.
                        conn.Open();

                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                priceList.Add(this.GetEntryPricebookDataFromReader(reader));
                            }
                        }
                    }
                }

            }
                
            catch (Exception ex)
            {
                // The exception is logged and not rethrown, so a failure returns whatever rows
                // were read before it, possibly none.
                EkException.LogException(ex);
            }

            return priceList;
        }
        /// <summary>
        /// Edit-state counterpart of GetEntryPricebookData, used by GetEntryEditPricing; it runs on
        /// its own connection and swallows failures the same way.
        /// </summary>
        public List<EntryPricebookData> GetEntryEditPricebookData(long entryid, long currencyid)
        {
            if (!this.IsCommerceEnabled())
            {
                return new List<EntryPricebookData>();
            }
            List<EntryPricebookData> priceList = new List<EntryPricebookData>();

            try
            {
                // A fresh local connection is used, never a caller's transaction.
                using (DbConnection conn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(conn, Proc_GetEntryEditPricebooklist))
                    {
                        
                        Command.Parameters.Add(this.InParameter("entryid", entryid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("currencyid", currencyid, DbType.Int64, 8));
                        
                        // The connection is opened explicitly here, and CloseConnection below
                        // closes it when the reader is disposed.
                        conn.Open();
                        
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                priceList.Add(this.GetEntryPricebookDataFromReader(reader));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and not rethrown, so callers get a partial or empty list
                // rather than an exception.
                EkException.LogException(ex);
            }

            return priceList;
        }
        /// <summary>
        /// Version counterpart keyed by an entry audit id instead of an entry id; it also logs
        /// failures without rethrowing them.
        /// </summary>
        public List<EntryPricebookData> GetEntryversionPricebookData(long entryAuditId, long currencyid)
        {
            if (!this.IsCommerceEnabled())
            {
                return new List<EntryPricebookData>();
            }
            List<EntryPricebookData> priceList = new List<EntryPricebookData>();

            try
            {
                using (DbConnection conn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(conn, Proc_GetEntryversionPricebooklist))
                    {
                      
                        // Parameters are added by name; this procedure takes currencyid and
                        // entryAuditid.
                        Command.Parameters.Add(this.InParameter("currencyid", currencyid, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryAuditid", entryAuditId, DbType.Int64, 8));
                       
                        // The connection is opened explicitly here, and CloseConnection below
                        // closes it when the reader is disposed.
                        conn.Open();

                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                priceList.Add(this.GetEntryPricebookDataFromReader(reader));
                            }
                        }
                    }
                }

            }

            catch (Exception ex)
            {
                // The exception is logged and not rethrown, so a failure yields a partial or empty
                // list.
                EkException.LogException(ex);
            }

            return priceList;
        }
        #endregion Tier Pricing


        #region Private Methods

        /// <summary>
        /// Compares to PricingData objects and flags ones to new, update, and delete.
        /// </summary>
        /// <param name="existingPricingData">Is reassigned after the SaveTierPrice is performed to update the price id's</param>
        /// <param name="newPricingData">Is reassigned after the SaveTierPrice is performed to update the price id's</param>
        private void ComparePricingDataSets(PricingData existingPricingData, PricingData newPricingData)
        {
            // Set all new prices to add and reset all variant prices.
            foreach (CurrencyPricingData newCurrencyData in newPricingData.CurrencyPricelist)
            {
                // Every incoming tier starts as Added; the loop below downgrades to Changed or
                // Unchanged only those whose Id matches a stored tier, so tiers with new or
                // unknown ids stay Added and get inserted.
                foreach (TierPriceData newPrice in newCurrencyData.TierPrices)
                {
                    newPrice.DataState = Common.EkEnumeration.DataState.Added;
                }
            }

            // Walks the stored currencies; incoming currencies with no stored counterpart are not
            // visited and keep their tiers as Added.
            foreach (CurrencyPricingData existingCurrency in existingPricingData.CurrencyPricelist)
            {
                CurrencyPricingData newCurrencyData;
                // Becomes false when the incoming data has no usable counterpart for this
                // currency, which means the stored tiers have to be carried over into a clone.
                bool pricingExists = true;

                // Matches on CurrencyId only; if the incoming list held the same currency twice,
                // Find would return the first one.
                newCurrencyData = newPricingData.CurrencyPricelist.Find(delegate(CurrencyPricingData match)
                    {
                        return match.CurrencyId == existingCurrency.CurrencyId;
                    });

                // Two cases count as missing: the currency was dropped, or it switched from fixed
                // to floated. In the switch case the incoming floated entry stays in the list with
                // its Added tiers, and the clone added below sits beside it.
                if (newCurrencyData == null || (newCurrencyData.PricingType == Common.EkEnumeration.PricingType.Floated && existingCurrency.PricingType == Common.EkEnumeration.PricingType.Fixed))
                {
                    pricingExists = false;
                    // The clone is appended to the incoming list, so SaveEntryPricing visits it
                    // and acts on the states set on its tiers.
                    newCurrencyData = (CurrencyPricingData)existingCurrency.Clone();
                    newPricingData.CurrencyPricelist.Add(newCurrencyData);
                }

                foreach (TierPriceData existingPrice in existingCurrency.TierPrices)
                {
                    if (!pricingExists)
                    {
                        // Clones are appended rather than the stored objects, so the stored set is
                        // not altered by the state changes.
                        TierPriceData priceToRemove = (TierPriceData)existingPrice.Clone();
                        // Stored fixed tiers of a missing currency are deleted, while stored
                        // floated ones are kept as Unchanged and cause no database call.
                        if (existingCurrency.PricingType == Jallavik.Cms.Common.EkEnumeration.PricingType.Fixed)
                        {
                            priceToRemove.DataState = Common.EkEnumeration.DataState.Removed;
                        }
                        else
                        {
                            priceToRemove.DataState = Common.EkEnumeration.DataState.Unchanged;
                        }
                        newCurrencyData.TierPrices.Add(priceToRemove);
                    }
                    else
                    {
                        // Tiers are paired by Id. An incoming tier with Id 0 never matches a
                        // stored tier, so it stays Added.
                        TierPriceData newPriceData = newCurrencyData.TierPrices.Find(delegate (TierPriceData match)
                        {
                            return match.Id == existingPrice.Id;
                        });

                        // A stored tier that the incoming data no longer holds is appended as a
                        // Removed clone, which deletes it on save.
                        if (newPriceData == null)
                        {
                            // This should not happen ever but events could cause it if something changes from another thread.
                            TierPriceData priceToRemove = (TierPriceData)existingPrice.Clone();
                            priceToRemove.DataState = Common.EkEnumeration.DataState.Removed;
                            newCurrencyData.TierPrices.Add(priceToRemove);
                        }
                        else
                        {
                            // Going from floated to fixed, the matched tiers are inserted as new
                            // rows rather than updated, while their old ids stay on them.
                            if (existingCurrency.PricingType == Common.EkEnumeration.PricingType.Floated && newCurrencyData.PricingType == Common.EkEnumeration.PricingType.Fixed)
                            {
                                // Prices need to be placed into the DB as new records.
                                newPriceData.DataState = Common.EkEnumeration.DataState.Added;
                            }
                            else if (newPriceData.Quantity != existingPrice.Quantity || newPriceData.SalePrice != existingPrice.SalePrice || newCurrencyData.PricingType != Common.EkEnumeration.PricingType.Floated || existingCurrency.PricingType != Common.EkEnumeration.PricingType.Floated)
                            {
                                newPriceData.DataState = Common.EkEnumeration.DataState.Changed;
                            }
                            else
                            {
                                // Only a tier that is floated on both sides with the same quantity
                                // and sale price is left untouched.
                                newPriceData.DataState = Common.EkEnumeration.DataState.Unchanged;
                            }
                        }
                    }
                }
            }
        }

        
        /// <summary>
        /// Groups flat price rows into one CurrencyPricingData per CurrencyId, in the order each
        /// currency first appears; rows of one currency need not be adjacent.
        /// </summary>
        private List<CurrencyPricingData> GetCurrencyPriceListFromReader(DbDataReader reader)
        {
            List<CurrencyPricingData> currencyPricelist = new List<CurrencyPricingData>();

            // Every row contributes one tier; the currency-level fields are taken only from the
            // first row of each currency.
            while (reader.Read())
            {
                long currencyId = EkFunctions.ReadDbLong(reader["CurrencyId"]);
                // Linear search over the groups built so far. For example, rows for currencies 1,
                // 2, 1 give two groups, with currency 1 holding two tiers.
                CurrencyPricingData currencyPriceGroup = currencyPricelist.Find(delegate(CurrencyPricingData match)
                {
                    return match.CurrencyId == currencyId;
                });

                if (currencyPriceGroup == null)
                {
                    currencyPriceGroup = new CurrencyPricingData();
                    currencyPriceGroup.CurrencyId = currencyId;
                    // ListPrice, AlphaIsoCode and IsFloatedPrice are read once per currency, so
                    // any differing values on later rows of the same currency are ignored.
                    currencyPriceGroup.ListPrice = EkFunctions.ReadDbDecimal(reader["ListPrice"]);
                    currencyPriceGroup.AlphaIsoCode = reader["AlphaIsoCode"].ToString();

                    // A true IsFloatedPrice value gives a floated currency, and anything else
                    // gives a fixed one.
                    if (EkFunctions.ReadDbBool(reader["IsFloatedPrice"]) == true)
                    {
                        currencyPriceGroup.PricingType = Common.EkEnumeration.PricingType.Floated;
                    }
                    else
                    {
                        currencyPriceGroup.PricingType = Common.EkEnumeration.PricingType.Fixed;
                    }

                    currencyPricelist.Add(currencyPriceGroup);
                }
                // Load the tiered prices.
                currencyPriceGroup.TierPrices.Add(this.GetTierPriceFromReader(reader));
            }
            // An empty reader yields an empty list.
            return currencyPricelist;
        }
        /// <summary>
        /// Same grouping as GetCurrencyPriceListFromReader, but each new currency group also loads
        /// its price-book prices when the rows carry a positive EntryId.
        /// </summary>
        private List<CurrencyPricingData> GetEntryCurrencyPriceListFromReader(DbDataReader reader)
        {
            List<CurrencyPricingData> currencyPricelist = new List<CurrencyPricingData>();

            // Every row contributes one tier; the currency-level fields and price-book lookup
            // happen only on a currency's first row.
            while (reader.Read())
            {
                long currencyId = EkFunctions.ReadDbLong(reader["CurrencyId"]);
                // Linear search over the groups built so far, keyed by CurrencyId.
                CurrencyPricingData currencyPriceGroup = currencyPricelist.Find(delegate(CurrencyPricingData match)
                {
                    return match.CurrencyId == currencyId;
                });

                if (currencyPriceGroup == null)
                {
                    currencyPriceGroup = new CurrencyPricingData();
                    currencyPriceGroup.CurrencyId = currencyId;
                    // ListPrice, AlphaIsoCode and IsFloatedPrice come from the first row seen for
                    // this currency.
                    currencyPriceGroup.ListPrice = EkFunctions.ReadDbDecimal(reader["ListPrice"]);
                    currencyPriceGroup.AlphaIsoCode = reader["AlphaIsoCode"].ToString();

                    // A true IsFloatedPrice value gives a floated currency, and anything else
                    // gives a fixed one.
                    if (EkFunctions.ReadDbBool(reader["IsFloatedPrice"]) == true)
                    {
                        currencyPriceGroup.PricingType = Common.EkEnumeration.PricingType.Floated;
                    }
                    else
                    {
                        currencyPriceGroup.PricingType = Common.EkEnumeration.PricingType.Fixed;
                    }

                    // load the pricebook pros

                    if (ColumnExists(reader, "EntryId") && reader["EntryId"] != DBNull.Value && EkFunctions.ReadDbLong(reader["EntryId"]) > 0)
                    {
                        // This lookup runs while the outer reader is still open. It uses its own
                        // connection, so the open reader is not disturbed, but the shared Command
                        // member is reassigned.
                        long entryId = EkFunctions.ReadDbLong(reader["EntryId"]);
                        currencyPriceGroup.PricebookPriceList = this.GetEntryPricebookData(entryId, currencyId);
                    }



                    // The group is added only after its currency fields and price-book list are
                    // set, so later rows of this currency just append tiers.
                    currencyPricelist.Add(currencyPriceGroup);
                }

                // Load the tiered prices.
                currencyPriceGroup.TierPrices.Add(this.GetTierPriceFromReader(reader));
            }
            // An empty reader yields an empty list.
            return currencyPricelist;
        }


        /// <summary>
        /// Returns a populated <see cref="TierPriceData"/> object from the <see cref="DbDataReader"/> passed in.
        /// </summary>
        /// <param name="reader">The <see cref="DbDataReader"/> containing the data.</param>
        /// <returns>A new populated <see cref="TierPriceData"/> object.</returns>
        private TierPriceData GetTierPriceFromReader(DbDataReader reader)
        {
            // Requires PriceId, TierQuantity, SalePrice and RecurrenceId columns in the current
            // row; the new object's DataState is left at its default.
            return new TierPriceData
            {
                Id = EkFunctions.ReadDbLong(reader["PriceId"]),
                Quantity = EkFunctions.ReadDbWholeNumber(reader["TierQuantity"]),
                SalePrice = EkFunctions.ReadDbDecimal(reader["SalePrice"]),
                RecurrenceId = EkFunctions.ReadDbLongNumber(reader["RecurrenceId"])
            };
        }

        /// <summary>
        /// Returns a unique dictionary mapping column names to their <see cref="TierPriceProperty"/> counterparts.
        /// </summary>
        /// <returns>A <see cref="dictionary"/> containing column maps.</returns>
        private Dictionary<TierPriceProperty, string> GetColumnMap()
        {
            // A new dictionary is built on every call. The keys are criteria properties and the
            // values are view column names, which only differ for Quantity, mapped to
            // TierQuantity.
            return new Dictionary<TierPriceProperty, string>
                {
                    { TierPriceProperty.PriceId,       "PriceId"       },
                    { TierPriceProperty.CurrencyId,    "CurrencyId"    },
                    { TierPriceProperty.EntryId,       "EntryId"       },
                    { TierPriceProperty.ListPrice,     "ListPrice"     },
                    { TierPriceProperty.SalePrice,     "SalePrice"     },
                    { TierPriceProperty.Quantity,      "TierQuantity"  },
                    { TierPriceProperty.AlphaIsoCode,  "AlphaIsoCode"  },
                    { TierPriceProperty.IsFloatedPrice, "IsFloatedPrice" },
                    { TierPriceProperty.RecurrenceId, "RecurrenceId" },
                };
        }

        private EntryPricebookData GetEntryPricebookDataFromReader(DbDataReader reader)
        {
            // Requires PriceBookPriceId, PriceBookId and PricebookPrice columns in the current
            // row; Id is the price-book price key that the update and delete methods expect.
            EntryPricebookData epb = new EntryPricebookData()
                                         {
                                             Id = EkFunctions.ReadDbLong(reader["PriceBookPriceId"]), 
                                             PricebookId = EkFunctions.ReadDbLong(reader["PriceBookId"]), 
                                             PricebookPrice = EkFunctions.ReadDbDecimal(reader["PricebookPrice"])

                                         };

            return epb;
        }

        #endregion  Private Methods
    }
}
