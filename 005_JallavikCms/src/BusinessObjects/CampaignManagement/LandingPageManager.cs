/*
 * Coordinates creating, updating, saving, cloning, reading and deleting campaign landing pages.
 * Each landing page is backed by a CMS folder, a page built from a manifest, content metadata, an
 * optional URL alias and a separate result page. The public write methods check permissions,
 * validate the data and set defaults, then call ProcessLandingPageData. That method creates the
 * folder, unpacks or loads the page, and hands off to FinalStepToProcessLandingPageData to save or
 * publish, fill in the quicklink and screenshot, and apply the alias; only then is the record
 * upserted through the data access layer. A result page runs through the same path first, so its
 * quicklink is known when the landing page's form dependencies are built. Per-operation state
 * lives in instance fields that the write methods reset at their start or in their finally blocks,
 * and collaborators are created lazily unless injected through the internal constructor.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.CampaignManagement;
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Core;
using Jallavik.Cms.Content;
using Jallavik.Cms.Organization;
using Jallavik.Cms.Contracts.CampaignManagement;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    /// <summary>
    /// Manages LandingPage
    /// </summary>
    public class LandingPageManager : Jallavik.Cms.CmsBusinessObject, ILandingPageManager
    {
        #region Private Member Variables

        /// <summary>
        /// Instance of ILogWriter
        /// </summary>
        private ILogWriter _logger;
        /// <summary>
        /// Instance of IPermission
        /// </summary>
        private IPermission _permission;
        /// <summary>
        /// The template manager
        /// </summary>
        private ITemplateManager _templateManager;
        /// <summary>
        /// The metadata type manager
        /// </summary>
        private IMetadataTypeManager _metadataTypeManager;
        /// <summary>
        /// The landing page data access layer
        /// </summary>
        private ILandingPageDal _landingPageDal;
        /// <summary>
        /// The folder manager
        /// </summary>
        private IFolderManager _folderManager;
        /// <summary>
        /// The manifest manager
        /// </summary>
        private Jallavik.Cms.Contracts.CampaignManagement.IManifestManager _manifestManager;
        /// <summary>
        /// The page model
        /// </summary>
        private Jallavik.Cms.PageBuilder.IPageModel _pageModel;
        /// <summary>
        /// The content manager
        /// </summary>
        private IContentManager _contentManager;
        /// <summary>
        /// The alias manager
        /// </summary>
        private IAliasManager _aliasManager;
        /// <summary>
        /// Instance of IScreenShotGenerator.
        /// </summary>
        private IScreenShotGenerator _screenShotGenerator;

        #endregion Private Member Variables

        #region Private Constants

        /// <summary>
        /// Metadata type names looked up by GetMetadataDefinitionIds. Stored names match
        /// case-insensitively, and a name with no matching type leaves its id at 0.
        /// </summary>
        private const string TitleMetadataName = "Title";
        private const string DescriptionMetadataName = "Description";
        private const string KeywordsMetadataName = "Keywords";

        #endregion Private Constants

        #region Private Properties

        /// <summary>
        /// Logger property. for GetList used in this LandingPageManager Class.
        /// </summary>
        private ILogWriter Logger
        {
            // Created through the object factory on first read and cached. If the internal
            // constructor supplied one, the factory is never called. Every collaborator property
            // below follows this same lazy pattern.
            get
            {
                return _logger ?? (_logger = ObjectFactory.Get<ILogWriter>());
            }
        }

        /// <summary>
        /// Permission property. 
        /// </summary>
        /// <returns></returns>
        private IPermission Permission
        {
            // On first read this falls back to the inherited Content member. A permission object
            // injected through the internal constructor therefore takes precedence.
            get
            {
                return _permission ?? (_permission = Content);
            }
        }

        /// <summary>
        /// Gets the template manager.
        /// </summary>
        /// <value>
        /// The template manager.
        /// </value>
        private ITemplateManager TemplateManager
        {
            get
            {
                // Built from this instance's RequestInformation, so that must be set before first
                // use. The result is cached for the life of the manager.
                return _templateManager ?? (_templateManager = ObjectFactory.GetTemplateManager(RequestInformation));
            }
        }

        /// <summary>
        /// Gets the metadata type manager.
        /// </summary>
        /// <value>
        /// The metadata type manager.
        /// </value>
        private IMetadataTypeManager MetadataTypeManager
        {
            get
            {
                // Used only to resolve the ids of the Title, Description and Keywords metadata
                // types for a language.
                return _metadataTypeManager ?? (_metadataTypeManager = ObjectFactory.GetMetadataTypeManager(RequestInformation));
            }
        }

        /// <summary>
        /// The DAL using to interact with Landing Page.
        /// </summary>
        /// <returns></returns>
        private ILandingPageDal LandingPageDal
        {
            get
            {
                // Constructed directly rather than through the factory. Every read, list, upsert
                // and delete of landing page records goes through this one instance.
                return _landingPageDal ?? (_landingPageDal = new Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageDal(this.RequestInformation));
            }
        }

        /// <summary>
        /// Gets the folder manager.
        /// </summary>
        /// <value>
        /// The folder manager.
        /// </value>
        private IFolderManager FolderManager
        {
            get
            {
                // Provides folder creation, renaming and deletion. Every landing page and every
                // result page gets its own folder.
                return _folderManager ?? (_folderManager = ObjectFactory.GetFolder(RequestInformation));
            }
        }

        /// <summary>
        /// Gets the manifest manager.
        /// </summary>
        /// <value>
        /// The manifest manager.
        /// </value>
        private IManifestManager ManifestManager
        {
            get
            {
                // Unpacks manifests into pages, packs an existing page for cloning, and lists both
                // landing page and result page manifests.
                return _manifestManager ?? (_manifestManager = new ManifestManager(this.RequestInformation));
            }
        }

        /// <summary>
        /// The page model
        /// </summary>
        private IPageModel PageModel
        {
            get
            {
                // Loads, creates, checks out, saves and publishes the page structure, meaning its
                // zones and widgets.
                return _pageModel ?? (_pageModel = ObjectFactory.GetPageModel());
            }
        }

        /// <summary>
        /// Gets the content manager.
        /// </summary>
        /// <value>
        /// The content manager.
        /// </value>
        private IContentManager ContentManager
        {
            get
            {
                // Used for content lookups by page id and language, for content saves carrying
                // metadata, and for check-in after a Save or Clone.
                return _contentManager ?? (_contentManager = ObjectFactory.GetContent(RequestInformation));
            }
        }

        /// <summary>
        /// Gets the form manager.
        /// </summary>
        /// <value>
        /// The form manager.
        /// </value>
        private IFormManager FormManager
        {
            get
            {
                // Created through the factory on first read unless the internal constructor
                // injected one.
                return _formManager ?? (_formManager = ObjectFactory.GetForm(RequestInformation));
            }
        }

        /// <summary>
        /// Gets the alias manager.
        /// </summary>
        /// <value>
        /// The alias manager.
        /// </value>
        private IAliasManager AliasManager
        {
            get
            {
                // Reads, adds and updates the content alias of a landing page in
                // AddUpdateLandingPageAlias.
                return _aliasManager ?? (_aliasManager = ObjectFactory.GetAliasManager(RequestInformation));
            }
        }

        /// <summary>
        /// Gets the screen shot generator.
        /// </summary>
        /// <value>
        /// The screen shot generator.
        /// </value>
        private IScreenShotGenerator ScreenShotGenerator
        {
            get
            {
                // Constructed directly rather than through the object factory, and cached after
                // first use.
                return _screenShotGenerator ?? (_screenShotGenerator = new Jallavik.Cms.BusinessObjects.CampaignManagement.ScreenShotGenerator());
            }
        }

        /// <summary>
        /// Holds the contentId output of the manifest unpack after a manifest change.
        /// ProcessContentData reads it as the template id filter.
        /// </summary>
        private long UpdatedTemplateId { get; set; }

        /// <summary>
        /// Copied from the isManifestChanged argument at the start of each ProcessLandingPageData
        /// call. It decides whether widgets move to the new template, and whether
        /// ProcessContentData swaps the template or returns the existing quicklink.
        /// </summary>
        private bool IsManifestChanged { get; set; }

        /// <summary>
        /// True once ProcessUnPackManifest has created a page and passed its metadata to Create.
        /// FinalStepToProcessLandingPageData then skips saving the metadata a second time.
        /// </summary>
        private bool IsMetadataUpdated { get; set; }

        /// <summary>
        /// The result page created during the current Add, Save or Clone. Its Id and Quicklink feed
        /// the form dependency data and the landing page's ResultPageUrl.
        /// </summary>
        private LandingPageData ResultPageData { get; set; }

        #endregion Private Properties

        #region Constructors

        /// <summary>
        /// Hide default constructor.
        /// </summary>
        private LandingPageManager() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="LandingPageManager" /> class.
        /// </summary>
        /// <param name="requestInformation">The request information.</param>
        public LandingPageManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="LandingPageManager" /> class.
        /// </summary>
        /// <param name="requestInformation">The request information.</param>
        /// <param name="landingPageDal">data access layer for landing page.</param>
        /// <param name="folderManager">The folder manager.</param>
        /// <param name="manifestManager">The manifest manager.</param>
        /// <param name="loggerMock">The logger used by mocked LandingPageManager.</param>
        /// <param name="pageModel">The page model.</param>
        /// <param name="metadataTypeManagerMockManager">The metadata type manager.</param>
        /// <param name="contentManager">The content manager.</param>
        /// <param name="permissionMock">The permission mock.</param>
        /// <param name="templateManagerMock">The template manager mock.</param>
        /// <param name="screenShotGenerator">The screen shot generator.</param>
        internal LandingPageManager(IRequestInfoProvider requestInformation, ILandingPageDal landingPageDal, IFolderManager folderManager, IManifestManager manifestManager, ILogWriter loggerMock, IPageModel pageModel, IMetadataTypeManager metadataTypeManagerMockManager, IContentManager contentManager, IPermission permissionMock, ITemplateManager templateManagerMock, IScreenShotGenerator screenShotGenerator, IFormManager mocFormManager)
        {
            // Takes RequestInformation from the provider and stores each collaborator straight
            // into its backing field. The lazy properties then return these values without calling
            // the factory.
            this.RequestInformation = requestInformation.GetRequestInformation();
            _landingPageDal = landingPageDal;
            _folderManager = folderManager;
            _manifestManager = manifestManager;
            _logger = loggerMock;
            _pageModel = pageModel;
            _metadataTypeManager = metadataTypeManagerMockManager;
            _contentManager = contentManager;
            _permission = permissionMock;
            _templateManager = templateManagerMock;
            _screenShotGenerator = screenShotGenerator;
            _formManager = mocFormManager;
        }

        #endregion Constructors

        #region Private Variables

        /// <summary>
        /// Suffix source for FixUniqueTitle. It is generated once per operation, so the landing
        /// page folder and its result page folder share one suffix. Each write method's finally
        /// block clears it.
        /// </summary>
        private string _uniqueId = string.Empty;
        /// <summary>
        /// Alias requested for the current operation, taken from the caller's Quicklink. It is
        /// passed by reference to AddUpdateLandingPageAlias, which may prepend the prefix.
        /// </summary>
        private string _alias = string.Empty;
        /// <summary>
        /// Alias prefix read from the campaign settings. No finally block resets it, so a prefix
        /// loaded once stays if a later settings read yields a blank one.
        /// </summary>
        private string _AliasPrefix = String.Empty;
        /// <summary>
        /// Set when AddUpdateLandingPageAlias adds or changes an alias. Only then is the landing
        /// page's Quicklink replaced by that alias.
        /// </summary>
        private bool _isAliasValid = false;
        private IFormManager _formManager;

        #endregion Private Variables

        #region ILandingPage interface implementation

        /// <summary>
        /// Add the specified landing page
        /// </summary>
        /// <param name="landingPageData"></param>
        /// <returns>Returns the add LandingPage.</returns>
        public LandingPageData Add(LandingPageData landingPageData)
        {
            // Every public method logs its start and end, and logs any exception before rethrowing
            // it unchanged.
            this.Logger.WriteStartMethod();
            // Cleared first so a result page left by an earlier call on this instance is not taken
            // as one created now.
            this.ResultPageData = null;
            // The permission check and validation run before the try block, so their exceptions
            // are not logged here and the alias state is not reset.
            this.CheckPermissions();
            ValidateDataObject(landingPageData);
            // Runs after validation, so TitleMetadata is always rebuilt from Title no matter what
            // the caller sent.
            SetDefaultValues(ref landingPageData);
            try
            {
                // Captured before any processing, because FinalStepToProcessLandingPageData
                // overwrites Quicklink with the page's own quicklink.
                _alias = landingPageData.Quicklink;
                // A result page is created only when the caller gave neither a result page id nor
                // a URL. For example, a ResultLandingPageData with ResultPageId 0 and an empty
                // ResultPageUrl counts as none.
                if (landingPageData.ResultLandingPageData == null
                    || (landingPageData.ResultLandingPageData.ResultPageId == 0
                        && String.IsNullOrEmpty(landingPageData.ResultLandingPageData.ResultPageUrl)))
                {
                    // Built before the landing page so its quicklink is available when
                    // ProcessUnPackManifest assembles the form dependency data. CreateResultPage
                    // may already have attached a ResultLandingPageData carrying the result
                    // manifest id, hence the null check below.
                    ResultPageData = CreateResultPage(ref landingPageData);
                    if (landingPageData.ResultLandingPageData != null)
                    {
                        landingPageData.ResultLandingPageData.ResultPageId = ResultPageData.Id;
                    }
                    else
                    {
                        landingPageData.ResultLandingPageData = new ResultLandingPageData() { ResultPageId = ResultPageData.Id };
                    }
                }
                // Uses the Add workflow with folder id 0, so a new folder is created and the page
                // is published rather than saved.
                ProcessLandingPageData(ref landingPageData);
                // The record is written only after the page, folder and alias work has completed.
                // Any exception before this point skips the write.
                this.LandingPageDal.Upsert(landingPageData);
                return landingPageData;
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                // Clears the per-operation alias and suffix state whether the call succeeded or
                // failed.
                _isAliasValid = false;
                _alias = string.Empty;
                _uniqueId = string.Empty;
                this.Logger.WriteEndMethod();
            }
        }

        /// <summary>
        /// Update the specified landing page
        /// </summary>
        /// <param name="landingPageData"></param>
        /// <returns>Returns the update LandingPage.</returns>
        public LandingPageData UpdateBaseObject(LandingPageData landingPageData)
        {
            // Stores the record and renames the folders on a title change, but skips page
            // rebuilding, metadata, publishing and alias handling.
            return Update(landingPageData, false);
        }

        /// <summary>
        /// Update the specified landing page
        /// </summary>
        /// <param name="landingPageData"></param>
        /// <returns>Returns the update LandingPage.</returns>
        public LandingPageData Update(LandingPageData landingPageData)
        {
            // Full update: the page is rebuilt or reloaded, its metadata saved, and the page
            // published.
            return Update(landingPageData, true);
        }

        /// <summary>
        /// Shared body of both public update methods. The flag decides whether
        /// ProcessLandingPageData runs.
        /// </summary>
        private LandingPageData Update(LandingPageData landingPageData, bool triggerBusinessLogicUpdates = true)
        {
            this.Logger.WriteStartMethod();
            this.ResultPageData = null;
            this.CheckPermissions();
            ValidateDataObject(landingPageData);
            SetDefaultValues(ref landingPageData);
            try
            {
                _alias = landingPageData.Quicklink;
                // Reads the stored record in preview mode. If it is missing, nothing is written
                // and the caller's object is returned unchanged.
                var currentLandingPageData = this.GetlandingPageDataById(landingPageData.Id, true);
                if (currentLandingPageData != null)
                {
                    // A title change renames both the landing page folder and the result page
                    // folder. The comparison ignores case, so 'Sale' to 'SALE' renames nothing.
                    if (!string.Equals(landingPageData.Title, currentLandingPageData.Title, StringComparison.CurrentCultureIgnoreCase))
                    {
                        UpdateFolderName(landingPageData);
                    }

                    if (triggerBusinessLogicUpdates)
                    {
                        // Passes the stored folder id, which is non-zero for an existing page, so
                        // no new folder is made. The manifest counts as changed when the stored
                        // and incoming ManifestId differ.
                        ProcessLandingPageData(ref landingPageData, WorkflowType.Update, currentLandingPageData.FolderId, (currentLandingPageData.ManifestId != landingPageData.ManifestId));
                    }

                    // The stored result page id and manifest id always override what the caller
                    // sent.
                    if (currentLandingPageData.ResultLandingPageData != null)
                    {
                        if (landingPageData.ResultLandingPageData != null)
                        {
                            landingPageData.ResultLandingPageData.ResultPageId = currentLandingPageData.ResultLandingPageData.ResultPageId;
                            landingPageData.ResultLandingPageData.ManifestId = currentLandingPageData.ResultLandingPageData.ManifestId;
                        }
                        else
                        {
                            landingPageData.ResultLandingPageData = new ResultLandingPageData() { ResultPageId = currentLandingPageData.ResultLandingPageData.ResultPageId, ManifestId = currentLandingPageData.ResultLandingPageData.ManifestId };
                        }
                    }
                    // Runs even when the business logic above was skipped.
                    this.LandingPageDal.Upsert(landingPageData);
                }
                return landingPageData;
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                _isAliasValid = false;
                _alias = string.Empty;
                _uniqueId = string.Empty;
                this.Logger.WriteEndMethod();
            }
        }

        /// <summary>
        /// Save the provided landing page.
        /// </summary>
        /// <param name="landingPageData">the Landing Page Data</param>
        /// <returns>Returns the save landing Page Data</returns>
        public LandingPageData Save(LandingPageData landingPageData)
        {
            this.Logger.WriteStartMethod();
            this.ResultPageData = null;
            this.CheckPermissions();
            this.ValidateDataObject(landingPageData);
            SetDefaultValues(ref landingPageData);
            try
            {
                _alias = landingPageData.Quicklink;
                // A positive id means an existing landing page; otherwise the create path is
                // followed. Both paths use the Save workflow, which saves and checks in the page
                // instead of publishing it.
                if (landingPageData.Id > 0)
                {
                    // If no stored record matches the id, no page work is done, but the record is
                    // still upserted below.
                    var currentLandingPageData = this.GetlandingPageDataById(landingPageData.Id, true);
                    if (currentLandingPageData != null)
                    {
                        if (!string.Equals(landingPageData.Title, currentLandingPageData.Title, StringComparison.CurrentCultureIgnoreCase))
                        {
                            UpdateFolderName(landingPageData);
                        }

                        // Same processing as Update with the stored folder id and manifest
                        // comparison, differing only in the workflow passed.
                        ProcessLandingPageData(ref landingPageData, WorkflowType.Save, currentLandingPageData.FolderId, (currentLandingPageData.ManifestId != landingPageData.ManifestId));

                        if (currentLandingPageData.ResultLandingPageData != null)
                        {
                            if (landingPageData.ResultLandingPageData != null)
                            {
                                landingPageData.ResultLandingPageData.ResultPageId = currentLandingPageData.ResultLandingPageData.ResultPageId;
                                landingPageData.ResultLandingPageData.ManifestId = currentLandingPageData.ResultLandingPageData.ManifestId;
                            }
                            else
                            {
                                landingPageData.ResultLandingPageData = new ResultLandingPageData() { ResultPageId = currentLandingPageData.ResultLandingPageData.ResultPageId, ManifestId = currentLandingPageData.ResultLandingPageData.ManifestId };
                            }
                        }
                    }
                }
                else
                {
                    // Same rule as Add: a result page is created only when neither an id nor a URL
                    // was supplied.
                    if (landingPageData.ResultLandingPageData == null
                    || (landingPageData.ResultLandingPageData.ResultPageId == 0
                        && String.IsNullOrEmpty(landingPageData.ResultLandingPageData.ResultPageUrl)))
                    {
                        // The result page also goes through the Save workflow, so it is saved and
                        // checked in rather than published.
                        ResultPageData = CreateResultPage(ref landingPageData, WorkflowType.Save);
                        if (landingPageData.ResultLandingPageData != null)
                        {
                            landingPageData.ResultLandingPageData.ResultPageId = ResultPageData.Id;
                        }
                        else
                        {
                            landingPageData.ResultLandingPageData = new ResultLandingPageData() { ResultPageId = ResultPageData.Id };
                        }
                    }

                    // Unlike Add, the caller's FolderId is passed, so a new folder is created only
                    // when it is 0.
                    ProcessLandingPageData(ref landingPageData, WorkflowType.Save, landingPageData.FolderId);
                }
                this.LandingPageDal.Upsert(landingPageData);
                return landingPageData;
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                _isAliasValid = false;
                _alias = string.Empty;
                _uniqueId = string.Empty;
                this.Logger.WriteEndMethod();
            }
        }

        /// <summary>
        /// Clone the landing page.
        /// </summary>
        /// <param name="landingPageId"></param>
        /// <returns>Returns the clone landingPage object.</returns>
        public LandingPageData Clone(long landingPageId)
        {
            this.Logger.WriteStartMethod();
            // ResultPageData is not cleared here because CreateResultPage below always assigns it.
            this.CheckPermissions();
            try
            {
                // Loads the source in preview mode. The loaded object is modified and becomes the
                // clone, keeping the source Id until the new page is created.
                var clonedpageData = this.GetlandingPageDataById(landingPageId, true);
                if (clonedpageData != null)
                {
                    // Example: a source titled 'Spring Sale' becomes 'COPY OF - Spring Sale'.
                    // Setting FolderId to 0 forces a new folder later.
                    clonedpageData.Title = "COPY OF - " + clonedpageData.Title;
                    clonedpageData.FolderId = 0;
                    // Rebuilds TitleMetadata from the new title. The requested quicklink is then
                    // derived from that title with Utility.FormatAlias.
                    SetDefaultValues(ref clonedpageData);
                    clonedpageData.Quicklink = Utility.FormatAlias(clonedpageData.Title);
                    // Always creates a fresh result page, even if the source had one. The clone's
                    // result page id and URL then point at it.
                    ResultPageData = CreateResultPage(ref clonedpageData, WorkflowType.Save);
                    if (clonedpageData.ResultLandingPageData != null)
                    {
                        clonedpageData.ResultLandingPageData.ResultPageId = ResultPageData.Id;
                        clonedpageData.ResultLandingPageData.ResultPageUrl = ResultPageData.Quicklink;
                    }
                    else
                    {
                        clonedpageData.ResultLandingPageData = new ResultLandingPageData() { ResultPageId = ResultPageData.Id, ResultPageUrl = ResultPageData.Quicklink };
                    }
                    // The Clone workflow packs the source page (still under the source Id),
                    // rewrites its form redirection to the new result page URL, and unpacks it as
                    // a new page. Folder id 0 gives the clone its own folder.
                    ProcessLandingPageData(ref clonedpageData, WorkflowType.Clone, 0, false);
                    this.LandingPageDal.Upsert(clonedpageData);
                }
                else
                {
                    // Thrown inside the try block, so it is logged before being rethrown.
                    throw new CmsException("Landing Page Id " + landingPageId + " is not valid. ");
                }
                return clonedpageData;
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                _isAliasValid = false;
                _alias = string.Empty;
                _uniqueId = string.Empty;
                this.Logger.WriteEndMethod();
            }
        }

        /// <summary>
        /// get the landingPage item
        /// </summary>
        /// <param name="id">id is a LandingPage Id </param>
        /// <returns>Returns the LandingPage.</returns>
        public LandingPageData GetItem(long id)
        {
            this.Logger.WriteStartMethod();
            // Only preview reads require a signed-in, non-membership user; published reads need no
            // user.
            this.CheckPreviewPermissions();
            LandingPageData landingPageData = null;
            try
            {
                // Returns null when no record matches the id in the request's content language.
                landingPageData = this.GetlandingPageDataById(id, this.RequestInformation.PreviewMode);
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                this.Logger.WriteEndMethod();
            }

            return landingPageData;
        }

        /// <summary>
        /// delete the specified landingPage
        /// </summary>
        /// <param name="id">id is a LandingPage Id</param>
        /// <returns>Returns none.</returns>
        public void Delete(long id)
        {
            this.Logger.WriteStartMethod();
            this.CheckPermissions();
            try
            {
                // An unknown id returns without error.
                var landingPageData = this.GetlandingPageDataById(id, true);
                if (landingPageData != null)
                {
                    // Removes the record first, then the landing page's folder.
                    this.LandingPageDal.Delete(id);
                    FolderManager.Delete(landingPageData.FolderId);
                }
                return;
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                this.Logger.WriteEndMethod();
            }
        }

        /// <summary>
        /// The method used to get list of landing pages
        /// </summary>
        /// <param name="landingPageCriteria">landingPageCriteria is used to fetch landingpages</param>
        /// <returns>List of LandingPages</returns>
        public List<LandingPageData> GetList(LandingPageCriteria landingPageCriteria)
        {
            this.Logger.WriteStartMethod();
            this.CheckPreviewPermissions();
            try
            {
                // The criteria go straight to the data access layer together with the request's
                // preview flag.
                return this.LandingPageDal.GetList(landingPageCriteria, this.RequestInformation.PreviewMode);
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                this.Logger.WriteEndMethod();
            }
        }

        /// <summary>
        /// Used to fetch LandingPages
        /// </summary>
        /// <param name="criteria">search criteria for filtering and paging of LandingPages</param>
        /// <returns>Returns the list of LandingPages that satisfy the criteria.</returns>
        public List<LandingPageData> GetListRef(ref LandingPageCriteria criteria)
        {
            // Hands the criteria on to GetList; this method never reassigns the ref argument.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Gets the manifests.
        /// </summary>
        /// <returns>
        /// Returns the manifest list from packages folder.
        /// </returns>
        public List<ManifestData> GetManifestList()
        {
            this.Logger.WriteStartMethod();
            // Requires an editing user, unlike the read methods.
            this.CheckPermissions();
            var manifestList = new List<ManifestData>();
            try
            {
                manifestList = ManifestManager.GetList();
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                this.Logger.WriteEndMethod();
            }

            return manifestList;
        }

        /// <summary>
        /// Gets the social channels list.
        /// </summary>
        /// <returns>
        /// returns the source manifest list.
        /// </returns>
        public List<SocialChannelData> GetAllSocialChannelsList()
        {
            this.Logger.WriteStartMethod();
            try
            {
                // No permission check runs here, and no landing page is passed to the utility.
                return Utility.GetSocialChannelsData(null, null);
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                this.Logger.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the social channels list by landing page id.
        /// </summary>
        /// <param name="landingPageId">The landing page id.</param>
        /// <returns>
        /// returns the landing page socialchannels list.
        /// </returns>
        public List<SocialChannelData> GetSocialChannelsByLandingPageId(long landingPageId)
        {
            this.Logger.WriteStartMethod();
            this.CheckPreviewPermissions();
            try
            {
                // When no landing page matches the id, the utility receives null.
                return Utility.GetSocialChannelsData(GetlandingPageDataById(landingPageId, this.RequestInformation.PreviewMode), null);
            }
            catch (Exception exception)
            {
                this.Logger.WriteError(exception);
                throw;
            }
            finally
            {
                this.Logger.WriteEndMethod();
            }
        }
        /// <summary>
        /// Gets the Campaign Management Settings.
        /// </summary>
        /// <returns>
        /// returns the Campaign Management Settings.
        /// </returns>
        public CampaignManagementSettingsData GetCampaignManagementSettings()
        {
            try
            {
                // Only exceptions escaping GetCampaignManagementSettingsData reach the catch
                // below, since that method handles its own.
                return this.GetCampaignManagementSettingsData();

            }
            catch (Exception exception)
            {
                // Logged through EkException rather than the instance logger, then rethrown.
                EkException.LogException(exception);
                throw;
            }
        }

        /// <summary>
        /// Gets the Campaign Management Settings.
        /// </summary>
        /// <returns>
        /// returns the Campaign Management Settings.
        /// </returns>
        private CampaignManagementSettingsData GetCampaignManagementSettingsData()
        {
            // Starts from a new settings object, which is returned as is if the setting is
            // missing, blank or fails to parse.
            CampaignManagementSettingsData result = new CampaignManagementSettingsData();
            try
            {
                SiteSetting siteSetttingManager = new SiteSetting();
                // The campaign settings are kept as one XML value in the site settings.
                SiteSettingData settingData = siteSetttingManager.GetItem(((long)EkEnumeration.SiteSetting.CampaignManagementSettingsKey), 0);

                if ((settingData != null) && (settingData.Value != ""))
                {
                    var reader = new System.IO.StringReader(settingData.Value);
                    System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(CampaignManagementSettingsData));
                    // XmlSerializer maps the stored XML onto CampaignManagementSettingsData.
                    result = (CampaignManagementSettingsData)serializer.Deserialize(reader);
                    if (result != null && result.CampaignMediaList != null && result.CampaignMediaList.Any())
                    {
                        // Removes duplicate media entries using the element type's equality.
                        result.CampaignMediaList = result.CampaignMediaList.Distinct().ToList();
                    }
                }
            }
            catch (Exception e)
            {
                // The error is logged and swallowed, so callers such as AddUpdateLandingPageAlias
                // get default settings instead of an exception.
                this.Logger.WriteError("Retrive Campaign Management Settings data failed due to - " + e.Message);
            }
            return result;
        }

        #endregion ILandingPage interface implementation       

        #region Private Methods

        private void UpdateFolderName(LandingPageData landingPageData)
        {
            // An empty title leaves both folders untouched.
            if (!String.IsNullOrEmpty(landingPageData.Title))
            {
                // FixUniqueTitle reuses one suffix within an operation, so both folders receive
                // the same new name.
                var uniqueTitle = this.FixUniqueTitle(landingPageData.Title);
                this.UpdateFolder(landingPageData.FolderId, uniqueTitle);

                // The result page folder is found through the result page's content record in the
                // landing page's language.
                if (landingPageData.ResultLandingPageData != null && landingPageData.ResultLandingPageData.ResultPageId > 0)
                {
                    var contentData = this.GetContentDataByLandingPageId(landingPageData.ResultLandingPageData.ResultPageId, landingPageData.LanguageId);
                    if (contentData != null)
                    {
                        this.UpdateFolder(contentData.FolderId, uniqueTitle);
                    }
                }
            }
        }

        private void UpdateFolder(long folderId, string uniqueTitle)
        {
            var folderData = FolderManager.GetItem(folderId, false);
            // Renames the folder and marks its template as inherited. A missing folder or empty
            // title only logs an error; it does not throw.
            if (folderData != null && !string.IsNullOrEmpty(uniqueTitle))
            {
                folderData.Name = uniqueTitle;
                folderData.IsTemplateInherited = true;
                FolderManager.Update(folderData);
            }
            else
            {
                Logger.WriteError("LandingPage folderId = " + folderId + " doesn't exist.");
            }
        }

        /// <summary>
        /// get data the specified landingPage by id.
        /// </summary>
        /// <param name="id">agument  id is a LandingPage Id</param>
        /// <param name="preview">argument preveiw indicates whether to get archived data or not.</param>
        /// <param name="languageId">argument languageId is a facility for using specific language content. </param>
        /// <returns>Returns the LandingPageData.</returns>
        private LandingPageData GetlandingPageDataById(long id, bool preview = false, int languageId = 0)
        {
            // Builds an exact-match filter on id plus language.
            var landingPageCriteria = new LandingPageCriteria();
            landingPageCriteria.AddFilter(LandingPageProperty.Id, CriteriaFilterOperator.EqualTo, id);
            // A languageId of 0 or less falls back to the request's content language.
            landingPageCriteria.AddFilter(LandingPageProperty.LanguageId, CriteriaFilterOperator.EqualTo, languageId > 0 ? languageId : this.RequestInformation.ContentLanguage);

            // The preview flag is passed through to the data access layer unchanged.
            List<LandingPageData> landingPageData = this.LandingPageDal.GetList(landingPageCriteria, preview);
            if (landingPageData == null || !landingPageData.Any())
            {
                return null;
            }

            // If several records match, only the first is returned.
            return landingPageData.First();
        }

        /// <summary>
        /// This method used to validate the landing page.
        /// </summary>
        /// <typeparam name="T">type of the landing page</typeparam>
        /// <param name="landingPageData">agument LandingPage</param>
        protected override void ValidateDataObject<T>(CmsData<T> landingPageData)
        {
            // The null check runs before base validation so the exception names the argument.
            if (landingPageData == null)
            {
                throw new ArgumentNullException("landingPageData");
            }

            base.ValidateDataObject(landingPageData);

            // The cast through object lets the generic CmsData<T> be tested as LandingPageData.
            // Other types get only the base checks.
            var lpData = (object)landingPageData as LandingPageData;

            if (lpData != null)
            {
                // The checks below read settings through the request information, so an unset
                // RequestInformation is rejected before any of them.
                if (RequestInformation == null)
                {
                    throw new InvalidObjectException("RequestInformation property must be set before using class.");
                }
                // Title must pass ValidateTextValue and contain none of the characters in
                // Utility.BadCharsArray.
                if (!lpData.Title.ValidateTextValue())
                {
                    throw new CmsException("Title is required for Landing Page.");
                }

                if (!lpData.Title.IsValidTitle())
                {
                    throw new CmsException("Title for Landing Page should not contain " + string.Join(" ", Utility.BadCharsArray));
                }

                // Both comparisons test for Guid.Empty; any non-empty manifest id passes.
                if (lpData.ManifestId == new System.Guid() || lpData.ManifestId == default(System.Guid))
                {
                    throw new CmsException("ManifestId is required for LandingPageData");
                }

                // The two metadata fields are checked only when they hold text. TitleMetadata is
                // checked as sent, before SetDefaultValues replaces it.
                if (lpData.TitleMetadata.ValidateTextValue() && !lpData.TitleMetadata.IsValidTitle())
                {
                    throw new CmsException("Page Title(Metadata) for Landing Page should not contain " + string.Join(" ", Utility.BadCharsArray));
                }

                if (lpData.DescriptionMetadata.ValidateTextValue() && !lpData.DescriptionMetadata.IsValidTitle())
                {
                    throw new CmsException("Page Description(Metadata) for Landing Page should not contain " + string.Join(" ", Utility.BadCharsArray));
                }
            }
        }

        /// <summary>
        /// For default sets TitleMetadata property of landingPageData.
        /// </summary>
        /// <param name="landingPageData"></param>
        private void SetDefaultValues(ref LandingPageData landingPageData)
        {
            // Example: Title "Spring's Best" gives TitleMetadata 'Springs Best'. Calling Replace
            // on a null Title would throw here.
            landingPageData.TitleMetadata = landingPageData.Title.Replace("'", "");
        }

        /// <summary>
        /// Used to check edit permission on landing page.
        /// </summary>
        private void CheckPermissions()
        {
            // Anonymous requests (user id 0) and membership users are refused outright.
            if (this.RequestInformation.UserId == 0 || Convert.ToBoolean(this.RequestInformation.IsMembershipUser))
            {
                throw new CmsException(this.GetMessage("com: user does not have permission"));
            }
            // Any remaining user must also pass the 'users'/'IsLoggedIn' permission check.
            if (!this.Permission.IsAllowed(this.RequestInformation.UserId, 0, "users", "IsLoggedIn", 0))
            {
                throw new CmsException(this.GetMessage("com: user does not have permission"));
            }
        }

        /// <summary>
        /// The method used to check preview permission.
        /// </summary>
        private void CheckPreviewPermissions()
        {
            // Outside preview mode, no check is made at all.
            if (this.RequestInformation.PreviewMode)
            {
                if (this.RequestInformation.UserId == 0 || Convert.ToBoolean(this.RequestInformation.IsMembershipUser))
                {
                    throw new CmsException(this.GetMessage("com: user does not have permission"));
                }
            }
        }

        /// <summary>
        /// Private method created new CMS folder.
        /// </summary>
        /// <param name="landingPageData">The landingpage data.</param>
        /// <param name="parentId">argument parentId is optional. you can pass as parameter which is having default value for LandingPages parent folder.</param>
        /// <returns>returns the created folder id.</returns>
        private long CreateNewCmsFolder(LandingPageData landingPageData, long parentId = 2147483646)
        {
            FolderData folder = new FolderData();
            // The folder name carries the operation's unique suffix, for example 'Spring
            // Sale-be7d4', so equal titles do not collide.
            folder.Name = FixUniqueTitle(landingPageData.Title);
            folder.ParentId = parentId;
            // Display settings are inherited from the parent folder.
            folder.IsDisplaySettingsInherited = true;

            folder = FolderManager.Add(folder);

            // A failed add yields 0, which callers then store as the FolderId.
            if (folder == null)
            {
                return 0;
            }
            return folder.Id;
        }

        /// <summary>
        /// Used to avoid duplication of title when we create a new folder by using title as a name.
        /// </summary>
        /// <param name="title">String argument title is a title of landingPage</param>
        /// <returns>Returns the title with a unique suffix.</returns>
        private string FixUniqueTitle(string title)
        {
            // The GUID is generated on first use within an operation and kept until a write
            // method's finally block clears it.
            if (string.IsNullOrEmpty(_uniqueId))
            {
                _uniqueId = Guid.NewGuid().ToString();
            }

            // Appends a dash and the last five characters of the GUID string. For a GUID ending in
            // '3f2a9c1be7d4', 'Spring Sale' becomes 'Spring Sale-be7d4'. Math.Max keeps Substring
            // from going negative on a shorter string.
            return title + "-" + _uniqueId.Substring(Math.Max(0, _uniqueId.Length - 5));
        }

        /// <summary>
        /// Used to process landing page.
        /// </summary>
        /// <param name="landingPageData">The landing page data.</param>
        /// <param name="workflowType">Type of the workflow.</param>
        /// <param name="folderId">The folder identifier.</param>
        /// <param name="isManifestChanged">if set to <c>true</c> [is manifest changed].</param>
        /// <param name="isResultPage">if set to <c>true</c> [is result page].</param>
        private void ProcessLandingPageData(ref LandingPageData landingPageData, WorkflowType workflowType = WorkflowType.Add, long folderId = 0, bool isManifestChanged = false, bool isResultPage = false)
        {
            // Resets both flags so values from a page processed just before, such as a result
            // page, do not carry into this one.
            this.IsManifestChanged = isManifestChanged;
            this.IsMetadataUpdated = false;
            // Folder id 0 means a new folder under the default landing page parent, and its id is
            // stored on the landing page.
            if (folderId == 0)
            {
                folderId = this.CreateNewCmsFolder(landingPageData);
                landingPageData.FolderId = folderId;
            }

            PageData pageData = new PageData();

            // Language 0 falls back to the request's content language before the metadata ids are
            // looked up for it.
            if (landingPageData.LanguageId == 0)
            {
                landingPageData.LanguageId = this.RequestInformation.ContentLanguage;
            }

            long titleMetadataId = 0;
            long descriptionMetadataId = 0;
            long keywordsMetadataId = 0;

            // Resolves the metadata type ids once, for use both in page creation and in the later
            // content save.
            GetMetadataDefinitionIds(landingPageData.LanguageId, out titleMetadataId, out descriptionMetadataId, out keywordsMetadataId);

            // There are three cases. Clone repacks the source page; a new page (Id 0) or a changed
            // manifest unpacks the stored manifest; otherwise the existing page is loaded and only
            // its title updated.
            if (workflowType == WorkflowType.Clone)
            {
                // Packs the page under the landing page's current id, which during Clone is still
                // the source page's id.
                var manifestData = ManifestManager.PackPage(landingPageData.Id);
                manifestData = UpdateThankYouPage(ref manifestData, landingPageData.ResultLandingPageData);
                this.ProcessUnPackManifest(ref pageData, landingPageData, titleMetadataId, descriptionMetadataId, keywordsMetadataId, manifestData, isResultPage);
            }
            else if (landingPageData.Id == 0 | isManifestChanged)
            {
                this.ProcessUnPackManifest(ref pageData, landingPageData, titleMetadataId, descriptionMetadataId, keywordsMetadataId, null, isResultPage);
            }
            else
            {
                // Loads the existing page using the landing page id as the page id.
                PageModel.Get(landingPageData.Id, out pageData, true);
                pageData.title = landingPageData.Title;
            }
            // From here on the landing page id equals the page id. For a new page,
            // ProcessUnPackManifest has set it.
            landingPageData.Id = pageData.pageID;
            this.FinalStepToProcessLandingPageData(ref pageData, ref landingPageData, workflowType, titleMetadataId, descriptionMetadataId, keywordsMetadataId, isResultPage);
        }

        private ManifestData UpdateThankYouPage(ref ManifestData manifestData, ResultLandingPageData newThankyouPageData)
        {
            // Only manifests that have dependencies are touched. The same object is changed in
            // place and returned.
            if (manifestData != null && manifestData.DependencyList != null && manifestData.DependencyList.Any())
            {

                manifestData.DependencyList.ForEach(x =>
                {
                    // Matches form widget dependencies case-insensitively by lowering both sides.
                    if (x.DependencyType.ToLower() == "FormControl.ascx".ToLower())
                    {
                        LandingPageResolvers.FormWidgetDependencyResolver.PackedForm packedForm = Widget.Serialization.PBXmlSerializer.DeserializeObject<LandingPageResolvers.FormWidgetDependencyResolver.PackedForm>(x.DependencyData);
                        // When the new result page has a URL, the form's Summary becomes a
                        // redirection link to that URL and the dependency data is reserialized.
                        // Forms are left alone when the URL is empty.
                        if (packedForm != null && !string.IsNullOrEmpty(newThankyouPageData.ResultPageUrl))
                        {
                            packedForm.Summary = string.Format("<root><RedirectionLink><a href=\"{0}\">resultpage</a></RedirectionLink></root>", newThankyouPageData.ResultPageUrl);
                            x.DependencyData = Widget.Serialization.PBXmlSerializer.SerializeObject<LandingPageResolvers.FormWidgetDependencyResolver.PackedForm>(packedForm);
                        }
                    }
                });
            }
            return manifestData;
        }

        /// <summary>
        /// The method used to create the resultPage.
        /// </summary>
        /// <param name="landingPageData">The landingpage data.</param>
        /// <param name="workflowType">Type of the workflow.</param>
        /// <returns>
        /// Returns the result page of landing page
        /// </returns>
        private LandingPageData CreateResultPage(ref LandingPageData landingPageData, WorkflowType workflowType = WorkflowType.Add)
        {
            var resultPageData = new LandingPageData();
            // Example: 'Spring Sale' gives a result page titled 'Spring Sale ResultPage'.
            resultPageData.Title = landingPageData.Title + " ResultPage";
            // Only the first result page manifest returned is used.
            var resultManifestList = ManifestManager.GetResultPageManifestList();
            if (resultManifestList != null && resultManifestList.Any())
            {
                ManifestData resultPageManifest = resultManifestList.FirstOrDefault();

                if (resultPageManifest != null)
                {
                    resultPageData.ManifestId = resultPageManifest.Id;
                }
                // Both metadata values get the same ' ResultPage' suffix as the title.
                resultPageData.TitleMetadata = landingPageData.TitleMetadata + " ResultPage";
                resultPageData.DescriptionMetadata = landingPageData.DescriptionMetadata + " ResultPage";
                // The folder is named from the landing page's title, with the same unique suffix,
                // under a different parent from the landing page folders.
                resultPageData.FolderId = this.CreateNewCmsFolder(landingPageData, 2147483644);

                // Records the result manifest id on the landing page, creating
                // ResultLandingPageData when there is none.
                if (landingPageData.ResultLandingPageData != null)
                {
                    if (resultPageManifest != null)
                    {
                        landingPageData.ResultLandingPageData.ManifestId = resultPageManifest.Id;
                    }
                }
                else if (resultPageManifest != null)
                {
                    landingPageData.ResultLandingPageData = new ResultLandingPageData { ManifestId = resultPageManifest.Id };
                }
                // Runs the full processing path as a result page: no form dependencies, no
                // metadata on create, and no alias. The folder id is already set, so no extra
                // folder is made.
                this.ProcessLandingPageData(ref resultPageData, workflowType, resultPageData.FolderId, false, true);
            }
            else
            {
                // With no result manifest, the returned object has only a Title and a default Id,
                // so callers store that Id as the result page id.
                this.Logger.WriteWarning("There are no ResultPage Manifests under LandingPages Physical folder on web server.");
            }

            return resultPageData;
        }

        /// <summary>
        /// This processes unpacks the manifest.
        /// </summary>
        /// <param name="pageData">The page data.</param>
        /// <param name="landingPageData">The landing page data.</param>
        /// <param name="titleMetadataId">The title metadata identifier.</param>
        /// <param name="descriptionMetadataId">The description metadata identifier.</param>
        /// <param name="keywordsMetadataId">The keywords metadata identifier.</param>
        /// <param name="unPackManifestData">The un pack manifest data.</param>
        /// <param name="isResultPage">if set to <c>true</c> [is result page].</param>
        private void ProcessUnPackManifest(ref PageData pageData, LandingPageData landingPageData, long titleMetadataId, long descriptionMetadataId, long keywordsMetadataId, ManifestData unPackManifestData = null, bool isResultPage = false)
        {
            long templateId = 0;
            long contentId = 0;
            List<DependentData> dependentData = null;

            /***
             * / To add dependency information with FormWidget.
             * /
             * */
            if (landingPageData.FormTemplateData != null && landingPageData.FormTemplateData.FormTemplateId > 0 && !isResultPage)
            {
                var resultPageUrl = string.Empty;
                // The result page created in this call takes priority over any URL sent by the
                // caller. ResultPageData is cleared at the start of Add, Update and Save, and
                // Clone always sets it, so it holds only a result page from this call.
                if (this.ResultPageData != null && this.ResultPageData.Id > 0 && !String.IsNullOrEmpty(this.ResultPageData.Quicklink))
                {
                    resultPageUrl = this.ResultPageData.Quicklink;
                }
                else if (landingPageData.ResultLandingPageData != null && !String.IsNullOrEmpty(landingPageData.ResultLandingPageData.ResultPageUrl))
                {
                    resultPageUrl = landingPageData.ResultLandingPageData.ResultPageUrl;
                }
                // These name/value pairs go to the manifest unpack. They carry the form template
                // id, title, button text, redirect URL, the page title as header content, and the
                // campaign values.
                dependentData = new List<DependentData>()
                {
                               new DependentData { ObjectName="FormTemplateId", ObjectValue=landingPageData.FormTemplateData.FormTemplateId},
                               new DependentData { ObjectName="FormTitle", ObjectValue=landingPageData.FormTemplateData.FormTitle},
                               new DependentData { ObjectName="FormButtonText", ObjectValue=landingPageData.FormTemplateData.FormSubmitButtonText},
                               new DependentData { ObjectName="ResultPageUrl", ObjectValue=resultPageUrl},
                               new DependentData { ObjectName="HeaderContent", ObjectValue=landingPageData.Title},
                               new DependentData { ObjectName="CampaignId", ObjectValue=landingPageData.FormTemplateData.CampaignId},
                               new DependentData { ObjectName="CampaignParameters", ObjectValue=landingPageData.FormTemplateData.CustomCampaignData}
                };
            }

            // A supplied manifest, as on the Clone path, is unpacked as is without form
            // dependencies. Otherwise the stored manifest is unpacked by id together with them.
            if (unPackManifestData != null)
            {
                pageData = ManifestManager.UnpackManifest(unPackManifestData, landingPageData.FolderId, out templateId, out contentId);
            }
            else
            {
                pageData = ManifestManager.UnpackManifest(landingPageData.ManifestId, landingPageData.FolderId, out templateId, out contentId, dependentData);
            }

            // Result pages are created without metadata.
            var isAddMetadata = !isResultPage;
            pageData.title = landingPageData.Title;
            // A changed manifest keeps the existing page id and carries its widgets over. No new
            // page is created, and the metadata is left for ProcessContentData.
            if (this.IsManifestChanged)
            {
                var pageId = landingPageData.Id;
                pageData.pageID = pageId;
                this.MoveWidgetsFromOldPageToNewTemplate(ref pageData);
                // Stores the contentId output, which ProcessContentData uses as the template id
                // filter.
                this.UpdatedTemplateId = contentId;
            }
            else
            {
                // For a new page, the metadata XML is built here and passed to Create along with
                // the requested quicklink and the unpacked template id.
                var metadataString = this.GenerateMetaString(landingPageData.TitleMetadata, landingPageData.DescriptionMetadata, landingPageData.KeywordsMetadata, titleMetadataId, descriptionMetadataId, keywordsMetadataId);
                PageData newPageData = new PageData();
                PageModel.Create(landingPageData.Title, landingPageData.FolderId, landingPageData.Quicklink, landingPageData.LanguageId, templateId, metadataString, "", out newPageData, isAddMetadata, "");
                // Both the landing page and the page data take the newly created page id.
                landingPageData.Id = pageData.pageID = newPageData.pageID;
                // This flag makes FinalStepToProcessLandingPageData skip the metadata rewrite,
                // since the metadata was already passed to Create. It is cleared at the start of
                // each ProcessLandingPageData call.
                this.IsMetadataUpdated = true;
            }
        }

        /// <summary>
        /// This method is a common step to process landing page data at end..
        /// </summary>
        /// <param name="pageData">The page data.</param>
        /// <param name="landingPageData">The landing page data.</param>
        /// <param name="workflowType">Type of the workflow.</param>
        /// <param name="titleMetadataId">The title metadata identifier.</param>
        /// <param name="descriptionMetadataId">The description metadata identifier.</param>
        /// <param name="keywordsMetadataId">The keywords metadata identifier.</param>
        /// <param name="isResultPage">if set to <c>true</c> [is result page].</param>
        private void FinalStepToProcessLandingPageData(ref PageData pageData, ref LandingPageData landingPageData, WorkflowType workflowType, long titleMetadataId, long descriptionMetadataId, long keywordsMetadataId, bool isResultPage = false)
        {
            // The page is checked out before any content or page save.
            PageModel.CheckOut(pageData);
            string quickLink = null;
            // Add and Clone skip the content metadata update. Update and Save rewrite the metadata
            // unless the page was just created with it.
            switch (workflowType)
            {
                case WorkflowType.Add:
                case WorkflowType.Clone:
                    break;
                default:
                    if (!IsMetadataUpdated)
                    {
                        var pageContentData = this.GetContentDataByLandingPageId(landingPageData.Id, landingPageData.LanguageId);
                        if (pageContentData != null)
                        {
                            ProcessContentData(pageContentData, landingPageData, ref quickLink, titleMetadataId, descriptionMetadataId, keywordsMetadataId);
                        }
                    }
                    break;
            }

            // Save and Clone leave the page saved and checked in; Add and Update publish it.
            if (workflowType == WorkflowType.Save || workflowType == WorkflowType.Clone)
            {
                PageModel.Save(pageData);
                ContentManager.CheckIn(pageData.pageID);
            }
            else
            {
                PageModel.Publish(pageData);
            }

            // When ProcessContentData supplied no quicklink (a new page, a changed manifest, or
            // Add/Clone), it is read back from the content record.
            if (string.IsNullOrEmpty(quickLink))
            {
                var pageContentData = this.GetContentDataByLandingPageId(pageData.pageID, landingPageData.LanguageId);
                if (pageContentData != null)
                {
                    quickLink = pageContentData.Quicklink;
                }
            }
            // The caller's requested quicklink is replaced here; it survives only in _alias.
            landingPageData.Quicklink = quickLink;

            // Result pages stop here, without a result URL, screenshot or alias.
            if (isResultPage == false)
            {
                // Points the landing page at the result page created in this operation.
                if (this.ResultPageData != null && this.ResultPageData.Id > 0 && !String.IsNullOrEmpty(this.ResultPageData.Quicklink))
                {
                    if (landingPageData.ResultLandingPageData != null)
                    {
                        landingPageData.ResultLandingPageData.ResultPageUrl = ResultPageData.Quicklink;
                    }
                    else
                    {
                        landingPageData.ResultLandingPageData = new ResultLandingPageData() { ResultPageUrl = ResultPageData.Quicklink };
                    }
                }

                // A screenshot is set only when the page has a quicklink. The default preview
                // image sits under the site path, with its leading slash trimmed so it joins
                // SitePath directly.
                if (!string.IsNullOrEmpty(quickLink))
                {
                    landingPageData.Screenshot = RequestInformation.SitePath + "/ux/applications/campaignmanagement/img/img-preview.PNG".TrimStart('/');
                    ManifestData manifestData = ManifestManager.GetItem(landingPageData.ManifestId);
                    if ((manifestData != null) && (!string.IsNullOrEmpty(manifestData.Thumbnail)))
                    {
                        // The manifest thumbnail replaces the default when present. For example,
                        // SitePath '/site/' and thumbnail '/img/t.png' give '/site/img/t.png'.
                        landingPageData.Screenshot = RequestInformation.SitePath + manifestData.Thumbnail.TrimStart('/');
                    }
                }

                // Passes _alias by reference, so any prefix added there stays in the field and is
                // used below.
                this.AddUpdateLandingPageAlias(ref _alias, pageData.pageID, landingPageData.LanguageId, quickLink);

                // Only an alias that was just added or changed replaces the quicklink. An
                // unchanged existing alias leaves the content quicklink in place.
                if (_isAliasValid)
                {
                    landingPageData.Quicklink = _alias;
                }
            }
        }

        /// <summary>
        /// Gets the content data by landing page identifier.
        /// </summary>
        /// <param name="Id">The identifier.</param>
        /// <param name="languageId">The language identifier.</param>
        /// <returns>Returns the content data by landing page id</returns>
        private ContentData GetContentDataByLandingPageId(long Id, int languageId)
        {
            // Sets preview mode on the content manager's request information before the lookup,
            // and leaves it set afterwards.
            ContentManager.RequestInformation.PreviewMode = true;
            var contentCriteria = new ContentCriteria();
            // The id filter is the page id, which is also the landing page id.
            contentCriteria.AddFilter(ContentProperty.Id, CriteriaFilterOperator.EqualTo, Id);
            contentCriteria.AddFilter(ContentProperty.LanguageId, CriteriaFilterOperator.EqualTo, languageId);
            var pageContentDataList = ContentManager.GetList(contentCriteria);
            if (pageContentDataList == null || !pageContentDataList.Any())
            {
                return null;
            }

            // Returns the first match, or null when the list was empty.
            return pageContentDataList.FirstOrDefault();
        }

        /// <summary>
        /// The method used to process content data with metadata.
        /// </summary>
        /// <param name="pageContentData">The page content data.</param>
        /// <param name="landingPageData">The landing page data.</param>
        /// <param name="quickLink">The quick link.</param>
        /// <param name="titleMetadataId">The title metadata identifier.</param>
        /// <param name="descriptionMetadataId">The description metadata identifier.</param>
        /// <param name="keywordsMetadataId">The keywords metadata identifier.</param>
        private void ProcessContentData(ContentData pageContentData, LandingPageData landingPageData, ref string quickLink, long titleMetadataId, long descriptionMetadataId, long keywordsMetadataId)
        {
            // Replaces any existing metadata with exactly three entries (title, description,
            // keywords), using the ids found for the page language, or 0 where none was found.
            pageContentData.MetaData = new ContentMetaData[3];
            pageContentData.MetaData[0] = new ContentMetaData { Id = titleMetadataId, Text = landingPageData.TitleMetadata };
            pageContentData.MetaData[1] = new ContentMetaData { Id = descriptionMetadataId, Text = landingPageData.DescriptionMetadata };
            pageContentData.MetaData[2] = new ContentMetaData { Id = keywordsMetadataId, Text = landingPageData.KeywordsMetadata };

            // After a manifest change, the content takes the template found by UpdatedTemplateId,
            // if one is found. Otherwise the content's quicklink is returned through quickLink.
            if (IsManifestChanged)
            {
                var requestTemplateCriteria = new TemplateCriteria();
                requestTemplateCriteria.AddFilter(TemplateDataProperty.Id, CriteriaFilterOperator.EqualTo, this.UpdatedTemplateId);
                var templateDataList = TemplateManager.GetList(requestTemplateCriteria);

                var templateNew = templateDataList.FirstOrDefault();

                if (templateNew != null)
                {
                    pageContentData.TemplateConfiguration = templateNew;
                }
            }
            else
            {
                quickLink = pageContentData.Quicklink;
            }

            // Saves the metadata and any template change in a single call.
            ContentManager.Save(pageContentData);
        }

        /// <summary>
        /// This method used to Move widgets from landingPage to different template or manifest.
        /// </summary>
        /// <param name="pageData">The page data.</param>
        private void MoveWidgetsFromOldPageToNewTemplate(ref PageData pageData)
        {
            PageData oldPageData = new PageData();
            // Reloads the page stored under the same id, which still holds the old manifest's
            // widgets.
            PageModel.Get(pageData.pageID, out oldPageData, true);

            if (oldPageData != null)
            {
                long dropZoneOrder = 0;
                var newDropID = string.Empty;
                // Moved widgets go after the highest order already present in the first zone's
                // column 0. Example: existing orders 1 and 2 give a start of 2, so three moved
                // widgets get 3, 4 and 5.
                if (pageData.Zones != null && pageData.Zones.Count > 0)
                {
                    newDropID = pageData.Zones[0].DropZoneID;
                    // Drop ids compare case-insensitively.
                    var orderList = pageData.Widgets
                    .Where(widget => widget.DropID.ToLower() == newDropID.ToLower() && widget.ColumnID == 0)
                    .Select(widget => widget.Order);
                    if (orderList.Any())
                    {
                        dropZoneOrder = orderList.Max();
                    }
                }

                // Every old widget goes to column 0 and, when the new page has zones, to its first
                // zone. Without zones, the widget keeps its old drop id and numbering starts at 1.
                foreach (WidgetData widgetData in oldPageData.Widgets)
                {
                    dropZoneOrder = dropZoneOrder + 1;
                    widgetData.ColumnID = 0;
                    widgetData.Order = dropZoneOrder;
                    if (!string.IsNullOrEmpty(newDropID))
                    {
                        widgetData.DropID = newDropID;
                    }
                    pageData.Widgets.Add(widgetData);
                }
            }
        }

        /// <summary>
        /// Generates the meta string.
        /// </summary>
        /// <param name="titleMetadata">The title metadata.</param>
        /// <param name="descriptionMetadata">The description metadata.</param>
        /// <param name="keywordsMetadata">The keywords metadata.</param>
        /// <param name="titleMetadataId">The title metadata identifier.</param>
        /// <param name="descriptionMetadataId">The description metadata identifier.</param>
        /// <param name="keywordsMetadataId">The keywords metadata identifier.</param>
        /// <returns>Returns the string of metadata.</returns>
        private string GenerateMetaString(string titleMetadata, string descriptionMetadata, string keywordsMetadata, long titleMetadataId, long descriptionMetadataId, long keywordsMetadataId)
        {
            var sb = new System.Text.StringBuilder();
            // Example: ids 11, 12 and 13 produce three meta elements with those id attributes, in
            // title, description, keywords order, inside one metadata root. A title of 'A&B' is
            // written as 'A&amp;B'.
            sb.Append("<metadata>");
            // The values are XML-escaped before they are inserted into the metadata XML.
            sb.AppendFormat("<meta id=\"{0}\">{1}</meta>", titleMetadataId, System.Security.SecurityElement.Escape(titleMetadata));
            sb.AppendFormat("<meta id=\"{0}\">{1}</meta>", descriptionMetadataId, System.Security.SecurityElement.Escape(descriptionMetadata));
            sb.AppendFormat("<meta id=\"{0}\">{1}</meta>", keywordsMetadataId, System.Security.SecurityElement.Escape(keywordsMetadata));
            sb.Append("</metadata>");

            return sb.ToString();
        }

        /// <summary>
        /// Gets the metadata definition ids.
        /// </summary>
        /// <param name="language">The language.</param>
        /// <param name="titleMetadataId">The title metadata identifier.</param>
        /// <param name="descriptionMetadataId">The description metadata identifier.</param>
        /// <param name="keywordsMetadataId">The keywords metadata identifier.</param>
        private void GetMetadataDefinitionIds(int language, out long titleMetadataId, out long descriptionMetadataId, out long keywordsMetadataId)
        {
            // Every id starts at 0 and stays 0 for any name not found.
            titleMetadataId = 0;
            descriptionMetadataId = 0;
            keywordsMetadataId = 0;

            var requestMetadataCriteria = new MetadataTypeCriteria();

            var htmlMetadaData = new CriteriaFilterGroup<MetadataTypeProperty>();
            htmlMetadaData.Condition = LogicalOperation.And;
            // Only metadata types with constraint type 0 in the given language are considered.
            htmlMetadaData.AddFilter(MetadataTypeProperty.ConstraintType, CriteriaFilterOperator.EqualTo, 0);
            htmlMetadaData.AddFilter(MetadataTypeProperty.LanguageId, CriteriaFilterOperator.EqualTo, language);

            var namesCriteriaFilterGroup = new CriteriaFilterGroup<MetadataTypeProperty>();
            namesCriteriaFilterGroup.Condition = LogicalOperation.Or;
            namesCriteriaFilterGroup.AddFilter(MetadataTypeProperty.Name, CriteriaFilterOperator.EqualTo, ((object)TitleMetadataName));
            namesCriteriaFilterGroup.AddFilter(MetadataTypeProperty.Name, CriteriaFilterOperator.EqualTo, ((object)DescriptionMetadataName));
            namesCriteriaFilterGroup.AddFilter(MetadataTypeProperty.Name, CriteriaFilterOperator.EqualTo, ((object)KeywordsMetadataName));

            // The combined filter is (constraint type 0 AND language) AND (name is Title OR
            // Description OR Keywords).
            requestMetadataCriteria.Condition = LogicalOperation.And;
            requestMetadataCriteria.FilterGroups.Add(htmlMetadaData);
            requestMetadataCriteria.FilterGroups.Add(namesCriteriaFilterGroup);

            List<ContentMetaData> metadataList = MetadataTypeManager.GetList(requestMetadataCriteria);
            if (metadataList != null && metadataList.Count > 0)
            {
                // Names match case-insensitively. If several types share a name, the last one in
                // the list wins.
                foreach (ContentMetaData meta in metadataList)
                {
                    if (String.Equals(meta.Name, TitleMetadataName, StringComparison.CurrentCultureIgnoreCase))
                    {
                        titleMetadataId = meta.Id;
                    }

                    if (String.Equals(meta.Name, DescriptionMetadataName, StringComparison.CurrentCultureIgnoreCase))
                    {
                        descriptionMetadataId = meta.Id;
                    }

                    if (String.Equals(meta.Name, KeywordsMetadataName, StringComparison.CurrentCultureIgnoreCase))
                    {
                        keywordsMetadataId = meta.Id;
                    }
                }
            }
        }

        /// <summary>
        /// Used to Add or Update the landing page alias.
        /// </summary>
        /// <param name="theAlias">The attribute is ByRef</param>
        /// <param name="theLandingPageContentId">The content id</param>
        /// <param name="theLanguageId">The language id for specific alias</param>
        /// <param name="landingPageQuickLink">The web application quicklink of landing page</param>
        private void AddUpdateLandingPageAlias(ref string theAlias, long theLandingPageContentId, int theLanguageId, string landingPageQuickLink)
        {
            // Nothing happens when no alias was requested or when it equals the page quicklink.
            if (!string.IsNullOrEmpty(theAlias) && theAlias != landingPageQuickLink)
            {
                // The settings are re-read on every call. A blank or whitespace prefix leaves
                // _AliasPrefix as it was.
                CampaignManagementSettingsData campaignManagementSettingsData = this.GetCampaignManagementSettingsData();

                if (campaignManagementSettingsData != null && !string.IsNullOrEmpty(campaignManagementSettingsData.LandingPageAliasPrefix) && !string.IsNullOrWhiteSpace(campaignManagementSettingsData.LandingPageAliasPrefix))
                {
                    // Example: a setting of '/promo/' becomes 'promo'.
                    _AliasPrefix = campaignManagementSettingsData.LandingPageAliasPrefix.TrimEnd('/').TrimStart('/');
                }

                // The formatted prefix and a slash are prepended only when missing. Leading
                // slashes on the alias are trimmed first, so '/spring-sale' ends up as the prefix,
                // a slash, then 'spring-sale'.
                if (!theAlias.StartsWith(_AliasPrefix.FormatAlias() + "/"))
                {
                    theAlias = _AliasPrefix.FormatAlias() + "/" + theAlias.TrimStart('/');
                }
                // Looks up the current content alias for this page id and language.
                var alias = AliasManager.GetAlias(theLandingPageContentId, theLanguageId, EkEnumeration.TargetType.Content);

                if (alias != null && !string.IsNullOrEmpty(alias.Alias))
                {
                    // An identical alias needs no write and leaves _isAliasValid false.
                    if (alias.Alias != theAlias)
                    {
                        alias.Alias = theAlias;
                        AliasManager.Update(alias);
                        _isAliasValid = true;
                    }
                }
                else
                {
                    // A new alias is a default, enabled single-page alias for this content and
                    // language. It targets the page quicklink and uses the Delete query string
                    // action.
                    var updatedAlias = new AliasData();
                    updatedAlias.Alias = theAlias;
                    updatedAlias.Type = EkEnumeration.AliasRuleType.AssetSinglePage;
                    updatedAlias.IsDefault = true;
                    updatedAlias.IsEnabled = true;
                    updatedAlias.LanguageId = theLanguageId;
                    updatedAlias.QueryStringAction = EkEnumeration.QueryStringActionType.Delete;
                    updatedAlias.TargetId = theLandingPageContentId;
                    updatedAlias.TargetURL = landingPageQuickLink;
                    updatedAlias.TargetType = EkEnumeration.TargetType.Content;
                    AliasManager.Add(updatedAlias);
                    _isAliasValid = true;
                }
            }
        }
        #endregion Private Methods
    }
}
