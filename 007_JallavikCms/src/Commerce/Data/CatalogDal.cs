using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Text;
using Jallavik.Cms.Commerce.Subscriptions;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Keeps no data of its own apart from a lazily built PricingDal; connection creation, command
    /// setup, parameter helpers, procedure names and the request context all come from CommerceDal.
    /// Each public method builds, runs and disposes its own command inside a using block. Database
    /// errors are logged through EkException and then rethrown with the original stack, except in
    /// the list readers, which wrap them in an ApplicationException.
    /// </summary>
    public class CatalogDal : CommerceDal
    {
        #region Private Members

        /// <summary>
        /// Cache behind the PricingDal property; it stays null until that getter first runs with a
        /// non-null request context, and from then on the same instance is handed out for the life
        /// of this object.
        /// </summary>
        private PricingDal _pricingDalInstance = null;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructs a CatalogDal object.
        /// </summary>
        /// <param name="requestInformation">The EkRequestInformation object contining the current Jallavik user's context.</param>
        public CatalogDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion

        /// <summary>
        /// Gives callers a PricingDal that shares this object's request context. The getter throws
        /// InvalidOperationException while RequestInformation is null; otherwise it builds the
        /// instance on first access and returns the cached one on every later access, so two reads
        /// return the same object.
        /// </summary>
        internal PricingDal PricingDal
        {
            get
            {
                if(this.RequestInformation == null)
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                else
                {
                    // The null check plus assignment is not locked, so two threads reading the
                    // property at the same time on one object could each build an instance; only
                    // the last assignment is kept.
                    if(_pricingDalInstance == null)
                        _pricingDalInstance = new PricingDal(this.RequestInformation);

                    return _pricingDalInstance;
                }
            }
        }

        #region Entry Attributes

        /// <summary>
        /// Remove the attributes for a catalog entry, by entry or version, if the given id is not in the exclusion list.
        /// </summary>
        /// <param name="entryId">The Id of the Catalog Entry (content). If versionId is &gt; 0, then this parameter is ignored.</param>
        /// <param name="versionId">The version of the Catalog Entry. If &lt;= 0, then entryId is used as the parameter.</param>
        /// <param name="exclusionList">A list of ids for the entry attributes to exclude</param>
        /// <param name="transaction">The transaction to use if the action is part of a larger operation or null to start a new transaction.</param>
        public void RemoveEntryAttributes(long entryId, long versionId, List<long> exclusionList, IDbTransaction transaction)
        {
            // The column and table names are chosen at run time, so these locals hold the pieces
            // that are concatenated into the DELETE text below.
            long paramId;
            string tableName;
            string paramName;
            string exclusionParam;

            // Collects the ids to keep as one comma-separated text; it stays empty when the
            // exclusion list is empty, which selects the unfiltered DELETE.
            string exclusion = "";

            if (!IsCommerceEnabled())
                return;

            // A null transaction means this call owns its connection and opens it itself; a
            // supplied transaction means the caller already holds an open connection and will
            // commit or roll back.
            bool isStandAlone = transaction == null;

            // A positive versionId switches every name to the version table: rows are matched on
            // entry_audit_id and exclusions on audit_id. Otherwise the live attribute table is
            // matched on entry_id and exclusions on attribute_id. Example: entryId 42 with
            // versionId 0 deletes from the attribute table where entry_id = 42, while versionId 7
            // deletes from the version table where entry_audit_id = 7 and ignores entryId.
            tableName = versionId > 0 ? CommerceDal.Table_Catalog_Attribute_Version : CommerceDal.Table_Catalog_Attribute;
            paramName = versionId > 0 ? "entry_audit_id" : "entry_id";
            exclusionParam = versionId > 0 ? "audit_id" : "attribute_id";
            // paramId is the single value bound to @entryId below; it carries the version id
            // whenever versionId is positive, even though the parameter name still says entry.
            paramId = versionId > 0 ? versionId : entryId;

            try
            {
                // A connection object is created here even when a transaction is supplied, but it
                // is only opened in standalone mode; with a transaction the command runs on
                // transaction.Connection instead.
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : transaction.Connection))
                    {
                        // An empty exclusion list deletes every attribute row for the entry or
                        // version, which is how UpdateEntryAttributes clears all values when the
                        // entry has no attributes left.
                        if (exclusionList.Count == 0)
                            Command.CommandText = "DELETE from " + tableName + " WHERE " + paramName + " = @entryId";
                        else
                        {
                            // Joins the ids with commas and no trailing comma. Example: [3, 7, 9]
                            // becomes "3,7,9", so the statement keeps exactly those three rows and
                            // removes the rest for the same entry or version.
                            for (int i = 0; i < exclusionList.Count; i++)
                                exclusion = exclusion + (exclusion != "" ? "," : "") + exclusionList[i].ToString();

                            Command.CommandText = "DELETE from " + tableName + " WHERE " + paramName + " = @entryId and NOT (" + exclusionParam + " IN (" + exclusion + "))";
                        }

                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(this.InParameter("entryId", paramId, DbType.Int64, 8));
                        // Commands on a shared connection must be enlisted in the caller's
                        // transaction or the provider rejects them; only the standalone path opens
                        // the connection, since the caller's connection is already open.
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch(Exception ex)
            {
                // Unlike the sibling methods, this catch takes any Exception, not only
                // DbException; it logs and rethrows with a bare throw so the original stack trace
                // reaches the caller.
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Insert a catalog attribute value.
        /// </summary>
        /// <param name="entryId">Id ofthe catalog entry</param>
        /// <param name="attribute">The attribute value to insert</param>
        /// <param name="transaction">The transaction to use if the action is part of a larger operation or null to start a new transaction.</param>
        /// <returns>The Id of the attribute created.</returns>
        public long AddEntryAttribute(long entryId, EntryAttributeData attribute, IDbTransaction transaction)
        {
            // Returning 0 when commerce is off means UpdateEntryAttributes stores 0 as the
            // attribute's id and later passes 0 in the keep list.
            if (!IsCommerceEnabled())
                return 0;

            bool isStandAlone = transaction == null;

            try
            {
                // With a transaction the using variable is null; a using block over a null
                // reference is legal in C# and simply disposes nothing, leaving the caller's
                // connection open.
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_EntryAttribute_Create))
                    {
                        // The command is freshly built, so clearing its parameters only guarantees
                        // the output parameter is first before the inputs are added.
                        Command.Parameters.Clear();
                        // The procedure returns the new attribute row id through this output
                        // parameter; it is read back after ExecuteNonQuery.
                        Command.Parameters.Add(this.OutParameter("entryAttributeId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("versionId", attribute.VersionId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("attributeTypeId", attribute.AttributeTypeId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        // longValue is always sent as null; only the four typed columns below can
                        // carry a value.
                        Command.Parameters.Add(this.InParameter("longValue", null, DbType.Int64, 8));
                        // Exactly one typed column receives CurrentValue, chosen by DataType, and
                        // the other three are sent as null. Example: a Boolean attribute with
                        // CurrentValue true sends booleanValue = true and stringValue, doubleValue
                        // and dateValue as null. Any other data type leaves all four typed values
                        // null.
                        Command.Parameters.Add(this.InParameter("stringValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.String ? attribute.CurrentValue : null, DbType.String, 1000));
                        Command.Parameters.Add(this.InParameter("doubleValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.NumberDouble ? attribute.CurrentValue : null, DbType.Decimal, 8));
                        Command.Parameters.Add(this.InParameter("dateValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.DateTime ? attribute.CurrentValue : null, DbType.DateTime, 4));
                        Command.Parameters.Add(this.InParameter("booleanValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.Boolean ? attribute.CurrentValue : null, DbType.Boolean, 4));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                        // The new id is written into the attribute object itself as well as
                        // returned, so the caller's list item already carries it when this method
                        // returns.
                        attribute.Id = EkFunctions.ReadDbLong(Command.Parameters["entryAttributeId"].Value);
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // On the disabled path this line is never reached; the early return gives 0 without
            // touching attribute.Id.
            return attribute.Id;
        }



        /// <summary>
        /// Update the value of an entry attribute.
        /// </summary>
        /// <param name="attribute">An entry attribute value object</param>
        /// <param name="transaction">The transaction to use if the action is part of a larger operation or null to start a new transaction.</param>
        public void UpdateEntryAttribute(EntryAttributeData attribute, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    // Uses the update procedure, which identifies the row by attribute.Id; callers
                    // only reach this when Id is non-zero, otherwise AddEntryAttribute is used.
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_EntryAttribute_Update))
                    {
                        Command.Parameters.Add(this.InParameter("entryAttributeId", attribute.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("versionId", attribute.VersionId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("longValue", null, DbType.Int64, 8));
                        // The string parameter's size is taken from CurrentValue.ToString().Length
                        // for every data type, so CurrentValue must be non-null here even for
                        // non-string attributes. Example: "Red" gives size 3 and a Boolean true
                        // gives size 4. UpdateEntryAttributes replaces a null string value with ""
                        // before calling.
                        Command.Parameters.Add(this.InParameter("stringValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.String ? attribute.CurrentValue : null, DbType.String, attribute.CurrentValue.ToString().Length));
                        Command.Parameters.Add(this.InParameter("doubleValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.NumberDouble ? attribute.CurrentValue : null, DbType.Decimal, 8));
                        Command.Parameters.Add(this.InParameter("dateValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.DateTime ? attribute.CurrentValue : null, DbType.DateTime, 4));
                        Command.Parameters.Add(this.InParameter("booleanValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.Boolean ? attribute.CurrentValue : null, DbType.Boolean, 4));

                        // Same rule as the other write methods: enlist in the caller's
                        // transaction, or open the owned connection when running alone.
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }



        /// <summary>
        /// Delete (if exist) a catalog attribute value.
        /// </summary>
        /// <param name="attributeId">Id of the attribute</param>
        /// <param name="transaction">The transaction to use if the action is part of a larger operation or null to start a new transaction.</param>
        public void DeleteEntryAttribute(long attributeId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_EntryAttribute_Delete))
                    {
                        // The row is identified by attribute id only; no entry or version id is
                        // sent.
                        Command.Parameters.Add(this.InParameter("entryAttributeId", attributeId, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

        #region Entry

        public bool IsInventoryManagementDisabled(long entryId)
        {
            // Stays false when the query finds no row, because ExecuteScalar then returns null.
            bool isDisabled = false;

            try
            {
                // Not gated by IsCommerceEnabled and takes no transaction, so it always queries on
                // its own connection.
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(connection))
                    {
                        Command.CommandType = CommandType.Text;
                        Command.CommandText = "SELECT inventory_disabled FROM catalog_entry_tbl WHERE entry_id = @entryid";
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        connection.Open();
                        // ExecuteScalar returns the first column of the first row, here the
                        // inventory_disabled flag of the entry, which ReadDbBool turns into a
                        // bool.
                        isDisabled = EkFunctions.ReadDbBool(Command.ExecuteScalar());
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return isDisabled;
        }


        public List<long> InsertEntry(EntryData entry)
        {
            // The list is filled in a fixed order below, so callers read its items by position; it
            // is returned empty when commerce is off.
            List<long> ids = new List<long>();
            if (!IsCommerceEnabled())
                return ids;

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(connection, "ecom_Entry_Insert"))
                    {
                        // The media XML is built before the parameters because its length sizes
                        // the media parameter.
                        string media = GetMediaXml(entry.Media);

                        // Five output parameters come first; after execution they are read back in
                        // the same order into the returned list.
                        Command.Parameters.Add(this.OutParameter("entryid", 0, DbType.Int64, 8));            // 0
                        Command.Parameters.Add(this.OutParameter("checkInHistoryId", 0, DbType.Int64, 8));   // 1  
                        Command.Parameters.Add(this.OutParameter("publishHistoryId", 0, DbType.Int64, 8));   // 2  
                        Command.Parameters.Add(this.OutParameter("checkInVersionId", 0, DbType.Int64, 8));   // 3  
                        Command.Parameters.Add(this.OutParameter("publishVersionId", 0, DbType.Int64, 8));   // 4  

                        // Uses the request's content language when it is positive and falls back
                        // to the default content language otherwise. Example: ContentLanguage -1
                        // or 0 sends DefaultContentLanguage.
                        Command.Parameters.Add(this.InParameter("entryLanguage", (m_objRI.ContentLanguage > 0 ? m_objRI.ContentLanguage : m_objRI.DefaultContentLanguage), DbType.Int32, 4));  // 5
                        Command.Parameters.Add(this.InParameter("entrytitle", entry.Title, DbType.String, 200));                           // 6 
                        // entry.Html and, two lines down, entry.Summary must be non-null, because
                        // their Length sizes the parameters and a null value throws
                        // NullReferenceException before the insert runs.
                        Command.Parameters.Add(this.InParameter("entryhtml", entry.Html, DbType.String, entry.Html.Length));               // 7 
                        Command.Parameters.Add(this.InParameter("datecreated", entry.DateModified, DbType.DateTime, 4));                   // 8
                        // The folder id is sent as a string sized to its digit count. Example:
                        // folder 1234 gives "1234" with size 4.
                        Command.Parameters.Add(this.InParameter("folderId", entry.FolderId, DbType.String, entry.FolderId.ToString().Length));                             //9 
                        Command.Parameters.Add(this.InParameter("firstname", entry.LastEditorFirstName, DbType.String, 50));               // 10
                        Command.Parameters.Add(this.InParameter("lastname", entry.LastEditorLastName, DbType.String, 50));                 // 11
                        Command.Parameters.Add(this.InParameter("summary", entry.Summary, DbType.String, entry.Summary.Length));           // 12
                        Command.Parameters.Add(this.InParameter("published", entry.IsPublished, DbType.Boolean, 4));                       // 13 
                        Command.Parameters.Add(this.InParameter("issearchable", entry.IsSearchable, DbType.Boolean, 4));                    // 14
                        // GoLive is only sent when it holds a real date; DateTime.MinValue means
                        // no go-live date, so the parameter is not sent at all.
                        if (entry.GoLive != DateTime.MinValue)
                            Command.Parameters.Add(this.InParameter("golive", entry.GoLive, DbType.DateTime, 4));                           // 15
                        // DateTime.MaxValue means no end date and leaves the parameter out;
                        // GetEntryContentFromReader maps a null end_date back to MaxValue, so the
                        // two sides agree.
                        if (entry.EndDate != DateTime.MaxValue)
                            Command.Parameters.Add(this.InParameter("enddate", entry.EndDate, DbType.DateTime, 4));                         // 16
                        Command.Parameters.Add(this.InParameter("enddateaction", entry.EndDateAction, DbType.Int32, 4));                    // 17  
                        Command.Parameters.Add(this.InParameter("xmlconfigid", entry.ProductType.Id, DbType.Int64, 8));                     // 18  
                        Command.Parameters.Add(this.InParameter("templateid", entry.TemplateId, DbType.Int64, 8));                          // 19
                        Command.Parameters.Add(this.InParameter("filename", entry.Quicklink, DbType.String, 255));                          // 20 
                        Command.Parameters.Add(this.InParameter("image", entry.Image, DbType.String, 550));                                 // 21
                        Command.Parameters.Add(this.InParameter("comment", entry.Comment, DbType.String, 255));                             // 22 
                        Command.Parameters.Add(this.InParameter("userId", entry.LastEditorId, DbType.Int64, 8));                            // 23
                        Command.Parameters.Add(this.InParameter("leadtime", 0, DbType.Int32, 4));                                           // 24
                        // GetHashCode on an int-backed enum value returns its numeric value, so
                        // this sends the entry type's integer code.
                        Command.Parameters.Add(this.InParameter("etype", entry.EntryType.GetHashCode(), DbType.Int32, 4));                  // 25 
                        Command.Parameters.Add(this.InParameter("sku", entry.Sku, DbType.String, 75));                                      // 26
                        // GetDbBit converts the boolean into the bit form sent as an Int32
                        // parameter; buyable, inventoryDisabled and discontinued below follow the
                        // same rule.
                        Command.Parameters.Add(this.InParameter("markdel", EkFunctions.GetDbBit(entry.IsMarkedForDeletion), DbType.Int32, 4));  // 27
                        Command.Parameters.Add(this.InParameter("url", entry.Url, DbType.String, 45));                                      // 28 
                        Command.Parameters.Add(this.InParameter("buyable", EkFunctions.GetDbBit(entry.IsBuyable), DbType.Int32, 4));            // 29
                        Command.Parameters.Add(this.InParameter("qntymulti", entry.QuantityMultiple, DbType.Int32, 4));                     // 30 
                        Command.Parameters.Add(this.InParameter("sizemeasure", (int)entry.Dimensions.Units, DbType.Int32, 4));              // 31
                        Command.Parameters.Add(this.InParameter("height", entry.Dimensions.Height, DbType.Decimal, 4));                     // 32 
                        Command.Parameters.Add(this.InParameter("width", entry.Dimensions.Width, DbType.Decimal, 4));                       // 33
                        Command.Parameters.Add(this.InParameter("length", entry.Dimensions.Length, DbType.Decimal, 4));                     // 34 
                        Command.Parameters.Add(this.InParameter("weightmeasure", (int)entry.Weight.Units, DbType.Int32, 4));                // 35 
                        Command.Parameters.Add(this.InParameter("weight", entry.Weight.Amount, DbType.Decimal, 4));                         // 36
                        // The XML parameter size is set to twice the character count of the media
                        // text.
                        Command.Parameters.Add(this.InParameter("media", media, DbType.Xml, media.Length * 2));                             // 37
                        Command.Parameters.Add(this.InParameter("inventoryDisabled", EkFunctions.GetDbBit(entry.DisableInventoryManagement), DbType.Boolean, 2)); // 38
                        Command.Parameters.Add(this.InParameter("discontinued", EkFunctions.GetDbBit(entry.IsArchived), DbType.Int32, 4));  // 39 
                        Command.Parameters.Add(this.InParameter("taxclass", entry.TaxClassId, DbType.Int64, 8));                            // 40 

                        // These four strings are built in parallel, one item per currency, and the
                        // stored procedure pairs them by position.
                        string curencys = "";
                        string salePrices = "";
                        string listPrices = "";
                        string quantities = "";

                        // Each currency adds one item to every list. Example: two prices, currency
                        // 1 with sale 9.5 and list 12, currency 2 with sale 8 and list 10, give
                        // currencies "1,2,", saleprices "9.5,8,", listprices "12,10," and
                        // quantities "1,1," before the trailing commas are trimmed.
                        for (int n = 0; n < entry.Pricing.CurrencyPricelist.Count; n++)
                        {
                            CurrencyPricingData pricing = entry.Pricing.CurrencyPricelist[n];

                            curencys = curencys + pricing.CurrencyId + ",";
                            // Prices are formatted with the invariant culture so the decimal
                            // separator is always a dot; a culture that writes decimal commas
                            // would otherwise split one price into two list items.
                            salePrices = salePrices + Convert.ToString(pricing.SalePrice, CultureInfo.InvariantCulture) + ",";
                            listPrices = listPrices + Convert.ToString(pricing.ListPrice, CultureInfo.InvariantCulture) + ",";
                            // Every currency price is sent with quantity 1; no other quantity is
                            // produced here.
                            quantities += "1,";
                        }

                        // TrimEnd drops the trailing comma left by the loop; with no currency
                        // prices all four parameters are sent as empty strings.
                        Command.Parameters.Add(this.InParameter("currencies", curencys.TrimEnd(','), DbType.String, 5000));     // 41 
                        Command.Parameters.Add(this.InParameter("saleprices", salePrices.TrimEnd(','), DbType.String, 5000));   // 42 
                        Command.Parameters.Add(this.InParameter("listprices", listPrices.TrimEnd(','), DbType.String, 5000));   // 43
                        Command.Parameters.Add(this.InParameter("quantities", quantities.TrimEnd(','), DbType.String, 5000));   // 44

                        connection.Open();
                        // The insert runs on its own connection with no transaction parameter, so
                        // it commits independently of any other call.
                        Command.ExecuteNonQuery();

                        // Order of the returned ids: entry id, check-in history id, publish
                        // history id, check-in version id, publish version id.
                        ids.Add(EkFunctions.ReadDbLong(Command.Parameters["entryId"].Value));
                        ids.Add(EkFunctions.ReadDbLong(Command.Parameters["checkInHistoryId"].Value));
                        ids.Add(EkFunctions.ReadDbLong(Command.Parameters["publishHistoryId"].Value));
                        ids.Add(EkFunctions.ReadDbLong(Command.Parameters["checkInVersionId"].Value));
                        ids.Add(EkFunctions.ReadDbLong(Command.Parameters["publishVersionId"].Value));
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return ids;
        }


        /// <summary>
        /// Writes one metadata value for an entry and language against the given check-in and
        /// publish ids, always on its own connection.
        /// </summary>
        public void InsertMetadata(long entryId, int entryLanguage, ContentMetaData meta, long checkInId, long publishId)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(connection, "ecom_EntryMetadata_Insert"))
                    {
                        Command.Parameters.Clear();
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryLanguage", entryLanguage, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("CheckInId", checkInId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("PublishId", publishId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("metaTypeId", meta.Id, DbType.Int64, 8));
                        // The metadata text is sent with size 0, so the length is not fixed by
                        // this parameter.
                        Command.Parameters.Add(this.InParameter("metaValue", meta.Text, DbType.String, 0));

                        connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }



        /// <summary>
        /// Writes one attribute value tied to check-in and publish ids rather than to a version id,
        /// and reads back no id, unlike AddEntryAttribute.
        /// </summary>
        public void InsertAttribute(long entryId, EntryAttributeData attribute, long checkInId, long publishId)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(connection, "ecom_EntryAttribute_Insert"))
                    {
                        Command.Parameters.Clear();
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("CheckInId", checkInId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("PublishId", publishId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("attributeTypeId", attribute.AttributeTypeId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("longValue", null, DbType.Int64, 8));
                        // The same typed-column rule as AddEntryAttribute applies: only the column
                        // matching DataType receives CurrentValue.
                        Command.Parameters.Add(this.InParameter("stringValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.String ? attribute.CurrentValue : null, DbType.String, 1000));
                        Command.Parameters.Add(this.InParameter("doubleValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.NumberDouble ? attribute.CurrentValue : null, DbType.Decimal, 8));
                        Command.Parameters.Add(this.InParameter("dateValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.DateTime ? attribute.CurrentValue : null, DbType.DateTime, 4));
                        Command.Parameters.Add(this.InParameter("booleanValue", attribute.DataType == EkEnumeration.ProductTypeAttributeDataType.Boolean ? attribute.CurrentValue : null, DbType.Boolean, 4));

                        connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }             
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }



        /// <summary>
        /// Creating an entry's versions is a strict sequence: a check-out version is added and
        /// receives the attributes, the attribute ids are cleared, then a save version is added and
        /// receives the same attributes again as new rows. Every step takes the same transaction,
        /// so with a transaction the whole sequence commits or rolls back together.
        /// </summary>
        public EntryData AddEntry(EntryData entry, long userId, IDbTransaction transaction)
        {
            // AddEntryCheckout sets entry.VersionId to the new check-out version, which the
            // following attribute pass uses.
            entry = AddEntryCheckout(entry, userId, transaction);

            //the attribute procedure creates a new version making the attribute with an id invalid
            //update all attributes (procedure will insert record instead of update)
            UpdateEntryAttributes(entry.Attributes, entry.Id, entry.VersionId, transaction);

            //reset attribute IDs
            entry.Attributes = ResetAtrributes(entry.Attributes);

            // AddEntrySave replaces entry.VersionId with the save version id; because every
            // attribute id is now 0, the next pass inserts a fresh set of rows for that version
            // instead of updating the check-out rows.
            entry = AddEntrySave(entry, userId, transaction);

            UpdateEntryAttributes(entry.Attributes, entry.Id, entry.VersionId, transaction);

            return entry;
        }


        /// <summary>
        /// Adds the check-out version for an existing entry id and writes the returned version id
        /// into entry.VersionId; the same entry object is returned.
        /// </summary>
        private EntryData AddEntryCheckout(EntryData entry, long userId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return (entry);

            // A null transaction runs the call on an owned connection; otherwise the caller's
            // transaction and connection are used.
            bool isStandAlone = transaction == null;
            long tempReturn = 0;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_AddCheckout))
                    {
                        string media = GetMediaXml(entry.Media);
                        Command.Parameters.Add(this.InParameter("entryid", entry.Id, DbType.Int64, 8));
                        // The same language fallback as InsertEntry: the current content language
                        // when positive, else the default language.
                        Command.Parameters.Add(this.InParameter("entryLanguage", (m_objRI.ContentLanguage > 0 ? m_objRI.ContentLanguage : m_objRI.DefaultContentLanguage), DbType.Int32, 4));
                        // The procedure returns the new check-out version id through addId; it is
                        // read after execution.
                        Command.Parameters.Add(this.OutParameter("addId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userId", userId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("leadtime", 0, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("etype", entry.EntryType.GetHashCode(), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("sku", entry.Sku, DbType.String, 75));
                        Command.Parameters.Add(this.InParameter("markdel", EkFunctions.GetDbBit(entry.IsMarkedForDeletion), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("url", entry.Url, DbType.String, 45));
                        Command.Parameters.Add(this.InParameter("buyable", EkFunctions.GetDbBit(entry.IsBuyable), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("qntymulti", entry.QuantityMultiple, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("sizemeasure", (int)entry.Dimensions.Units, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("height", entry.Dimensions.Height, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("width", entry.Dimensions.Width, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("length", entry.Dimensions.Length, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("weightmeasure", (int)entry.Weight.Units, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("weight", entry.Weight.Amount, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("media", media, DbType.Xml, media.Length * 2));
                        Command.Parameters.Add(this.InParameter("inventoryDisabled", EkFunctions.GetDbBit(entry.DisableInventoryManagement), DbType.Boolean, 2));
                        Command.Parameters.Add(this.InParameter("discontinued", EkFunctions.GetDbBit(entry.IsArchived), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("taxclass", entry.TaxClassId, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();

                        tempReturn = EkFunctions.ReadDbLong(Command.Parameters["addId"].Value);
                        // The entry object is changed in place, so the caller's reference sees the
                        // new VersionId too.
                        entry.VersionId = tempReturn;
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entry;
        }


        /// <summary>
        /// Adds the save version for the entry; it sends the same physical and commerce fields as
        /// the check-out step but no language.
        /// </summary>
        private EntryData AddEntrySave(EntryData entry, long userId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return entry;

            bool isStandAlone = transaction == null;
            long tempReturn = 0;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_AddSave))
                    {
                        string media = GetMediaXml(entry.Media);
                        Command.Parameters.Add(this.InParameter("entryid", entry.Id, DbType.Int64, 8));
                        // saveId returns the new save version id, which becomes entry.VersionId.
                        Command.Parameters.Add(this.OutParameter("saveId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userId", userId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("leadtime", 0, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("etype", entry.EntryType.GetHashCode(), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("sku", entry.Sku, DbType.String, 75));
                        Command.Parameters.Add(this.InParameter("markdel", EkFunctions.GetDbBit(entry.IsMarkedForDeletion), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("url", entry.Url, DbType.String, 45));
                        Command.Parameters.Add(this.InParameter("buyable", EkFunctions.GetDbBit(entry.IsBuyable), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("qntymulti", entry.QuantityMultiple, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("sizemeasure", (int)entry.Dimensions.Units, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("height", entry.Dimensions.Height, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("width", entry.Dimensions.Width, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("length", entry.Dimensions.Length, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("weightmeasure", (int)entry.Weight.Units, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("weight", entry.Weight.Amount, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("media", media, DbType.Xml, media.Length * 2));
                        Command.Parameters.Add(this.InParameter("inventoryDisabled", EkFunctions.GetDbBit(entry.DisableInventoryManagement), DbType.Boolean, 2));
                        Command.Parameters.Add(this.InParameter("discontinued", EkFunctions.GetDbBit(entry.IsArchived), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("taxclass", entry.TaxClassId, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();

                        tempReturn = EkFunctions.ReadDbLong(Command.Parameters["saveId"].Value);
                        // After this the entry's VersionId points at the save version, replacing
                        // the check-out version id set earlier.
                        entry.VersionId = tempReturn;
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entry;
        }


        /// <summary>
        /// Updates the existing save record, which refreshes entry.VersionId, and then writes the
        /// attributes against that version; both steps share the caller's transaction.
        /// </summary>
        public EntryData SaveEntry(EntryData entry, IDbTransaction transaction)
        {
            entry = UpdateSaveEntry(entry, transaction);
            // Attributes with Id 0 are inserted and the rest updated, and rows of that version not
            // in the list are removed.
            UpdateEntryAttributes(entry.Attributes, entry.Id, entry.VersionId, transaction);

            return entry;
        }


        /// <summary>
        /// Update existing save record
        /// </summary>
        /// <param name="entry"></param>
        public EntryData UpdateSaveEntry(EntryData entry, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return (entry);

            bool isStandAlone = transaction == null;
            long tempReturn = 0;

            try
            {
                // Owned connection in standalone mode; a null using variable when a transaction is
                // supplied.
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_Save))
                    {
                        string media = GetMediaXml(entry.Media);
                        Command.Parameters.Add(this.InParameter("entryid", entry.Id, DbType.Int64, 8));
                        // The save procedure returns the save version id through this output, read
                        // after execution.
                        Command.Parameters.Add(this.OutParameter("saveId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("leadtime", 0, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("etype", entry.EntryType.GetHashCode(), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("sku", entry.Sku, DbType.String, 75));
                        Command.Parameters.Add(this.InParameter("markdel", EkFunctions.GetDbBit(entry.IsMarkedForDeletion), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("url", entry.Url, DbType.String, 45));
                        Command.Parameters.Add(this.InParameter("buyable", EkFunctions.GetDbBit(entry.IsBuyable), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("qntymulti", entry.QuantityMultiple, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("sizemeasure", (int)entry.Dimensions.Units, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("height", entry.Dimensions.Height, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("width", entry.Dimensions.Width, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("length", entry.Dimensions.Length, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("weightmeasure", (int)entry.Weight.Units, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("weight", entry.Weight.Amount, DbType.Decimal, 4));
                        Command.Parameters.Add(this.InParameter("media", media, DbType.Xml, media.Length * 2));
                        Command.Parameters.Add(this.InParameter("inventoryDisabled", EkFunctions.GetDbBit(entry.DisableInventoryManagement), DbType.Boolean, 2));
                        Command.Parameters.Add(this.InParameter("discontinued", EkFunctions.GetDbBit(entry.IsArchived), DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("taxclass", entry.TaxClassId, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();

                        // The output parameter is looked up by name after ExecuteNonQuery, and its
                        // value becomes entry.VersionId.
                        tempReturn = EkFunctions.ReadDbLong(Command.Parameters["SaveID"].Value);
                        entry.VersionId = tempReturn;
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entry;
        }


        /// <summary>
        /// Create the checkin record of a checked out entry
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public long CheckInEntry(long entryId, long userId, IDbTransaction transaction)
        {
            // Saved attributes are copied before the check-in record is created, so the check-in
            // step runs after the copy when both share one transaction.
            CopySavedAttributes(entryId, transaction);

            return UpdateCheckInEntry(entryId, userId, transaction);
        }



        public void CopySavedAttributes(long entryId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    // Takes only the entry id; which saved attributes are copied and where is
                    // decided by the procedure.
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_CopySavedAttributes))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }



        public long UpdateCheckInEntry(long entryId, long userId, IDbTransaction transaction)
        {
            // Returns 0 when commerce is off, which callers cannot tell apart from a zero id.
            if (!IsCommerceEnabled())
                return 0;

            bool isStandAlone = transaction == null;

            long tempReturn = 0;
            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_CheckIn))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        // checkInId is the procedure's output and becomes this method's return
                        // value.
                        Command.Parameters.Add(this.OutParameter("checkInId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userId", userId, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                        tempReturn = EkFunctions.ReadDbLong(Command.Parameters["checkInId"].Value);
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return tempReturn;
        }





        public void DeleteSavedEntryAuditRecord(long entryId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                // Assigns the inherited Connection member rather than a local; the connection is
                // created even when a transaction is supplied but only opened in standalone mode.
                using (Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? Connection : (DbConnection)transaction.Connection))
                    {
                        // Command text and type are set after construction here, unlike the
                        // sibling methods that pass the procedure name to GetInitializedDBCommand.
                        Command.CommandText = Proc_Entry_DeleteSavedAudit;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            Connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Creates an audit entry that is used when this content is submitted for approval. 
        /// This creates an audit history
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="userId"></param>
        /// <param name="status"></param>
        /// <param name="comments"></param>
        public void SubmitEntry(long entryId, long userId, string status, string comments, IDbTransaction transaction)
        {
            // Delegates the submission to SubmitEntryRecord with the same entry, user, comments
            // and transaction.
            SubmitEntryRecord(entryId, userId, status, comments, transaction);
        }




        /// <summary>
        /// Records a submission through the submit procedure, passing the user and comments, and
        /// reads the auditId output after execution.
        /// </summary>
        private void SubmitEntryRecord(long entryId, long userId, string status, string comments, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_Submit))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.OutParameter("auditId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userId", userId, DbType.Int64, 8));
                        // Comments are sent with size 255.
                        Command.Parameters.Add(this.InParameter("comments", comments, DbType.String, 255));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                        EkFunctions.ReadDbLong(Command.Parameters["auditId"].Value);

                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Publishes an entry that was saved or checked in
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="userId"></param>
        /// <param name="comments"></param>
        public void PublishEntry(long entryId, long userId, string comments, IDbTransaction transaction)
        {
            // Runs the publish procedure for the entry, user and comments; the auditId output is
            // declared but its value is not read.
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_Publish))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.OutParameter("auditId", 0, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userId", userId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("comments", comments, DbType.String, 255));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }



        /// <summary>
        /// Sync the entry status to be the same as the content state
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="entryLanguage"></param>
        public void SynchStatus(long entryId, long entryLanguage, IDbTransaction transaction)
        {
            // Runs the status synchronisation procedure for one entry and language; the language
            // id is sent as a 64-bit value.
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_SynchStatus))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryLanguage", entryLanguage, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Returns whether the entry is discontinued.
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>True if the entry is archived, false otherwise</returns>
        public bool IsEntryArchived(long entryId, IDbTransaction transaction)
        {
            // Stays false when no row matches, because ExecuteScalar then returns null.
            bool isArchived = false;
            // Not gated by IsCommerceEnabled, so it queries even with commerce off.
            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection))
                    {
                        Command.CommandType = CommandType.Text;
                        // Reads the discontinued column, which this class maps to IsArchived
                        // elsewhere.
                        Command.CommandText = "SELECT discontinued FROM catalog_entry_tbl WHERE entry_id = @entryid";
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        // With a transaction, the read runs inside it and can see rows the caller
                        // wrote earlier in the same transaction.
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        isArchived = EkFunctions.ReadDbBool(Command.ExecuteScalar());
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return isArchived;
        }


        public void SetEntryArchive(long entryId, bool isArchived, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_UpdateArchive))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        // The flag is sent directly as a Boolean parameter, not through GetDbBit.
                        Command.Parameters.Add(this.InParameter("archiveBit", isArchived, DbType.Boolean, 4));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void SetEntryBuyable(long entryId, bool isBuyable, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_UpdateBuyable))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        // As in SetEntryArchive, the bool goes straight into a Boolean parameter.
                        Command.Parameters.Add(this.InParameter("buyableBit", isBuyable, DbType.Boolean, 4));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void UpdateHistoryRecord(long entryId, long entryLanguage, IDbTransaction transaction)
        {
            // Not gated by IsCommerceEnabled, so the procedure runs even when commerce is off.
            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_UpdateHistoryId))
                    {
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryLanguage", entryLanguage, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void IndexEntry(long entryId, long entryLanguageId, long folderId, IDbTransaction transaction)
        {
        }


        public void DeIndexEntry(long entryId, long entryLanguageId, long folderId, IDbTransaction transaction)
        {
        }


        /// <summary>
        /// Creates the check out and save records of an entry and marks it as checked out
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="userId"></param>
        public void CheckOutEntry(long entryId, long userId, IDbTransaction transaction = null)
        {
            // Both ids are produced by the first steps and fed into the attribute copies, so the
            // call order below cannot be changed.
            long checkOutId = 0;
            long saveId = 0;

            // Check-out is a strict sequence: create the check-out record, copy the entry's
            // attributes into it, create the save record, copy the check-out attributes into the
            // save record, and finally mark the entry "O". With a null transaction each step
            // commits on its own connection, so a failure in a later step does not undo the
            // earlier records.
            checkOutId = CreateCheckOutRecord(entryId, userId, transaction);
            // A fromVersionId of 0 leaves copyFromVersionId out of the call, so the procedure
            // receives only the entry id and the target version.
            CopyAttributes(entryId, checkOutId, 0, transaction);

            saveId = CreateSaveRecord(entryId, userId, transaction);
            // The save record's attributes are copied from the check-out version created just
            // above, so both versions start with the same values.
            CopyAttributes(entryId, saveId, checkOutId, transaction);

            UpdateEntryStatus(entryId, "O", transaction);
        }


        public void CopyAttributes(long entryId, long toVersionId, long fromVersionId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_EntryAttribute_Copy))
                    {
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("copyToVersionId", toVersionId, DbType.Int64, 8));
                        // The source version is only sent when positive; 0 or a negative value
                        // means the source is not specified by this call.
                        if (fromVersionId > 0)
                            Command.Parameters.Add(this.InParameter("copyFromVersionId", fromVersionId, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void UpdateEntryStatus(long entryId, string status, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_UpdateStatus))
                    {
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        // The status is stored against the current content language when positive,
                        // else the default language.
                        Command.Parameters.Add(this.InParameter("entryLanguage", (m_objRI.ContentLanguage > 0 ? m_objRI.ContentLanguage : m_objRI.DefaultContentLanguage), DbType.Int32, 4));
                        // The status is one character, such as the "O" sent by CheckOutEntry;
                        // longer values are cut to the parameter size.
                        Command.Parameters.Add(this.InParameter("entryStatus", status, DbType.String, 1));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public long CreateCheckOutRecord(long entryId, long userId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return 0;

            bool isStandAlone = transaction == null;
            long checkOutId = 0;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_CreateCheckOutRecord))
                    {
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userid", userId, DbType.Int64, 8));
                        // CheckOutId returns the new check-out record id, which CheckOutEntry
                        // passes on to the attribute copies.
                        Command.Parameters.Add(this.OutParameter("CheckOutId", 0, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                        checkOutId = EkFunctions.ReadDbLong(Command.Parameters["CheckOutId"].Value);
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return checkOutId;
        }


        public long CreateSaveRecord(long entryId, long userId, IDbTransaction transaction)
        {
            // Not gated by IsCommerceEnabled, unlike CreateCheckOutRecord; it always runs the
            // procedure.
            bool isStandAlone = transaction == null;
            long saveId = 0;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_CreateSaveRecord))
                    {
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userid", userId, DbType.Int64, 8));
                        // SaveID returns the new save record id, used as the target and then
                        // source of the attribute copy in CheckOutEntry.
                        Command.Parameters.Add(this.OutParameter("SaveID", 0, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                        saveId = EkFunctions.ReadDbLong(Command.Parameters["SaveID"].Value);
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return saveId;
        }


        public void UndoCheckOutEntry(long entryId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = isStandAlone ? this.GetInitializedDBConnection() : null)
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection, Proc_Entry_UndoCheckOut))
                    {
                        // Only the entry id is sent; the check-out and save records to discard are
                        // located by the procedure.
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Delete the specified entry
        /// </summary>
        /// <param name="entryId"></param>
        public void DeleteEntry(long entryId)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                // Runs on the inherited Connection member with no transaction option, so the
                // delete commits on its own.
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Entry_Delete;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Does the entry exist, regardless of status or content state (unlike 'GetCally' and GetEntry)
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns>True if the entry exists, false otherwise</returns>
        public bool DoesCatalogEntryExist(long entryId, int langID)
        {
            bool ret = false;

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(connection))
                    {
                        // TOP 1 returns at most one row; the entry must exist in the given
                        // language as recorded in entry_status_language.
                        Command.CommandText = "SELECT TOP 1 entry_id from catalog_entry_tbl where entry_id = @entryId and entry_status_language = @langId";
                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("langId", langID, DbType.Int32, 4));
                        
                        connection.Open();
                        // The scalar is the entry id itself, so the result is true only when the
                        // id read back as a long is above zero.
                        ret = EkFunctions.ReadDbLong(Command.ExecuteScalar()) > 0;
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return ret;
        }

        /// <summary>
        /// Returns the entry information from the database.
        /// If the entry is not present, an empty ProductData object is returned.
        /// </summary>
        /// <param name="entryId">Unique ID of the entry</param>
        /// <param name="entryLanguage">Language to return</param>
        /// <returns>EntryData object containing the entry information from the database</returns>
        public EntryData GetEntry(long entryId, long entryLanguage)
        {
            // Returns an empty ProductData rather than null when commerce is off, matching the
            // not-found result at the end of this method.
            if (!IsCommerceEnabled())
                return new ProductData();

            // This flag drives both the withmeta parameter and the extra NextResult for metadata
            // below; the procedure and the reader must agree on whether the metadata set is
            // present, so both use the same value.
            bool includeMeta = true;
            EntryData entry = null;

            try
            {
                using (Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        List<ContentMetaData> metaDataList = new List<ContentMetaData>();

                        Command.CommandText = Proc_Entry_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entrylang", entryLanguage, DbType.Int64, 8));
                        // Along with the requested language, the default content language and the
                        // current user are sent, and the procedure decides how they are used.
                        Command.Parameters.Add(this.InParameter("defaultlang", m_objRI.DefaultContentLanguage, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userid", m_objRI.UserId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("withmeta", includeMeta, DbType.Boolean, 4));
                        // Variant prices come in the current commerce currency; GetEntryEdit and
                        // GetEntryVersion use the default currency instead.
                        Command.Parameters.Add(this.InParameter("variantCurrencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));

                        Connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader())
                        {
                            // Only the first row of the first result set describes the entry; when
                            // it is absent, no later result set is read.
                            if(reader.Read())
                            {
                                // GetEntryFromReader builds the subclass matching the type column,
                                // so the casts in the switch below match the object's real type.
                                entry = GetEntryFromReader(reader);

                                //describes entry
                                entry = GetEntryContentFromReader(entry, reader);

                                //metadata
                                if(includeMeta)
                                {
                                    // Result set order is fixed: entry row, metadata when
                                    // requested, attribute values, then at most one set specific
                                    // to the entry type.
                                    reader.NextResult();
                                    while(reader.Read())
                                    {
                                        metaDataList.Add(GetEntryMetaFromReader(reader));
                                    }
                                }

                                // Metadata is replaced by a new list, so any metadata the object
                                // held before is dropped.
                                entry.Metadata = metaDataList;

                                //extended attributes
                                reader.NextResult();
                                // Each attribute row is mapped by GetEntryAttributeFromReader;
                                // rows with no stored value fall back to the type's default value.
                                while(reader.Read())
                                {
                                    entry.Attributes.Add(GetEntryAttributeFromReader(reader));
                                }

                                // Only Kit, Bundle and ProductVariant read a further result set;
                                // Product reads nothing more, and Subscription or any other type
                                // falls to default.
                                switch(entry.EntryType)
                                {
                                    case EkEnumeration.CatalogEntryType.Kit:
                                        {
                                            // The object was created as KitData by
                                            // GetNewEntryType, so this cast matches the type
                                            // column.
                                            KitData kit = (KitData)entry;
                                            List<OptionGroupData> optionGroupList = new List<OptionGroupData>();
                                            OptionGroupItemCollection optionItemList = new OptionGroupItemCollection();

                                            reader.NextResult();
                                            // Option rows arrive with group data repeated on each
                                            // row, and a new group starts whenever group_id
                                            // changes. Example: rows with group_id 5, 5, 7 give
                                            // group 5 with two options and group 7 with one. Rows
                                            // must arrive ordered by group, since a group id that
                                            // reappears after another group starts a second group
                                            // with the same id.
                                            long optionGroupId = 0;
                                            while(reader.Read())
                                            {
                                                // Zero means no group has started yet, so the first
                                                // row always opens the first group.
                                                if(optionGroupId == 0)
                                                {
                                                    optionGroupList.Add(GetOptionGroupFromReader(reader));
                                                    optionGroupId = optionGroupList[optionGroupList.Count - 1].Id;
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                                else if(optionGroupId > 0 && optionGroupId != EkFunctions.ReadDbLong(reader["group_id"]))
                                                {
                                                    // On a change of group, the options gathered so far
                                                    // are attached to the group just finished, and a
                                                    // fresh collection starts for the new group.
                                                    optionGroupList[optionGroupList.Count - 1].Options = optionItemList;
                                                    optionItemList = new OptionGroupItemCollection();
                                                    optionGroupList.Add(GetOptionGroupFromReader(reader));
                                                    optionGroupId = optionGroupList[optionGroupList.Count - 1].Id;
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                                else
                                                {
                                                    // Same group as the previous row: only its option is
                                                    // added.
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                            }
                                            // The last group never sees a change of group_id
                                            // inside the loop, so its options are attached here;
                                            // with no option rows the kit gets an empty group
                                            // list.
                                            if(optionGroupList.Count > 0)
                                            {
                                                optionGroupList[optionGroupList.Count - 1].Options = optionItemList;
                                            }
                                            kit.OptionGroups = optionGroupList;
                                            entry = kit;
                                            break;
                                        }
                                    case EkEnumeration.CatalogEntryType.Bundle:
                                        {
                                            // Bundled products come from their own result set and
                                            // replace BundledItems entirely.
                                            BundleData bundleData = (BundleData)entry;
                                            List<EntryData> content = new List<EntryData>();
                                            reader.NextResult();
                                            while(reader.Read())
                                            {
                                                content.Add(GetBundledProductFromReader(reader));
                                            }
                                            bundleData.BundledItems = content;
                                            entry = bundleData;
                                            break;
                                        }
                                    case EkEnumeration.CatalogEntryType.Product:
                                        //no additional properites to load from product
                                        entry = (ProductData)entry;
                                        // Products carry no further result set, so nothing else is
                                        // read.
                                        break;
                                    case EkEnumeration.CatalogEntryType.ProductVariant:
                                        {
                                            // A ProductVariant entry is built as ProductData, and
                                            // its variants come from the next result set.
                                            ProductData productData = (ProductData)entry;
                                            List<ProductVariantData> childProducts = new List<ProductVariantData>();
                                            reader.NextResult();
                                            while(reader.Read())
                                            {
                                                childProducts.Add(GetVariantFromReader(reader));
                                            }
                                            productData.Variants = childProducts;
                                            entry = productData;
                                            break;
                                        }
                                    default:
                                        break;
                                }
                            }
                        }
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // A missing entry produces an empty ProductData instead of null; GetEntryEdit and
            // GetEntryVersion return null in the same case.
            if(null == entry)
            {
                entry = new ProductData();
            }
            return entry;
        }
        
        /// <summary>
        /// Loads the editable form of an entry. Unlike GetEntry it always reads the metadata set,
        /// sends no default-language or withmeta parameter, and returns null when the entry is not
        /// found.
        /// </summary>
        public EntryData GetEntryEdit(long entryId, long entryLanguage)
        {
            if (!IsCommerceEnabled())
                return new ProductData();

            //create empty entry used to select right sub type for entry being returned and load extended attributes
            EntryData entry = null;

            try
            {
                using (Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Entry_GetEdit;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entrylang", entryLanguage, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userid", m_objRI.UserId, DbType.Int64, 8));
                        // Variant prices use the default currency, not the current session
                        // currency.
                        Command.Parameters.Add(this.InParameter("variantCurrencyId", m_objRI.CommerceSettings.DefaultCurrencyId, DbType.Int64, 8));

                        Connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader())
                        {
                            // With no entry row, entry stays null and is returned as null.
                            if (reader.Read())
                            {
                                entry = GetEntryFromReader(reader);
                                //describes entry
                                entry = GetEntryContentFromReader(entry, reader);
                                // The metadata set is always present for this procedure, and its
                                // rows are appended to the Metadata list already on the new entry
                                // object.
                                reader.NextResult();
                                while (reader.Read())
                                {
                                    entry.Metadata.Add(GetEntryMetaFromReader(reader));
                                }
                                //extended attributes
                                reader.NextResult();
                                // Attribute rows follow the metadata set, mapped as in GetEntry.
                                while (reader.Read())
                                {
                                    entry.Attributes.Add(GetEntryAttributeFromReader(reader));
                                }

                                switch (entry.EntryType)
                                {
                                    case EkEnumeration.CatalogEntryType.Kit:
                                        {
                                            KitData kit = (KitData)entry;
                                            List<OptionGroupData> optionGroupList = new List<OptionGroupData>();
                                            OptionGroupItemCollection optionItemList = new OptionGroupItemCollection();

                                            reader.NextResult();
                                            long optionGroupId = 0;
                                            while (reader.Read())
                                            {
                                                // Same grouping rule as GetEntry: a new option group
                                                // starts whenever group_id differs from the previous
                                                // row's, and rows must arrive ordered by group.
                                                if (optionGroupId == 0)
                                                {
                                                    optionGroupList.Add(GetOptionGroupFromReader(reader));
                                                    optionGroupId = optionGroupList[optionGroupList.Count - 1].Id;
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                                else if (optionGroupId > 0 && optionGroupId != EkFunctions.ReadDbLong(reader["group_id"]))
                                                {
                                                    optionGroupList[optionGroupList.Count - 1].Options = optionItemList;
                                                    optionItemList = new OptionGroupItemCollection();
                                                    optionGroupList.Add(GetOptionGroupFromReader(reader));
                                                    optionGroupId = optionGroupList[optionGroupList.Count - 1].Id;
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                                else
                                                {
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                            }
                                            if (optionGroupList.Count > 0)
                                            {
                                                optionGroupList[optionGroupList.Count - 1].Options = optionItemList;
                                            }
                                            kit.OptionGroups = optionGroupList;
                                            entry = kit;
                                            break;
                                        }
                                    case EkEnumeration.CatalogEntryType.Bundle:
                                        {
                                            BundleData bundleData = (BundleData)entry;
                                            List<EntryData> content = new List<EntryData>();
                                            reader.NextResult();
                                            while (reader.Read())
                                            {
                                                content.Add(GetBundledProductFromReader(reader));
                                            }
                                            bundleData.BundledItems = content;
                                            entry = bundleData;
                                            break;
                                        }
                                    case EkEnumeration.CatalogEntryType.Product:
                                        //no additional properites to load from product
                                        entry = (ProductData)entry;
                                        break;
                                    case EkEnumeration.CatalogEntryType.ProductVariant:
                                        {
                                            ProductData productData = (ProductData)entry;
                                            List<ProductVariantData> childProducts = new List<ProductVariantData>();
                                            reader.NextResult();
                                            while (reader.Read())
                                            {
                                                childProducts.Add(GetVariantFromReader(reader));
                                            }
                                            productData.Variants = childProducts;
                                            entry = productData;
                                            break;
                                        }
                                    default:
                                        break;
                                }
                            }
                        }
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // Null here means the entry row was not found, or commerce is on but the procedure
            // returned no rows.
            return entry;
        }

        /// <summary>
        /// Loads one stored version of an entry, with the same result-set layout and type handling
        /// as GetEntryEdit; it returns null when that version is not found.
        /// </summary>
        public EntryData GetEntryVersion(long entryId, long entryLanguage, long versionId)
        {
            if (!IsCommerceEnabled())
                return new ProductData();

            EntryData entry = null;

            try
            {
                using (Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Entry_GetVersion;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entrylang", entryLanguage, DbType.Int64, 8));
                        // The version is chosen by its id, and entryid and entrylang are sent as
                        // well.
                        Command.Parameters.Add(this.InParameter("versionid", versionId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("variantCurrencyId", m_objRI.CommerceSettings.DefaultCurrencyId, DbType.Int64, 8));

                        Connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                entry = GetEntryFromReader(reader);
                                //describes entry
                                entry = GetEntryContentFromReader(entry, reader);
                                // Metadata rows follow the entry row and are appended to the
                                // entry's Metadata list.
                                reader.NextResult();
                                while (reader.Read())
                                {
                                    entry.Metadata.Add(GetEntryMetaFromReader(reader));
                                }
                                //extended attributes
                                reader.NextResult();
                                while (reader.Read())
                                {
                                    entry.Attributes.Add(GetEntryAttributeFromReader(reader));
                                }

                                switch (entry.EntryType)
                                {
                                    case EkEnumeration.CatalogEntryType.Kit:
                                        {
                                            KitData kit = (KitData)entry;
                                            List<OptionGroupData> optionGroupList = new List<OptionGroupData>();
                                            OptionGroupItemCollection optionItemList = new OptionGroupItemCollection();

                                            reader.NextResult();
                                            long optionGroupId = 0;
                                            while (reader.Read())
                                            {
                                                // The same group-splitting rule as GetEntry and
                                                // GetEntryEdit applies to the version's option rows.
                                                if (optionGroupId == 0)
                                                {
                                                    optionGroupList.Add(GetOptionGroupFromReader(reader));
                                                    optionGroupId = optionGroupList[optionGroupList.Count - 1].Id;
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                                else if (optionGroupId > 0 && optionGroupId != EkFunctions.ReadDbLong(reader["group_id"]))
                                                {
                                                    optionGroupList[optionGroupList.Count - 1].Options = optionItemList;
                                                    optionItemList = new OptionGroupItemCollection();
                                                    optionGroupList.Add(GetOptionGroupFromReader(reader));
                                                    optionGroupId = optionGroupList[optionGroupList.Count - 1].Id;
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                                else
                                                {
                                                    optionItemList.Add(GetOptionFromReader(reader));
                                                }
                                            }
                                            if (optionGroupList.Count > 0)
                                            {
                                                optionGroupList[optionGroupList.Count - 1].Options = optionItemList;
                                            }
                                            kit.OptionGroups = optionGroupList;
                                            entry = kit;
                                            break;
                                        }
                                    case EkEnumeration.CatalogEntryType.Bundle:
                                        {
                                            BundleData bundleData = (BundleData)entry;
                                            List<EntryData> content = new List<EntryData>();
                                            reader.NextResult();
                                            while (reader.Read())
                                            {
                                                content.Add(GetBundledProductFromReader(reader));
                                            }
                                            bundleData.BundledItems = content;
                                            entry = bundleData;
                                            break;
                                        }
                                    case EkEnumeration.CatalogEntryType.Product:
                                        //no additional properites to load from product
                                        entry = (ProductData)entry;
                                        break;
                                    case EkEnumeration.CatalogEntryType.ProductVariant:
                                        {
                                            ProductData productData = (ProductData)entry;
                                            List<ProductVariantData> childProducts = new List<ProductVariantData>();
                                            reader.NextResult();
                                            while (reader.Read())
                                            {
                                                childProducts.Add(GetVariantFromReader(reader));
                                            }
                                            productData.Variants = childProducts;
                                            entry = productData;
                                            break;
                                        }
                                    default:
                                        break;
                                }
                            }
                        }
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // Null when the version row is absent; the empty ProductData of the disabled path is
            // only returned before any query.
            return entry;
        }

        public List<EntryVersionData> GetVersionList(long entryId, int languageId)
        {
            // Returned empty when commerce is off or when the entry has no versions.
            List<EntryVersionData> versionList = new List<EntryVersionData>();

            if (!IsCommerceEnabled())
                return versionList;


            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Entry_GetVersions;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        // The language id is sent as a 64-bit value even though the method takes
                        // an int.
                        Command.Parameters.Add(this.InParameter("languageId", languageId, DbType.Int64, 8));

                        Connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Each row maps to a full entry through the list mapping, which
                                // reads content columns too, and is wrapped with the version's
                                // audit fields, where audit_id becomes VersionId.
                                EntryVersionData cdv = new EntryVersionData(GetEntryFromReader(reader, true))
                                {
                                    Comment = EkFunctions.ReadDbString(reader["comment"]),
                                    Date = EkFunctions.ReadDbDate(reader["created"]),
                                    EndDate = EkFunctions.ReadDbDate(reader["end_date"]),
                                    GoLive = EkFunctions.ReadDbDate(reader["go_live"]),
                                    Status = EkFunctions.ReadDbString(reader["status"]),
                                    UserId = EkFunctions.ReadDbLong(reader["updated_by"]),
                                    VersionId = EkFunctions.ReadDbLong(reader["audit_id"])
                                };
                                // Each version also carries the single price and currency returned
                                // on its row.
                                cdv.Entry.Pricing = GetSinglePriceFromReader(reader);
                                cdv.Entry.CurrencyId = EkFunctions.ReadDbLong(reader["CurrencyId"]);

                                versionList.Add(cdv);
                            }
                        }
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return versionList;
        }

        public EntryStatusData GetEntryStatus(long entryId, IDbTransaction transaction)
        {
            // When no row is found, the default EntryStatusData object is returned unchanged.
            EntryStatusData entryStatusData = new EntryStatusData();

            bool isStandAlone = transaction == null;

            try
            {
                // A connection is created even with a transaction, and opened only in standalone
                // mode.
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection))
                    {
                        Command.CommandText = Proc_Entry_GetStatus;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        using (IDataReader reader = Command.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                entryStatusData.Status = EkFunctions.ReadDbString(reader["entry_status"]);
                                // The language the status belongs to comes from
                                // entry_status_language, read as a whole number.
                                entryStatusData.StatusLanguage = EkFunctions.ReadDbWholeNumber(reader["entry_status_language"]);
                            }
                        }
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entryStatusData;
        }
        #endregion

        #region Entry List

        public List<EntryData> GetCollectionEntryList(long collectionId, Criteria<EntryProperty> criteria)
        {
            // Always takes the stored-procedure path with the collection id, and no item, folder
            // or taxonomy filter.
            return GetList(criteria, new List<long>(), new List<long>(), false, new List<long>(), 0, collectionId);
        }

        public List<EntryData> GetEntryList(Criteria<EntryProperty> criteria)
        {
            // Uses the standard entry column map and the list view chosen from the criteria, with
            // no extra WHERE or ORDER BY text.
            Dictionary<EntryProperty, string> columnMap = GetEntryColumnMap();

            return GetEntryList(criteria, columnMap, GetEntryListView(criteria), "", "");
        }

        public List<EntryData> GetTaxonomyEntryList(List<long> taxonomyIdList, Criteria<EntryProperty> criteria)
        {
            // Depth 0 means the entries directly tagged in any of the listed taxonomies, with no
            // walk down the hierarchy.
            return GetTaxonomyEntryList(taxonomyIdList, 0, criteria);
        }

        public List<EntryData> GetTaxonomyEntryList(long taxonomyId, int depth, Criteria<EntryProperty> criteria)
        {
            List<long> taxonomyIds = new List<long>();

            // A single id is wrapped in a list so both public overloads share one private
            // implementation.
            taxonomyIds.Add(taxonomyId);

            return GetTaxonomyEntryList(taxonomyIds, depth, criteria);
        }


        private List<EntryData> GetTaxonomyEntryList(List<long> taxonomyIds, int depth, Criteria<EntryProperty> criteria)
        {
            // The language used in the taxonomy subqueries; it stays 0 unless the criteria has no
            // language filter and the request's content language is set, meaning not -1.
            int langId = 0;
            string additionalWhere = "";
            Dictionary<EntryProperty, string> columnMap = GetEntryColumnMap();

            string taxIds = "";

            if (null == criteria.FindFieldFilter(EntryProperty.ContentLanguage))
            {
                if (m_objRI.ContentLanguage != -1)
                    langId = m_objRI.ContentLanguage;
            }

            // When the criteria names columns, the taxonomy ids and depth go to the
            // stored-procedure list, and no SQL is built here.
            if (FromControl(criteria))
                return GetList(criteria, new List<long>(), new List<long>(), false, taxonomyIds, depth);

            if (depth == 0)
            {
                //a depth of zero has only has more than one tax id but no hierarchy path
                //must compare using in against tax ids.
                string equalityOp = taxonomyIds.Count > 0 ? "IN" : "=";
                // Joins the taxonomy ids with commas. Example: [4, 9] becomes "4,9".
                for (int i = 0; i < taxonomyIds.Count; i++)
                    taxIds = taxIds + (taxIds != "" ? "," : "") + taxonomyIds[i].ToString();

                // Selects entries tagged in the listed taxonomies, matching both the item language
                // and the taxonomy language to langId, which the format inserts twice as {0}.
                additionalWhere = String.Format(
                      "entry_id IN (" +
                      " select taxonomy_item_id from taxonomy_item_tbl" +
                      "	where taxonomy_item_language = {0} AND taxonomy_id IN (" +
                      "		select taxonomy_id from taxonomy_tbl" +
                      "		where taxonomy_language_id = {0} AND taxonomy_id {2} ({1})" +
                      "	 )" +
                      ")"
                      , langId, taxIds, equalityOp);
            }
            else
            {
                // With a non-zero depth only the first taxonomy id is used as the root, so the
                // list must hold at least one id or indexing throws.
                long taxId = taxonomyIds[0];
                string taxonomy_path = "";
                int taxLevel = 0;
                // This local Connection hides the inherited member of the same name inside the
                // block.
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = "select taxonomy_path, taxonomy_level from taxonomy_tbl where taxonomy_id = @taxonomyId";
                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(this.InParameter("taxonomyId", taxId, DbType.Int64, 8));
                        Connection.Open();
                        using (IDataReader reader = Command.ExecuteReader())
                        {
                            // With no matching taxonomy row the path stays empty and the level
                            // stays 0.
                            if (reader.Read())
                            {
                                taxonomy_path = EkFunctions.ReadDbString(reader["taxonomy_path"]);
                                taxLevel = EkFunctions.ReadDbWholeNumber(reader["taxonomy_level"]);
                            }
                        }
                    }
                }
                // Depth -1 takes the whole subtree: every taxonomy whose path starts with the
                // root's path, since CHARINDEX returns 1 only for a prefix match, at the root's
                // level or deeper.
                if (depth == -1)
                {
                    additionalWhere = string.Format(
                        "entry_id IN (" +
                            "select taxonomy_item_id from taxonomy_item_tbl" +
                                "	where taxonomy_item_language = {0} AND taxonomy_id IN (" +
                                "select taxonomy_id from taxonomy_tbl" +
                                    "	where taxonomy_language_id = {0} AND CHARINDEX('{1}', taxonomy_path) = 1 AND taxonomy_level >= {2}) " +
                            ")"
                        ,langId
                        ,EkFunctions.GetDbString(taxonomy_path, -1, false)
                        ,taxLevel
                        );
                }
                else
                {
                    // A positive depth limits the levels. Example: a root at level 2 with depth 1
                    // keeps taxonomies at levels 2 to 3 whose path starts with the root path.
                    additionalWhere = string.Format(
                        "entry_id IN (" +
                            "select taxonomy_item_id from taxonomy_item_tbl" +
                                "	where taxonomy_item_language = {0} AND taxonomy_id IN (" +
                                "select taxonomy_id from taxonomy_tbl" +
                                    "	where taxonomy_language_id = {0} AND CHARINDEX('{1}', taxonomy_path) = 1 AND taxonomy_level BETWEEN {2} AND {3}) " +
                            ")"
                        , langId
                        , EkFunctions.GetDbString(taxonomy_path, -1, false)
                        , taxLevel
                        , (taxLevel + depth)
                        );
                }
            }

            // The taxonomy condition is passed as additionalWhere, so it is ANDed after the
            // criteria filter and the access rule in GetEntryList.
            return GetEntryList(criteria, columnMap, GetEntryListView(criteria), additionalWhere, "");
        }

        public List<ProductVariantData> GetEntryVariantList(long entryId, int entryLanguage)
        {
            // Public entry point that hands the request straight to GetVariantList.
            return GetVariantList(entryId, entryLanguage);
        }

        internal List<ProductVariantData> GetVariantList(long entryId, int entryLanguage)
        {
            // Returns an empty list rather than null when commerce is off.
            if (!IsCommerceEnabled())
                return new List<ProductVariantData>();

            List<ProductVariantData> variantList = new List<ProductVariantData>();

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Entry_VariantList;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entrylang", entryLanguage, DbType.Int32, 4));
                        // Variant prices use the current commerce currency.
                        Command.Parameters.Add(this.InParameter("variantCurrencyId", m_objRI.CommerceSettings.CurrencyId, DbType.Int64, 8));

                        Connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                variantList.Add(GetVariantFromReader(reader));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure is wrapped in an ApplicationException with the original as its inner
                // exception and passed to EkException.ThrowException.
                EkException.ThrowException(new ApplicationException("An error occured while retrieving variant data.", ex));
            }

            return variantList;
        }

        public List<EntryData> GetAttributeEntryList(EntryAttributeCriteria criteria)
        {
            // A new entry criteria is built from the attribute criteria; attribute filters become
            // a sub-query on entry id rather than ordinary column filters.
            Criteria<EntryProperty> entryCriteria = new Criteria<EntryProperty>();
            // Base of the sub-query; each attribute filter group below appends one parenthesised
            // condition, joined by OR, and a GROUP BY with HAVING is added at the end.
            string attributeSql = "select a.entry_id from catalog_type_attribute_tbl ta inner join catalog_attribute_tbl a on ta.type_attribute_id = a.type_attribute_id where ";
            int attributeFilterCount;

            //copy the entry filters to the entry criteria
            foreach (CriteriaFilter<EntryAttributeCriteriaProperty> filter in criteria.Filters)
            {
                // Only entry-level fields are copied, each to its EntryProperty counterpart with
                // operator and value kept; attribute fields are ignored in this loop and handled
                // by the filter groups below.
                switch (filter.Field)
                {
                    case EntryAttributeCriteriaProperty.CategoryId:
                        entryCriteria.AddFilter(EntryProperty.CategoryId, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.CurrencyId:
                        entryCriteria.AddFilter(EntryProperty.CurrencyId, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.EndDate:
                        entryCriteria.AddFilter(EntryProperty.EndDate, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.EntryId:
                        entryCriteria.AddFilter(EntryProperty.Id, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.EntryType:
                        entryCriteria.AddFilter(EntryProperty.EntryType, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.GoLive:
                        entryCriteria.AddFilter(EntryProperty.GoLive, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.Discontinued:
                        entryCriteria.AddFilter(EntryProperty.IsArchived, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.Buyable:
                        entryCriteria.AddFilter(EntryProperty.IsBuyable, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.Published:
                        entryCriteria.AddFilter(EntryProperty.IsPublished, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.LanguageId:
                        entryCriteria.AddFilter(EntryProperty.ContentLanguage, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.LastEditDate:
                        entryCriteria.AddFilter(EntryProperty.LastEditDate, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.EntryLastEditFirstName:
                        entryCriteria.AddFilter(EntryProperty.LastEditorFirstName, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.EntryLastEditLastName:
                        entryCriteria.AddFilter(EntryProperty.LastEditorLastName, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.ListPrice:
                        entryCriteria.AddFilter(EntryProperty.ListPrice, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.ProductTypeId:
                        entryCriteria.AddFilter(EntryProperty.ProductTypeId, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.SalePrice:
                        entryCriteria.AddFilter(EntryProperty.SalePrice, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.SkuNumber:
                        entryCriteria.AddFilter(EntryProperty.SkuNumber, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.TaxClass:
                        entryCriteria.AddFilter(EntryProperty.TaxClassId, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.Title:
                        entryCriteria.AddFilter(EntryProperty.Title, filter.Operator, filter.Value);
                        break;
                    case EntryAttributeCriteriaProperty.Searchable:
                        entryCriteria.AddFilter(EntryProperty.IsSearchable, filter.Operator, filter.Value);
                        break;
                }
            }

            // Counts the filter groups that produced an attribute condition; it decides the HAVING
            // threshold under AND.
            attributeFilterCount = 0;
            for (int i = 0; i < criteria.FilterGroups.Count; i++)
            {
                CriteriaFilter<EntryAttributeCriteriaProperty> valueFilter = new CriteriaFilter<EntryAttributeCriteriaProperty>();
                // A group may name the attribute either by name or by type id; a name filter is
                // used when present, and a type id filter only when there is no name filter.
                CriteriaFilter<EntryAttributeCriteriaProperty> nameFilter = criteria.FilterGroups[i].FindFieldFilter(EntryAttributeCriteriaProperty.AttributeName);
                CriteriaFilter<EntryAttributeCriteriaProperty> typeFilter = criteria.FilterGroups[i].FindFieldFilter(EntryAttributeCriteriaProperty.AttributeTypeId);
                bool hasAttribute = false;

                // OR is placed before every condition after the first, so the WHERE lists
                // attribute alternatives.
                if (null != nameFilter)
                {
                    attributeSql += attributeFilterCount > 0 ? " OR " : "";
                    // The value filter belonging to that attribute is looked up on the criteria by
                    // attribute name.
                    valueFilter = criteria.FindAttributeValueFilter((string)nameFilter.Value);
                    attributeSql = attributeSql + "  (ta.name = '" + EkFunctions.GetDbString(nameFilter.Value.ToString(), -1, true) + "' AND (";
                    hasAttribute = true;
                }
                else if (null != typeFilter)
                {
                    attributeSql += attributeFilterCount > 0 ? " OR " : "";
                    // Here the value filter is looked up by the attribute type id.
                    valueFilter = criteria.FindAttributeValueFilter((long)typeFilter.Value);
                    attributeSql = attributeSql + "  (ta.type_attribute_id = " + typeFilter.Value.ToString() + " AND (";
                    hasAttribute = true;
                }

                // A group with neither a name nor a type id filter adds nothing and does not raise
                // the count.
                if (hasAttribute)
                {
                    bool hasCondition = false;
                    decimal decimalValue = 0.00M;
                    DateTime dateValue = DateTime.MinValue;
                    bool booleanValue = false;
                    // The value is turned into text once, and that text is tried as string,
                    // decimal, date and boolean below; each form that fits adds an OR'd condition
                    // on the matching data_type.
                    string value = EkFunctions.GetDbString(valueFilter.Value.ToString(), -1, true);

                    // A string comparison is added for every operator except the four ordering
                    // operators and not-equal.
                    if (valueFilter.Operator != CriteriaFilterOperator.GreaterThanOrEqualTo &&
                        valueFilter.Operator != CriteriaFilterOperator.LessThanOrEqualTo &&
                        valueFilter.Operator != CriteriaFilterOperator.LessThan &&
                        valueFilter.Operator != CriteriaFilterOperator.NotEqualTo &&
                        valueFilter.Operator != CriteriaFilterOperator.GreaterThan)
                    {
                        // Only EqualTo wraps the value in quotes; other operators insert the text
                        // as GetFilterOperatorString's format expects.
                        attributeSql = attributeSql + "(ta.data_type = " + EkEnumeration.ProductTypeAttributeDataType.String.GetHashCode().ToString()
                            + " and string_value " + string.Format(GetFilterOperatorString(valueFilter.Operator), (valueFilter.Operator == CriteriaFilterOperator.EqualTo ? "'" + value + "'" : value)) + ")";
                        hasCondition = true;
                    }

                    // If the text parses as a decimal, a double_value condition is added using the
                    // filter's original value converted to decimal.
                    if (decimal.TryParse(value, out decimalValue))
                    {
                        attributeSql = attributeSql + (hasCondition ? " or " : "") + "(ta.data_type = " + EkEnumeration.ProductTypeAttributeDataType.NumberDouble.GetHashCode().ToString()
                            + " and double_value " + string.Format(GetFilterOperatorString(valueFilter.Operator), Convert.ToDecimal(valueFilter.Value)) + ") ";
                        hasCondition = true;
                    }

                    // A parsable date is compared by its calendar day, written as yyyy-MM-dd.
                    if (DateTime.TryParse(value, out dateValue))
                    {
                        attributeSql = attributeSql + (hasCondition ? " or " : "") + "(ta.data_type = " + EkEnumeration.ProductTypeAttributeDataType.DateTime.GetHashCode().ToString()
                            + " and date_value " + string.Format(GetFilterOperatorString(valueFilter.Operator), "'" + dateValue.ToString("yyyy-MM-dd") + "'") + ") ";
                        hasCondition = true;
                    }

                    // Example: value "true" with EqualTo adds the string_value condition with
                    // 'true' quoted, fails the decimal and date parses, and adds a boolean_value
                    // condition with 1.
                    if (bool.TryParse(value, out booleanValue))
                    {
                        attributeSql = attributeSql + (hasCondition ? " or " : "") + "(ta.data_type = " + EkEnumeration.ProductTypeAttributeDataType.Boolean.GetHashCode().ToString()
                            + " and boolean_value " + string.Format(GetFilterOperatorString(valueFilter.Operator), (Convert.ToBoolean(valueFilter.Value) ? "1" : "0")) + ") ";
                        hasCondition = true;
                    }

                    // Closes the type alternatives and the attribute condition opened with the
                    // name or type id.
                    attributeSql += "))";
                    attributeFilterCount++;
                }
            }

            // The sub-query returns entries with at least one matching attribute row under OR, or
            // as many rows as there were conditions under AND. Example: two attribute groups with
            // AND give "having count(a.entry_id) >= 2".
            attributeSql = attributeSql + " group by a.entry_id having count(a.entry_id) " + (criteria.Condition == LogicalOperation.And ? ">= " + attributeFilterCount.ToString() : "> 0");
            // The sub-query is passed as an InSubClause filter on entry id, so the list query
            // keeps only the entries it returns.
            entryCriteria.AddFilter(EntryProperty.Id, CriteriaFilterOperator.InSubClause, attributeSql);

            return GetEntryList(entryCriteria, GetEntryColumnMap(), GetEntryListView(entryCriteria), "", "");
        }

        internal List<EntryData> GetList(Criteria<EntryProperty> criteria, List<long> itemIds, List<long> folderIds, bool folderRecursive, List<long> taxonomyIds, int taxonomyDepth)
        {
            // Same as the full overload with collection id 0, which leaves the collection
            // parameter out.
            return GetList(criteria, itemIds, folderIds, folderRecursive, taxonomyIds, taxonomyDepth, 0);
        }

        /// <summary>
        /// Runs the entry list procedure, taking paging, sorting and a few flags from the criteria
        /// and sending item, folder, taxonomy and collection filters as comma lists or ids.
        /// </summary>
        internal List<EntryData> GetList(Criteria<EntryProperty> criteria, List<long> itemIds, List<long> folderIds, bool folderRecursive, List<long> taxonomyIds, int taxonomyDepth, long collectionId)
        {
            if (!IsCommerceEnabled())
                return new List<EntryData>();

            List<EntryData> entryList = new List<EntryData>();
            // Defaults when the criteria has no matching filter: not archived, published only, the
            // session currency and the request's content language.
            bool isArchived = false;
            bool isPublished = true;
            // Ids become comma lists. Example: [10, 11] gives "10,11", and an empty list gives "",
            // which leaves that parameter out below.
            string items = string.Join(",", Array.ConvertAll(itemIds.ToArray(), id => id.ToString()));
            int currencyId = m_objRI.CommerceSettings.CurrencyId;
            int langId = m_objRI.ContentLanguage;
            string folders = string.Join(",", Array.ConvertAll(folderIds.ToArray(), id => id.ToString()));
            string taxonomies = string.Join(",", Array.ConvertAll(taxonomyIds.ToArray(), id => id.ToString()));
            CriteriaFilter<EntryProperty> filter = null;

            // Each flag is taken from the first filter found for its field, cast directly, so the
            // filter value must be a bool or int of the matching type or the cast throws.
            filter = criteria.FindFieldFilter(EntryProperty.IsArchived);
            if (null != filter)
                isArchived = (bool)filter.Value;

            filter = criteria.FindFieldFilter(EntryProperty.IsPublished);
            if (null != filter)
                isPublished = (bool)filter.Value;

            filter = criteria.FindFieldFilter(EntryProperty.CurrencyId);
            if (null != filter)
                currencyId = (int)filter.Value;

            filter = criteria.FindFieldFilter(EntryProperty.ContentLanguage);
            // A language filter in the criteria is used only when the request has no content
            // language, meaning ContentLanguage is -1.
            if (null != filter && langId == -1)
                langId = (int)filter.Value;

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryList;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("discontinued", isArchived, DbType.Boolean, 1));
                        Command.Parameters.Add(this.InParameter("published", isPublished, DbType.Boolean, 1));
                        // The item, folder and taxonomy lists are only sent when non-empty, so the
                        // procedure receives no value for absent lists.
                        if (items.Length > 0)
                            Command.Parameters.Add(this.InParameter("item", items, DbType.String, items.Length));
                        Command.Parameters.Add(this.InParameter("currencyId", currencyId, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("content_language", langId, DbType.Int32, 4));
                        if (collectionId > 0)
                            Command.Parameters.Add(this.InParameter("collId", collectionId, DbType.Int64, 8));
                        if (folders.Length > 0)
                            Command.Parameters.Add(this.InParameter("folder", folders, DbType.String, folders.Length));
                        // The folder flag is always sent; it is only set to true by GetEntryList
                        // for a parsed folder-path filter.
                        Command.Parameters.Add(this.InParameter("folder_depth", folderRecursive, DbType.Boolean, 1));
                        if (taxonomies.Length > 0)
                            Command.Parameters.Add(this.InParameter("taxonomy", taxonomies, DbType.String, taxonomies.Length));
                        // The number of taxonomy ids is sent alongside the comma list, so the
                        // procedure gets both.
                        Command.Parameters.Add(this.InParameter("taxid_count", taxonomyIds.Count, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("taxonomy_depth", taxonomyDepth, DbType.Int32, 4));
                        // The sort column is looked up in the entry column map; a field missing
                        // from the map throws KeyNotFoundException, which the catch below wraps.
                        Command.Parameters.Add(this.InParameter("orderBy", GetEntryColumnMap()[criteria.OrderByField], DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("sortDirection", (criteria.OrderByDirection == EkEnumeration.OrderByDirection.Ascending ? "ASC" : "DESC"), DbType.String, 4));
                        // Page size and page number come straight from the criteria's paging info.
                        Command.Parameters.Add(this.InParameter("rowsPerPage", criteria.PagingInfo.RecordsPerPage, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("pageNumber", criteria.PagingInfo.CurrentPage, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("userId", m_objRI.UserId, DbType.Int64, 8));
                        // totalRows is sent as 0 and returns the total match count for paging.
                        Command.Parameters.Add(this.InOutParameter("totalRows", 0, DbType.Int32, 4));

                        Connection.Open();

                        // CloseConnection ties the connection's lifetime to the reader, so closing
                        // the reader also closes the connection.
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Each row is mapped with the list mapping, then given its single
                                // price and currency from the same row.
                                EntryData data = GetEntryFromReader(reader, true);

                                data.Pricing = GetSinglePriceFromReader(reader);
                                data.CurrencyId = EkFunctions.ReadDbLong(reader["CurrencyId"]);

                                entryList.Add(data);
                            }
                            reader.NextResult();

                            // The total count is copied into the criteria's paging info,
                            // defaulting to 0 when the value cannot be read.
                            criteria.PagingInfo.TotalRecords = EkFunctions.ReadIntegerValue(Command.Parameters["totalRows"].Value, 0);
                            reader.Close();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, not only database errors, is wrapped in an ApplicationException
                // with the cause as the inner exception.
                EkException.ThrowException(new ApplicationException("An error occured while retrieving entry data.", ex));
            }

            return entryList;
        }

        internal List<EntryData> GetEntryList(Criteria<EntryProperty> criteria, Dictionary<EntryProperty, string> columnMap, string tableName, string additionalWhere, string additionalOrderBy)
        {
            CriteriaFilter<EntryProperty> filter = null;

            // Lists entries with generated SQL built from the criteria; when the criteria names
            // columns it hands off to the stored-procedure list instead.
            if (!IsCommerceEnabled())
                return new List<EntryData>();

            // On the column-named path only id and category filters are carried over; other
            // filters are read inside GetList itself.
            if (FromControl(criteria))
            {
                List<long> itemIds = new List<long>();
                List<long> folderIds = new List<long>();
                bool folderRecursive = false;

                // An id filter may hold one long or an array of longs; any other value type is
                // ignored.
                filter = criteria.FindFieldFilter(EntryProperty.Id);
                if (null != filter)
                {
                    if (filter.Value is long[])
                        itemIds.AddRange((long[])filter.Value);
                    else if (filter.Value is long)
                        itemIds.Add((long)filter.Value);
                }

                // A category filter may hold ids, or a sub-clause text from which a single folder
                // id is cut out.
                filter = criteria.FindFieldFilter(EntryProperty.CategoryId);
                if (null != filter)
                {
                    if (filter.Value is long[])
                        folderIds.AddRange((long[])filter.Value);
                    else if (filter.Value is long)
                        folderIds.Add((long)filter.Value);
                    else if (filter.Operator == CriteriaFilterOperator.InSubClause)
                    {
                        // The folder id is the text between "CHARINDEX('" and "/', FolderIdPath)".
                        // Example: "... CHARINDEX('34/', FolderIdPath) ..." yields "34", which is
                        // read as folder 34 and turns on recursive folder search.
                        string folderPath = filter.Value.ToString();
                        folderPath = folderPath.Substring(folderPath.IndexOf("CHARINDEX('") + "CHARINDEX('".Length);
                        folderPath = folderPath.Substring(0, folderPath.IndexOf("/', FolderIdPath)"));
                        folderIds.Add(EkFunctions.ReadDbLong(folderPath));
                        folderRecursive = true;
                    }
                }

                // No taxonomy ids and depth 0 are sent on this path.
                return GetList(criteria, itemIds, folderIds, folderRecursive, new List<long>(), 0);
            }

            List<EntryData> entryList = new List<EntryData>();
            // StartRow and EndRow become the ROW_NUMBER bounds in the generated SQL.
            int startRow = criteria.PagingInfo.StartRow;
            int endRow = criteria.PagingInfo.EndRow;
            // The count query is only added when a real page is requested. Example: rows 11 to 20
            // add a count query, while the unpaged default of 1 to 99999 skips it and uses the
            // number of rows read.
            bool includeCount = startRow != 1 || endRow != 99999;
            string sql = GetEntryListSqlString(tableName, includeCount);
            string filterExpr = "";
            string orderBy = "";

            // Adds a currency filter for the session currency when none is present; the caller's
            // criteria object is changed and keeps this filter after the call.
            filter = criteria.FindFieldFilter(EntryProperty.CurrencyId);
            if (null == filter)
                criteria.AddFilter(EntryProperty.CurrencyId, CriteriaFilterOperator.EqualTo, m_objRI.CommerceSettings.CurrencyId);

            filter = criteria.FindFieldFilter(EntryProperty.ContentLanguage);
            // Likewise adds the request's content language when the criteria has none and the
            // request has one set.
            if (null == filter && m_objRI.ContentLanguage != -1)
                criteria.AddFilter(EntryProperty.ContentLanguage, CriteriaFilterOperator.EqualTo, m_objRI.ContentLanguage);

            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    // A local command is used here instead of the inherited Command member.
                    using (DbCommand command = GetInitializedDBCommand(Connection))
                    {
                        // GenerateSql fills the command's parameters and returns the filter and
                        // ORDER BY text built from the criteria through the column map.
                        criteria.GenerateSql(command, columnMap, out filterExpr, out orderBy);

                        // The WHERE always ends with AND or stands alone, so the access rule below
                        // can be appended in either case.
                        if (filterExpr.Length > 0)
                            filterExpr = " WHERE " + filterExpr + " AND ";
                        else
                            filterExpr = " WHERE ";

                        // Outside the work area a private entry is shown only when the user is
                        // allowed; inside the work area every entry also needs a permission check,
                        // IsCommerceReadable for public entries and IsAllowed for private ones.
                        if (!RequestInformation.WorkAreaOperationMode)
                            filterExpr = filterExpr + "(private = 0 OR (private = 1 AND dbo.IsAllowed(entry_id, content_language," + m_objRI.UserId.ToString() + ") = 1)) ";
                        else
                            filterExpr = filterExpr + "((private = 0 AND dbo.IsCommerceReadable(entry_id, content_language," + m_objRI.UserId.ToString() + ") = 1) OR (private = 1 AND dbo.IsAllowed(entry_id, content_language," + m_objRI.UserId.ToString() + ") = 1)) ";

                        // Extra conditions, such as taxonomy or image matches, are ANDed after the
                        // access rule.
                        if (additionalWhere != "")
                            filterExpr = filterExpr + " AND " + additionalWhere;

                        // Sort priority: the caller's extra ORDER BY, then the criteria's order,
                        // then content_id.
                        if (additionalOrderBy.Length > 0)
                            orderBy = " ORDER BY " + additionalOrderBy;
                        else if (orderBy.Length > 0)
                            orderBy = " ORDER BY " + orderBy;
                        else
                            orderBy = " ORDER BY content_id ";

                        // Ascending order is forced by replacing lowercase "desc" with "asc";
                        // uppercase "DESC" in the text is not changed.
                        if (criteria.OrderByDirection.ToString() == "Ascending")
                            orderBy = orderBy.Replace("desc", "asc");

                        command.CommandType = CommandType.Text;
                        // The placeholders are {0} start row, {1} end row, {2} ORDER BY and {3}
                        // WHERE, as laid out by GetEntryListSqlString.
                        command.CommandText = string.Format(sql, startRow, endRow, orderBy, filterExpr);

                        Connection.Open();

                        // CloseConnection closes the connection when the reader is disposed.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                EntryData data = GetEntryFromReader(reader, true);

                                data.Pricing = GetSinglePriceFromReader(reader);
                                data.CurrencyId = EkFunctions.ReadDbLong(reader["CurrencyId"]);

                                entryList.Add(data);
                            }
                            // Moves to the count result, if present; without the count query there
                            // is no second set, and Read simply returns false.
                            reader.NextResult();
                            reader.Read();

                            // With paging the total comes from the count query; without it the
                            // number of rows read is the total.
                            if (includeCount)
                                criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                            else
                                criteria.PagingInfo.TotalRecords = entryList.Count;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException("An error occured while retrieving entry data.", ex));
            }

            return entryList;
        }

        public List<EntryData> GetEntryListForImage(string imagePath, bool withSitePath)
        {
            Criteria<EntryProperty> criteria = new Criteria<EntryProperty>();
            string imagePath_RAWMEDIAUNC = "";
            Dictionary<EntryProperty, string> columnMap = GetEntryColumnMap();

            // Matches entries whose media XML has the path either on the main image or on one of
            // its thumbnails; the path is passed through GetDbString before it is embedded in the
            // XPath text.
            imagePath_RAWMEDIAUNC = string.Format("entry_id IN ( SELECT entry_id FROM {0} WHERE media.exist ('/mediadata/image/Thumbnails/Thumbnail[FilePath = \"" + EkFunctions.GetDbString(imagePath, -1, true) + "\"]') = 1 OR media.exist ('/mediadata/image[FilePath = \"" + EkFunctions.GetDbString(imagePath, -1, true) + "\"]') = 1 )", TABLE_CATALOG_ENTRY);

            // An empty criteria uses the default paging and the session currency and language
            // filters that GetEntryList adds.
            return GetEntryList(criteria, columnMap, GetEntryListView(criteria), imagePath_RAWMEDIAUNC, "");
        }

        public List<CatalogData> GetAllCatalog(int pageIndex, int pageSize)
        {
            if (!IsCommerceEnabled())
                return new List<CatalogData>();

            List<CatalogData> catalogs = new List<CatalogData>();
            try
            {
                using (Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection, "ecom_getAllCatalogs"))
                    {
                        // The page index and size go straight to the catalog procedure, which
                        // decides how they are applied.
                        Command.Parameters.Add(this.InParameter("pageindex", pageIndex, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("pagesize", pageSize, DbType.Int32, 4));
                        Connection.Open();
                        using (IDataReader reader = Command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                CatalogData catalog = new CatalogData();
                                // Only the folder id and name are mapped into each CatalogData.
                                catalog.Id = EkFunctions.ReadDbLong(reader["folder_id"]);
                                catalog.Name = EkFunctions.ReadDbString(reader["folder_name"]);
                                catalogs.Add(catalog);
                            }
                        }
                    }
                }

            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return catalogs;
        }

        public void TakeOwnershipForAdmin(long entryId, long userId, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Entry_TakeOwnership;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("userId", userId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void SetEntryInventorytoDisable(long entryId, bool isDisable)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Update_Inventory;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        // GetDbBit converts the flag before it is sent as a Boolean parameter.
                        Command.Parameters.Add(this.InParameter("isDisable", EkFunctions.GetDbBit(isDisable), DbType.Boolean, 2));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        #region Group
        public EntryGroupData AddEntryGroup(EntryGroupData entryGroup)
        {
            if (!IsCommerceEnabled())
                return entryGroup;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryGroup_Create;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The id goes out as an output parameter seeded with the object's current
                        // id, and the new group id comes back through it.
                        Command.Parameters.Add(this.OutParameter("groupid", entryGroup.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupname", entryGroup.Name, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("descr", entryGroup.Description, DbType.String, 255));
                        Command.Parameters.Add(this.InParameter("entryid", entryGroup.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("typeid", (int)entryGroup.GroupType, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("disporder", entryGroup.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                        // The new id is written into the same object that is returned.
                        entryGroup.Id = EkFunctions.ReadDbLong(Command.Parameters["groupid"].Value);
                    }
                }
            }
            catch (DbException ex)
            {
                // On a database error the id is reset to 0 before rethrowing, so the caller's
                // object no longer carries a stale id.
                entryGroup.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return entryGroup;
        }


        public EntryGroupData UpdateEntryGroup(EntryGroupData entryGroup)
        {
            if (!IsCommerceEnabled())
                return entryGroup;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryGroup_Update;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The group is identified by its id; every other field is overwritten with
                        // the object's values.
                        Command.Parameters.Add(this.InParameter("groupid", entryGroup.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupname", entryGroup.Name, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("descr", entryGroup.Description, DbType.String, 255));
                        Command.Parameters.Add(this.InParameter("entryid", entryGroup.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("typeid", (int)entryGroup.GroupType, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("disporder", entryGroup.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                // On failure the caller's object is left with Id 0 before the exception is
                // rethrown.
                entryGroup.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return entryGroup;
        }


        public void DeleteEntryGroupById(long entryGroupId)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryGroup_DeleteById;
                        Command.CommandType = CommandType.StoredProcedure;
                        // Removes one group by its id.
                        Command.Parameters.Add(this.InParameter("groupid", entryGroupId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void DeleteEntryGroupByEntry(long entryId, int entryLanguage)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryGroup_Delete;
                        Command.CommandType = CommandType.StoredProcedure;
                        // Only the entry id is sent; the entryLanguage argument is not passed to
                        // the procedure.
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public EntryGroupData GetEntryGroup(long entryGroupId)
        {
            if (!IsCommerceEnabled())
                return new EntryGroupData();

            // An empty group is returned when no row matches, so callers get a new object rather
            // than null.
            EntryGroupData entryGroup = new EntryGroupData();

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryGroup_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("groupid", entryGroupId, DbType.Int64, 8));
                        Connection.Open();
                        // CloseConnection closes the connection together with the reader.
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                entryGroup = GetEntryGroupFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entryGroup;
        }

        public EntryGroupData GetBundleGroup(long entryId, int entryLanguage)
        {
            if (!IsCommerceEnabled())
                return new EntryGroupData();

            // As with GetEntryGroup, no matching row gives an empty EntryGroupData.
            EntryGroupData entryGroup = new EntryGroupData();

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_BundleGroup_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Connection.Open();
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                entryGroup = GetEntryGroupFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entryGroup;
        }

        public EntryGroupData GetVariantGroup(long entryId)
        {
            if (!IsCommerceEnabled())
                return new EntryGroupData();

            // Returns the entry's variant group, or an empty EntryGroupData when none is found.
            EntryGroupData entryGroup = new EntryGroupData();

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_VariantGroup_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Connection.Open();
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                entryGroup = GetEntryGroupFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return entryGroup;
        }
        #endregion

        #region Group Items

        public EntryGroupItemData AddEntryGroupItem(EntryGroupItemData entryGroupItem)
        {
            if (!IsCommerceEnabled())
                return entryGroupItem;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_addEGrpItm;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The new item id comes back through this output parameter, seeded with
                        // the object's current id.
                        Command.Parameters.Add(this.OutParameter("itemid", entryGroupItem.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupid", entryGroupItem.GroupId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryid", entryGroupItem.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("disporder", entryGroupItem.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                        entryGroupItem.Id = EkFunctions.ReadDbLong(Command.Parameters["itemid"].Value);
                    }
                }
            }
            catch (DbException ex)
            {
                // Id is cleared to 0 before rethrowing, marking the item as not stored.
                entryGroupItem.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return entryGroupItem;
        }


        public EntryGroupItemData UpdateEntryGroupItem(EntryGroupItemData entryGroupItem)
        {
            if (!IsCommerceEnabled())
                return entryGroupItem;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_updEGrpItm;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The item is identified by its id; group, entry and display order are
                        // overwritten.
                        Command.Parameters.Add(this.InParameter("itemid", entryGroupItem.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupid", entryGroupItem.GroupId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryid", entryGroupItem.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("disporder", entryGroupItem.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                // A failed update also clears the caller's id to 0.
                entryGroupItem.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return entryGroupItem;
        }


        public void DeleteEntryGroupItemById(long entryGroupItemId)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryGroupItem_DeleteById;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Deletes one group item by its id.
                        Command.Parameters.Add(this.InParameter("itemid", entryGroupItemId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void DeleteEntryGroupItemByEntry(long entryId)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_EntryGroupItem_Delete;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Deletes the group items tied to one entry.
                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public List<EntryGroupItemData> GetEntryGroupItemList(long group_id)
        {
            if (!IsCommerceEnabled())
                return new List<EntryGroupItemData>();

            // An entry group with no items gives an empty list.
            List<EntryGroupItemData> entryGroupItemList = new List<EntryGroupItemData>();
            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_getEGrpItmList;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("groupid", group_id, DbType.Int64, 8));
                        Connection.Open();
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                EntryGroupItemData entryGroupItem = GetEntryGroupItemFromReader(reader);
                                entryGroupItemList.Add(entryGroupItem);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entryGroupItemList;
        }


        public EntryGroupItemData GetEntryGroupItem(long entryGroupItemId)
        {
            if (!IsCommerceEnabled())
                return new EntryGroupItemData();

            // When no row is read, a new empty item is returned.
            EntryGroupItemData entryGroupItem = new EntryGroupItemData();

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Entry_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("itemid", entryGroupItemId, DbType.Int64, 8));
                        Connection.Open();
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                entryGroupItem = GetEntryGroupItemFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return entryGroupItem;
        }

        public EntryGroupItemData UpdateBundleItem(EntryGroupItemData bundleItem)
        {
            if (!IsCommerceEnabled())
                return new EntryGroupItemData();

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_updBundleItem;
                        Command.CommandType = CommandType.StoredProcedure;

                        // itemid is declared as an output seeded with the current id, but the id
                        // is taken from the scalar result below.
                        Command.Parameters.Add(this.OutParameter("itemid", bundleItem.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupid", bundleItem.GroupId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryid", bundleItem.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("disporder", bundleItem.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();

                        // The first column of the first row returned by the procedure becomes the
                        // bundle item's id.
                        bundleItem.Id = EkFunctions.ReadDbLong(Command.ExecuteScalar());
                    }
                }
            }
            catch (DbException ex)
            {
                // On failure the id is cleared to 0 before rethrowing.
                bundleItem.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return bundleItem;
        }


        public EntryGroupItemData UpdateVariant(EntryGroupItemData productVariant)
        {
            if (!IsCommerceEnabled())
                return new EntryGroupItemData();

            try
            {
                // The id is first set from GetTableMaxID on the group item table and sent as
                // itemid, then replaced by the id the procedure returns.
                productVariant.Id = this.GetTableMaxID(CommerceDal.Tbl_catalog_grp_item_tbl, 1);
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_updVariant;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("itemid", productVariant.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupid", productVariant.GroupId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryid", productVariant.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("disporder", productVariant.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();

                        // The scalar returned by the variant procedure becomes the id returned to
                        // the caller.
                        productVariant.Id = EkFunctions.ReadDbLong(Command.ExecuteScalar());
                    }
                }
            }
            catch (DbException ex)
            {
                productVariant.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return productVariant;
        }

        public void RemoveBasketKitOptions(long entryGroupId, List<long> exclusionList)
        {

            if (!IsCommerceEnabled())
                return;

            string exclusionParams = "";
            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(connection))
                    {
                        // An empty exclusion list removes every kit configuration row for the
                        // group.
                        if (exclusionList.Count == 0)
                        {
                            Command.CommandText = string.Format("DELETE from {0} WHERE kit_group = @groupid", CommerceDal.Tbl_catalog_kit_cnfg_tbl);
                        }
                        else
                        {
                            // The ids are joined with commas and passed as the excludelist
                            // parameter, which splitComma turns back into rows.
                            for (int i = 0; i < exclusionList.Count; i++)
                            {
                                exclusionParams = exclusionParams + (exclusionParams != "" ? "," : "") + exclusionList[i].ToString();
                            }

                            Command.CommandText = string.Format("DELETE from {0} WHERE kit_group = @groupid and kit_option not in (select AssetID from splitComma(@excludelist))", CommerceDal.Tbl_catalog_kit_cnfg_tbl, exclusionParams);
                        }

                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(this.InParameter("groupid", entryGroupId, DbType.Int64, 8));
                        // The exclusion parameter is always added, even when the statement does
                        // not reference it.
                        Command.Parameters.Add(this.InParameter("excludelist", exclusionParams, DbType.String, 800));
                        connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void RemoveEntryGroupItems(long entryGroupId, List<long> exclusionList, bool isKit)
        {
            if (!IsCommerceEnabled())
                return;

            string exclusionParams = "";
            // Kit groups keep items by item id, and other groups keep them by entry id.
            string exclusionColumn = isKit ? "item_id" : "entry_id";

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(connection))
                    {
                        // No exclusions deletes every item in the group.
                        if (exclusionList.Count == 0)
                        {
                            Command.CommandText = string.Format("DELETE from {0} WHERE group_id = @groupid", CommerceDal.Tbl_catalog_grp_item_tbl);
                        }
                        else
                        {
                            for (int i = 0; i < exclusionList.Count; i++)
                            {
                                exclusionParams = exclusionParams + (exclusionParams != "" ? "," : "") + exclusionList[i].ToString();
                            }

                            // Items whose id, in the chosen column, is in the list are kept.
                            // Example: isKit with [5, 6] keeps item_id 5 and 6.
                            Command.CommandText = string.Format("DELETE from {0} WHERE group_id = @groupid and NOT ({1} IN ({2}))", CommerceDal.Tbl_catalog_grp_item_tbl, exclusionColumn, exclusionParams);
                        }

                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(this.InParameter("groupid", entryGroupId, DbType.Int64, 8));

                        connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        public void CheckRemoveKitGroup(long groupId)
        {
            if (!IsCommerceEnabled())
                return;

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    // Passes only the group id; what the procedure removes is decided on the
                    // database side.
                    using (Command = this.GetInitializedDBCommand(Connection, CommerceDal.Proc_EntryGroup_CheckRemoveKitGroup))
                    {
                        Command.Parameters.Add(this.InParameter("entryGroupId", groupId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void RemoveBasketVariantItems(long entryId, List<long> exclusionList)
        {
            if (!IsCommerceEnabled())
                return;

            string exclusionParams = "";
            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        // Without exclusions every basket item for the product is removed.
                        if (exclusionList.Count == 0)
                        {
                            Command.CommandText = string.Format("DELETE from {0} WHERE product_id = @entryId", CommerceDal.Tbl_basket_item);
                        }
                        else
                        {
                            for (int i = 0; i < exclusionList.Count; i++)
                            {
                                exclusionParams = exclusionParams + (exclusionParams != "" ? "," : "") + exclusionList[i].ToString();
                            }

                            // Basket rows for the product are kept only when their variant id is
                            // in the list.
                            Command.CommandText = string.Format("DELETE from {0} WHERE product_id = @entryId and NOT (variant_id IN ({1}))", CommerceDal.Tbl_basket_item, exclusionParams);
                        }

                        Command.CommandType = CommandType.Text;
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void RemoveBasketKitGroups(long entryId, List<long> exclusionList)
        {
            if (!IsCommerceEnabled())
                return;

            string exclusionParams = "";

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        // Without exclusions every kit configuration row whose group belongs to
                        // the entry is removed.
                        if (exclusionList.Count == 0)
                        {
                            Command.CommandText = string.Format("DELETE FROM {0} WHERE kit_group IN (SELECT group_id FROM {1} WHERE entry_id = @entryid)", CommerceDal.Tbl_catalog_kit_cnfg_tbl, CommerceDal.Tbl_catalog_grp_tbl);
                        }
                        else
                        {
                            for (int i = 0; i < exclusionList.Count; i++)
                            {
                                exclusionParams = exclusionParams + (exclusionParams != "" ? "," : "") + exclusionList[i].ToString();
                            }

                            // Rows of groups in the exclusion list are kept; all other groups of
                            // the entry lose their kit configuration.
                            Command.CommandText = string.Format("DELETE from {0} WHERE kit_group IN (select group_id from {1} where (entry_id = @entryid)  and NOT (group_id IN ({2})))", CommerceDal.Tbl_catalog_kit_cnfg_tbl, CommerceDal.Tbl_catalog_grp_tbl, exclusionParams);
                        }

                        Command.CommandType = CommandType.Text;

                        // The freshly built command has no parameters yet; Clear leaves only the
                        // entry id bound below.
                        Command.Parameters.Clear();

                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));

                        Connection.Open();

                        Command.ExecuteNonQuery();

                        // The connection is closed explicitly before the using blocks dispose the
                        // command and connection.
                        Connection.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void RemoveEntryGroups(long entryId, List<long> exclusionList)
        {
            if (!IsCommerceEnabled())
                return;
            // The same text is extended in both steps below, which build their exclusion lists
            // from the same list.
            string exclusionParams = "";
            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        // Group items are deleted first because their sub-query finds the groups
                        // through the group table; deleting the groups first would leave that
                        // sub-query empty and the items in place. Only groups with type_id 0 are
                        // touched.
                        if (exclusionList.Count == 0)
                        {
                            Command.CommandText = string.Format("DELETE from {0} WHERE group_id in (select group_id from {1} where entry_id = @entryid and type_id = 0)", CommerceDal.Tbl_catalog_grp_item_tbl, CommerceDal.Tbl_catalog_grp_tbl);
                        }
                        else
                        {
                            for (int i = 0; i < exclusionList.Count; i++)
                            {
                                exclusionParams = exclusionParams + (exclusionParams != "" ? "," : "") + exclusionList[i].ToString();
                            }

                            Command.CommandText = string.Format("DELETE from {0} WHERE group_id IN (select group_id from {1} where (entry_id = @entryid)  and NOT (group_id IN ({2})) and type_id = 0)", CommerceDal.Tbl_catalog_grp_item_tbl, CommerceDal.Tbl_catalog_grp_tbl, exclusionParams);
                        }

                        Command.CommandType = CommandType.Text;

                        Command.Parameters.Clear();

                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));

                        Connection.Open();

                        Command.ExecuteNonQuery();

                        // The connection is closed after the item delete so the same command can
                        // be reused and the connection reopened for the group delete.
                        Connection.Close();

                        // Second step: remove the entry's type 0 groups themselves, except those
                        // in the exclusion list.
                        if (exclusionList.Count == 0)
                        {
                            Command.CommandText = string.Format("DELETE from {0} WHERE entry_id = @entryid and type_id = 0", CommerceDal.Tbl_catalog_grp_tbl);
                        }
                        else
                        {
                            for (int i = 0; i < exclusionList.Count; i++)
                            {
                                exclusionParams = exclusionParams + (exclusionParams != "" ? "," : "") + exclusionList[i].ToString();
                            }

                            Command.CommandText = string.Format("DELETE from {0} WHERE (entry_id = @entryid) and NOT (group_id IN ({1})) and type_id = 0", CommerceDal.Tbl_catalog_grp_tbl, exclusionParams);
                        }

                        Command.CommandType = CommandType.Text;

                        // Parameters are cleared so the entry id is bound once for the reused
                        // command.
                        Command.Parameters.Clear();

                        Command.Parameters.Add(this.InParameter("entryid", entryId, DbType.Int64, 8));

                        Connection.Open();

                        Command.ExecuteNonQuery();

                        Connection.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #region Option Group

        public OptionGroupItemData AddGroupOption(OptionGroupItemData option)
        {
            if (!IsCommerceEnabled())
                return new OptionGroupItemData();

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_addGrpOption;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The new option id comes back through this output parameter.
                        Command.Parameters.Add(this.OutParameter("itemid", option.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupid", option.GroupId, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("itemname", option.Name, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("pricemodtype", (int)option.PriceModificationType, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("pricemodval", option.PriceModification, DbType.Currency, 4));
                        // A currency is only sent when positive; 0 or less leaves the parameter
                        // out.
                        if (option.CurrencyId > 0)
                            Command.Parameters.Add(this.InParameter("currencyid", option.CurrencyId, DbType.Int32, 4));

                        Command.Parameters.Add(this.InParameter("extratext", option.ExtraText, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("disporder", option.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                        // The returned id is written into the caller's object.
                        option.Id = EkFunctions.ReadDbLong(Command.Parameters["itemid"].Value);
                    }
                }
            }
            catch (DbException ex)
            {
                // On failure the caller's object gets Id 0 before the exception is rethrown.
                option.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return option;
        }


        public OptionGroupItemData UpdateGroupOption(OptionGroupItemData option)
        {
            if (!IsCommerceEnabled())
                return new OptionGroupItemData();

            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_updGrpOption;
                        Command.CommandType = CommandType.StoredProcedure;

                        // The option is identified by its id; the currency id is again only sent
                        // when positive.
                        Command.Parameters.Add(this.InParameter("itemid", option.Id, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("groupid", option.GroupId, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("itemname", option.Name, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("pricemodtype", (int)option.PriceModificationType, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("pricemodval", option.PriceModification, DbType.Currency, 4));
                        if (option.CurrencyId > 0)
                            Command.Parameters.Add(this.InParameter("currencyid", option.CurrencyId, DbType.Int32, 4));
                        Command.Parameters.Add(this.InParameter("extratext", option.ExtraText, DbType.String, 50));
                        Command.Parameters.Add(this.InParameter("disporder", option.DisplayOrder, DbType.Int32, 4));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (DbException ex)
            {
                // A failed update clears the caller's id to 0 before rethrowing.
                option.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return option;
        }

        #endregion

        #region Membership Subscription

        public MembershipSubscriptionInfo GetMembershipSubscriptionInfo(long entryId)
        {
            if (!IsCommerceEnabled())
                return new MembershipSubscriptionInfo();

            // Without a matching row the object stays empty, and its EntryId is also left unset.
            MembershipSubscriptionInfo membershipSubscriptionInfo = new MembershipSubscriptionInfo();
            try
            {
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_Subscription_MemberGet;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Connection.Open();
                        using (IDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                // EntryId is only filled when a row is read, so an unset EntryId
                                // tells callers nothing was found.
                                membershipSubscriptionInfo.EntryId = entryId;
                                membershipSubscriptionInfo.MemberGroupId = EkFunctions.ReadDbLong(reader["membergroup_id"]);
                                membershipSubscriptionInfo.MemberGroupName = EkFunctions.ReadDbString(reader["membergroup_name"]);
                                membershipSubscriptionInfo.AuthorGroupId = EkFunctions.ReadDbLong(reader["authorgroup_id"]);
                                membershipSubscriptionInfo.AuthorGroupName = EkFunctions.ReadDbString(reader["authorgroup_name"]);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return membershipSubscriptionInfo;
        }


        public void AddMembershipSubscriptionInfo(long entryId, long entryLanguage, MembershipSubscriptionInfo membershipSubscriptionInfo, IDbTransaction transaction)
        {
            if (!IsCommerceEnabled())
                return;

            bool isStandAlone = transaction == null;

            try
            {
                // The connection is created even with a transaction but only opened in standalone
                // mode.
                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? Connection : (DbConnection)transaction.Connection))
                    {
                        Command.CommandText = Proc_Subscription_MemberAdd;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("memberGroupId", membershipSubscriptionInfo.MemberGroupId, DbType.Int64, 8));

                        // An author group is only sent when positive; otherwise only the member
                        // group is linked.
                        if (membershipSubscriptionInfo.AuthorGroupId > 0)
                            Command.Parameters.Add(this.InParameter("authorGroupId", membershipSubscriptionInfo.AuthorGroupId, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            Connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void DeleteMembershipSubscriptionInfo(long entryId, long entryLanguage, IDbTransaction transaction)
        {
            // Not gated by IsCommerceEnabled, so the delete runs even when commerce is off.
            bool isStandAlone = transaction == null;

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(isStandAlone ? connection : (DbConnection)transaction.Connection))
                    {
                        Command.CommandText = Proc_Subscription_MemberDelete;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add(this.InParameter("entryId", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(this.InParameter("entryLanguageId", entryLanguage, DbType.Int64, 8));

                        if (!isStandAlone)
                            Command.Transaction = (DbTransaction)transaction;
                        else
                            connection.Open();

                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        public Dictionary<long, Dictionary<long, RecurrenceData>> GetEntryRecurrenceData(List<long> catalogEntryIds)
        {
            // Results are keyed by entry id, then by currency id, each giving that pair's
            // recurrence settings.
            Dictionary<long, Dictionary<long, RecurrenceData>> temp = new Dictionary<long, Dictionary<long, RecurrenceData>>();

            if (!IsCommerceEnabled())
                return temp;

            //key = entry id, inner key = currencyId
            try
            {
                // An empty id list returns the empty dictionary without opening a connection.
                if (catalogEntryIds.Count == 0)
                    return temp;

                // Ids are joined with commas. Example: [5, 8] gives "5,8", which matches the
                // delimiter sent below.
                StringBuilder idlist = new StringBuilder();
                foreach (long id in catalogEntryIds)
                {
                    if (idlist.Length > 0)
                        idlist.Append(",");
                    idlist.Append(id.ToString());
                }

                using (DbConnection Connection = this.GetInitializedDBConnection())
                {
                    using (Command = this.GetInitializedDBCommand(Connection))
                    {
                        Command.CommandText = Proc_RecurrenceForEntryList_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        // The whole id list travels in one string parameter of up to 4000
                        // characters.
                        Command.Parameters.Add(this.InParameter("entryIdList", idlist.ToString(), DbType.String, 4000));
                        Command.Parameters.Add(this.InParameter("delimiter", ",", DbType.StringFixedLength, 1));
                        Connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // The recurrence type column is read as a number and parsed into
                                // the enum by its numeric text; a value outside the enum's members
                                // still parses.
                                RecurrenceType type = (RecurrenceType)Enum.Parse(typeof(RecurrenceType), EkFunctions.ReadDbWholeNumber(reader["RecurrenceType"]).ToString());
                                RecurrenceData recurrence = GetRecurrenceFromReader(reader, type);

                                long entryId = EkFunctions.ReadDbLong(reader["Entry_Id"]);
                                long currencyId = EkFunctions.ReadDbLong(reader["CurrencyId"]);

                                // The first row for an entry creates its inner dictionary; later
                                // rows add further currencies to it.
                                if (!temp.ContainsKey(entryId))
                                {
                                    Dictionary<long, RecurrenceData> entryRecurrences = new Dictionary<long, RecurrenceData>();
                                    entryRecurrences.Add(currencyId, recurrence);
                                    temp.Add(entryId, entryRecurrences);
                                }
                                else
                                    temp[entryId].Add(currencyId, recurrence);

                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return temp;
        }


        #region Private Members

        /// <summary>
        /// Brings the stored attributes of one entry version in line with the list: each attribute
        /// is stamped with the version, inserted when its id is 0 or updated otherwise, and every
        /// row of that version not in the resulting id list is then deleted. An empty list
        /// therefore removes all attribute rows for the version.
        /// </summary>
        private List<EntryAttributeData> UpdateEntryAttributes(List<EntryAttributeData> attributes, long entryId, long versionId, IDbTransaction transaction)
        {
            List<long> entryAttributeIdList = new List<long>();
            for (int attributeCounter = 0; attributeCounter < attributes.Count; attributeCounter++)
            {
                long entryAttributeId = attributes[attributeCounter].Id;
                // Every attribute is stamped with the target version before any write, so add and
                // update both aim at that version.
                attributes[attributeCounter].VersionId = versionId;

                //a missing string value is passed to the stored procedure as an empty string
                if (attributes[attributeCounter].DataType == EkEnumeration.ProductTypeAttributeDataType.String
                    && attributes[attributeCounter].CurrentValue == null)

                    attributes[attributeCounter].CurrentValue = "";

                // Id 0 marks a new value, as after ResetAtrributes or when
                // GetEntryAttributeFromReader found no stored row; its new id is written back into
                // the list.
                if (entryAttributeId == 0)
                    attributes[attributeCounter].Id = this.AddEntryAttribute(entryId, attributes[attributeCounter], transaction);
                else
                    this.UpdateEntryAttribute(attributes[attributeCounter], transaction);

                // The kept-id list collects ids after writing, so newly inserted rows are included
                // and are not removed by the cleanup.
                entryAttributeIdList.Add(attributes[attributeCounter].Id);
            }
            // Runs last, using the ids just written; running it first would delete the rows about
            // to be updated.
            this.RemoveEntryAttributes(entryId, versionId, entryAttributeIdList, transaction);

            return attributes;
        }



        private List<EntryAttributeData> ResetAtrributes(List<EntryAttributeData> attributes)
        {
            for (int attributeCounter = 0; attributeCounter < attributes.Count; attributeCounter++)
            {
                // Zeroing each id makes the next UpdateEntryAttributes pass insert every attribute
                // as a new row.
                attributes[attributeCounter].Id = 0;
            }

            return (attributes);
        }




        private EntryData GetNewEntryType(EkEnumeration.CatalogEntryType type)
        {
            // Chooses the concrete object by entry type: Subscription, Kit and Bundle get their
            // own classes, while Product, ProductVariant and any other value become ProductData.
            switch (type)
            {
                case EkEnumeration.CatalogEntryType.Subscription:
                    return new SubscriptionProductData();

                case EkEnumeration.CatalogEntryType.Kit:
                    return new KitData();

                case EkEnumeration.CatalogEntryType.Bundle:
                    return new BundleData();

                case EkEnumeration.CatalogEntryType.ProductVariant:
                case EkEnumeration.CatalogEntryType.Product:
                default:
                    return new ProductData();
            }
        }

        private EntryData GetEntryFromReader(DbDataReader reader)
        {
            // Single-entry readers map only the base columns here and add the content columns
            // themselves.
            return GetEntryFromReader(reader, false);
        }

        private EntryData GetEntryFromReader(DbDataReader reader, bool isList)
        {
            // The type column, read as a whole number, picks the subclass before any field is
            // filled.
            EntryData entry = GetNewEntryType((EkEnumeration.CatalogEntryType)EkFunctions.ReadDbWholeNumber(reader["type"]));

            entry = GetEntryBaseFromReader(entry, reader);

            // List readers also take the content columns from the same row, since they get no
            // separate content step.
            if (isList)
            {
                entry = GetEntryContentFromReader(entry, reader);
            }

            return entry;
        }

        private EntryData GetEntryContentFromReader(EntryData entry, DbDataReader reader)
        {
            // Each optional column is checked first, because different procedures and views return
            // different column sets for the same mapping.
            if (ColumnExists(reader, "last_edit_comment"))
            {
                entry.Comment = EkFunctions.ReadDbString(reader["last_edit_comment"]);
            }

            if (ColumnExists(reader, "last_edit_date"))
            {
                entry.DateModified = EkFunctions.ReadDbDate(reader["last_edit_date"]);
            }

            // For Tickets (Not Exists for other types)
            if (ColumnExists(reader, "end_date"))
            {
                // A null end date becomes DateTime.MaxValue, the same marker InsertEntry treats as
                // no end date.
                if (Convert.IsDBNull(reader["end_date"]))
                {
                    entry.EndDate = DateTime.MaxValue;
                }
                else
                {
                    entry.EndDate = EkFunctions.ReadDbDate(reader["end_date"]);

                    // For Tickets (Not Exists for other types)
                    if (ColumnExists(reader, "end_date_action"))
                    {
                        // The end date action is only read when an end date is present, defaulting
                        // to 0 when unreadable.
                        entry.EndDateAction = EkFunctions.ReadIntegerValue(reader["end_date_action"], 0);
                    }
                }
            }

            // folder_id, content_html, image, published, content_language, content_teaser and
            // content_title are read without a column check, so every result set using this
            // mapping must include them.
            entry.FolderId = EkFunctions.ReadDbLong(reader["folder_id"], 0);

            if (ColumnExists(reader, "go_live"))
            {
                entry.GoLive = EkFunctions.ReadDbDate(reader["go_live"]);
            }

            entry.Html = EkFunctions.ReadDbString(reader["content_html"]);
            entry.Image = EkFunctions.ReadDbString(reader["image"]);
            // The thumbnail is derived from the image path rather than read from a column.
            entry.ImageThumbnail = EkFunctions.GetThumbnailForContent(entry.Image);
            // The published flag is read with true as its second argument.
            entry.IsPublished = EkFunctions.ReadDbBool(reader["published"], true);
            entry.LanguageId = EkFunctions.ReadDbWholeNumber(reader["content_language"]);
            if (ColumnExists(reader, "last_edit_fname"))
            {
                entry.LastEditorFirstName = EkFunctions.ReadDbString(reader["last_edit_fname"]);
            }

            if (ColumnExists(reader, "user_id"))
            {
                entry.LastEditorId = EkFunctions.ReadDbLong(reader["user_id"]);
            }

            if (ColumnExists(reader, "last_edit_lname"))
            {
                entry.LastEditorLastName = EkFunctions.ReadDbString(reader["last_edit_lname"]);
            }

            if (ColumnExists(reader, "xml_config_id"))
            {
                entry.ProductType.Id = EkFunctions.ReadDbLong(reader["xml_config_id"], 0);
                entry.ProductType = GetProductTypeFromReader(reader);
            }

            if (ColumnExists(reader, "content_status"))
            {
                entry.ContentStatus = EkFunctions.ReadDbString(reader["content_status"]);
            }

            entry.Summary = EkFunctions.ReadDbString(reader["content_teaser"]);
            if (ColumnExists(reader, "template_id"))
            {
                entry.TemplateId = EkFunctions.ReadDbLong(reader["template_id"], 0);
            }

            entry.Title = EkFunctions.ReadDbString(reader["content_title"]);

            if (ColumnExists(reader, "searchable"))
            {
                entry.IsSearchable = EkFunctions.ReadDbBool(reader["searchable"]);
            }

            // The quicklink is computed again here, now that LanguageId has been read from this
            // row.
            if (ColumnExists(reader, "filename"))
            {
                entry.Quicklink = GetQuicklink(EkFunctions.ReadDbString(reader["filename"]), entry.Id, entry.LanguageId, (long)EkEnumeration.CMSObjectTypes.CatalogEntry, m_objRI.HostUrl, EkFunctions.ReadDbBool(reader["private"]));
            }

            return entry;
        }

        private EntryData GetEntryBaseFromReader(EntryData entry, DbDataReader reader)
        {
            // discontinued, buyable, type, entry_id, media and sku_number are read without a
            // column check, so every result set using this mapping must include them.
            entry.IsArchived = EkFunctions.ReadDbBool(reader["discontinued"], true);
            entry.IsBuyable = EkFunctions.ReadDbBool(reader["buyable"], true);
            // The entry type is parsed from the type column's text; Enum.Parse accepts either a
            // member name or its numeric value.
            entry.EntryType = (EkEnumeration.CatalogEntryType)Enum.Parse(typeof(EkEnumeration.CatalogEntryType), EkFunctions.ReadDbString(reader["type"]));
            entry.Id = EkFunctions.ReadDbLong(reader["entry_id"], 0);

            if (ColumnExists(reader,"mark_delete"))
            {
                entry.IsMarkedForDeletion = EkFunctions.ReadDbBool(reader["mark_delete"], true);
            }
            // The media XML text is turned into media data for this entry id by GetMediaData.
            entry.Media = this.GetMediaData(EkFunctions.ReadDbString(reader["media"]), entry.Id);

            if (ColumnExists(reader, "purchased"))
            {
                entry.NumberSold = EkFunctions.ReadDbLong(reader["purchased"], 0);
            }
            if (ColumnExists(reader, "quantity_multiple"))
            {
                entry.QuantityMultiple = EkFunctions.ReadDbWholeNumber(reader["quantity_multiple"]);
            }
            entry.Sku = EkFunctions.ReadDbString(reader["sku_number"]);

            if (ColumnExists(reader, "entry_status"))
            {
                entry.Status = EkFunctions.ReadDbString(reader["entry_status"]);
            }
            if (ColumnExists(reader, "entry_status_language"))
            {
                entry.StatusLanguage = EkFunctions.ReadDbWholeNumber(reader["entry_status_language"]);
            }

            // A new analytics object is always created, so rows without rating or view columns
            // leave zeroed counts rather than null.
            entry.AnalyticsInfo = new AnalyticsData();
            if (ColumnExists(reader, "content_rating_average"))
            {
                entry.AnalyticsInfo.ContentRatingAverage = EkFunctions.ReadDecimalValue(reader["content_rating_average"], 0);
            }

            if (ColumnExists(reader, "content_rating_count"))
            {
                entry.AnalyticsInfo.ContentRatingCount = EkFunctions.ReadDbWholeNumber(reader["content_rating_count"]);
            }

            if (ColumnExists(reader, "content_view_count"))
            {
                entry.AnalyticsInfo.ContentViewCount = EkFunctions.ReadDbWholeNumber(reader["content_view_count"]);
            }
            if (ColumnExists(reader, "tax_class"))
            {
                entry.TaxClassId = EkFunctions.ReadDbLong(reader["tax_class"]);
            }
            if (ColumnExists(reader, "url"))
            {
                entry.Url = EkFunctions.ReadDbString(reader["url"]);
            }
            if (ColumnExists(reader, "inventory_disabled"))
            {
                // The inventory flag is cast directly, so a null value in that column throws an
                // InvalidCastException.
                entry.DisableInventoryManagement = (bool)reader["inventory_disabled"];
            }
            if (ColumnExists(reader, "size_measure"))
            {
                // The decimal columns length, width and height are cast directly and converted to
                // float, so they must be non-null whenever size_measure is present.
                entry.Dimensions = new Dimensions((LinearUnit)EkFunctions.ReadDbWholeNumber(reader["size_measure"]), decimal.ToSingle((decimal)reader["length"]), decimal.ToSingle((decimal)reader["width"]), decimal.ToSingle((decimal)reader["height"]));
            }
            if (ColumnExists(reader, "audit_id"))
            {
                entry.VersionId = EkFunctions.ReadDbLong(reader["audit_id"]);
            }
            if (ColumnExists(reader, "weight_measure"))
            {
                // Weight follows the same rule: a direct decimal cast that needs a non-null weight
                // column.
                entry.Weight = new Weight((WeightUnit)EkFunctions.ReadDbWholeNumber(reader["weight_measure"]), decimal.ToSingle((decimal)reader["weight"]));
            }

            // The quicklink uses the private column too; at this point LanguageId may not yet be
            // filled, and GetEntryContentFromReader computes it again when it runs.
            if (ColumnExists(reader, "filename"))
            {
                entry.Quicklink = GetQuicklink(EkFunctions.ReadDbString(reader["filename"]), entry.Id, entry.LanguageId, (long)EkEnumeration.CMSObjectTypes.CatalogEntry, m_objRI.HostUrl, EkFunctions.ReadDbBool(reader["private"]));
            }
            return entry;
        }

        private ContentMetaData GetEntryMetaFromReader(DbDataReader reader)
        {
            ContentMetaData meta = new ContentMetaData();

            // Each flag is read with a fallback argument, and Required is always set to false
            // here, not read from the row.
            meta.CaseSensitive = EkFunctions.ReadDbBool(reader["meta_case_sensitive"], true);
            meta.DefaultValue = EkFunctions.ReadDbString(reader["meta_default"]);
            meta.IsEditable = EkFunctions.ReadDbBool(reader["meta_editable"], 0, true);
            meta.IsDisplayable = EkFunctions.ReadDbBool(reader["meta_display"], 0, true);
            meta.RemoveDuplicate = EkFunctions.ReadDbBool(reader["meta_remove_dups"], 0, true);
            meta.Required = false;
            meta.IsSearchAllowed = EkFunctions.ReadDbBool(reader["meta_allow_search"], 0, true);
            meta.Separator = EkFunctions.ReadDbString(reader["meta_separator"]);
            meta.TagType = EkFunctions.ReadIntegerValue(reader["meta_tag_type"], 0);
            meta.Text = EkFunctions.ReadDbString(reader["meta_value"]);
            meta.Title = EkFunctions.ReadDbString(reader["meta_name_title"]);
            meta.Id = EkFunctions.ReadDbLong(reader["cm_type_id"], 0);
            meta.Name = EkFunctions.ReadDbString(reader["meta_name"]);
            meta.Language = EkFunctions.ReadDbWholeNumber(reader["meta_language"]);
            meta.SelectableText = EkFunctions.ReadDbString(reader["meta_selectabletext"]);
            meta.IsSelectableOnly = EkFunctions.ReadDbBool(reader["selectable_only"], 0, true);
            meta.AllowMultiple = EkFunctions.ReadDbBool(reader["allow_multi"], 0, true);
            return meta;
        }

        private EntryAttributeData GetEntryAttributeFromReader(DbDataReader reader)
        {
            EntryAttributeData attribute = new EntryAttributeData();
            // Status and data type are parsed from their text columns; a value that is not a
            // member name or number makes Enum.Parse throw.
            attribute.ActiveStatus = (EkEnumeration.ProductTypeAttributeStatus)Enum.Parse(typeof(EkEnumeration.ProductTypeAttributeStatus), EkFunctions.ReadDbString(reader["active_status"]));
            attribute.AttributeTypeId = EkFunctions.ReadDbLong(reader["type_attribute_id"]);
            attribute.DataType = (EkEnumeration.ProductTypeAttributeDataType)Enum.Parse(typeof(EkEnumeration.ProductTypeAttributeDataType), EkFunctions.ReadDbString(reader["data_type"]));
            // The current value is read from the column matching the data type; any type other
            // than Boolean, DateTime and NumberDouble reads string_value.
            switch (attribute.DataType)
            {
                case EkEnumeration.ProductTypeAttributeDataType.Boolean:
                    attribute.CurrentValue = EkFunctions.ReadDbBool(reader["boolean_value"]);
                    break;
                case EkEnumeration.ProductTypeAttributeDataType.DateTime:
                    attribute.CurrentValue = EkFunctions.ReadDbDate(reader["date_value"]);
                    break;
                case EkEnumeration.ProductTypeAttributeDataType.NumberDouble:
                    attribute.CurrentValue = EkFunctions.ReadDbDecimal(reader["double_value"], 0.00M);
                    break;
                default:
                    attribute.CurrentValue = EkFunctions.ReadDbString(reader["string_value"]);
                    break;
            }

            attribute.DefaultValue = EkFunctions.ReadDbString(reader["default_value"]);
            // A null attribute_id means the entry has no stored value for this attribute, so the
            // default value text is used instead.
            if (Convert.IsDBNull(reader["attribute_id"]))
            {
                attribute.CurrentValue = attribute.DefaultValue;
            }
            attribute.DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["display_order"]);
            // Id becomes 0 when attribute_id is null, which later makes UpdateEntryAttributes
            // insert this attribute rather than update it.
            attribute.Id = EkFunctions.ReadDbLong(reader["attribute_id"], 0);
            attribute.Name = EkFunctions.ReadDbString(reader["name"]);
            // The version the value belongs to comes from entry_audit_id, defaulting to 0.
            attribute.VersionId = EkFunctions.ReadDbLong(reader["entry_audit_id"], 0);

            return attribute;
        }

        private ProductData GetBundledProductFromReader(DbDataReader reader)
        {
            // Bundled items are read as plain ProductData with only id, image, summary, title and
            // quicklink filled.
            ProductData product = new ProductData();

            product.Id = EkFunctions.ReadDbLong(reader["content_id"], 0);
            product.Image = EkFunctions.ReadDbString(reader["image"]);
            product.ImageThumbnail = EkFunctions.GetThumbnailForContent(product.Image);
            product.Summary = EkFunctions.ReadDbString(reader["content_teaser"]);
            product.Title = EkFunctions.ReadDbString(reader["content_title"]);
            // The schema table is filtered to the filename column to test whether the row carries
            // one; the quicklink then uses the request's content language and treats the item as
            // not private.
            reader.GetSchemaTable().DefaultView.RowFilter = "ColumnName='filename'";
            if (reader.GetSchemaTable().DefaultView.Count > 0)
            {
                product.Quicklink = GetQuicklink(EkFunctions.ReadDbString(reader["filename"]), product.Id, RequestInformation.ContentLanguage, (long)EkEnumeration.CMSObjectTypes.CatalogEntry, m_objRI.HostUrl, false);
            }

            return product;
        }

        private ProductVariantData GetVariantFromReader(DbDataReader reader)
        {
            // Variants map the same basic fields as bundled products.
            ProductVariantData childProduct = new ProductVariantData();

            childProduct.Id = EkFunctions.ReadDbLong(reader["content_id"], 0);
            childProduct.Image = EkFunctions.ReadDbString(reader["image"]);
            childProduct.ImageThumbnail = EkFunctions.GetThumbnailForContent(childProduct.Image);
            childProduct.Summary = EkFunctions.ReadDbString(reader["content_teaser"]);
            childProduct.Title = EkFunctions.ReadDbString(reader["content_title"]);

            //variant product data is only retrived some times.
            if (ColumnExists(reader, "listprice") && ColumnExists(reader, "SalePrice"))
            {
                // Price and currency are only filled when both price columns are present, since
                // not every variant query returns them.
                childProduct.Pricing = GetSinglePriceFromReader(reader);
                childProduct.CurrencyId = (long)EkFunctions.ReadDbWholeNumber(reader["CurrencyId"]);
            }
            reader.GetSchemaTable().DefaultView.RowFilter = "ColumnName='filename'";
            if (reader.GetSchemaTable().DefaultView.Count > 0)
            {
                childProduct.Quicklink = GetQuicklink(EkFunctions.ReadDbString(reader["filename"]), childProduct.Id, RequestInformation.ContentLanguage, (long)EkEnumeration.CMSObjectTypes.CatalogEntry, m_objRI.HostUrl, false);
            }

            return childProduct;
        }

        private OptionGroupData GetOptionGroupFromReader(DbDataReader reader)
        {
            // Every option group built here is typed as an option group, whatever the row holds.
            OptionGroupData groupData = new OptionGroupData()
            {
                Id = EkFunctions.ReadDbLong(reader["group_id"], 0),
                Name = EkFunctions.ReadDbString(reader["group_name"]),
                Description = EkFunctions.ReadDbString(reader["description"]),
                EntryId = EkFunctions.ReadDbLong(reader["entry_id"], 0),
                GroupType = EkEnumeration.EntryGroupType.OptionGroup,
                DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["grp_disp_order"])
            };

            return groupData;
        }

        private OptionGroupItemData GetOptionFromReader(DbDataReader reader)
        {
            OptionGroupItemData optionData = new OptionGroupItemData();

            optionData.Id = EkFunctions.ReadDbLong(reader["item_id"], 0);
            optionData.GroupId = EkFunctions.ReadDbLong(reader["group_id"], 0);
            optionData.Name = EkFunctions.ReadDbString(reader["item_name"]);
            optionData.ExtraText = EkFunctions.ReadDbString(reader["extra_text"]);
            // An empty price modification type leaves the option's default type; otherwise the
            // text is parsed into the enum.
            if (!String.IsNullOrEmpty(EkFunctions.ReadDbString(reader["price_mod_type"])))
            {
                optionData.PriceModificationType = (EkEnumeration.PriceModificationType)Enum.Parse(typeof(EkEnumeration.PriceModificationType), EkFunctions.ReadDbString(reader["price_mod_type"]));
            }

            // A null price modification reads as 0.
            optionData.PriceModification = EkFunctions.ReadDbDecimal(reader["price_mod_val"], 0);

            optionData.DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["itm_disp_order"]);

            return optionData;
        }


        private Dictionary<EntryGroupProperty, string> GetEntryGroupColumnMap()
        {
            // Maps entry group properties to their database column names for criteria handling.
            Dictionary<EntryGroupProperty, string> map = new Dictionary<EntryGroupProperty, string>()
            {
                {EntryGroupProperty.Id,            "group_id"},
                {EntryGroupProperty.Name,          "group_name"},
                {EntryGroupProperty.Description,   "description"},
                {EntryGroupProperty.EntryId,       "entry_id"},
                {EntryGroupProperty.GroupTypeId,   "type_id"}
            };

            return map;
        }

        private Dictionary<EntryGroupItemProperty, string> GetEntryGroupitemColumnMap()
        {
            // Maps group item properties to their column names.
            Dictionary<EntryGroupItemProperty, string> map = new Dictionary<EntryGroupItemProperty, string>()
            {
                {EntryGroupItemProperty.Id,       "item_id"},
                {EntryGroupItemProperty.GroupId,  "group_id"},
                {EntryGroupItemProperty.EntryId,  "entry_id"}
            };

            return map;
        }

        private Dictionary<EntryAttributeCriteriaProperty, string> GetEntryAttributeColumnMap()
        {
            // Maps attribute criteria properties to the column names of the attribute list.
            Dictionary<EntryAttributeCriteriaProperty, string> map = new Dictionary<EntryAttributeCriteriaProperty, string>()
            {
        {EntryAttributeCriteriaProperty.EntryId,           "Entry_Id"},
        {EntryAttributeCriteriaProperty.LanguageId,        "content_language"},
        {EntryAttributeCriteriaProperty.CategoryId,        "folder_id"},
        {EntryAttributeCriteriaProperty.ProductTypeId,     "product_type_id"},
        {EntryAttributeCriteriaProperty.Title,             "content_title"},
        {EntryAttributeCriteriaProperty.Searchable,        "searchable"},
        {EntryAttributeCriteriaProperty.EntryType,         "Type"},
        {EntryAttributeCriteriaProperty.EntryLastEditFirstName,  "Last_Edit_fName"},
        {EntryAttributeCriteriaProperty.EntryLastEditLastName,   "Last_Edit_lName"},
        {EntryAttributeCriteriaProperty.CurrencyId,        "CurrencyId"},
        {EntryAttributeCriteriaProperty.ListPrice,         "ListPrice"},
        {EntryAttributeCriteriaProperty.SalePrice,         "SalePrice"},
        {EntryAttributeCriteriaProperty.SkuNumber,         "sku_number"},
        {EntryAttributeCriteriaProperty.TaxClass,          "tax_class"},
        {EntryAttributeCriteriaProperty.Discontinued,      "discontinued"},
        {EntryAttributeCriteriaProperty.Buyable,           "buyable"},
        {EntryAttributeCriteriaProperty.Published,         "published"},
        {EntryAttributeCriteriaProperty.LastEditDate,      "last_edit_date"},
        {EntryAttributeCriteriaProperty.EndDate,           "end_date"},
        {EntryAttributeCriteriaProperty.GoLive,            "go_live"},
        {EntryAttributeCriteriaProperty.AttributeTypeId,   "type_attribute_id"},
        {EntryAttributeCriteriaProperty.AttributeName,     "name"},
        {EntryAttributeCriteriaProperty.AttributeDisplayOrder, "display_order"},
        {EntryAttributeCriteriaProperty.AttributeDataType, "data_type"},
        {EntryAttributeCriteriaProperty.AttributeValue,    "value"}
            };

            return map;
        }

        private string GetEntryListSqlString(string tableName, bool includeCount)
        {
            // The inner query numbers rows with ROW_NUMBER over the given ORDER BY and takes the
            // TOP end-row rows; the outer query keeps the page. Example: start 11 and end 20 takes
            // the top 20 and keeps rows 11 to 20.
            string sql = @"select * FROM
                        (
                            SELECT TOP {1} ROW_NUMBER() OVER ({2})
	                            AS 
	                            Row
	                            ,*
                            from " 
                           + tableName + @"
                           {3}
                        ) as EntryWithRowNumbers
                        Where (Row >= {0} and Row <= {1})
                        ";
            // The count query reuses the same table and WHERE text, so its total matches the
            // filter of the page query.
            if (includeCount)
                sql = sql + "Select count(*) from " +  tableName + " {3}";

            return sql;
        }


        private string GetEntryListView(Criteria<EntryProperty> criteria)
        {
            // Any filter or sort on attribute data type, value or display order switches the query
            // to the alternative list view; everything else uses the standard entry list view.
            if (null != criteria.FindFieldFilter(EntryProperty.AttributeDataType) ||
                null != criteria.FindFieldFilter(EntryProperty.AttributeValue) ||
                null != criteria.FindFieldFilter(EntryProperty.AttributeDisplayOrder) ||
                criteria.OrderByField == EntryProperty.AttributeDataType ||
                criteria.OrderByField == EntryProperty.AttributeValue ||
                criteria.OrderByField == EntryProperty.AttributeDisplayOrder)
            {
                return View_EntryListRating;
            }
            else
            {
                return View_EntryList;
            }
        }


        /// <summary>
        /// If a list of column names is given, the method returns true.  Otherwise it returns false;
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        private bool FromControl(Criteria<EntryProperty> criteria)
        {
            // A non-empty column list sends list queries down the stored-procedure path in GetList
            // instead of the generated SQL.
            return (criteria.Columns.Count > 0);
        }

        #endregion
    }
}
