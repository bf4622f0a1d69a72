/*
 * Creates catalog folders by turning a FolderRequest into a string-keyed Visual Basic Collection
 * of folder settings and passing it to EkContent.AddContentFolderv2_0. The Content, User and
 * Library properties each build their helper from RequestInformation on first use and keep it. Add
 * first gathers load-balance paths and library directories from Library, then the subscription,
 * publish, domain and taxonomy values from the request, and finally creates the folder. The simple
 * Add overload builds a request from a name and parent id and goes through the same path.
 */
using System;
using Microsoft.VisualBasic;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

/// <summary>
/// Methods to inherit or update an existing catalog folder
/// </summary>
/// <example>
/// <code language="cs">
/// using System;
/// using Jallavik.Cms;
/// using Jallavik.Cms.Common;
/// using Jallavik.Cms.Commerce;
/// using Jallavik.Cms.Framework.Content;
///
/// namespace Jallavik.Cms.Examples.CSharp.Commerce.Content
/// {
///     public class MyCatalogFolderSample
///     {
///         public void CatalogFolderSampleCode()
///         {
///             #region Plumbing
///
///             CatalogFolderManager catalogFolderManager = new CatalogFolderManager();
///             FolderManager folderManager = new FolderManager();
///             #endregion
///
///             #region Add
///
///             /// Add a content folder
///             FolderRequest parentFolder = new FolderRequest();
///             parentFolder.FolderName = "sample Parent Folder";
///             parentFolder.ParentId = 0;
///             parentFolder = folderManager.Add(parentFolder);
///
///             /// add a catalog folder and set properties
///             FolderRequest catalogFolder = new FolderRequest();
///             catalogFolder.FolderName = "sample catalog folder";
///             catalogFolder.FolderDescription = "sample catalog folder description";
///             catalogFolder.ParentId = parentFolder.FolderId;
///             catalogFolder.TemplateFileName = @"ContentTemplate.aspx";
///             catalogFolder.StyleSheet = "";
///             catalogFolder.SiteMapPathInherit = false;
///             catalogFolder.SiteMapPath = "";
///             catalogFolder.MetaInherited = false;
///             catalogFolder.MetaInheritedFrom = 0;
///             catalogFolder.LoadBalanceImagePath = "";
///             catalogFolder.LoadBalanceImageCount = 0;
///             catalogFolder.LoadBalanceFilePath = "";
///             catalogFolder.LoadBalanceFileCount = 0;
///             catalogFolder.AbsImageDirectory = "";
///             catalogFolder.AbsFileDirectory = "";
///             catalogFolder.ContentSubAssignments = "";
///             catalogFolder.SubscriptionProperties = null;
///             catalogFolder.XmlInherited = false;
///             catalogFolder.XmlConfiguration = 0;
///             catalogFolder.PublishActive = ""; /// "PublishPdfActive" or "PublishHtmlActive"
///             catalogFolder.FolderCfldAssignments = "";
///             catalogFolder.IsDomainFolder = false;
///             catalogFolder.DomainStaging = "";
///             catalogFolder.DomainProduction = "";
///             catalogFolder.BreakInheritButton = false;
///             catalogFolder = catalogFolderManager.Add(catalogFolder);
///            #endregion
///        }
///     }
/// }
/// </code>
/// </example>
namespace Jallavik.Cms.Commerce
{

    /// <summary>
    /// Each instance caches its own helper objects, so RequestInformation must be set, by
    /// constructor or property, before Add or any helper property is used.
    /// </summary>
    public class CatalogFolder : CommerceBaseObject, ICatalogFolder
    {
        /// <summary>
        /// These fields stay null until the matching property getter first runs; the setters can
        /// fill them in advance.
        /// </summary>
        private Jallavik.Cms.Content.EkContent _content;
        /// <summary>
        /// Declared with new, so it hides the base class member of the same name; only the User
        /// property below reads it.
        /// </summary>
        private new Jallavik.Cms.User.EkUser _user;
        private Jallavik.Cms.Library.EkLibrary _library;

        public CatalogFolder() { }

