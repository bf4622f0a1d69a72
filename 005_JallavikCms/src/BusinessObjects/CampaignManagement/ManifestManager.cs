/*
 * Turns a CMS page into a portable manifest and back again. PackPage loads a page and hands each
 * widget to a resolver chosen by the widget's control path. The resolver rewrites the widget and
 * adds its dependencies to one shared list, and the page is then serialized to XML together with
 * its wireframe template and a thumbnail path. UnpackManifest restores the page from that XML,
 * points the target folder at a matching or newly created template and wireframe, and runs the
 * same resolvers in reverse against that folder. Manifests can also be saved as Manifest.xml under
 * a per-name folder of ~/LandingPages, taking Id, thumbnail and result-page flag from a stored
 * manifest with the same name.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Threading.Tasks;
    using System.Xml;
    using Microsoft.Practices.EnterpriseLibrary.Common.Utility;
    using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

    using Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers;
    using Jallavik.Cms.BusinessObjects.Content;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.CampaignManagement;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Widget.Serialization;
    using Jallavik.Cms.CampaignManagement;

    using ContentData = Jallavik.Cms.ContentData;
    using Jallavik.Cms.Interfaces.PageBuilder;
    using Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers;

    /// <summary>
    /// Each public entry point logs its start, logs any exception, rethrows the original exception
    /// and logs its end.
    /// </summary>
    public class ManifestManager : CmsBusinessObject, IManifestManager
    {
        #region Properties

        /// <summary>
        /// Collaborators stay null until the internal constructor sets them or their property below
        /// creates a default on first access.
        /// </summary>
        private IManifestDal _dalInstance;
        private IPageModel _pagemodelInstance;
        private IWidgetResolverManager _widgetresolvermanagerInstance;
        private IFolderManager _foldermanagerInstance;
        private ITemplateManager _templatemanagerInstance;
        /// <summary>
        /// Characters replaced by an underscore when a manifest or page name is turned into a
        /// single folder name under ~/LandingPages.
        /// </summary>
        private char[] BadCharsArray = "\\/:*?\"<>|".ToCharArray();

        /// <summary>
        /// Names of the built-in manifests: ValidateManifestData rejects a name equal to any of
        /// them, ignoring case, with or without spaces, such as "formleft" or "RESULT PAGE".
        /// </summary>
        private List<string> _defaultManifestList = new List<string>()
        {
            "Form Left", "Form Right",
            "Form Center", "Result Page",
            "Menu with Form"
        };

        /// <summary>
        /// Keeps callers from building an instance without request information.
        /// </summary>
        private ManifestManager() { }

        public ManifestManager(Common.EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Lets the caller supply every collaborator, and the request information is read from the
        /// provider once, here. Any collaborator passed as null is later replaced by its property's
        /// default.
        /// </summary>
        internal ManifestManager(IRequestInfoProvider requestInformation, IManifestDal manifestdal, IPageModel pagemodel, IWireframeModel wireframemodel, IWidgetResolverManager widgetresolvermanager, IFolderManager foldermanager, ITemplateManager templatemanager)
        {
            this.RequestInformation = requestInformation.GetRequestInformation();
            this._dalInstance = manifestdal;
            this._pagemodelInstance = pagemodel;
            this._wireframemodelInstance = wireframemodel;
            this._widgetresolvermanagerInstance = widgetresolvermanager;
            this._foldermanagerInstance = foldermanager;
            this._templatemanagerInstance = templatemanager;
        }

        /// <summary>
        /// This property and the ones below return the stored instance, or create the default once
        /// and cache it in the backing field, so later calls reuse the same object.
        /// </summary>
        private IWidgetResolverManager ResolverModel
        {
            get
            {
                return _widgetresolvermanagerInstance ?? (this._widgetresolvermanagerInstance = new WidgetResolverManager());
            }
        }

        private IWireframeModel _wireframemodelInstance;

        private IWireframeModel WireframeModel
        {
            get
            {
                return _wireframemodelInstance ?? (this._wireframemodelInstance = ObjectFactory.GetWireframeModel());
            }
        }
        private IManifestDal ManifestDal
        {
            get
            {
                // The default DAL is built with this instance's request information, so that must
                // already be set on first access.
                return _dalInstance ?? (this._dalInstance = new ManifestDal(this.RequestInformation));
            }
        }

        private IPageModel PageModel
        {
            get
            {
                return _pagemodelInstance ?? (this._pagemodelInstance = ObjectFactory.GetPageModel());
            }
        }

        private IFolderManager FolderManager
        {
            get
            {
                return _foldermanagerInstance ?? (this._foldermanagerInstance = ObjectFactory.GetFolder());
            }
        }

        private ITemplateManager TemplateManager
        {
            get
            {
                return _templatemanagerInstance ?? (this._templatemanagerInstance = ObjectFactory.GetTemplateManager());
            }
        }

        #endregion
        #region Public Methods

        public List<ManifestData> GetList()
        {
            Log.WriteStartMethod();
            try
            {
                return ManifestDal.GetList();
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Loads the whole list and takes the first entry whose Id matches, so a missing id gives
        /// null rather than an exception; UnpackManifest turns that null into a CmsException.
        /// </summary>
        public ManifestData GetItem(System.Guid id)
        {
            Log.WriteStartMethod();
            try
            {
                return ManifestDal.GetList().FirstOrDefault(i => i.Id == id);
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<ManifestData> GetResultPageManifestList()
        {
            Log.WriteStartMethod();
            try
            {
                return ManifestDal.GetResultPageList();
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Packs the page without writing Manifest.xml.
        /// </summary>
        public ManifestData PackPage(long pageId)
        {
            return PackPage(pageId, false);
        }

        /// <summary>
        /// The returned manifest always gets a new Id, unless saving takes one from a stored
        /// manifest of the same name. Failures loading the page or its wireframe surface as
        /// CmsException.
        /// </summary>
        public ManifestData PackPage(long pageId, bool saveManifestXml = false)
        {
            Log.WriteStartMethod();
            try
            {
                PageData pagedata;
                ContentBase page;
                bool foundpage;

                try
                {
                    // Any failure inside the page lookup is wrapped, so callers see one message,
                    // with the cause kept as the inner exception.
                    foundpage = PageModel.Get(pageId, out pagedata, out page, true);
                }
                catch (System.Exception ex)
                {
                    throw new CmsException("Page could not be restored.", ex);
                }

                // A page id below 1 is handled the same as a page that was not found.
                if (!foundpage || pagedata == null || pagedata.pageID < 1)
                {
                    throw new CmsException("Page could not be retrieved, the page may not exist, or you may not have permissions");
                }

                var manifestdata = new ManifestData()
                {
                    Name = pagedata.title,
                    DependencyList = new List<WidgetDependency>(),
                    Id = Guid.NewGuid(),
                };

                // Each resolver receives the dependency list built so far and returns it with its
                // own widget's additions. The list is carried on to the next widget, so its order
                // follows the widget order, and each rewritten widget replaces the original in the
                // page.
                for (int i = 0; i < pagedata.Widgets.Count; i++)
                {
                    var currentwidget = pagedata.Widgets[i];

                    var resolvedependency = this.ResolverModel.GetResolverInstance(currentwidget.ControlURL).PackWidgetDependencies(page, new DependencyResolverData() { CurrentWidget = currentwidget, DependencyState = manifestdata.DependencyList });

                    pagedata.Widgets[i] = resolvedependency.CurrentWidget;
                    manifestdata.DependencyList = resolvedependency.DependencyState;
                }

                // Serialized only after the loop, so the XML holds the rewritten widgets rather
                // than the originals.
                manifestdata.PageBuilderXml = pagedata.ToXML();

                WireframeData wireframe;
                // A failed lookup and a missing wireframe both give the same message; the lookup
                // exception is not kept as the inner exception.
                try
                {
                    wireframe = this.WireframeModel.FindByPageID(pageId);
                }
                catch (Exception)
                {
                    throw new CmsException("Couldn't get the wireframe for this layout");
                }

                if (wireframe == null)
                {
                    throw new CmsException("Couldn't get the wireframe for this layout");
                }

                manifestdata.LayoutWireframe = new WireframeInfo()
                {
                    TemplatePath = wireframe.Template.FileName,
                    Description = wireframe.Template.Description
                };

                // Only the part after the last slash is kept, and its extension stays: a template
                // path "/templates/landing/two-col.aspx" gives the thumbnail
                // "/uploadedimages/wireframesthumbnails/two-col.aspx.jpg".
                var fileNameArr = manifestdata.LayoutWireframe.TemplatePath.Split('/');
                manifestdata.Thumbnail = "/uploadedimages/wireframesthumbnails/" + fileNameArr[fileNameArr.Length - 1] + ".jpg";

                // Clears the local id of every collected dependency, so the returned and saved
                // manifest carries empty local ids.
                manifestdata.DependencyList.ForEach(a =>
                    {
                        a.LocalId = "";
                    }
                );

                // The folder name comes from the page title, which equals the manifest name here.
                // Saving can replace Id, Thumbnail and IsResultPage with values from a stored
                // manifest, which is why the manifest is passed by ref.
                if (saveManifestXml)
                {
                    this.SaveManifestData(pagedata, ref manifestdata);
                }                

                return manifestdata;
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Looks the manifest up by id and then unpacks it; a lookup failure or a missing manifest
        /// becomes a CmsException. The optional dependent data is passed on to every resolver.
        /// </summary>
        public PageData UnpackManifest(Guid manifestId, long folderId, out long wireframeId, out long templateId, List<DependentData> dependDataList=null)
        {
            Log.WriteStartMethod();
            try
            {
                ManifestData manifest;

                try
                {
                    manifest = GetItem(manifestId);
                }
                catch (Exception ex)
                {
                    throw new CmsException("Could not find manifest", ex);
                }

                if (manifest == null)
                {
                    throw new CmsException("Could not find manifest");
                }

                return this.ProcessUnPackManifestData(manifest, folderId, out wireframeId, out templateId, dependDataList);
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Unpacks a manifest the caller already holds; the resolvers get no dependent data list.
        /// </summary>
        public PageData UnpackManifest(ManifestData manifest, long folderId,  out long wireframeId, out long templateId)
        {
            Log.WriteStartMethod();
            try
            {
                if (manifest == null)
                {
                    throw new CmsException("Could not find manifest");
                }

                return this.ProcessUnPackManifestData(manifest, folderId, out wireframeId, out templateId);
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Saves the manifest.
        /// </summary>
        /// <param name="manifestData">The manifest data.</param>
        /// <returns>The saved manifest data.</returns>
        public ManifestData SaveManifest(ManifestData manifestData)
        {
           // Throws for a null, blank or reserved name, or when ~/LandingPages is missing, before
           // any folder or file is written.
           this.ValidateManifestData(manifestData);

            if ((manifestData != null) && (!string.IsNullOrEmpty(manifestData.Name)))
            {
                // The name becomes one folder name: "Spring/Sale?" maps to
                // ~/LandingPages/Spring_Sale_.
                var directoryToSaveXml = Utility.MapPath("~/LandingPages/" + this.ValidateAndFormatInvalidChars(manifestData.Name));
                if (string.IsNullOrEmpty(directoryToSaveXml))
                {
                    Log.WriteError("Retrieve Mappath failed for : " + directoryToSaveXml);
                }
                else
                {
                    this.SaveManifestXMLFile(directoryToSaveXml, ref manifestData);
                }
            }

            // Returns the same object it received, which may now hold Id, Thumbnail and
            // IsResultPage from a stored manifest of the same name.
            return manifestData;
        }

        /// <summary>
        /// The checks run in order (null, blank name, installed folder, reserved name), and the
        /// first one that fails throws.
        /// </summary>
        private void ValidateManifestData(ManifestData manifestData)
        {
            if (manifestData == null)
            {
                throw new InvalidObjectException("Manifest data is Invalid.");
            }
            if (string.IsNullOrWhiteSpace(manifestData.Name))
            {
                throw new CmsException("Name is required for manifest.");
            }
            var manifestDirectory = "~/LandingPages/";
            try
            {
                // Any exception while mapping or checking the folder, including the one thrown
                // just below, ends up as the same not-installed CmsException.
                if (!Directory.Exists(Utility.MapPath(manifestDirectory)))
                {
                    Log.WriteError(" Campaign Management Platform is not installed.");
                    throw new CmsException("Campaign Management Platform is not installed.");
                }
            }
            catch (Exception)
            {
                throw new CmsException("Campaign Management Platform is not installed.");
            }

            // A name is reserved if it equals a default name ignoring case, or equals that name
            // with its spaces removed, such as "MenuWithForm" for "Menu with Form".
            var requiredStrings = this._defaultManifestList.Where(s => string.Equals(manifestData.Name, s, StringComparison.CurrentCultureIgnoreCase) || string.Equals(manifestData.Name, s.Replace(" ", ""), StringComparison.CurrentCultureIgnoreCase));
            if ((requiredStrings != null) && (requiredStrings.Any()))
            {
                throw new CmsException("Default Manifests cannot be replaced. Please rename manifest Name.");
            }                 
        }
        #endregion

        #region Private Methods
         
        /// <summary>
        /// The steps run in a fixed order: restore the page, check the folder, resolve the
        /// template, update the folder, then rewrite the widgets. Because the folder is updated
        /// first, a resolver that fails afterwards leaves the folder already pointing at the new
        /// template.
        /// </summary>
        private PageData ProcessUnPackManifestData(ManifestData manifest, long folderId, out long wireframeId, out long templateId, List<DependentData> dependDataList=null)
        {
            var pageData = PageData.Restore(manifest.PageBuilderXml);

            // A page id and a language id that are both 0 mean the XML did not restore to a real
            // page.
            if (pageData.pageID == 0 && pageData.languageID == 0)
            {
                throw new CmsException("Page data was improperly formed");
            }

            FolderData targetFolder;

            try
            {
                targetFolder = this.FolderManager.GetItem(folderId, false);
            }
            catch (Exception ex)
            {
                throw new CmsException("Target folder does not exist", ex);
            }

            if (targetFolder == null)
            {
                throw new CmsException("Target folder does not exist");
            }

            // The template path is required because it is the only key used to find or create the
            // template below.
            if (manifest.LayoutWireframe == null || string.IsNullOrEmpty(manifest.LayoutWireframe.TemplatePath))
            {
                throw new CmsException("Missing manifest=> LayoutWireframe=> TemplatePath in manifest.xml.");
            }

            // Matches templates whose file name equals the manifest's template path exactly.
            var templateFinder = new TemplateCriteria();
            templateFinder.AddFilter(TemplateDataProperty.FileName, CriteriaFilterOperator.EqualTo, manifest.LayoutWireframe.TemplatePath);
            var templateList = TemplateManager.GetList(templateFinder);

            // With no matching template, creating a wireframe for the path also provides the
            // template id. Otherwise the first match is used, together with its wireframe.
            if (templateList.Count == 0)
            {
                WireframeData wireframe = this.WireframeModel.Create(manifest.LayoutWireframe.TemplatePath, "", manifest.LayoutWireframe.Description);
                wireframeId = wireframe.ID;
                templateId = (wireframe.Template as TemplateData).Id;
            }
            else
            {
                templateId = templateList[0].Id;
                wireframeId = this.WireframeModel.FindByTemplateID(templateId).ID;
            }
            // The folder stops inheriting its template and uses this one. The folder returned by
            // Update supplies the id passed to the resolvers.
            targetFolder.IsTemplateInherited = false;
            targetFolder.TemplateId = templateId;

            targetFolder = FolderManager.Update(targetFolder);

            // Uses the same chaining as PackPage, but each resolver gets the target folder id and
            // the caller's dependent data, and the result replaces the manifest's own dependency
            // list.
            for (int i = 0; i < pageData.Widgets.Count; i++)
            {
                var currentwidget = pageData.Widgets[i];

                var resolvedependency = this.ResolverModel.GetResolverInstance(currentwidget.ControlURL).UnpackWidgetDependencies(targetFolder.Id, new DependencyResolverData() { CurrentWidget = currentwidget, DependencyState = manifest.DependencyList, DependentDataList = dependDataList});

                pageData.Widgets[i] = resolvedependency.CurrentWidget;
                manifest.DependencyList = resolvedependency.DependencyState;
            }

            return pageData;
        }

        /// <summary>
        /// Validates before writing anything. The folder name comes from the page title rather than
        /// the manifest name; PackPage sets the two equal.
        /// </summary>
        private void SaveManifestData(PageData pageData, ref ManifestData data)
        {
            this.ValidateManifestData(data);
            try
            {
                if (pageData != null)
                {
                    var directoryToSaveXml = "~/LandingPages/" + this.ValidateAndFormatInvalidChars(pageData.title);
                    string mapPath = string.Empty;
                    try
                    {
                        // A mapping failure is only logged and leaves mapPath empty, so nothing is
                        // written and the caller gets no exception.
                        mapPath = Utility.MapPath(directoryToSaveXml);
                    }
                    catch (Exception)
                    {
                        Log.WriteError("Retrieve Mappath failed for : " + mapPath);
                    }

                    if (string.IsNullOrEmpty(mapPath))
                    {
                        Log.WriteError("Retrieve Mappath failed for : " + mapPath);
                    }
                    else
                    {
                        this.SaveManifestXMLFile(mapPath, ref data);
                    }
                }
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Creates the folder when missing. Before writing, it copies Id, Thumbnail and
        /// IsResultPage from any stored manifest whose name matches ignoring case.
        /// </summary>
        private void SaveManifestXMLFile(string pathToCreate, ref ManifestData data)
        {
            if (!Directory.Exists(pathToCreate))
            {
                Directory.CreateDirectory(pathToCreate);
            }
            var manifestList = this.ManifestDal.GetList();
            if ((manifestList != null) && (manifestList.Any()))
            {
                // A lambda cannot capture a ref parameter, so the loop works on a local copy,
                // which is assigned back to data afterwards.
                var manifestData = data;
                Parallel.For(0, manifestList.Count, (int i, ParallelLoopState state) =>
                {
                    if (manifestData.Name.ToLower() == manifestList[i].Name.ToLower())
                    {
                        manifestData.Id = manifestList[i].Id;
                        manifestData.Thumbnail = manifestList[i].Thumbnail;
                        manifestData.IsResultPage = manifestList[i].IsResultPage;
                    }
                });
                data = manifestData;
            }

            // The manifest is serialized to a string and reloaded as an XmlDocument. Saving the
            // document writes Manifest.xml in the folder and replaces any earlier file there.
            var pageDataXml = PBXmlSerializer.SerializeObject<ManifestData>(null, data);
            if (!string.IsNullOrEmpty(pageDataXml))
            {
                var mapPath = pathToCreate + "/Manifest.xml";
                if (string.IsNullOrEmpty(mapPath))
                {
                    Log.WriteError("Retrieve Mappath failed for : " + mapPath);
                    return;
                }

                var doc = new XmlDocument();
                doc.LoadXml(pageDataXml);
                doc.Save(mapPath);
            }
        }

        private string ValidateAndFormatInvalidChars(string folderTitle)
        {
            return FormatTitle(folderTitle);
        }

        /// <summary>
        /// Replaces each character in BadCharsArray with '_', so "a:b*c" becomes "a_b_c". A null
        /// title throws on the first Replace call.
        /// </summary>
        private string FormatTitle(string title)
        {
            BadCharsArray.ForEach(x => title = title.Replace(x, '_'));

            return title;
        }
        #endregion
    }
}
