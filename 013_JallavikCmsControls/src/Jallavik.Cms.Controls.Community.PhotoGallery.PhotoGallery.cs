/*
 * Shows a community photo gallery for a user or group by loading that owner's photo taxonomy, with
 * its items, one level deep. OnInit registers the scripts and the chosen stylesheet before base
 * initialization. Fill rebuilds output only when the control is Dirty and CallBackCheck passes,
 * through ReadAll then BuildOutput, and then marks it clean. ReadAll checks the Community license,
 * finds the taxonomy, loads it with paging totals, caches it and picks a default template. Every
 * failure path in ReadAll sets a message and clears Dirty, so that read stops without loading
 * anything.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Security.Permissions;
using System.ComponentModel;
using System.Xml.Serialization;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.API;
using Jallavik.Cms.DataIO;
using TaxonomyType = Jallavik.Cms.Common.EkEnumeration.TaxonomyType;

namespace Jallavik.Cms.Controls
{
    [DefaultProperty("DefaultUserID"), ToolboxData("<{0}:PhotoGallery runat=server></{0}:PhotoGallery>")]
    public class PhotoGallery : CommunityDocuments
    {
        /// <summary>
        /// Search is disabled and all client resources are registered before base.OnInit runs.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            base.EnableSearch = false;
            _type = GetType().ToString();
            Page.ClientScript.RegisterClientScriptResource(GetType(), "Jallavik.Cms.Controls.Community.PhotoGallery.PhotoGallery.js");
            JS.RegisterJSInclude(this, JS.ManagedScript.JallavikJS);
            RegisterJQueryScript();
            RegisterThickBoxScript();
            RegisterThickBoxCSS();
            RegisterDmsMenuCSS();
            RegisterDmsMenuScript();

            // "None" registers no stylesheet, "User Default" registers the managed Community
            // sheet, and any other value is resolved as a URL.
            if (Stylesheet != "None")
            {
                if (Stylesheet != "User Default")
                {
                    string ekCommStyle = ResolveUrl(Stylesheet);
                    // Path separators and ':' and '?' become underscores to form the registration
                    // name, e.g. "/site/css/a.css" gives "_site_css_a.css".
                    string regName = ekCommStyle.Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace("?", "_");
                    RegisterStylesheet(ekCommStyle, regName);
                }
                else
                {
                    RegisterStylesheet(API.Css.ManagedStyleSheet.Community);
                }
            }
            base.OnInit(e);
        }

        public override void Fill()
        {
            // Output is rebuilt only when Dirty and CallBackCheck both pass, and SetClean stops
            // later calls from rebuilding again. base.Fill runs in every case.
            if (this.Dirty && this.CallBackCheck())
            {
                this._FillCount++;
                this.ReadAll();
                this.BuildOutput();
                this.SetClean();
            }
            base.Fill();
        }
        protected override void ReadAll()
        {
            // Without the Community feature, the locked message goes to Text at design time and to
            // _Error at run time.
            if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.Community, RunTime))
            {
                if (DesignTime)
                {
                    Text = string.Format(Connection.GetMessage("feature locked error"));
                }
                else
                {
                    _Error = string.Format(Connection.GetMessage("feature locked error"));
                }
                Dirty = false;
                return;
            }
            long id = 0;
            int myLanguage = Connection.ContentLanguage();

            // A language of -1 is replaced by the API default, but only at run time.
            if (myLanguage == -1 && DesignTime == false)
            {
                myLanguage = ((CommonApi)Connection.api).DefaultContentLanguage;
            }
            TaxonomyRequest taxonomyRequest = new TaxonomyRequest();
            // With no preset TaxonomyId, the gallery is the "Photos" taxonomy under the owner's
            // id. For example, user 42 gives "\42\Photos", looked up with 1, while groups are
            // looked up with 2.
            if (TaxonomyId == 0)
            {
                if (ObjectType == CommunityDocumentsObjectType.Group)
                {
                    id = GetGroupID();
                    string pickPath = "\\" + id + "\\Photos";
                    id = Connection.GetTaxonomyIdByPath(pickPath, 2);
                    taxonomyType = TaxonomyType.Group;
                }
                else
                {
                    id = GetUserID();
                    string pickPath = "\\" + id + "\\Photos";
                    id = Connection.GetTaxonomyIdByPath(pickPath, 1);
                    taxonomyType = TaxonomyType.User;
                }

                TaxonomyId = id;
                // A lookup result of 0 means the owner has no gallery. The user message names the
                // current user, not the looked-up one.
                if (id == 0)
                {
                    if (ObjectType == CommunityDocumentsObjectType.Group)
                    {
                        Text = string.Format(Connection.GetMessage("msg no group photogallery"));
                    }
                    else
                    {
                        Text = string.Format(Connection.GetMessage("msg no user photogallery"), Connection.UserName());
                    }
                    Dirty = false;
                    return;
                }
                if (ObjectType == CommunityDocumentsObjectType.Group)
                {
                    TaxonomyGroupId = this.GetGroupID();
                    taxonomyRequest.TaxonomyType = TaxonomyType.Group;
                    _communityDocumentsObjcetType = CommunityDocumentsObjectType.Group;
                }
                else
                {
                    this.TaxonomyUserId = this.GetUserID();
                    taxonomyRequest.TaxonomyType = TaxonomyType.User;
                    _communityDocumentsObjcetType = CommunityDocumentsObjectType.User;
                }
                this.TaxonomyId = id;
                // A numeric __taxonomyid in the query string replaces id, while TaxonomyId keeps
                // the root. A non-numeric value makes Convert.ToInt64 throw.
                if (RunTime && HttpContext.Current.Request.QueryString["__taxonomyid"] != null)
                {
                    long taxid = Convert.ToInt64(HttpContext.Current.Request.QueryString["__taxonomyid"]);
                    if (taxid != id)
                    {
                        id = taxid;
                    }
                }
            }

            EnableSearch = false;
            DynamicParameter = base.DynamicParameter;
            _type = GetType().ToString();
            taxonomyRequest.IncludeItems = true;
            taxonomyRequest.Depth = 1;
            ShowAllChecked = true;
            ShowCount = true;

            if (CallBackCheck())
            {
                // id stays 0 only when TaxonomyId was preset and the lookup block was skipped, so
                // the preset TaxonomyId is requested here.
                if (id == 0 && TaxonomyId != 0)
                {
                    taxonomyRequest.TaxonomyId = TaxonomyId;
                    if (ObjectType == CommunityDocumentsObjectType.Group)
                    {
                        taxonomyRequest.TaxonomyType = TaxonomyType.Group;
                    }
                    else
                    {
                        taxonomyRequest.TaxonomyType = TaxonomyType.User;
                    }
                }
                else
                {
                    taxonomyRequest.TaxonomyId = id;
                }
                GetRequestData(ref taxonomyRequest, false);
            }
            else
            {
                GetRequestData(ref taxonomyRequest, true);
            }
            taxonomyRequest.TaxonomyLanguage = myLanguage;
            this._taxonomydata = Connection.LoadTaxonomy(ref taxonomyRequest);
            // A null result or a TaxonomyId of 0 is treated as no gallery.
            if (this._taxonomydata == null || this._taxonomydata.TaxonomyId == 0)
            {
                Text = string.Format(Connection.GetMessage("msg no user photogallery"), Connection.UserName());
                Dirty = false;
                return;
            }
            // LoadTaxonomy takes the request by ref, so the paging totals are read back from it
            // afterwards.
            _totalPages = taxonomyRequest.TotalPages;
            _totalRecords = taxonomyRequest.RecordsAffected;
            if (Cache.Cacheable())
            {
                Cache.PutCache(_identifier, _taxonomydata, CacheInterval);
            }
            // The bundled PhotoGallery.ekml template is used only when neither DisplayXslt nor
            // MarkupLanguage is set.
            if (DisplayXslt == "" && this.MarkupLanguage == "")
            {
                MarkupLanguage = ((CommonApi)Connection.api).ApplicationPath + "template/PhotoGallery/PhotoGallery.ekml?workareapath=" + _appPath;
            }
            base.ReadAll();
        }
    }
}