        public CatalogFolder(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Only forwards to the base class, but the three helper getters read it through this
        /// property on every access.
        /// </summary>
        public override EkRequestInformation RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
        /// <summary>
        /// The null check runs before the cache check, so even an instance already supplied through
        /// the setter throws while RequestInformation is null.
        /// </summary>
        protected new Jallavik.Cms.Content.EkContent Content
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (this._content == null)
                {
                    this._content = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
                }

                return this._content;
            }
            // Assigning null makes the next get build a fresh EkContent from the current
            // RequestInformation.
            set
            {
                this._content = value;
            }
        }

        /// <summary>
        /// Hides the base User member with the same lazy pattern and the same
        /// InvalidOperationException when RequestInformation is null.
        /// </summary>
        new protected Jallavik.Cms.User.EkUser User
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (this._user == null)
                {
                    this._user = new Jallavik.Cms.User.EkUser(this.RequestInformation);
                }

                return this._user;
            }
            set
            {
                this._user = value;
            }
        }

        /// <summary>
        /// Add reads the load-balance paths and the image and file directories from this helper.
        /// </summary>
        protected Jallavik.Cms.Library.EkLibrary Library
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (this._library == null)
                {
                    this._library = new Jallavik.Cms.Library.EkLibrary(this.RequestInformation);
                }

                return this._library;
            }
            set
            {
                this._library = value;
            }
        }

        /// <summary>
        /// Creates a new catalog folder.
        /// </summary>
        /// <param name="catalogName">Catalog folder's name.</param>
        /// <param name="parentId">Parent's id, use 0 if it's a top-level folder.</param>
        /// <returns>New child catalog's id.</returns>
        public long Add(string catalogName, long parentId)
        {
            // Only the name and parent are set; every other setting keeps the FolderRequest
            // default and flows through Add unchanged.
            FolderRequest folderRequest = new FolderRequest();
            folderRequest.FolderName = catalogName;
            folderRequest.ParentId = parentId;
            var outFolderRequest = Add(folderRequest);
            // FolderId is assigned in Add only when AddContentFolderv2_0 returns false; otherwise
            // this returns whatever FolderId the new request already held.
            return outFolderRequest.FolderId;
        }

        /// <summary>
        /// Creates a new catalog folder.
        /// </summary>
        /// <param name="catalogRequest">FolderRequest Object</param>
        /// <returns>New child catalog's id.</returns>
        public FolderRequest Add(FolderRequest catalogRequest)
        {
            this.ValidateCatalogRequest(catalogRequest);
            // Each entry is added as value, key, before, after; a Visual Basic Collection throws
            // ArgumentException on a duplicate key, so each key may appear only once.
            Collection dataCollection = new Collection();
            dataCollection.Add(true, "IsCatalog", null, null);
            dataCollection.Add(catalogRequest.FolderName, "FolderName", null, null);
            dataCollection.Add(catalogRequest.FolderDescription, "FolderDescription", null, null);
            dataCollection.Add(catalogRequest.ParentId, "ParentID", null, null);
            dataCollection.Add(catalogRequest.TemplateFileName, "TemplateFileName", null, null);
            dataCollection.Add(catalogRequest.StyleSheet, "StyleSheet", null, null);
            dataCollection.Add(catalogRequest.SiteMapPathInherit, "SitemapPathInherit", null, null);
            dataCollection.Add(catalogRequest.SiteMapPath, "SitemapPath", null, null);
            dataCollection.Add(catalogRequest.MetaInherited, "InheritMetadata", null, null);
            dataCollection.Add(catalogRequest.MetaInheritedFrom, "InheritMetadataFrom", null, null);
            // The request's LoadBalanceImagePath and LoadBalanceImageCount values are not read;
            // the library's own paths are used instead. For example, two image rows give
            // LoadBalanceImagePath_1, LoadBalanceImagePath_2 and LoadBalanceImageCount 2.
            Collection lbasCollection = this.Library.GetAllLBPaths("images");
            var i = 0;
            var j = 0;
            string siteRoot;

            if (lbasCollection.Count > 0)
            {
                foreach (Collection row in lbasCollection)
                {
                    // The counter is incremented before use, so the key suffixes start at 1 and
                    // the final value equals the number of rows.
                    i++;
                    dataCollection.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(row["LoadBalancePath"].ToString()), "LoadBalanceImagePath_" + i, null, null);
                }
            }

            // Added even when there are no rows, so the count key is always present, with 0 in
            // that case.
            dataCollection.Add(i, "LoadBalanceImageCount", null, null);

            lbasCollection = null;
            // The same variable is reused for the file paths, numbered by the separate counter j
            // from 1 as well.
            lbasCollection = this.Library.GetAllLBPaths("files");
            if (lbasCollection.Count > 0)
            {
                foreach (Collection row in lbasCollection)
                {
                    j++;
                    dataCollection.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(row["LoadBalancePath"].ToString()), "LoadBalanceFilePath_" + j, null, null);
                }
            }

            dataCollection.Add(j, "LoadBalanceFileCount", null, null);

            // The request's AbsImageDirectory and AbsFileDirectory are not used; both values come
            // from the library settings after mapping, and reading a key the settings lack makes
            // the Collection indexer throw.
            Collection librarySettings = this.Library.GetLibrarySettingsv2_0();
            siteRoot = librarySettings["ImageDirectory"].ToString();
            dataCollection.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(siteRoot), "AbsImageDirectory", null, null);
            siteRoot = librarySettings["FileDirectory"].ToString();
            dataCollection.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(siteRoot), "AbsFileDirectory", null, null);

            Collection contentCollection = new Collection();
            Collection subscriptionCollection = new Collection();
            // ContentSubAssignments is trimmed and split on single spaces. Each token is added
            // with its first ten characters removed, for example a 14-character token keeps its
            // last 4 characters. Tokens must be at least ten characters long, because
            // Substring(10) on a shorter token throws.
            if (catalogRequest.ContentSubAssignments != null && catalogRequest.ContentSubAssignments.Trim().Length > 0)
            {
                var subAssignmentList = catalogRequest.ContentSubAssignments.Trim().Split(' ');
                if (subAssignmentList != null && subAssignmentList.Length > 0)
                {
                    for (int ctrSubAssignment = 0; ctrSubAssignment < subAssignmentList.Length; ctrSubAssignment++)
                    {
                        // A new one-entry collection is built for each token and stored under its
                        // zero-based index as a string key ("0", "1", ...).
                        subscriptionCollection = new Collection();
                        subscriptionCollection.Add(subAssignmentList[ctrSubAssignment].Substring(10), "ID", null, null);
                        contentCollection.Add(subscriptionCollection, ctrSubAssignment.ToString(), null, null);
                    }
                }
            }
            else
            {
                // With no assignments the list is null, and null is what goes under Subscriptions
                // when that key is written below.
                contentCollection = null;
            }

            subscriptionCollection = null;
            // Neither SubscriptionProperties nor Subscriptions is added unless properties are
            // supplied and BreakInheritance is set.
            if (catalogRequest.SubscriptionProperties != null && catalogRequest.SubscriptionProperties.BreakInheritance)
            {
                // With suppressNotification set, the caller's SubscriptionProperties object itself
                // is changed to NotificationType None, and the parsed subscription list is
                // discarded in favour of null.
                if (catalogRequest.suppressNotification)
                {
                    catalogRequest.SubscriptionProperties.NotificationType = Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes.None;
                    dataCollection.Add(catalogRequest.SubscriptionProperties, "SubscriptionProperties", null, null);
                    dataCollection.Add(null, "Subscriptions", null, null);
                }
                else
                {
                    dataCollection.Add(catalogRequest.SubscriptionProperties, "SubscriptionProperties", null, null);
                    dataCollection.Add(contentCollection, "Subscriptions", null, null);
                }
            }

            dataCollection.Add(catalogRequest.XmlInherited, "XmlInherited", null, null);
            dataCollection.Add(catalogRequest.XmlConfiguration, "XmlConfiguration", null, null);
            // "PublishPdfActive" and "PublishHtmlActive" each switch on one flag and off the
            // other, and null or empty switches both off. Any other non-empty value adds neither
            // key.
            if (catalogRequest.PublishActive != null && catalogRequest.PublishActive != "")
            {
                if (catalogRequest.PublishActive == "PublishPdfActive")
                {
                    dataCollection.Add(true, "PublishPdfActive", null, null);
                    dataCollection.Add(false, "PublishHtmlActive", null, null);
                }
                else if (catalogRequest.PublishActive == "PublishHtmlActive")
                {
                    dataCollection.Add(false, "PublishPdfActive", null, null);
                    dataCollection.Add(true, "PublishHtmlActive", null, null);
                }
            }
            else
            {
                dataCollection.Add(false, "PublishPdfActive", null, null);
                dataCollection.Add(false, "PublishHtmlActive", null, null);
            }

            dataCollection.Add(catalogRequest.FolderCfldAssignments, "folder_cfld_assignments", null, null);
            // Domain keys are written only when production is non-empty. Otherwise only
            // IsDomainFolder is added, carrying the request flag as given, even when that flag is
            // true.
            if (catalogRequest.IsDomainFolder && catalogRequest.DomainProduction != null && catalogRequest.DomainProduction.Length > 0)
            {
                dataCollection.Add(true, "IsDomainFolder", null, null);
                var domainStaging = catalogRequest.DomainStaging;
                var domainProduction = catalogRequest.DomainProduction;

                // Null staging is treated as empty so the trimming and fallback below need no null
                // checks.
                if (domainStaging == null)
                    domainStaging = "";

                // Only one trailing slash is removed from each value, so a value ending in two
                // slashes keeps one.
                if (domainStaging.EndsWith("/")) domainStaging = domainStaging.Substring(0, domainStaging.Length - 1);

                if (domainProduction.EndsWith("/")) domainProduction = domainProduction.Substring(0, domainProduction.Length - 1);

                // The check runs after trimming, so a staging value of null, empty or a single
                // slash takes the trimmed production value.
                if (domainStaging == "") domainStaging = domainProduction;

                dataCollection.Add(domainStaging, "DomainStaging", null, null);
                dataCollection.Add(domainProduction, "DomainProduction", null, null);
            }
            else
            {
                dataCollection.Add(catalogRequest.IsDomainFolder, "IsDomainFolder", null, null);
            }

            dataCollection.Add(catalogRequest.TaxonomyInherited, "InheritTaxonomy", null, null);
            dataCollection.Add(catalogRequest.TaxonomyInheritedFrom, "InheritTaxonomyFrom", null, null);
            dataCollection.Add(catalogRequest.CategoryRequired, "CategoryRequired", null, null);
            dataCollection.Add(catalogRequest.TaxonomyIdList, "TaxonomyList", null, null);
            dataCollection.Add(catalogRequest.FlagInherited, "InheritFlag", null, null);
            dataCollection.Add(catalogRequest.FlagInheritedFrom, "InheritFlagFrom", null, null);
            dataCollection.Add(catalogRequest.FlagDefIdList, "FlagList", null, null);
            dataCollection.Add(catalogRequest.BreakInheritButton, "break_inherit_button", null, null);
            // The collection is passed by reference, and on the false result the new folder id is
            // read back from its FolderID entry.
            if (Content.AddContentFolderv2_0(ref dataCollection) == false)
            {
                // This step must come after creation because it needs the FolderID that
                // AddContentFolderv2_0 wrote into the collection.
                if (catalogRequest.BreakInheritButton)
                {
                    Collection disableList = new Collection();
                    disableList.Add(dataCollection["FolderID"], "ItemID", null, null);
                    disableList.Add("folder", "RequestType", null, null);
                    Content.DisableItemInheritancev2_0(disableList);
                }

                // The unboxing cast needs the stored FolderID to be a boxed long; a boxed int or
                // other type throws InvalidCastException.
                catalogRequest.FolderId = (long)dataCollection["FolderID"];
            }

            // The same request object the caller passed in is returned, now carrying FolderId when
            // creation took the path above.
            return catalogRequest;
        }

        /// <summary>
        /// Validates fields of the foldeRequest object
        /// </summary>
        /// <param name="catalogRequest">The catalog folder request to validate.</param>
        public void ValidateCatalogRequest(FolderRequest catalogRequest)
        {
        }

    }
}
