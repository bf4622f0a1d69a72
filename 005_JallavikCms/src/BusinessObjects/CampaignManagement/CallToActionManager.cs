namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using global::Jallavik.Cms.CampaignManagement;
    using global::Jallavik.Cms.Common;
    using global::Jallavik.Cms.Content;
    using global::Jallavik.Cms.DataIO;
    using global::Jallavik.Cms.Instrumentation;
    using global::Jallavik.Cms.Organization;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Web;

    /// <summary>
    /// Handles the business logic layer for CallToAction and operates the CallToActionDal for DB Access in Datalayer
    /// </summary>
    public class CallToActionManager : CmsBusinessObject, ICallToActionManager
    {
        /// <summary>
        /// Private referene to Call to Action Data Object
        /// </summary>
        private ICallToActionDal _dalInstance;

        /// <summary>
        /// Private referene to content manager object
        /// </summary>
        private IContentManager _contentManager;

        /// <summary>
        /// Private referene to Asset mananger Object
        /// </summary>
        private IAssetManager _assetManager;

        /// <summary>
        /// Private referene to folder mananger Object
        /// </summary>
        private IFolderManager _folderManager;

        /// <summary>
        /// Private reference to screen shot generator Object
        /// </summary>
        private IScreenShotGenerator _screenShotGenerator;

        /// <summary>
        /// Private reference to Cta Embed Manger Object.
        /// </summary>
        private ICTAEmbedManager _ctaEmbedManager;


        /// <summary>
        /// Private reference to permission object
        /// </summary>
        private IPermission _permission;

        /// <summary>
        /// Private Default constructor
        /// </summary>
        private CallToActionManager()
            : base()
        {
        }

        /// <summary>
        /// Public Parameter constructor for CallToActionManager
        /// </summary>
        /// <param name="requestInformation">Jallavik.Cms.Common.EkRequestInformation</param>
        public CallToActionManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Internal constructor operates on the top of Default constructor for unit Test
        /// </summary>
        /// <param name="cmManager">Dependecy Content manager for calling Content Manager APIs</param>
        /// <param name="callToActionDal">Dependency Call to Action DAO object to make DB calls</param>
        /// <param name="requestInformation">Stores The context of the environment currently using the API</param>
        /// <param name="asset">Dependency Asset manager</param>
        /// <param name="mockFolder">Mock object for folder manager</param>
        /// <param name="mockScreenShotGenerator">Mock object for screenshot manager</param>
        /// <param name="permissionMock">Mock object of IPermission</param>
        internal CallToActionManager(IContentManager cmManager, ICallToActionDal callToActionDal, IRequestInfoProvider requestInformation, IAssetManager asset, IFolderManager mockFolder, IScreenShotGenerator mockScreenShotGenerator, IPermission permissionMock)
        {
            this._contentManager = cmManager;
            this._dalInstance = callToActionDal;
            // The internal constructor skips the base request constructor and sets
            // RequestInformation from the provider instead. ValidateDataObject throws if it is
            // still null.
            this.RequestInformation = requestInformation.GetRequestInformation();
            this._assetManager = asset;
            this._folderManager = mockFolder;
            this._screenShotGenerator = mockScreenShotGenerator;
            this._permission = permissionMock;
        }

        /// <summary>
        /// Gets Permission object
        /// </summary>
        private IPermission Permission
        {
            // When no permission object was injected, the base Content object is used as the
            // permission source.
            get { return this._permission ?? (this._permission = this.Content); }
        }

        /// <summary>
        /// Gets an instance of Dal DataAccess class object
        /// </summary>
        private ICallToActionDal CallToActionDal
        {
            // The dependencies are created on first use from RequestInformation, unless they were
            // injected through the internal constructor.
            get { return this._dalInstance ?? (this._dalInstance = new CallToActionDal(this.RequestInformation)); }
        }

        /// <summary>
        /// Gets Content Manager object
        /// </summary>
        private IContentManager ContentManager
        {
            get { return this._contentManager ?? (this._contentManager = ObjectFactory.GetContent(this.RequestInformation)); }
        }

        /// <summary>
        /// Gets Content Asset Manager object
        /// </summary>
        private IAssetManager AssetManager
        {
            get { return this._assetManager ?? (this._assetManager = ObjectFactory.GetAssetManager(this.RequestInformation)); }
        }

        /// <summary>
        /// Gets Folder manager object
        /// </summary>
        private IFolderManager FolderManager
        {
            get { return this._folderManager ?? (this._folderManager = ObjectFactory.GetFolder(this.RequestInformation)); }
        }

        /// <summary>
        /// Gets ScreenShot Manager
        /// </summary>
        private IScreenShotGenerator ScreenShotGenerator
        {
            get { return this._screenShotGenerator ?? (this._screenShotGenerator = new ScreenShotGenerator()); }
        }

        /// <summary>
        /// Gets CallToAction Embed Manager
        /// </summary>
        private ICTAEmbedManager CtaEmbedManager
        {
            get { return this._ctaEmbedManager ?? (this._ctaEmbedManager = new CTAEmbedManager(this.RequestInformation)); }
        }

        private ImageCTAData ImageCTAData { get; set; }

        /// <summary>
        /// This method acts as a entry point for adding Call to Action.
        /// </summary>
        /// <param name="ctaData">CTA data object that contains  all the feilds required to create CTA</param>
        /// <returns>CallToActionData Object that has Id of newly created CTA</returns>
        public CallToActionData Add(CallToActionData ctaData)
        {
            Log.WriteStartMethod();
            this.CheckCmsPermissions();
            this.ValidateDataObject(ctaData);
            // Defaults are applied after validation, so invalid input never creates a folder. They
            // are applied before the image upload, which needs FolderId.
            this.SetDefaultValues(ref ctaData);

            try
            {
                if (ctaData.ActionTypeData.CallToActionType == CallToActionType.Image)
                {
                    this.ProcessImageCTA(ref ctaData);
                }
                // Html is emptied before serializing so that, if Html is part of the serialized
                // object, the previous markup is not nested inside the new copy.
                ctaData.Html = string.Empty;
                ctaData.Html = Utility.XmlSerialize(ctaData);
                // The content item is stored before the CTA data and the screenshot. The
                // screenshot capture uses ctaData.Id and LanguageId, and GenerateScreenShot then
                // updates the same content again.
                this.ContentManager.Add(ctaData);
                this.ProcessCallToActionData(ctaData);
                var newCTA = this.GenerateScreenShot(ref ctaData) as CallToActionData;
                return newCTA;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// This method acts as a entry point for updating Call to Action.
        /// </summary>
        /// <param name="ctaData">CTA data object that contains  all the feilds required to updating existing CTA</param>
        /// <returns>CallToActionData Object that has Id of the  CTA getting updated</returns>
        public CallToActionData Update(CallToActionData ctaData)
        {
            Log.WriteStartMethod();
            this.CheckCmsPermissions();
            this.ValidateDataObject(ctaData);
            this.SetDefaultValues(ref ctaData);

            try
            {
                if (ctaData.ActionTypeData.CallToActionType == CallToActionType.Image)
                {
                    this.ProcessImageCTA(ref ctaData);
                }
                ctaData.Html = string.Empty;
                ctaData.Html = Utility.XmlSerialize(ctaData);
                this.ContentManager.Update(ctaData);
                this.ProcessCallToActionData(ctaData);
                var newCTA = this.GenerateScreenShot(ref ctaData) as CallToActionData;
                return newCTA;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// This method acts as a entry point for Saving Call to Action. This  method will internally
        /// check for CTA's existence in the CMS. If ID is there in the incoming ctaData object it will call
        /// update else it calls Add.
        /// </summary>
        /// <param name="ctaData">CTA data Object to save</param>
        /// <returns>CallToActionData Object that has Id of the Call to ACtion created/Saved.</returns>
        public CallToActionData Save(CallToActionData ctaData)
        {
            Log.WriteStartMethod();
            this.CheckCmsPermissions();
            this.ValidateDataObject(ctaData);
            this.SetDefaultValues(ref ctaData);
            bool checkedOut = false;

            try
            {
                // Checkout if this is an existing CTA
                if (ctaData.Id > 0)
                {
                    // Preview mode is switched on before checkout so the working copy is the one
                    // checked out. It stays on for the rest of this manager's use.
                    this.ContentManager.RequestInformation.PreviewMode = true;
                    this.ContentManager.Checkout(ctaData.Id);
                    checkedOut = true;
                }
                if (ctaData.ActionTypeData.CallToActionType == CallToActionType.Image)
                {
                    this.ProcessImageCTA(ref ctaData);
                }
                ctaData.Html = string.Empty;
                ctaData.Html = Utility.XmlSerialize(ctaData);
                var newCTA = this.ContentManager.Save(ctaData);
                // Unpublished saves get a screenshot written with Save rather than Update, which
                // keeps them in a working state. Published saves return the Save result with no
                // new screenshot.
                if (!ctaData.IsPublished)
                {
                   newCTA = this.GenerateScreenShot(ref ctaData, false);
                }
                // Checks in using ctaData.Id as it is after the Save and screenshot calls.
                this.ContentManager.CheckIn(ctaData.Id);
                checkedOut = false;
                return newCTA as CallToActionData;
            }
            catch (System.Exception exc)
            {
                Log.WriteError(exc);
                if (checkedOut)
                {
                    this.ContentManager.CheckIn(ctaData.Id);
                }
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// This acts as Delete method for CTA.
        /// </summary>
        /// <param name="id">Id of the Call to Action to be deleted.</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            this.CheckCmsPermissions();
            try
            {
                if (id > 0)
                {
                    // The preview copy is read so that unpublished CTAs can also be deleted. This
                    // leaves PreviewMode set to true afterwards.
                    var cta = this.GetCallToActionData(id, null, true);
                    if (cta != null)
                    {
                        // The CTA data is deleted before its folder, and the folder id comes from
                        // the record read above. An id that matches nothing is only logged as a
                        // warning, while a non-positive id throws.
                        this.ProcessDeleteCallToActionData(id);
                        this.FolderManager.Delete(cta.FolderId);
                    }
                    else
                    {
                        Log.WriteWarning("Invalid CallToAction ID.");
                    }
                }
                else
                {
                    throw new CmsException("Invalid Id");
                }
            }
            catch (Exception exc)
            {
                Log.WriteError(exc);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Wraps the Filter on top of GetList() API to get the CallToActionData with only HTML contents
        /// </summary>
        /// <param name="id">Call to Action id</param>
        /// <returns> An Object that has CallToAction Data.</returns>
        public CallToActionData GetItem(long id)
        {
            Log.WriteStartMethod();
            this.ValidatePermission();
            try
            {
                var ctaCriteria = new CallToActionCriteria();
                ctaCriteria.AddFilter(CallToActionProperty.Id, CriteriaFilterOperator.EqualTo, id);
                var callToActions = this.GetList(ctaCriteria);
                // Returns null when no CTA matches, and GetEmbedCode passes that null on to the
                // embed manager.
                return (callToActions != null && callToActions.Any()) ? callToActions.First() : null;
            }
            catch (Exception exc)
            {
                Log.WriteError(exc);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// This Method reduces the Db calls there by reducing the execution time
        /// Uses GetList Method() to get a list of CallToAction object that accomplish the criteria passed.
        /// </summary>
        /// <param name="callToActionCriteria">Criteria to filter CallToActionData object</param>
        /// <returns>Returns a list of matched  CallToActionData objects specified in the Criteria</returns>
        public List<CallToActionData> GetList(CallToActionCriteria callToActionCriteria)
        {
            Log.WriteStartMethod();
            this.ValidatePermission();
            try
            {
                // The current PreviewMode decides between working and live data, and earlier calls
                // on this manager may have changed it.
                return this.RequestInformation.PreviewMode ? this.CallToActionDal.GetPreviewList(callToActionCriteria) : this.CallToActionDal.GetList(callToActionCriteria);
            }
            catch (Exception exc)
            {
                Log.WriteError(exc);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <inheritdoc/>
        public List<CallToActionData> GetListRef(ref CallToActionCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// This method returns a list of Call to Actions for a landing page id passed
        /// </summary>
        /// <param name="landingPageId">Landing Page Id for which the CTA list to bind</param>
        /// <returns>List of Call to Action Data accomplishes the Filter</returns>
        public List<CallToActionData> GetAllAssociatedCTAByLandingPageId(long landingPageId)
        {
            var ctaCriteria = new CallToActionCriteria();
            ctaCriteria.AddFilter(CallToActionProperty.LandingPageId, CriteriaFilterOperator.EqualTo, landingPageId);
            List<CallToActionData> callToActions = this.GetList(ctaCriteria);
            if (callToActions == null || !callToActions.Any())
            {
                // Callers always get a list, never null.
                return new List<CallToActionData>();
            }
            return callToActions;
        }

        /// <inheritdoc/>
        public string GetEmbedCode(long ctaId)
        {
            try
            {
                var ctaData = this.GetItem(ctaId);
                return this.CtaEmbedManager.GetEmbedCode(ctaData);
            }
            catch (Exception exc)
            {
                Log.WriteError(exc);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <inheritdoc/>
        public string GetEmbedCode(CustomCampaignData customCampaignData)
        {
            try
            {
                this.ValidateCustomCampaignData(customCampaignData);
                var ctaData = this.GetItem(customCampaignData.CallToActionId);
                return this.CtaEmbedManager.GetEmbedCode(ctaData, customCampaignData);
            }
            catch (Exception exc)
            {
                Log.WriteError(exc);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <inheritdoc/>
        public string GetRawHtml(long id, string lang = null, bool preview = false, CTAVersion ctaVersion = CTAVersion.ExistingBeahviour, CustomCampaignData customCampaignData = null)
        {
            try
            {
                var rawHtml = string.Empty;
                // An anonymous preview request gets an empty string here instead of the exception
                // that ValidatePermission would throw.
                if (this.RequestInformation.UserId <= 0 && preview)
                {
                    Log.WriteMessage(GetMessage("com: user does not have permission"), LogLevel.Protected);
                    return rawHtml;
                }
                var ctaData = this.GetCallToActionData(id, lang, preview);
                rawHtml = this.CtaEmbedManager.GetRawHtml(ctaData, ctaVersion, customCampaignData);
                return rawHtml;
            }
            catch (Exception exc)
            {
                Log.WriteError(exc);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// This method gets the Call To Action data for the id passed. Passing a lang will include the language 
        ///  in filter. Use PreviewMode property to call Preview or Live data respectively.
        /// </summary>
        /// <param name="id">Call To Action Data Id.</param>
        /// <param name="lang">Language Id to include language in filter</param>
        /// <param name="previewMode">Overriding actual request's preview mode, so the function doesn't have to depend on PreviewMode context</param>
        /// <returns> CallToActionData object matching the filter</returns>
        private CallToActionData GetCallToActionData(long id, string lang = null, bool previewMode = false)
        {
            // This changes PreviewMode on the shared request information, and the change persists
            // after the method returns. A later GetList or ValidatePermission call on this manager
            // therefore sees the mode last passed here, not the one the request started with.
            this.RequestInformation.PreviewMode = previewMode;
            var ctaCriteria = new CallToActionCriteria();
            ctaCriteria.AddFilter(CallToActionProperty.Id, CriteriaFilterOperator.EqualTo, id);
            // When lang is given it must be numeric, otherwise int.Parse throws FormatException.
            // When it is null or empty, the request's ContentLanguage is used instead.
            ctaCriteria.AddFilter(CallToActionProperty.LanguageId, CriteriaFilterOperator.EqualTo, !string.IsNullOrEmpty(lang) ? int.Parse(lang) : this.RequestInformation.ContentLanguage);

            var ctaList = previewMode ?
                this.CallToActionDal.GetPreviewList(ctaCriteria) :
                this.CallToActionDal.GetList(ctaCriteria);
            // Returns null when nothing matches for the id and language.
            return ctaList.FirstOrDefault();
        }

        /// <summary>
        /// Genearates a Thumbnail/Screenshot for the CTA.
        /// </summary>
        /// <param name="callToActionData">call to action objcet passed by reference</param>
        /// <param name="doPublish">Boolean that decides whether the content should get saved in working state </param>
        /// <returns>returns the content object and passed by reference setting a flag whether publish of content is required or not</returns>
        private ContentData GenerateScreenShot(ref  CallToActionData callToActionData, bool doPublish = true)
        {
            // The default preview image path is built first so the CTA always has a screenshot
            // value even when the image lookup or the capture below yields nothing. TrimStart acts
            // only on the literal, not on SitePath or the combined string.
            callToActionData.Screenshot = this.RequestInformation.SitePath + "ux/applications/campaignmanagement/img/img-preview.PNG".TrimStart(new[] { '/' });
            // An image CTA with a stored image uses that image's quicklink as its screenshot. If
            // the asset is missing, the default image path stays.
            if (callToActionData.ActionTypeData.CallToActionType == CallToActionType.Image && this.ImageCTAData != null && this.ImageCTAData.ImageId > 0)
            {
                var image = this.AssetManager.GetItem(this.ImageCTAData.ImageId, false);
                if (image != null)
                {
                    callToActionData.Screenshot = image.Quicklink;
                }
            }
            else
            {
                CallToActionData ctaData = new CallToActionData();
                // ctaData refers to the same object as callToActionData, so the screenshot set by
                // GenerateThumbNail lands on the caller's object.
                ctaData = callToActionData;
                HttpRequest request = null;
                // Outside a web request there is no HttpContext, and the generator is called with
                // a null request.
                if (HttpContext.Current != null && HttpContext.Current.Request != null)
                {
                    request = HttpContext.Current.Request;
                }
                this.GenerateThumbNail(ref ctaData, doPublish, request);
            }
            callToActionData.Html = string.Empty;
            callToActionData.Html = Utility.XmlSerialize(callToActionData);
            // doPublish chooses between Update, which publishes, and Save, which keeps a working
            // copy. The Html is reserialized first so it includes the new Screenshot.
            return doPublish ? this.ContentManager.Update(callToActionData) : this.ContentManager.Save(callToActionData);
        }

        /// <summary>
        /// Genearates a Thumbnail/Screenshot for the CTA. This function literally wraps the core function ScreenShotGenerator.GetCTAScreenshot
        /// </summary>
        /// <param name="ctaData">call to action data as reference to populate the screenshot in the object</param>
        /// <param name="doPublish">Whether to make popupated screenshot - published; Unused for the time being</param>
        /// <param name="request">Context of the http request</param>
        private void GenerateThumbNail(ref CallToActionData ctaData, bool doPublish, HttpRequest request = null)
        {
            try
            {
                // Any capture failure is logged and swallowed, leaving the default preview path in
                // Screenshot, so saving never fails because of the screenshot.
                ctaData.Screenshot = this.ScreenShotGenerator.GetCTAScreenshot(ctaData.Id, ctaData.LanguageId, request);
            }
            catch (Exception exc)
            {
                Jallavik.Cms.EkException.LogException(exc);
            }
        }

        /// <summary>
        /// Validates the required feilds of call to action Data.
        /// </summary>
        /// <typeparam name="T">Typepam as CallToActionData</typeparam>
        /// <param name="callToActionData">CallToActionData Object.</param>
        protected override void ValidateDataObject<T>(CmsData<T> callToActionData)
        {
            if (callToActionData == null)
            {
                throw new ArgumentNullException("callToActionData");
            }
            // The base checks run first, and the CTA rules below apply only when the object really
            // is a CallToActionData.
            base.ValidateDataObject(callToActionData);
            var ctaData = callToActionData as CallToActionData;
            if (ctaData != null)
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidObjectException("RequestInformation property must be set before using class.");
                }
                if (!Utility.ValidateTextValue(ctaData.Title))
                {
                    throw new CmsException("Title is required for CallToAction.");
                }
                if (!Utility.IsValidTitle(ctaData.Title))
                {
                    throw new CmsException("Title for CallToAction should not contain " + string.Join(" ", Utility.BadCharsArray));
                }
                // Exactly one destination is allowed: either a link or a positive LandingPageId,
                // never neither and never both.
                if (!Utility.ValidateTextValue(ctaData.Destination) && ctaData.LandingPageId <= 0)
                {
                    throw new CmsException("Destination is required for CallToAction.");
                }
                if (Utility.ValidateTextValue(ctaData.Destination) && ctaData.LandingPageId > 0)
                {
                    throw new CmsException("Destination Can be External Link or Landing Page, but cannot have BOTH.");
                }
                if (Utility.ValidateTextValue(ctaData.Destination) && !this.IsValidDestinationUrl(ctaData.Destination))
                {
                    throw new CmsException("Destination Link must be a Valid URL.");
                }
                if (ctaData.ActionTypeData == null)
                {
                    throw new CmsException("ActionTypeData is required for CallToAction.");
                }
                if (!Utility.ValidateTextValue(ctaData.ActionTypeData.Text))
                {
                    throw new CmsException("Display Text (CallToActionData.ActionTypeData.Text) is required for CallToAction.");
                }
                if (ctaData.ActionTypeData.CallToActionType == CallToActionType.Image)
                {
                    // ImageCTAData is instance state set during validation and read later by
                    // ProcessImageCTA and GenerateScreenShot, so validation must run first on the
                    // same manager instance. If ActionTypeData is not an ImageCTAData, the field
                    // becomes null and all image handling is skipped.
                    this.ImageCTAData = ctaData.ActionTypeData as ImageCTAData;
                    if (this.ImageCTAData != null && !this.IsValidImage(this.ImageCTAData.FileName))
                    {
                        throw new CmsException("Invalid Image.");
                    }
                    // Only a new CTA (Id 0) must carry file bytes. An existing one may keep its
                    // stored ImageId and send no file.
                    if (ctaData.Id == 0 && this.ImageCTAData != null)
                    {
                        if (this.ImageCTAData.File == null || this.ImageCTAData.File.Length == 0)
                        {
                            throw new CmsException("Invalid Image. Image is required for Image CallToAction.");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Hepler to check if the filename has a valid extension
        /// </summary>
        /// <param name="filename">file name</param>
        /// <returns>returns true if the filename has a valid extension else false </returns>
        private bool IsValidImage(string filename)
        {
            // A null or extensionless name gives a null or empty ext and so returns false. The
            // comparison ignores case, so "Banner.PNG" passes.
            string ext = Path.GetExtension(filename);
            return new[] { ".gif", ".svg", ".jpeg", ".jpg", ".png", ".bmp" }.Any(
                t => ext != null && ext.ToLower() == t);
        }

        /// <summary>
        /// Hepler to check if the destination link is valid web url
        /// </summary>
        /// <param name="url">destination link</param>
        /// <returns>returns true if the destination link is accepted else false </returns>
        private bool IsValidDestinationUrl(string url)
        {
            // Trim would throw on null. The only caller passes Destination only after
            // ValidateTextValue has accepted it.
            var trimmedUrl = url.Trim();
            // The scheme ends at the first ':'. If there is no colon, or a '/', '?' or '#' comes
            // before it, the value is taken as a relative link and accepted. Example:
            // "/offers?t=10:30" has pathStart 0, which is less than schemeEnd 12, so it returns
            // true.
            int schemeEnd = trimmedUrl.IndexOf(':');
            int pathStart = trimmedUrl.IndexOfAny(new[] { '/', '?', '#' });
            if (schemeEnd < 0 || (pathStart >= 0 && pathStart < schemeEnd))
            {
                return true;
            }
            Uri newurl;
            if (Uri.TryCreate(trimmedUrl, UriKind.Absolute, out newurl))
            {
                return newurl.Scheme == Uri.UriSchemeHttp
                    || newurl.Scheme == Uri.UriSchemeHttps
                    || newurl.Scheme == Uri.UriSchemeMailto;
            }
            return false;
        }

        /// <summary>
        /// Sets the default values for the xml config and other properties that might not get part of request
        /// </summary>
        /// <param name="ctaData">CallToActionData</param>
        private void SetDefaultValues(ref CallToActionData ctaData)
        {
            ctaData.SubType = global::Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype.CTA;
            ctaData.ContType = 1;
            ctaData.XmlConfiguration = new XmlConfigData()
            {
                Id = 2147483643
            };
            // A folder is created whenever FolderId is not positive. This runs before the try
            // block, so a later failure in Add, Update or Save leaves the new folder in place.
            if (ctaData.FolderId <= 0)
            {
                ctaData.FolderId = this.CreateNewFolder(ctaData);
            }

            if (ctaData.LanguageId == 0)
            {
                ctaData.LanguageId = this.RequestInformation.ContentLanguage;
            }
        }

        /// <summary>
        /// Sets the default values for the xml config and other properties that might not get part of request
        /// </summary>
        /// <param name="callToActionData">CallToActionData</param>
        /// <param name="parentFolderID">long which stores parent folder id to create a new one </param>
        /// <returns>returns new folder id after folder is created</returns>
        private long CreateNewFolder(CallToActionData callToActionData, long parentFolderID = 2147483643)
        {
            string guid = Guid.NewGuid().ToString();
            var folder = new FolderData()
            {
                Name = global::Jallavik.Cms.CampaignManagement.Utility.FormatTitle(callToActionData.Title) + "-" + guid.Substring(Math.Max(0, guid.Length - 5)),
                ParentId = parentFolderID,
                Description = callToActionData.Title,
                IscontentSearchable = true,
                PrivateContent = false,
                IsPermissionsInherited = true
            };
            this.FolderManager.Add(folder);
            // If Add did not assign an id, the default parent folder id is returned, and the CTA
            // is stored there.
            return (folder.Id > 0) ? folder.Id : 2147483643;
        }

        /// <summary>
        /// Validate if user is logged in for the current mode
        /// </summary>
        private void ValidatePermission()
        {
            // Only preview reads require a logged-in user. Live data can be read anonymously.
            if (this.RequestInformation.PreviewMode && this.RequestInformation.UserId <= 0)
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }
        }

        /// <summary>
        /// Processes the Call to Action data which has Image call to action. This method uploads the Image 
        /// to CMS to get an unique Id and sets the Id in CTAData object.
        /// </summary>
        /// <param name="callToActionData">call to action data object</param>
        private void ProcessImageCTA(ref CallToActionData callToActionData)
        {
            // Without file bytes, an existing image CTA keeps its current ImageId untouched.
            if (this.ImageCTAData != null && this.ImageCTAData.File != null && this.ImageCTAData.File.Length > 0)
            {
                var imageId = this.GetImageIdFromCms(callToActionData);
                if (imageId > 0)
                {
                    this.ImageCTAData.ImageId = imageId;
                    // The bytes are cleared once the image has an id, so they are not serialized
                    // into Html and are not uploaded again on the next save.
                    this.ImageCTAData.File = null;
                    callToActionData.ActionTypeData = this.ImageCTAData;
                }
            }
        }

        /// <summary>
        /// Makes a call to Dal to add the CTA Data.
        /// </summary>
        /// <param name="callToActionData">Add Call to Action Data Object</param>
        /// <param name="isPublished">Meant for future in case there's need to save in working format</param>
        private void ProcessCallToActionData(CallToActionData callToActionData, bool isPublished = true)
        {
            this.CallToActionDal.AddOrUpdateCTAData(callToActionData, isPublished);
        }

        /// <summary>
        /// Makes a call to Dal to Delete the CTA Data.
        /// </summary>
        /// <param name="ctaId">Id of the CTA to be deleted.</param>
        private void ProcessDeleteCallToActionData(long ctaId)
        {
            this.CallToActionDal.DeleteCTAData(ctaId);
        }

        /// <summary>
        /// This method will create a folder and stores the Image for a new CTA Image or upates existing
        /// image without creating a new one. Indentifies the Image form BizObject.ActionTypeData.ImageId
        /// </summary>
        /// <param name="callToActionData">Call to action data object to be filled after process</param>
        /// <returns>Id of the Image</returns>
        private long GetImageIdFromCms(CallToActionData callToActionData)
        {
            ContentAssetData imageData = null;
            if (this.ImageCTAData.ImageId <= 0)
            {
                var assetManager = this.AssetManager;
                imageData = new ContentAssetData()
                {
                    FolderId = callToActionData.FolderId,
                };
                imageData.Title = global::Jallavik.Cms.CampaignManagement.Utility.FormatTitle(callToActionData.Title + " - " + this.ImageCTAData.FileName);
                imageData.File = this.ImageCTAData.File;
                imageData.AssetData = new Jallavik.Cms.Common.AssetData { FileName = this.ImageCTAData.FileName };
                imageData = assetManager.Add(imageData);
            }
            else
            {
                imageData = this.AssetManager.GetItem(this.ImageCTAData.ImageId, false);
                if (imageData != null)
                {
                    // The stored asset extension has no dot, so the new file's extension is
                    // lowered and stripped of its dot before comparing. Example: stored "png"
                    // against "photo.JPG" gives "jpg", so a new asset is added in a fresh
                    // subfolder of the CTA folder. A matching extension updates the existing asset
                    // in place.
                    var isNew = imageData.AssetData.FileExtension.ToLower() != Path.GetExtension(this.ImageCTAData.FileName.ToLower()).TrimStart('.');
                    if (isNew)
                    {
                        imageData = new ContentAssetData()
                        {
                            FolderId = this.CreateNewFolder(callToActionData, callToActionData.FolderId)
                        };
                    }
                    imageData.AssetData.FileName = this.ImageCTAData.FileName;
                    imageData.Title = global::Jallavik.Cms.CampaignManagement.Utility.FormatTitle(callToActionData.Title + " - " + this.ImageCTAData.FileName);
                    imageData.File = this.ImageCTAData.File;
                    imageData = (!isNew) ? this.AssetManager.Update(imageData) : this.AssetManager.Add(imageData);
                }
            }
            // Returns 0 when the asset manager returns null or an asset without an id.
            // ProcessImageCTA then leaves ImageId and File as they were.
            return (imageData != null && imageData.Id > 0) ? imageData.Id : 0;
        }

        /// <summary>
        /// Helper to check if the current User has CMS access permissions
        /// </summary>
        private void CheckCmsPermissions()
        {
            // Anonymous users (UserId 0) and membership users are refused before the permission
            // check runs.
            if (this.RequestInformation.UserId == 0 || Convert.ToBoolean(this.RequestInformation.IsMembershipUser))
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }

            // The user must also pass the "users/IsLoggedIn" permission, checked with zero ids for
            // the other arguments.
            if (!this.Permission.IsAllowed(this.RequestInformation.UserId, 0, "users", "IsLoggedIn", 0))
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }
        }

        /// <summary>
        /// Checks if custom campaign data has valid properties for the API call to get embed code
        /// </summary>
        /// <param name="customCampaignData">user defined custom campaign data object</param>
        private void ValidateCustomCampaignData(CustomCampaignData customCampaignData)
        {
            if (customCampaignData == null)
            {
                throw new CmsException("CustomCampaignData is invalid.");
            }
            // The CTA id is checked before the item is looked up, so an embed request with an
            // unset CallToActionId fails early.
            if (customCampaignData.CallToActionId == 0)
            {
                throw new CmsException("CustomCampaignData.CallToActionId is not a Valid CallToActionId.");
            }
        }
    }
}
