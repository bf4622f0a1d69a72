/*
 * Manages commerce catalog entries: it adds, saves, checks in and out, publishes, moves, copies,
 * deletes and reads them, and keeps their variants, kit option groups and bundled items in step.
 * AddAndSave and Save do the writes in a fixed order. They build a keyed Collection for the
 * content layer, check that the entry's runtime type matches the class of its product type, write
 * the catalog and pricing rows in one database transaction, and then sync the child records for
 * the entry type. The composite commands chain these steps: AddAndPublish runs AddAndCheckIn,
 * which runs AddAndSave, then CheckIn, then Publish; SaveAndPublish does the same with Save. Every
 * helper service is created lazily from RequestInformation and cached, so RequestInformation must
 * be set before any of them is used. Strategy hooks from the object factory run around add,
 * update, delete, check-in and publish, and each before-hook calls the strategy's
 * CheckCancelAction.
 */
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Commerce.Catalog.Behaviors;
using Jallavik.Cms.Commerce.Exceptions;
using Jallavik.Cms.Commerce.Subscriptions;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.User;
using Microsoft.VisualBasic;
using Jallavik.Cms.DataIO;
namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Manages catalog entries.
    /// </summary>
    public class CatalogEntry : CommerceBaseObject, ICatalogEntry, ICmsObject, ICatalogEntryManager
    {
        #region DataMembers

        /// <summary>
        /// Backing field for CatalogDataAccessLayer, created on first access; being protected, a
        /// subclass can set it directly.
        /// </summary>
        protected Jallavik.Cms.Commerce.Data.CatalogDal CatalogDalInstance;
        /// <summary>
        /// Cached Pricing service, created on first use of PricingService; the setter can replace
        /// it.
        /// </summary>
        private Pricing _pricingService;
        /// <summary>
        /// Cached content service, created on first use of Content.
        /// </summary>
        private EkContent _content;
        /// <summary>
        /// Cached user service, created on first use of User; CheckUserPermission and AddList read
        /// users through it.
        /// </summary>
        private EkUser _user;

        /// <summary>
        /// End-date action codes compared against entry.EndDateAction in GetItemToShow: Remove
        /// blanks the entry, Archive archives it and clears buyable, None leaves it alone.
        /// </summary>
        private const int EndDateActionRemove = 1;
        private const int EndDateActionArchive = 2;
        private const int EndDateActionNone = 3;
        #endregion

        #region Ctor

        /// <summary>
        /// Initializes a new instance of the CatalogEntry class.
        /// </summary>
        public CatalogEntry()
        {
        }
        /// <summary>
        /// Initializes a new instance of the CatalogEntry class.
        /// </summary>
        /// <param name="requestInformation">The request information.</param>
        public CatalogEntry(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// CMSObject
        /// </summary>
        public override EkRequestInformation RequestInformation
        {
            get { return base.RequestInformation; }
            // The setter only forwards to the base. The cached services keep the
            // RequestInformation they were built with, because changing it here does not reset
            // them.
            set
            {
                base.RequestInformation = value;
            }
        }
        #endregion

        #region Properties

        /// <summary>
        /// The Pricing service
        /// </summary>
        protected Pricing PricingService
        {
            // Throws if RequestInformation is unset; otherwise it builds the Pricing service once
            // and returns that same instance on every later call.
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }
                if (this._pricingService == null)
                {
                    this._pricingService = new Pricing(RequestInformation);
                }
                return this._pricingService;
            }
            set
            {
                this._pricingService = value;
            }
        }

        /// <summary>
        /// Content service
        /// </summary>
        protected EkContent Content
        {
            // Same lazy pattern as PricingService: it throws without RequestInformation, then
            // creates and caches one EkContent.
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }
                if (this._content == null)
                {
                    this._content = new EkContent(this.RequestInformation);
                }
                return this._content;
            }
            set
            {
                this._content = value;
            }
        }

        protected EkUser User
        {
            // Same lazy pattern: one EkUser per instance, built from the RequestInformation
            // present on first access.
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }
                if (this._user == null)
                {
                    this._user = new EkUser(this.RequestInformation);
                }
                return this._user;
            }
            set
            {
                this._user = value;
            }
        }

        /// <summary>
        /// CatalogData access layer
        /// </summary>
        protected Data.CatalogDal CatalogDataAccessLayer
        {
            // Same lazy pattern for the catalog data access layer that nearly every read and write
            // in this class goes through.
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }
                if (this.CatalogDalInstance == null)
                    this.CatalogDalInstance = new Jallavik.Cms.Commerce.Data.CatalogDal(this.RequestInformation);

                return this.CatalogDalInstance;
            }
            set
            {
                this.CatalogDalInstance = value;
            }
        }

        #endregion

        #region Properties - Strategy

        protected List<Jallavik.Cms.Extensibility.Commerce.CatalogEntryStrategy> StrategyList
        {
            // Asks ObjectFactory for the strategy list under the key "CatalogEntry" on every
            // access; each On... event method enumerates the result.
            get { return ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.Commerce.CatalogEntryStrategy>("CatalogEntry"); }
        }

        #endregion

        #region Methods - Eight Commands

        /// <summary>
        /// Adds, checks in and publishes the entry.
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData AddAndPublish(EntryData entry)
        {
            // Adds, checks in and publishes with no URL alias.
            return AddAndPublish(entry, null);
        }

        /// <summary>
        /// Order matters: AddAndCheckIn creates the entry and writes its new id into entry.Id, and
        /// Publish then reads that id and FolderId from the same object; the caller's object is
        /// returned.
        /// </summary>
        public EntryData AddAndPublish(EntryData entry, UrlAliasInfo aliasInfo)
        {
            this.AddAndCheckIn(entry, aliasInfo);
            Publish(entry, null);
            return entry;
        }
        /// <summary>
        /// Adds and checks in the entry.
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData AddAndCheckIn(EntryData entry)
        {
            // Adds and checks in with no URL alias.
            return AddAndCheckIn(entry, null);
        }

        /// <summary>
        /// AddAndSave's return value is ignored and the argument is returned, so the caller gets
        /// its own object with Id set. CheckIn gets a null transaction and so opens and commits one
        /// of its own.
        /// </summary>
        public EntryData AddAndCheckIn(EntryData entry, UrlAliasInfo aliasInfo)
        {
            this.AddAndSave(entry, aliasInfo);
            CheckIn(entry.Id, null); 
            return entry;
        }

        #region CheckIn(long entryId)

        /// <summary>
        /// Checks the entry in.
        /// </summary>
        /// <param name="entryId">The id of the entry to check in.</param>
        public void CheckIn(long entryId, IDbTransaction transaction)
        {
            // When the caller passes a transaction, the caller owns it: this method neither
            // commits nor rolls it back.
            bool externalTransaction = transaction != null;
            Jallavik.Cms.DataIO.CmsTransactionManager cmsTransactionManager = null;

            if (!externalTransaction)
            {
                // With no caller transaction, a transaction manager is started and its Transaction
                // is used for the whole check-in.
                cmsTransactionManager = Jallavik.Cms.DataIO.CmsTransactionManager.BeginTransaction(this.RequestInformation);
                transaction = cmsTransactionManager.Transaction;
            }

            try
            {
                // The check-in work itself is delegated to CheckInEntryBehavior, on whichever
                // transaction was chosen above.
                CheckInEntryBehavior instance = new CheckInEntryBehavior(this.RequestInformation);
                instance.CheckIn(entryId, transaction);

                if (!externalTransaction)
                {
                    // Commits only a transaction this method began.
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (!externalTransaction)
                {
                    // Rolls back only its own transaction. A caller's transaction is left for the
                    // caller to roll back after the rethrow.
                    transaction.Rollback();
                }

                EkException.LogException(ex);
                // A bare throw keeps the original stack trace after the exception is logged.
                throw;
            }
            finally
            {
                // The manager is disposed on both the success path and the failure path; it is
                // null when the caller supplied the transaction.
                if (cmsTransactionManager != null)
                    cmsTransactionManager.Dispose();
            }
            
            // Strategies are notified only after the try block succeeds. With a caller
            // transaction, this runs before the caller has committed.
            this.OnAfterCheckIn(entryId);
        }

        #endregion

        #region AddAndSave

        /// <summary>
        /// Adds the entry and saves its catalog data within a transaction.
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData AddAndSave(EntryData entry)
        {
            // Adds and saves with no URL alias.
            return AddAndSave(entry, null);
        }

        /// <summary>
        /// Creates the content item and, for a new entry, its catalog and pricing rows plus the
        /// child records for its type. The hooks run in this order: permission check, OnBeforeAdd,
        /// writes, OnAfterAdd.
        /// </summary>
        public EntryData AddAndSave(EntryData entry, UrlAliasInfo aliasInfo)
        {
            // Throws for user id 0, and for membership users who are not commerce admins, before
            // anything is written.
            CheckUserPermission(RequestInformation.UserId);

            bool editValue = false;
            Collection collection = new Collection();
            DbTransaction trans = null;

            // Strategies see the entry before it has an id (for new entries Id is still 0 or
            // less).
            this.OnBeforeAdd(entry);

            // A positive Id sends the existing id to the content layer and marks the call as an
            // edit. An edit skips subscription validation, the catalog and pricing transaction,
            // and the child-record sync below.
            if (entry.Id > 0)
            {
                collection.Add(entry.Id, "ContentID");
                editValue = true;
            }
            // A zero template id is replaced with the template of the entry's folder, and the
            // value is written back onto the entry.
            if (entry.TemplateId == 0)
            {
                TemplateData templateData = null;
                templateData = this.Content.GetTemplateByFolderID(entry.FolderId);
                entry.TemplateId = templateData.Id;
            }

            // The keys are the field names AddNewContentv2_0 reads from the Collection; each value
            // is added under its key.
            collection.Add(entry.TemplateId, "MultiTemplateID");
            collection.Add(entry.FolderId, "FolderID");
            collection.Add(entry.Title, "ContentTitle");
            collection.Add(entry.Html, "ContentHtml");
            collection.Add(entry.Summary, "ContentTeaser");
            collection.Add(entry.Image, "Image");
            collection.Add((object)EkEnumeration.CMSContentType.CatalogEntry, "ContentType");
            // Search text is the summary and body with HTML removed, joined by one space, then
            // passed by ref to CreateSearchText.
            string searchText = EkFunctions.RemoveHTML(entry.Summary) + " " + EkFunctions.RemoveHTML(entry.Html);
            collection.Add(EkFunctions.CreateSearchText(ref searchText), "SearchText");
            collection.Add(entry.Comment, "Comment");
            collection.Add("", "XmlInherited");
            collection.Add(entry.ProductType.Id, "MultiXmlID");

            // The entry class comes from the stored product type, not from entry.EntryType. For
            // example, a product type whose class is Kit with a plain ProductData passed in fails
            // at the type check below.
            EkEnumeration.CatalogEntryType productType = (new Jallavik.Cms.Commerce.ProductType(this.RequestInformation)).GetItem(entry.ProductType.Id).EntryClass;
            switch (productType)
            {
                case EkEnumeration.CatalogEntryType.Subscription:
                    if(!(entry is SubscriptionProductData))
                        throw new Exception("Invalid product type");
                    // Subscription details are validated only for new entries; edits skip this
                    // check.
                    if (!editValue && !SubscriptionTypeProviderManager.Provider.ValidateSubscriptionInfo(entry.Id, entry.LanguageId, ((SubscriptionProductData)entry).SubscriptionInfo, null))
                    {
                        throw new SubscriptionValidationException("SubscriptionInformation is not valid");
                    }
                    break;
                case EkEnumeration.CatalogEntryType.Kit:
                    if (!(entry is KitData))
                        throw new Exception("Invalid product type");
                    break;
                case EkEnumeration.CatalogEntryType.Bundle:
                    if (!(entry is BundleData))
                        throw new Exception("Invalid product type");
                    break;
                // Every class other than Subscription, Kit and Bundle requires at least a
                // ProductData.
                default:
                    if (!(entry is ProductData))
                        throw new Exception("Invalid product type");
                    break;

            }

            collection.Add(entry.EndDateAction, "EndDateAction");
            collection.Add(entry.IsSearchable, "IsSearchable");
            collection.Add(true, "AddToQlink");
            collection.Add(entry.GoLive, "GoLive");
            collection.Add(entry.EndDate, "EndDate");
            // Metadata is packed into a nested Collection. It is built before the content add, so
            // for a new entry it carries the pre-add Id.
            collection.Add(ExtractMetaData(entry), "ContentMetadata");

            // The alias keys are present only when alias information is given; otherwise the
            // content layer gets no alias fields.
            if (aliasInfo != null)
            {
                collection.Add(aliasInfo.CurrentAliasName, "NewUrlAliasName");
                collection.Add(aliasInfo.CurrentAliasExtension, "NewUrlAliasExt");
                collection.Add(aliasInfo.PreviousAliasName, "OldUrlAliasName");
                collection.Add(aliasInfo.PreviousAliasExtension, "OldUrlAliasExt");
                collection.Add(aliasInfo.AliasId, "UrlAliasId");
            }
            
            // The content item is created outside any transaction here, and its returned id is
            // written onto the caller's entry object.
            entry.Id = this.Content.AddNewContentv2_0(collection);



            // Attribute version ids are reset to 0 before the catalog rows are written.
            entry.Attributes = CleanAttributes(entry.Attributes);
            // The entry type is normalised from the variant count: a Product with variants becomes
            // Variant, and a Variant with none becomes Product. The ProductData cast in the else
            // branch runs only when the type is Variant, because && short-circuits.
            if (entry.EntryType == EkEnumeration.CatalogEntryType.Product)
            {
                if (((ProductData)entry).Variants.Count > 0)
                {
                    entry.EntryType = EkEnumeration.CatalogEntryType.Variant;
                }
            }
            else
            {
                if (entry.EntryType == EkEnumeration.CatalogEntryType.Variant && ((ProductData)entry).Variants.Count == 0)
                {
                    entry.EntryType = EkEnumeration.CatalogEntryType.Product;
                }
            }

            // For Variant entries, all tiers are stripped from the pricing before it is saved.
            if (entry.EntryType == EkEnumeration.CatalogEntryType.Variant)
            {

                // remove tier list, unnecessary
                entry.Pricing = RemoveTiers(entry.Pricing);

            }

            // Only new entries get catalog and pricing rows and the child-record sync; an edit
            // goes straight to OnAfterAdd.
            if (!editValue)
            {
                // The connection is created from the provider named in the connection string
                // settings, and the using block disposes it on every path.
                using (DbConnection conn = DbProviderFactories.GetFactory(RequestInformation.ConnectionStringSettings.ProviderName).CreateConnection())
                {

                    try
                    {
                        conn.ConnectionString = RequestInformation.ConnectionString;
                        conn.Open();
                        // AddEntry and SaveEntryPricing share this transaction, so the catalog row
                        // and its prices commit or roll back together.
                        trans = conn.BeginTransaction();

                        // entry is reassigned to the object AddEntry returns, and the rest of the
                        // method works on that object.
                        entry = this.CatalogDataAccessLayer.AddEntry(entry, RequestInformation.UserId, trans);
                        this.PricingService.SaveEntryPricing(entry.Pricing, entry.Id, trans);

                        trans.Commit();
                    }
                    catch (Exception ex)
                    {
                        // trans is still null if Open or BeginTransaction failed, so there is
                        // nothing to roll back.
                        if (trans != null)
                        {
                            trans.Rollback();
                        }

                        //Cleanup the data oject since this entry was not saved.
                        try
                        {
                            // The content item from the content add was not part of this
                            // transaction, so it is deleted by hand. Any error from the delete is
                            // swallowed so the original exception is the one rethrown.
                            this.Content.DeleteContent(entry.Id);
                        }
                        catch
                        {
                            //Ignore error
                        }

                        EkException.LogException(ex);
                        throw;
                    }

                }

                // The child records are written after the commit and outside it. An exception here
                // propagates while the entry and its pricing stay stored.
                switch (entry.EntryType)
                {
                    case EkEnumeration.CatalogEntryType.Product:
                        break;
                    case EkEnumeration.CatalogEntryType.Subscription:
                        SubscriptionProductData sub = (SubscriptionProductData)entry;
                        // Subscription details go through the configured provider with no
                        // transaction.
                        SubscriptionTypeProviderManager.Provider.SaveSubscriptionInfo(entry.Id, entry.LanguageId, sub.SubscriptionInfo, null);
                        break;
                    case EkEnumeration.CatalogEntryType.Variant:
                        ProductData product = (ProductData)entry;                        
                        // Links the variants to the entry's variant group and drops links to
                        // variants that are no longer listed.
                        UpdateVariants(product.Id, product.Variants);
                        entry = product;
                            break;                     
                    case EkEnumeration.CatalogEntryType.Kit:
                        KitData kit = (KitData)entry;
                        // Option group and option ids are zeroed first, so UpdateOptionGroups and
                        // AddEditOptions insert every group and option as new rows for this entry.
                        kit.OptionGroups = CleanOptionGroups(kit.OptionGroups);
                        UpdateOptionGroups(kit.Id, kit.LanguageId, kit.OptionGroups);
                        entry = kit;
                            break;
                    case EkEnumeration.CatalogEntryType.Bundle:
                        BundleData bundle = (BundleData)entry;
                        // Records the bundled entries in order under the entry's bundle group and
                        // removes stale ones.
                        UpdateBundledItems(bundle.Id, bundle.LanguageId, bundle.BundledItems);
                        entry = bundle;
                        break;
                }

            }

            // OnAfterAdd receives the entry as it stands after any reassignment, which on the
            // new-entry path is the object AddEntry returned.
            OnAfterAdd(entry);

            return entry;
        }

        #endregion

        #region AddList

        /// <summary>
        /// Bulk insert: each entry gets a quicklink and its last editor's names, then its entry
        /// row, metadata and attributes are inserted through the data access layer, and finally the
        /// same type-specific sync as AddAndSave runs. There is no transaction, and there are no
        /// strategy hooks.
        /// </summary>
        public void AddList(List<EntryData> entryList)
        {
            // Per-call caches. userHT holds each editor's names under "<id>first" and "<id>last",
            // and quicklinkHT holds each template's file name under the template id, so each
            // distinct id is fetched once.
            Hashtable userHT = new Hashtable();
            Hashtable quicklinkHT = new Hashtable();
            for (int i = 0; i < entryList.Count; i++)
            {
                // This starting list is replaced by the one InsertEntry returns.
                List<long> idList = new List<long>();
                EntryData entry = entryList[i];
                if (!quicklinkHT.ContainsKey(entry.TemplateId.ToString()))
                {
                    quicklinkHT.Add(entry.TemplateId.ToString(), this.Content.GetTemplateInfoByID(entry.TemplateId).FileName);
                }
                // The id is appended with "&" if the template file name already has a query
                // string, otherwise with "?". For example, "item.aspx" and id 42 give
                // "item.aspx?id=42", while "item.aspx?c=1" gives "item.aspx?c=1&id=42".
                if(quicklinkHT[entry.TemplateId.ToString()].ToString().IndexOf("?") > -1)
                {
                    entry.Quicklink = quicklinkHT[entry.TemplateId.ToString()].ToString() + "&id=" + entry.Id.ToString();
                }
                else
                {
                    entry.Quicklink = quicklinkHT[entry.TemplateId.ToString()].ToString() + "?id=" + entry.Id.ToString();
                }
                
                // The "first" key alone marks an editor as cached, because both keys are added
                // together.
                if (!userHT.ContainsKey(entry.LastEditorId.ToString() + "first"))
                {
                    UserData user = this.User.GetUserDataById(entry.LastEditorId, false, false);
                    userHT.Add(entry.LastEditorId.ToString() + "first", user.FirstName);
                    userHT.Add(entry.LastEditorId.ToString() + "last", user.LastName);
                }
                entry.LastEditorFirstName = userHT[entry.LastEditorId.ToString() + "first"].ToString();
                entry.LastEditorLastName = userHT[entry.LastEditorId.ToString() + "last"].ToString();
                // InsertEntry's list carries the new entry id at index 0. Indexes 1 and 2 are
                // passed to each metadata insert, and indexes 3 and 4 to each attribute insert.
                idList = this.CatalogDataAccessLayer.InsertEntry(entry);
                entry.Id = idList[0];

                // Each metadata item is inserted with the new id and the entry's language.
                foreach (ContentMetaData meta in entry.Metadata)
                {
                    this.CatalogDataAccessLayer.InsertMetadata(entry.Id, entry.LanguageId, meta, idList[1], idList[2]);
                }

                foreach (EntryAttributeData attr in entry.Attributes)
                {
                    this.CatalogDataAccessLayer.InsertAttribute(entry.Id, attr, idList[3], idList[4]);
                }

                // Reassigning entry inside the switch changes only the loop variable, not
                // entryList.
                switch (entry.EntryType)
                {
                    case EkEnumeration.CatalogEntryType.Product:
                        break;
                    case EkEnumeration.CatalogEntryType.Subscription:
                        SubscriptionProductData sub = (SubscriptionProductData)entry;
                        SubscriptionTypeProviderManager.Provider.SaveSubscriptionInfo(entry.Id, entry.LanguageId, sub.SubscriptionInfo, null);
                        break;
                    case EkEnumeration.CatalogEntryType.Variant:
                        ProductData product = (ProductData)entry;                        
                        UpdateVariants(product.Id, product.Variants);
                        entry = product;
                        break;
                    case EkEnumeration.CatalogEntryType.Kit:
                        KitData kit = (KitData)entry;
                        kit.OptionGroups = CleanOptionGroups(kit.OptionGroups);
                        UpdateOptionGroups(kit.Id, kit.LanguageId, kit.OptionGroups);
                        entry = kit;
                        break;
                    case EkEnumeration.CatalogEntryType.Bundle:
                        BundleData bundle = (BundleData)entry;
                        UpdateBundledItems(bundle.Id, bundle.LanguageId, bundle.BundledItems);
                        entry = bundle;
                        break;
                }
            }
        }

        #endregion

        /// <summary>
        /// Same as AddAndPublish
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData Add(EntryData entry)
        {
            // Same as AddAndPublish with no alias.
            return AddAndPublish(entry);
        }

        /// <summary>
        /// Same as SaveAndPublish
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData UpdateAndPublish(EntryData entry)
        {
            // Same as SaveAndPublish with no alias.
            return SaveAndPublish(entry, null);
        }
        /// <summary>
        /// Saves, checks in and publishes the entry.
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData SaveAndPublish(EntryData entry, UrlAliasInfo aliasInfo)
        {
            // Save, then CheckIn in its own transaction, then Publish; any exception stops the
            // chain at that step.
            SaveAndCheckIn(entry, aliasInfo);
            Publish(entry, null);
            return entry;
        }

        public void Publish(EntryData entry, DbTransaction transaction)
        {
            // An old folder id of -1 and an empty first link are passed when publishing a whole
            // entry object.
            Publish(entry.Id, entry.FolderId, -1, "", transaction);

        }

        public void Publish(long id, long folderId, long oldFolderId, string firstLink, DbTransaction transaction)
        {
            // SubmitEntryBehavior does the publishing on the given transaction, which may be null.
            // OnAfterPublish fires only if Submit returns normally.
            SubmitEntryBehavior instance = new SubmitEntryBehavior(this.RequestInformation);
            instance.Submit(id, folderId, oldFolderId, firstLink, transaction);

            this.OnAfterPublish(id);
        }
        #region IndexEntry

        /// <summary>
        /// Indexes the entry in the current language, or de-indexes it if the entry is archived.
        /// </summary>
        /// <param name="entryId">The entry id of the entry to update.</param>
        /// <param name="transaction">The transaction to use for this operation.</param>
        public void IndexEntry(long entryId, IDbTransaction transaction)
        {
            // The folder id comes from the content layer. The entry is then indexed, or de-indexed
            // if archived, in the request's current content language, not the entry's own
            // language.
            long folder_id = 0;
            folder_id = this.Content.GetFolderIDForContent(entryId);
            if (false == this.CatalogDataAccessLayer.IsEntryArchived(entryId, transaction))
            {
                this.CatalogDataAccessLayer.IndexEntry(entryId, this.RequestInformation.ContentLanguage, folder_id, transaction);
            }
            else
            {
                this.CatalogDataAccessLayer.DeIndexEntry(entryId, this.RequestInformation.ContentLanguage, folder_id, transaction);
            }
        }
        #endregion
        public EntryStatusData GetEntryStatus(long entryId, IDbTransaction transaction)
        {
            // Reads the entry's status record; the language in it decides whether catalog-level
            // check-out, undo and sync steps run.
            return this.CatalogDataAccessLayer.GetEntryStatus(entryId, transaction);
        }

        #region Update And CheckIn

        /// <summary>
        /// Same as SaveAndCheckIn
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData UpdateAndCheckIn(EntryData entry)
        {
            // Same as SaveAndCheckIn with no alias.
            return SaveAndCheckIn(entry, null);
        }

        public EntryData SaveAndCheckIn(EntryData entry, UrlAliasInfo aliasInfo)
        {
            // Save writes the changes, then CheckIn starts and commits its own transaction; the
            // same object is returned.
            Save(entry, aliasInfo);

            CheckIn(entry.Id, null);
            return entry;
        }

        #endregion
        /// <summary>
        /// Take ownership for entry the admin CheckIn process.
        /// </summary>
        public void TakeOwnershipForAdminCheckIn(long entryId, long userId, IDbTransaction transaction)
        {
            // Delegates to TakeOwnershipEntryBehavior on the given transaction.
            TakeOwnershipEntryBehavior instance = new TakeOwnershipEntryBehavior(this.RequestInformation);
            instance.TakeOwnershipForAdmin(entryId, userId, transaction);
        }

        /// <summary>
        /// Checks the entry out.
        /// </summary>
        /// <param name="entryId">The id of the entry to check out.</param>
        public void CheckOut(long entryId)
        {
            // Content state comes from the content layer and status from the catalog layer, both
            // read before anything changes.
            ContentStateData entryState = this.Content.GetContentState(entryId);
            EntryStatusData entryStatus = this.CatalogDataAccessLayer.GetEntryStatus(entryId, null);
            // Check-out is allowed when the state is not "O", or when it is "O" and held by the
            // current user. In effect the condition reduces to status != "O" || holder == current
            // user; any other case throws the locked message.
            if ((entryState.Status != "O") || ((entryState.CurrentUserId == this.RequestInformation.UserId) && (entryState.Status == "O")))
            {
                this.Content.CheckContentOutv2_0(entryId);
                // The catalog row and prices are checked out only when the status language is the
                // current content language or 0. Otherwise only the content item is checked out.
                if (entryStatus.StatusLanguage == this.RequestInformation.ContentLanguage || entryStatus.StatusLanguage == 0)
                {
                    this.CatalogDataAccessLayer.CheckOutEntry(entryId, this.RequestInformation.UserId, null);
                    this.PricingService.CheckoutEntryPrices(entryId, null);
                }                
            }
            else
            {
                // Nothing has been changed when this is thrown.
                throw new Exception(MessageRef.GetMessage("com: content locked"));
            }
            
        }

        #region CheckOut(long entryId, bool searchable)

        /// <summary>
        /// Checks the entry out and applies IsSearchable flag.
        /// </summary>
        /// <param name="entryId">The id of the entry to check out.</param>
        /// <param name="searchable">If true, sets the IsSearchable flag to 1 when the entry is checked out; otherwise it sets the flag to 0</param>
        public void CheckOut(long entryId, bool searchable)
        {
            ContentStateData entryState = this.Content.GetContentState(entryId);
            EntryStatusData entryStatus = this.CatalogDataAccessLayer.GetEntryStatus(entryId,null);
            if ((entryState.Status != "O") || ((entryState.CurrentUserId == this.RequestInformation.UserId) && (entryState.Status == "O")))
            {
                // Same rules as CheckOut(long), but the searchable flag goes to the content layer
                // as 1 or 0.
                this.Content.CheckContentOutv2_0(entryId, Convert.ToInt32(searchable));
                if (entryStatus.StatusLanguage == this.RequestInformation.ContentLanguage || entryStatus.StatusLanguage == 0)
                {
                    this.CatalogDataAccessLayer.CheckOutEntry(entryId, this.RequestInformation.UserId, null);
                    this.PricingService.CheckoutEntryPrices(entryId, null);
                }                
            }
            else
            {
                throw new Exception(MessageRef.GetMessage("com: content locked"));
            }
        }

        #endregion

        /// <summary>
        /// Cancel the check out process on the entry.
        /// </summary> 
        /// <param name="entryId">The id of the entry to cancel the process on.</param>
        public void UndoCheckOut(long entryId)
        {
            // The content check-out is always undone. The price undo, the entry undo and the
            // status sync run only when the status language equals the current content language;
            // unlike CheckOut, a status language of 0 does not qualify.
            this.Content.UndoCheckOutv2_0(entryId);
            if (this.CatalogDataAccessLayer.GetEntryStatus(entryId,null).StatusLanguage == this.RequestInformation.ContentLanguage)
            {
                this.PricingService.UndoEntryPriceCheckOut(entryId, null);
                this.CatalogDataAccessLayer.UndoCheckOutEntry(entryId, null);
                this.CatalogDataAccessLayer.SynchStatus(entryId, this.RequestInformation.ContentLanguage, null);
            }
        }

        /// <summary>
        /// Restores an entry.
        /// </summary>
        /// <param name="entryId"></param>
        /// <param name="versionId"></param>
        public void Restore(long entryId, long versionId)
        {

            // RestoreEntryBehavior restores the given version; no strategy events fire.
            RestoreEntryBehavior instance = new RestoreEntryBehavior(this.RequestInformation);
            instance.Restore(entryId,versionId);
        }

        /// <summary>
        /// Same as SaveAndPublish
        /// </summary>
        /// <param name="entry"></param>
        /// <returns></returns>
        public EntryData Update(EntryData entry)
        {
            // Same as SaveAndPublish with no alias.
            return SaveAndPublish(entry, null);
        }

        /// <summary>
        /// Updates an existing entry: permission check, OnBeforeUpdate, content save, then a
        /// catalog and pricing save only if this language owns the status record, then the child
        /// sync and OnAfterUpdate.
        /// </summary>
        public EntryData Save(EntryData entry, UrlAliasInfo aliasInfo)
        {

            CheckUserPermission(RequestInformation.UserId);
            // Ids below 1 are rejected before strategies run or anything is saved.
            if (entry.Id < 1)
            {
                throw new Exception(MessageRef.GetMessage("lbl entry id required"));
            }

            Collection collection = new Collection();
            DbTransaction trans = null;
            bool update = false;

            // Runs before any write; each strategy's CheckCancelAction is then called with this
            // method's name.
            this.OnBeforeUpdate(entry);

            if (entry.TemplateId == 0)
            {
                TemplateData templateData = null;
                templateData = this.Content.GetTemplateByFolderID(entry.FolderId);
                entry.TemplateId = templateData.Id;
            }

            // Unlike the add path, the content id and the content language are always sent.
            collection.Add(entry.Id, "ContentID");
            collection.Add(entry.LanguageId, "ContentLanguage");
            collection.Add(entry.TemplateId, "MultiTemplateID");
            collection.Add(entry.FolderId, "FolderID");
            collection.Add(entry.Title, "ContentTitle");
            collection.Add(entry.Html, "ContentHtml");
            collection.Add(entry.Summary, "ContentTeaser");
            collection.Add(entry.Image, "Image");
            collection.Add((object)EkEnumeration.CMSContentType.CatalogEntry, "ContentType");
            string searchText = EkFunctions.RemoveHTML(entry.Summary) + " " + EkFunctions.RemoveHTML(entry.Html);
            collection.Add(EkFunctions.CreateSearchText(ref searchText), "SearchText");
            collection.Add(entry.Comment, "Comment");
            collection.Add("", "XmlInherited");
            collection.Add(entry.ProductType.Id, "MultiXmlID");
            // GoLive equal to DateTime.MinValue is sent as an empty string. EndDate equal to
            // MinValue or MaxValue is also sent empty; any other value is sent as ToString() in
            // the current culture.
            collection.Add(entry.GoLive == DateTime.MinValue ? "" : entry.GoLive.ToString(), "GoLive");
            collection.Add(((entry.EndDate == DateTime.MaxValue || entry.EndDate == DateTime.MinValue) ? "" : entry.EndDate.ToString()), "EndDate");
            collection.Add(entry.EndDateAction, "EndDateAction");
            collection.Add(entry.IsSearchable, "IsSearchable");
            collection.Add(true, "AddToQlink");
            collection.Add(ExtractMetaData(entry), "ContentMetadata");
            
            if (aliasInfo != null)
            {
                collection.Add(aliasInfo.CurrentAliasName, "NewUrlAliasName");
                collection.Add(aliasInfo.CurrentAliasExtension, "NewUrlAliasExt");
                collection.Add(aliasInfo.PreviousAliasName, "OldUrlAliasName");
                collection.Add(aliasInfo.PreviousAliasExtension, "OldUrlAliasExt");
                collection.Add(aliasInfo.AliasId, "UrlAliasId");
            }

            // update is true only when the status record's language equals the entry's language.
            // It gates subscription validation, the catalog and pricing save, and the child sync;
            // trans is still null at this point.
            EkEnumeration.CatalogEntryType productType = (new Jallavik.Cms.Commerce.ProductType(this.RequestInformation)).GetItem(entry.ProductType.Id).EntryClass;
            update = this.CatalogDataAccessLayer.GetEntryStatus(entry.Id, trans).StatusLanguage == entry.LanguageId;
            switch (productType)
            {
                case EkEnumeration.CatalogEntryType.Subscription:
                    if (!(entry is SubscriptionProductData))
                        throw new Exception("Invalid product type");
                    // Subscription details are validated only when update is true.
                    if (update && !SubscriptionTypeProviderManager.Provider.ValidateSubscriptionInfo(entry.Id, entry.LanguageId, ((SubscriptionProductData)entry).SubscriptionInfo, null))
                    {
                        throw new SubscriptionValidationException("SubscriptionInformation is not valid");
                    }
                    break;
                case EkEnumeration.CatalogEntryType.Kit:
                    if (!(entry is KitData))
                        throw new Exception("Invalid product type");
                    break;
                case EkEnumeration.CatalogEntryType.Bundle:
                    if (!(entry is BundleData))
                        throw new Exception("Invalid product type");
                    break;
                default:
                    if (!(entry is ProductData))
                        throw new Exception("Invalid product type");
                    break;
            }

            // The content item is saved whatever update is, so a content edit in another language
            // still goes through.
            this.Content.SaveContentv2_0(collection);

            // Same normalisation as AddAndSave: attribute version ids go to 0, the entry type
            // follows the variant count, and Variant pricing loses its tiers.
            entry.Attributes = CleanAttributes(entry.Attributes);
            if (entry.EntryType == EkEnumeration.CatalogEntryType.Product)
            {
                if (((ProductData)entry).Variants.Count > 0)
                {
                    entry.EntryType = EkEnumeration.CatalogEntryType.Variant;
                }
            }
            else
            {
                if (entry.EntryType == EkEnumeration.CatalogEntryType.Variant && ((ProductData)entry).Variants.Count == 0)
                {
                    entry.EntryType = EkEnumeration.CatalogEntryType.Product;
                }
            }

            if (entry.EntryType == EkEnumeration.CatalogEntryType.Variant)
            {

                // remove tier list, unnecessary
                entry.Pricing = RemoveTiers(entry.Pricing);

            }

            // Contract price rows are removed before saving. Indexes are collected from the end,
            // so removing them in list order keeps the earlier ones valid; for example, contract
            // rows at 1 and 3 give [3, 1], and removing 3 then 1 leaves rows 0, 2 and 4.
            List<int> list = new List<int>();
            for (int idx = entry.Pricing.CurrencyPricelist.Count - 1; idx >= 0; idx--)
            {
                if (entry.Pricing.CurrencyPricelist[idx].PricingType == EkEnumeration.PricingType.Contract)
                {
                    list.Add(idx);
                }
            }
            for (int i = 0; i < list.Count; i++)
            {
                entry.Pricing.CurrencyPricelist.RemoveAt(list[i]);
            }

            // Entries whose status language differs from the entry's language skip straight to
            // OnAfterUpdate.
            if (update)
            {
                // Here the transaction comes from the data access layer's manager, whose using
                // block disposes it; SaveEntry and SaveEntryPricing share it.
                using(Jallavik.Cms.DataIO.CmsTransactionManager cmsTransactionManager = this.CatalogDataAccessLayer.BeginTransaction())
                { 
                    
                    trans = cmsTransactionManager.Transaction;
                    try
                    {
                        // entry is replaced by SaveEntry's result, and the prices are saved
                        // against that object's Id.
                        entry = this.CatalogDataAccessLayer.SaveEntry(entry, trans);
                        this.PricingService.SaveEntryPricing(entry.Pricing, entry.Id, trans);

                        cmsTransactionManager.Commit();
                    }
                    catch (Exception ex)
                    {
                        // Rolls back through the manager, logs, and rethrows the original
                        // exception.
                        if (trans != null)
                        {
                            cmsTransactionManager.Rollback();
                        }

                        EkException.LogException(ex);
                        throw;
                    }
                }

                // Runs after the commit. Unlike the add path, kit option groups keep their ids, so
                // existing groups and options are updated and only those with id 0 are inserted.
                switch (entry.EntryType)
                {
                    case EkEnumeration.CatalogEntryType.Product:
                        break;
                    case EkEnumeration.CatalogEntryType.Subscription:
                        SubscriptionProductData sub = (SubscriptionProductData)entry;
                        SubscriptionTypeProviderManager.Provider.SaveSubscriptionInfo(entry.Id, entry.LanguageId, sub.SubscriptionInfo, null);
                        break;
                    case EkEnumeration.CatalogEntryType.Variant:
                        ProductData product = (ProductData)entry;                        
                        UpdateVariants(product.Id, product.Variants);
                        entry = product;
                        break; 
                    case EkEnumeration.CatalogEntryType.Kit:
                        KitData kit = (KitData)entry;
                        UpdateOptionGroups(kit.Id, kit.LanguageId, kit.OptionGroups);
                        entry = kit;
                        break;
                    case EkEnumeration.CatalogEntryType.Bundle:
                        BundleData bundle = (BundleData)entry;
                        UpdateBundledItems(bundle.Id, bundle.LanguageId, bundle.BundledItems);
                        entry = bundle;
                        break;
                }

            }

            // Strategies get the entry as returned by SaveEntry when update was true, otherwise
            // the caller's object.
            OnAfterUpdate(entry);

            return entry;
        }

        /// <summary>
        /// Move an entry from one location to another.
        /// </summary>
        /// <param name="id">Entry ID</param>
        /// <param name="folderId">Destination Folder</param>
        public void Move(long id, long folderId, IDbTransaction transaction)
        {
            // MoveEntryBehavior does the move on the given transaction; no strategy events fire.
            MoveEntryBehavior instance = new MoveEntryBehavior(this.RequestInformation);
            instance.Move(id, folderId, transaction);
        }

        /// <summary>
        /// Move an entry from one location to another.
        /// </summary>
        /// <param name="id">Entry ID</param>
        /// <param name="folderId">Destination Folder</param>
        public void Move(long id, long folderId, IDbTransaction transaction, bool communityOverride, bool setOriginalFolder)
        {
            // Passes the community-override and original-folder flags on to MoveEntryBehavior.
            MoveEntryBehavior instance = new MoveEntryBehavior(this.RequestInformation);
            instance.Move(id, folderId, transaction, communityOverride, setOriginalFolder);
        }

        /// <summary>
        /// Copy an entry from one location to another.
        /// </summary>
        /// <param name="id">The id of the entry to copy.</param> 
        /// <param name="folderId">Destination Folder id</param>
        /// <param name="transaction">Null or a valid transaction object</param>
        /// <returns>The new id of the entry.</returns>
        public long Copy(long id, long folderId, bool publish, IDbTransaction transaction)
        {
            // Copies in the request's current content language; the fifth argument to the behavior
            // is fixed to false. The new id comes from the behavior.
            CopyEntryBehavior instance = new CopyEntryBehavior(this.RequestInformation);
            return instance.Copy(id, this.RequestInformation.ContentLanguage, folderId, publish, false, transaction);
        }

        #region Delete(long entryId)

        /// <summary>
        /// Deletes a catalog entry.
        /// </summary>
        /// <param name="entryId">The entry id of the entry to delete.</param>
        public void Delete(long entryId)
        {
            // Deletes with no caller transaction.
            Delete(entryId, null);
        }

        /// <summary>
        /// Delete an entry.
        /// </summary>
        /// <param name="entryId">The entry id of the entry to delete.</param>
        public void Delete(long entryId, IDbTransaction transaction)
        {
            // OnBeforeDelete runs first, then the deletion, and OnAfterDelete runs only if the
            // deletion returns normally.
            this.OnBeforeDelete(entryId);
            DeleteEntryBehavior instance = new DeleteEntryBehavior(this.RequestInformation);
            instance.Delete(entryId, transaction);
            this.OnAfterDelete(entryId);
        }

        #endregion

        /// <summary>
        /// Gets if variant is allowed to go backorder if it is out of stock.
        /// </summary>
        public bool IsInventoryManagementDisabled(long entryId)
        {
            // Reads the entry's disabled-inventory flag from the data access layer.
            return this.CatalogDataAccessLayer.IsInventoryManagementDisabled(entryId);
        }

        public bool IsEntryArchived(long entryId, IDbTransaction txn)
        {
            // Pass-through archive check, used the same way IndexEntry uses it.
            return this.CatalogDataAccessLayer.IsEntryArchived(entryId, txn);
        }
        /// <summary>
        /// The version of an entry to show to the current user type (End User, Admin, 
        /// Editor/Author)
        /// </summary>
        /// <param name="entryId">The id of the entry to show</param>
        /// <returns>The entry associated with the entry id and the user type.</returns>
        public EntryData GetItemToShow(long entryId)
        {
            // Uses the request's content language if it is positive, otherwise the default content
            // language.
            return GetItemToShow(entryId, this.RequestInformation.ContentLanguage > 0 ? this.RequestInformation.ContentLanguage : this.RequestInformation.DefaultContentLanguage);
        }

        /// <summary>
        /// The version of an entry to show to the current user type (End User, Admin, 
        /// Editor/Author)
        /// </summary>
        /// <param name="entryId">The id of the entry to show</param>/// <param name="entryLanguage">The language id of the entry to show</param>
        /// <returns>The entry associated with the entry id and the user type.</returns>
        public EntryData GetItemToShow(long entryId, long entryLanguage)
        {
            // Shows the live or preview version according to the request's preview mode alone.
            return GetItemToShow(entryId, entryLanguage, false);
        }

        /// <summary>
        /// The version of an entry to show to the current user type (End User, Admin, 
        /// Editor/Author)
        /// </summary>
        /// <param name="entryId">The id of the entry to show</param>/// <param name="entryLanguage">The language id of the entry to show</param>
        /// <param name="preview">preview the item if true, show the item itself if false</param>
        /// <returns>The entry associated with the entry id and the user type.</returns>
        public EntryData GetItemToShow(long entryId, long entryLanguage, bool preview)
        {
            // Picks the version to show, then applies the archive, go-live and end-date rules. An
            // entry that should not be shown comes back as an empty ProductData, not null, and
            // some branches also write archive, index or status changes.
            EntryData entry = null;

            // In preview, the edit version is tried first; GetItemEdit returns null when there is
            // none, and the live version is used instead.
            if (this.RequestInformation.PreviewMode || preview)
            {
                // look for edit content (preview). If none go with live
                entry = GetItemEdit(entryId, entryLanguage, false);
                if (entry == null)
                {
                    entry = GetItem(entryId, entryLanguage);
                }
            }
            else
            {
                //Get Live
                entry = GetItem(entryId, entryLanguage);
            }

            // For archived entries: if the end date is set and reached and the action is Remove,
            // the entry is blanked; otherwise it is de-indexed and returned. An archived entry
            // whose end date passed with another action is returned as is.
            if (entry.IsArchived)
            {
                if (((entry.EndDate != DateTime.MinValue) && (entry.EndDate != DateTime.MaxValue)) && (DateTime.UtcNow >= entry.EndDate))
                {
                    if (entry.EndDateAction == EndDateActionRemove)
                    {
                        entry = new ProductData();
                    }
                }
                else
                {
                    this.CatalogDataAccessLayer.DeIndexEntry(entry.Id, entry.LanguageId, entry.FolderId, null);
                }
            }
            else if (((entry.GoLive != DateTime.MinValue) && (entry.GoLive != DateTime.MaxValue)) && (entry.Status.ToLower() == "p"))
            {
                if (!preview)
                {
                    // Unpublished before go-live gives a blank entry. Unpublished after go-live,
                    // or published before it, returns the entry unchanged.
                    if (!entry.IsPublished && (DateTime.UtcNow < entry.GoLive))
                    {
                        entry = new ProductData();
                    }
                    else if (entry.IsPublished && (DateTime.UtcNow >= entry.GoLive))
                    {
                        // The go-live bookkeeping (CheckGoLive, history record, status sync) runs
                        // only when the status language is the request's content language.
                        if (this.GetEntryStatus(entryId,null).StatusLanguage == this.RequestInformation.ContentLanguage)
                        {
                            this.Content.CheckGoLive(entryId);
                            this.CatalogDataAccessLayer.UpdateHistoryRecord(entryId, this.RequestInformation.ContentLanguage, null);
                            this.CatalogDataAccessLayer.SynchStatus(entryId, this.RequestInformation.ContentLanguage, null);
                        }
                        // The entry is reloaded straight from the data access layer, so this
                        // result carries no pricing or subscription details from GetItem.
                        entry = this.CatalogDataAccessLayer.GetEntry(entryId, entryLanguage);
                    }
                }
            }
            else if (((entry.EndDate != DateTime.MinValue) && (entry.EndDate != DateTime.MaxValue)) && (DateTime.UtcNow >= entry.EndDate))
            {
                switch (entry.EndDateAction)
                {
                	case EndDateActionNone:
                        break;

                    case EndDateActionRemove:
                        if (entry.IsArchived == false)
                        {
                           // The entry is archived and de-indexed in its own language and folder,
                           // then a blank entry is returned.
                           this.CatalogDataAccessLayer.SetEntryArchive(entryId, true, null);
                           this.CatalogDataAccessLayer.DeIndexEntry(entry.Id, entry.LanguageId, entry.FolderId, null);
                        }
                        entry = new ProductData();
                        break;
                    case EndDateActionArchive:
                        // Buying is turned off first if needed, then the entry is archived. The
                        // returned object still holds the flags it was loaded with.
                        if (entry.IsBuyable)
                        {
                            this.CatalogDataAccessLayer.SetEntryBuyable(entryId, false, null);
                        }
                        this.CatalogDataAccessLayer.SetEntryArchive(entryId, true, null);
                        break;
                }
            }
            else if (!(this.RequestInformation.PreviewMode || preview) && !entry.IsPublished)
            {
                entry = new ProductData();
            }

            return entry;
        }

        #region GetItem(long entryId)

        /// <summary>
        /// Gets an entry 
        /// </summary>
        /// <param name="entryId">The id of the entry to retrieve.</param>
        /// <returns>An entry representing the live entry.</returns>
        public EntryData GetItem(long entryId)
        {
            // Same language fallback as GetItemToShow(long).
            return GetItem(entryId, this.RequestInformation.ContentLanguage > 0 ? this.RequestInformation.ContentLanguage : this.RequestInformation.DefaultContentLanguage);
        }

        #endregion

        /// <summary>
        /// Gets the live version of an entry.
        /// </summary>
        /// <param name="entryId">The id of the entry to retrieve.</param>
        /// <param name="entryLanguage">The content language to use.</param>
        /// <returns>An entry representing the live entry.</returns>
        public EntryData GetItem(long entryId, long entryLanguage)
        {
            // Pricing is attached only when the returned entry has a positive id; an entry with id
            // 0 keeps whatever pricing the data layer gave.
            EntryData resultData = this.CatalogDataAccessLayer.GetEntry(entryId, entryLanguage);
            if (resultData.Id > 0)
            {
                resultData.Pricing = this.PricingService.GetEntryPricing(entryId);
            }

            // Only Subscription entries get extra data: their subscription details from the
            // provider, keyed by the entry's own id and language.
            switch (resultData.EntryType)
            {
                case EkEnumeration.CatalogEntryType.Subscription:
                    SubscriptionProductData sub = (SubscriptionProductData)resultData;
                    sub.SubscriptionInfo = SubscriptionTypeProviderManager.Provider.GetItemSubscriptionInfo(resultData.Id, resultData.LanguageId );
                    resultData = sub;
                    break;
            }

            return resultData;
        }

        /// <summary>
        /// Gets the edit version of an entry.
        /// </summary>
        /// <param name="entryId">The id of the entry to retrieve.</param>
        /// <param name="entryLanguage">The content language to use.</param>
        /// <param name="checkOut">If true, checkout the entry.</param>
        /// <returns>An entry representing the checked out version of the entry.</returns>
        public EntryData GetItemEdit(long entryId, long entryLanguage, bool checkOut)
        {
            
            // A null result means there is no edit version; GetItemToShow relies on that to fall
            // back to the live version.
            EntryData resultData = this.CatalogDataAccessLayer.GetEntryEdit(entryId, entryLanguage);
            if (resultData == null)
            {
                return null;
            }
            if (checkOut)
            {
                // Checks out using the edit version's IsSearchable, so the flag is kept; this can
                // throw the locked message.
                this.CheckOut(entryId, resultData.IsSearchable);
            }

            // Edit-version prices are loaded, and the currency is set from the commerce settings,
            // not from the entry.
            resultData.Pricing = this.PricingService.GetEntryEditPricing(entryId);
            resultData.CurrencyId = this.RequestInformation.CommerceSettings.CurrencyId;

            switch (resultData.EntryType)
            {
                case EkEnumeration.CatalogEntryType.Subscription:
                    SubscriptionProductData sub = (SubscriptionProductData)resultData;
                    sub.SubscriptionInfo = SubscriptionTypeProviderManager.Provider.GetItemSubscriptionInfo(resultData.Id, resultData.LanguageId);
                    resultData = sub;
                    break;
            }

            return resultData;
        }

        public EntryData GetItemVersion(long entryId, long entryLanguage, long versionId)
        {
            // Loads a stored version; its pricing is looked up by version id alone, and
            // subscription details are added as in GetItem.
            EntryData resultData = this.CatalogDataAccessLayer.GetEntryVersion(entryId, entryLanguage, versionId);
            resultData.Pricing = this.PricingService.GetEntryVersionPricing(versionId);
            resultData.CurrencyId = this.RequestInformation.CommerceSettings.CurrencyId;

            switch (resultData.EntryType)
            {
                case EkEnumeration.CatalogEntryType.Subscription:
                    SubscriptionProductData sub = (SubscriptionProductData)resultData;
                    sub.SubscriptionInfo = SubscriptionTypeProviderManager.Provider.GetItemSubscriptionInfo(resultData.Id, resultData.LanguageId);
                    resultData = sub;
                    break;
            }

            return resultData;

        }

        public List<EntryVersionData> GetVersionList(long entryId, int languageId)
        {
            // Version history for one entry in one language.
            return this.CatalogDataAccessLayer.GetVersionList(entryId, languageId);
        }

        #region GetCatalogList()

        /// <summary>
        /// Gets a list of CatalogData objects
        /// </summary>
        public List<CatalogData> GetCatalogList(int pageIndex, int pageSize)
        {
            // Paged list of catalogs, straight from the data access layer.
            return this.CatalogDataAccessLayer.GetAllCatalog(pageIndex, pageSize);
        }

        #endregion

        #region GetEntryVariantList(long entryId, int entryLanguage)

        /// <summary>
        /// Returns only the variant entries of a master catalog entry.
        /// </summary>
        public List<ProductVariantData> GetEntryVariantList(long entryId, int entryLanguage)
        {
            // Lists the variants of a master entry in the given language.
            return this.CatalogDataAccessLayer.GetEntryVariantList(entryId, entryLanguage);
        }

        #endregion

        /// <summary>
        /// Gets a list of EntryData objects
        /// </summary>
        /// <param name="criteria">Criteria object defined by caller.</param>
        public List<EntryData> GetList(Criteria<EntryProperty> criteria)
        {
            // The criteria object is passed to the data access layer unchanged.
            return this.CatalogDataAccessLayer.GetEntryList(criteria);
        }

        /// <summary>
        /// Gets a list of EntryData objects within a Collection
        /// </summary>
        /// <param name="collectionId">Id of the Collection</param>
        /// <param name="criteria">Criteria object defined by caller.</param>
        public List<EntryData> GetCollectionEntryList(long collectionId, Criteria<EntryProperty> criteria)
        {
            return this.CatalogDataAccessLayer.GetCollectionEntryList(collectionId, criteria);
        }

        public List<EntryData> GetTaxonomyEntryList(long taxonomyId, int depth, Criteria<EntryProperty> criteria)
        {
            // Entries under one taxonomy to the given depth, filtered by the criteria.
            return this.CatalogDataAccessLayer.GetTaxonomyEntryList(taxonomyId, depth, criteria);
        }

        public List<EntryData> GetEntryListForImage(string imagePath, bool withSitePath)
        {
            // Entries that use the given image path; withSitePath is passed on unchanged.
            return this.CatalogDataAccessLayer.GetEntryListForImage(imagePath, withSitePath);
        }

        #region GetTaxonomyEntryList(List<long> taxonomyIdList, Criteria<EntryProperty> criteria)

        /// <summary>
        /// Gets a list of EntryData objects with a Taxonomy
        /// </summary>
        /// <param name="taxonomyIdList">Ids of the Taxonomies</param>
        /// <param name="criteria">Criteria object defined by caller.</param>
        public List<EntryData> GetTaxonomyEntryList(List<long> taxonomyIdList, Criteria<EntryProperty> criteria)
        {
            // Entries under any of the listed taxonomies, filtered by the criteria.
            return this.CatalogDataAccessLayer.GetTaxonomyEntryList(taxonomyIdList, criteria);
        }

        #endregion

        #region GetAttributeEntryList(EntryAttributeCriteria criteria)

        /// <summary>
        /// Gets a list of EntryData object containing a specific Attribute
        /// </summary>
        public List<EntryData> GetAttributeEntryList(EntryAttributeCriteria criteria)
        {
            // Entries matched by attribute criteria.
            return this.CatalogDataAccessLayer.GetAttributeEntryList(criteria);
        }

        #endregion

        public void SetEntryInventorytoDisable(long entryId, bool isDisable)
        {
            // DisableInventory and EnableInventory both come here, with true and false.
            this.CatalogDataAccessLayer.SetEntryInventorytoDisable(entryId,isDisable);
        }
        /// <summary>
        /// Adds an Option Group
        /// </summary>
        /// <param name="optionGroup"></param>
        /// <returns>OptionGroupData</returns>
        public OptionGroupData AddOptionGroup(OptionGroupData optionGroup)
        {
            // The group is added, then its options are saved under optionGroup.Id as it stands
            // after AddEntryGroup; AddEntryGroup's return value is not used.
            CheckUserPermission(RequestInformation.UserId);
            this.CatalogDataAccessLayer.AddEntryGroup(optionGroup);
            this.AddEditOptions(optionGroup.Id, optionGroup.Options);
            return optionGroup;
        }

        /// <summary>
        /// Updates an Option Group
        /// </summary>
        /// <param name="optionGroup"></param>
        /// <returns>OptionGroupData</returns>
        public OptionGroupData UpdateOptionGroup(OptionGroupData optionGroup)
        {
            CheckUserPermission(RequestInformation.UserId);
            // The group is updated, then its options are synced. Options missing from the group's
            // list are removed by AddEditOptions.
            this.CatalogDataAccessLayer.UpdateEntryGroup(optionGroup);
            this.AddEditOptions(optionGroup.Id, optionGroup.Options);
            return optionGroup;
        }

        /// <summary>
        /// Deletes a group option.
        /// </summary>
        /// <param name="optionGroupId"></param>
        public void DeleteOptionGroup(long optionGroupId)
        {
            // Deletes the group by id with no permission check or strategy events.
            CatalogDataAccessLayer.DeleteEntryGroupById(optionGroupId);

        }

        /// <summary>
        /// Saves each option, then removes whatever is no longer listed. Options with id 0 are
        /// added and the others updated; GroupId 0 is replaced by groupId and null ExtraText by "".
        /// The ids collected afterwards bound what the removal calls keep.
        /// </summary>
        public void AddEditOptions(long groupId, OptionGroupItemCollection options)
        {
            
            List<long> optionItemIdList = new List<long>();
            for (int i = 0; i < options.Count; i++)
            {
                if (options[i].GroupId == 0)
                {
                    options[i].GroupId = groupId;
                }
                if (options[i].ExtraText == null)
                {
                    options[i].ExtraText = "";
                }
                if (options[i].Id == 0)
                {
                    // AddOption's return value is ignored, so the id read below is whatever the
                    // option object holds after the call.
                    this.AddOption(options[i]);
                }
                else
                {
                    this.UpdateOption(options[i]);
                }
                optionItemIdList.Add(options[i].Id);
            }

            // Basket kit options for ids not in the list are removed before the group items
            // themselves, then CheckRemoveKitGroup runs on the group. An empty options list passes
            // an empty id list to all three calls.
            this.CatalogDataAccessLayer.RemoveBasketKitOptions(groupId, optionItemIdList);

            this.CatalogDataAccessLayer.RemoveEntryGroupItems(groupId, optionItemIdList, true);

            this.CatalogDataAccessLayer.CheckRemoveKitGroup(groupId);
        }

        /// <summary>
        /// Adds an option to a group.
        /// </summary>
        /// <param name="optionItem"></param>
        /// <returns>OptionGroupItemData</returns>
        public OptionGroupItemData AddOption(OptionGroupItemData optionItem)
        {         
                // Each option add repeats the permission check, so one AddEditOptions call checks
                // permission once per option.
                CheckUserPermission(RequestInformation.UserId);
                return this.CatalogDataAccessLayer.AddGroupOption(optionItem);         
        }
        /// <summary>
        /// Updates an option of a group.
        /// </summary>
        /// <param name="optionItem"></param>
        /// <returns>OptionGroupItemData</returns>
        public OptionGroupItemData UpdateOption(OptionGroupItemData optionItem)
        {
                CheckUserPermission(RequestInformation.UserId);
                // Same permission check as AddOption before the update.
                return this.CatalogDataAccessLayer.UpdateGroupOption(optionItem);           
        }

        /// <summary>
        /// Deletes a group option.
        /// </summary>
        /// <param name="optionId"></param>
        public void DeleteOption(long optionId)
        {

            // Deletes one option by id with no permission check.
            CatalogDataAccessLayer.DeleteEntryGroupItemById(optionId);

        }

        public List<EntryGroupItemData> GetEntryGroupItemList(long group_id)
        {
            // Lists the items of one entry group.
            return this.CatalogDataAccessLayer.GetEntryGroupItemList(group_id);

        }

        public void DeleteSubscription(long entryId, long entrylanguage, IDbTransaction transaction)
        {
            // Removes subscription details through the provider on the given transaction.
            SubscriptionTypeProviderManager.Provider.DeleteSubscriptionInfo(entryId, entrylanguage, transaction);
        }

        public Dictionary<long, Dictionary<long, RecurrenceData>> GetEntryRecurrenceData(List<long> catalogEntryIds)
        {
            // Pass-through lookup for many entries at once.
            return this.CatalogDataAccessLayer.GetEntryRecurrenceData(catalogEntryIds);
        }
        #endregion

        #region Event Methods - Strategy

        /// <summary>
        /// Each strategy gets a fresh event-args object built from the entry id. After its
        /// OnBeforeAdd, CheckCancelAction is called with this method's name from reflection.
        /// </summary>
        protected virtual void OnBeforeAdd(EntryData entryData)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryData.Id, RequestInformation);

                strategy.OnBeforeAdd(entryData, cmsEventArgs);
                strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Notifies each strategy after the add; there is no cancel check in after-hooks.
        /// </summary>
        protected virtual void OnAfterAdd(EntryData entryData)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryData.Id, RequestInformation);

                strategy.OnAfterAdd(entryData, cmsEventArgs);
            }
        }

        /// <summary>
        /// Notifies each strategy after an update; no cancel check.
        /// </summary>
        protected virtual void OnAfterUpdate(EntryData entryData)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryData.Id, RequestInformation);

                strategy.OnAfterUpdate(entryData, cmsEventArgs);
            }
        }

        /// <summary>
        /// Like OnBeforeAdd: each strategy gets its own event args, then CheckCancelAction is
        /// called with this method's name.
        /// </summary>
        protected virtual void OnBeforeUpdate(EntryData entryData)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryData.Id, RequestInformation);

                strategy.OnBeforeUpdate(entryData, cmsEventArgs);
                strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Runs before DeleteEntryBehavior, with a CheckCancelAction call after each strategy.
        /// </summary>
        protected virtual void OnBeforeDelete(long entryId)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryId, RequestInformation);

                strategy.OnBeforeDelete(entryId, cmsEventArgs);
                strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Notifies each strategy after a delete.
        /// </summary>
        protected virtual void OnAfterDelete(long entryId)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryId, RequestInformation);

                strategy.OnAfterDelete(entryId, cmsEventArgs);
            }
        }

        /// <summary>
        /// Notifies each strategy after a check-in.
        /// </summary>
        protected virtual void OnAfterCheckIn(long entryId)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryId, RequestInformation);

                strategy.OnAfterCheckIn(entryId, cmsEventArgs);
            }
        }

        /// <summary>
        /// Notifies each strategy after a publish.
        /// </summary>
        protected virtual void OnAfterPublish(long entryId)
        {
            foreach (var strategy in StrategyList)
            {
                var cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(entryId, RequestInformation);

                strategy.OnAfterPublish(entryId, cmsEventArgs);
            }
        }

        #endregion

        #region ICatalogEntryManager Members

        /// <summary>
        /// Loads the live entry in the request's language and publishes it with no transaction; the
        /// method's start and end are logged either way.
        /// </summary>
        public void Submit(long entryId)
        {
            Log.WriteStartMethod();
            try
            {
                EntryData data = this.GetItem(entryId);

                if (data != null)
                    this.Publish(data, null);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Sets the disabled-inventory flag to true, wrapped in start and end logging.
        /// </summary>
        public void DisableInventory(long entryId)
        {
            Log.WriteStartMethod();
            try
            {
                this.SetEntryInventorytoDisable(entryId, true);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Clears the disabled-inventory flag, wrapped in start and end logging.
        /// </summary>
        public void EnableInventory(long entryId)
        {
            Log.WriteStartMethod();
            try
            {
                this.SetEntryInventorytoDisable(entryId,false);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Checks in with a transaction of its own, wrapped in logging.
        /// </summary>
        public void CheckIn(long entryId)
        {
            Log.WriteStartMethod();
            try
            {
                this.CheckIn(entryId, null);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Cancelling means undoing the check-out.
        /// </summary>
        public void Cancel(long entryId)
        {
            Log.WriteStartMethod();
            try
            {
                this.UndoCheckOut(entryId);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Assigning to the base criteria type makes the call below pick the
        /// Criteria&lt;EntryProperty&gt; overload; passing criteria directly would resolve to this
        /// same method and call itself.
        /// </summary>
        public List<EntryData> GetList(CatalogEntryCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                Criteria<EntryProperty> newCriteria = criteria;
                return this.GetList(newCriteria);
            }
            finally
            {
                Log.WriteEndMethod();

            }
        }

        /// <summary>
        /// Attribute criteria go to GetAttributeEntryList.
        /// </summary>
        public List<EntryData> GetList(EntryAttributeCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return this.GetAttributeEntryList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }


        #endregion
        /// <summary>
        /// Adds a folder filter covering a catalog folder and all its descendants. Anonymous users
        /// get a subquery filter; signed-in users get an explicit list of folder ids.
        /// </summary>
        public Criteria<EntryProperty> GetRecursiveCriteria(long catalogId, Criteria<EntryProperty> criteria)
        {
            if (RequestInformation.UserId == 0) //anoymous user
            {
                // Matches catalog folders that are not private and whose FolderIdPath starts with
                // "<id>/" or contains "/<id>/". For id 12, "12/30/" and "1/12/" match but "112/"
                // does not; the enum's GetHashCode gives its numeric value.
                criteria.AddFilter(EntryProperty.FolderId, CriteriaFilterOperator.StoredProcedure, " select folder_id from content_folder_tbl where (CHARINDEX('" + catalogId.ToString() + "/', FolderIdPath) = 1 OR CHARINDEX('/" + catalogId.ToString() + "/', FolderIdPath) > 0) and folder_type = " + Jallavik.Cms.Common.EkEnumeration.FolderType.Catalog.GetHashCode().ToString() + " and private_content = 0 ");
            }
            else
            {
                List<long> folderIdList = new List<long>();
                folderIdList.Add(catalogId);
                // For signed-in users, the child folders are fetched recursively and flattened,
                // with the catalog id first.
                FolderData[] childFolders = this.Content.GetChildFolders(catalogId, true);
                if (childFolders != null)
                {
                    folderIdList.AddRange(GetIdsFromFolder(childFolders));
                }
                // Two or more ids give an In filter; only the catalog itself gives EqualTo.
                if (folderIdList.Count > 1)
                {
                    criteria.AddFilter(EntryProperty.FolderId, CriteriaFilterOperator.In, folderIdList.ToArray());
                }
                else
                {
                    criteria.AddFilter(EntryProperty.FolderId, CriteriaFilterOperator.EqualTo, folderIdList[0]);
                }
            }
            return criteria;
        }
        /// <summary>
        /// Flattens the folder tree depth-first, each parent before its children; for example
        /// A(B(C), D) gives A, B, C, D.
        /// </summary>
        private List<long> GetIdsFromFolder(FolderData[] folders)
        {
            List<long> idList = new List<long>();
            for (int i = 0; i < folders.Length; i++)
            {
                idList.Add(folders[i].Id);
                if (folders[i].ChildFolders != null)
                {
                    idList.AddRange(GetIdsFromFolder((folders[i]).ChildFolders));
                }
            }
            return idList;
        }

        /// <summary>
        /// Each metadata item becomes a four-element string array: an empty first element, the
        /// metadata id, the entry id and the text. The arrays are keyed "1", "2" and so on in list
        /// order.
        /// </summary>
        private Collection ExtractMetaData(EntryData entry)
        {
            Collection metaDataList = new Collection();
            for (int i = 0; i < entry.Metadata.Count; i++)
            {
                string[] metaDataArray = new string[4];
                metaDataArray[0] = "";
                metaDataArray[1] = entry.Metadata[i].Id.ToString();
                metaDataArray[2] = entry.Id.ToString();
                metaDataArray[3] = entry.Metadata[i].Text;
                metaDataList.Add(metaDataArray, (i + 1).ToString());
            }

            return metaDataList;
        }

        /// <summary>
        /// Finds or creates the entry's "Bundled Items" group and saves each bundled entry at
        /// DisplayOrder index + 1. Each list slot is replaced by a minimal ProductData with just
        /// the id and language, then group items not listed are removed. Callers ignore the return
        /// value, but the list is changed in place.
        /// </summary>
        private List<EntryData> UpdateBundledItems(long entryId, int entryLanguage, List<EntryData> bundledItems)
        {

            //Update Choice items
            //Remove stale Bundled items
            List<long> idList = new List<long>();
            long groupItemId = 0;
            groupItemId = CatalogDataAccessLayer.GetBundleGroup(entryId, entryLanguage).Id;
            if (groupItemId == 0)
            {
                // The group is created only when the lookup returns id 0.
                groupItemId = CatalogDataAccessLayer.AddEntryGroup(new EntryGroupData(0, "Bundled Items", "", entryId, EkEnumeration.EntryGroupType.Bundle)).Id;
            }
            for (int idx = 0; idx < bundledItems.Count; idx++)
            {
                EntryGroupItemData item = new EntryGroupItemData(0, groupItemId, bundledItems[idx].Id);
                item.DisplayOrder = idx + 1;
                item = CatalogDataAccessLayer.UpdateBundleItem(item);


               
                
                bundledItems[idx] = new ProductData();
                bundledItems[idx].Id = item.EntryId;
                bundledItems[idx].LanguageId = entryLanguage;
                idList.Add(bundledItems[idx].Id);
            }

            // false is passed here, while AddEditOptions passes true to the same call.
            CatalogDataAccessLayer.RemoveEntryGroupItems(groupItemId, idList, false);
            return bundledItems;
        }

        /// <summary>
        /// Finds or creates the entry's "Variants" group and saves each listed variant, skipping
        /// the entry itself. Basket items and group items for variants not in the list are then
        /// removed.
        /// </summary>
        private List<ProductVariantData> UpdateVariants(long entryId, List<ProductVariantData> productVariants)
        {

            //Update Variant
            //Remove stale variants
            
            List<long> variantIdList = new List<long>();

            long groupItemId = 0;
            
            groupItemId = CatalogDataAccessLayer.GetVariantGroup(entryId).Id;
            if (groupItemId == 0)
            {
                groupItemId = CatalogDataAccessLayer.AddEntryGroup(new EntryGroupData(0, "Variants", "", entryId, EkEnumeration.EntryGroupType.Variant)).Id;
            }
            for (int idx = 0; idx < productVariants.Count; idx++)
            {
                // A variant whose id equals the master entry's id is skipped and stays unchanged
                // in the list. DisplayOrder still counts its position, so [self, 7, 9] gives 7
                // order 2 and 9 order 3.
                if (productVariants[idx].Id != entryId)
                {
                    EntryGroupItemData item = new EntryGroupItemData(0, groupItemId, productVariants[idx].Id);
                    item.DisplayOrder = idx + 1;
                    item = CatalogDataAccessLayer.UpdateVariant(item);

                    // Each saved slot is replaced by a minimal ProductVariantData holding only the
                    // returned entry id, so the caller's list loses its other variant fields.
                    productVariants[idx] = new ProductVariantData();
                    productVariants[idx].Id = item.EntryId;

                    variantIdList.Add(productVariants[idx].Id);


                }


            }


            // Basket variant items are removed before the group links, for all variants missing
            // from the list.
            CatalogDataAccessLayer.RemoveBasketVariantItems(entryId, variantIdList);
            CatalogDataAccessLayer.RemoveEntryGroupItems(groupItemId, variantIdList, false);

            return productVariants;
        }

        /// <summary>
        /// Points each option group at the entry and turns a null Description or Image into "". A
        /// group with id 0 is added and any other is updated, and each write also syncs its
        /// options. Groups and basket kit groups whose ids are not collected are then removed.
        /// </summary>
        private List<OptionGroupData> UpdateOptionGroups(long entryId, long entryLanguage, List<OptionGroupData> optionGroups)
        {
            List<long> groupItemIdList = new List<long>();

            for (int idx = 0; idx < optionGroups.Count; idx++)
            {
                long groupItemId = optionGroups[idx].Id;
                optionGroups[idx].EntryId = entryId;
                if (optionGroups[idx].Description == null)
                {
                    optionGroups[idx].Description = "";
                }
                if (optionGroups[idx].Image == null)
                {
                    optionGroups[idx].Image = "";
                }
                if (groupItemId == 0)
                {
                    AddOptionGroup(optionGroups[idx]);
                }
                else
                {
                    if (optionGroups[idx].EntryId == 0)
                    {
                        optionGroups[idx].EntryId = entryId;
                    }
                    this.UpdateOptionGroup(optionGroups[idx]);

                }
                // The id is read after AddOptionGroup, so newly added groups count as kept.
                groupItemIdList.Add(optionGroups[idx].Id);
            }
            CatalogDataAccessLayer.RemoveBasketKitGroups(entryId, groupItemIdList);
            CatalogDataAccessLayer.RemoveEntryGroups(entryId, groupItemIdList);
            return optionGroups;
        }

        /// <summary>
        /// Sets VersionId to 0 on every attribute and returns the same list.
        /// </summary>
        private List<EntryAttributeData> CleanAttributes(List<EntryAttributeData> attributeList)
        {
            for (int idx = 0; idx < attributeList.Count; idx++)
                attributeList[idx].VersionId = 0;
            return attributeList;
        }

        /// <summary>
        /// Zeroes every group id, option id and option GroupId, so the kit path inserts all groups
        /// as new and AddEditOptions assigns each option the new group's id.
        /// </summary>
        private List<OptionGroupData> CleanOptionGroups(List<OptionGroupData> optionGroupList)
        {
            for (int i = 0; i < optionGroupList.Count; i++)
            {
                optionGroupList[i].Id = 0;
                for (int j = 0; j < optionGroupList[i].Options.Count; j++)
                {
                    optionGroupList[i].Options[j].Id = 0;
                    optionGroupList[i].Options[j].GroupId = 0;
                }
            }
            return optionGroupList;
        }

        private PricingData RemoveTiers(PricingData pricing)
        {
            // Removes the tiers in place; the same object is returned.
            pricing.RemoveAllTiers();
            return pricing;
        }

        /// <summary>
        /// User id 0 always fails. Otherwise commerce admins pass without a user lookup, non-admins
        /// are loaded and fail only if they are membership users, and everyone else passes.
        /// </summary>
        protected override void CheckUserPermission(long userId = 0)
        {
            if (userId == 0)
            {
                throw new Cms.Common.CmsException(MessageRef.GetMessage("com: user does not have permission"));
            }
            else if (!IsCommerceAdmin())
            {
                UserData data = User.GetUserDataById(userId, false, false);
                if (data.IsMemberShip)
                {
                    throw new Cms.Common.CmsException(MessageRef.GetMessage("com: user does not have permission"));
                }
            }
        }

    }
}
