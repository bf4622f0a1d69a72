/*
 * Sets up a web part zone without chrome whose verbs appear in the title bar as images only. The
 * image paths come from the CMS connection at run time, or from configuration at design time.
 * Design time is detected by the absence of any app settings. The Connection property creates the
 * connection lazily and keeps the shared static site path in step with CmsSitePath, which fills
 * that path from the WSPath setting when it is empty.
 */
using System.ComponentModel;
using System.Drawing.Design;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls.WebParts;

namespace Jallavik.Cms.Controls
{
    [DefaultProperty("Text")]
    [ToolboxData("<{0}:JallavikWebPartZone runat=server></{0}:JallavikWebPartZone>")]
    public class JallavikWebPartZone : WebPartZone
    {
        protected CmsConnection _connection;
        protected int _LanguageID;

        public JallavikWebPartZone()
        {
            base.PartChromeType = PartChromeType.None;
            base.WebPartVerbRenderMode = WebPartVerbRenderMode.TitleBar;
            // Each verb keeps an image and gets empty text, so only the icon shows. GetImagePath
            // runs here before any Page is attached, so GetAppSetting reads ConfigurationManager.
            base.RestoreVerb.ImageUrl = GetImagePath() + "pers_collapsed.gif";
            base.RestoreVerb.Text = "";
            base.MinimizeVerb.ImageUrl = GetImagePath() + "pers_expanded.gif";
            base.MinimizeVerb.Text = "";
            base.EditVerb.ImageUrl = GetImagePath() + "pers_edit.gif";
            base.EditVerb.Text = "";
            base.CloseVerb.ImageUrl = GetImagePath() + "pers_x.gif";
            base.CloseVerb.Text = "";
            base.DeleteVerb.ImageUrl = GetImagePath() + "pers_delete.gif";
            base.DeleteVerb.Text = "";
        }

        private string GetImagePath()
        {
            string imagePath = "";
            if (DesignTime)
            {
                string sitePath = GetAppSetting("ek_sitePath");
                // A missing value or a sentinel string from GetAppSetting falls back to
                // "~/workarea"; otherwise the app path is appended, e.g. "/site/" + "workarea/" is
                // trimmed to "/site/workarea", giving "/site/workarea/images/application/".
                if (sitePath == null || sitePath == "CONFIG NULL" || sitePath == "APP NULL")
                {
                    sitePath = "~/workarea";
                }
                else
                {
                    sitePath += GetAppSetting("ek_appPath");
                }
                sitePath = sitePath.TrimEnd('/');
                imagePath = sitePath + "/images/application/";
            }
            else
            {
                // At run time the path comes from the connection's API object, cast to CommonApi.
                imagePath = ((CommonApi)Connection.api).AppImgPath;
            }
            return imagePath;
        }

        protected CmsConnection Connection
        {
            get
            {
                if (_connection == null)
                {
                    _connection = new CmsConnection();
                    // A language ID of 0 or 1 is not applied, so the new connection keeps its own
                    // setting.
                    if (_LanguageID != 0 && 1 != _LanguageID && _connection != null)
                    {
                        _connection.LanguageID = _LanguageID;
                    }
                }
                // Runs on every access, so a changed CmsSitePath is pushed to the static site path
                // before the connection is used.
                if (CmsConnection.GetSitePath() != CmsSitePath)
                {
                    CmsConnection.SetSitePath(CmsSitePath);
                }
                return _connection;
            }
            set { _connection = value; }
        }

        protected bool DesignTime
        {
            get
            {
                if (System.Configuration.ConfigurationManager.AppSettings.Count == 0)
                {
                    return true;
                }
                return false;
            }
        }

        [Browsable(false)]
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Editor(typeof(SelectWSUITypeEditor), typeof(UITypeEditor))]
        [Description("DESIGN TIME ONLY: Used to find the web service required to access the CMS in Design Time.")]
        public string CmsSitePath
        {
            get
            {
                if (CmsConnection.GetSitePath() == null || CmsConnection.GetSitePath().Equals(string.Empty))
                {
                    CmsConnection.SetSitePath(GetAppSetting("WSPath"));
                }
                return CmsConnection.GetSitePath();
            }
            set { CmsConnection.SetSitePath(value); }
        }

        protected string GetAppSetting(string name)
        {
            // In a designer, web.config is opened through IWebApplication; "APP NULL" and "CONFIG
            // NULL" mark a missing service or configuration, and GetImagePath checks for both.
            if (this.Page != null && this.Page.Site != null && this.Page.Site.DesignMode)
            {
                IWebApplication webApp = (IWebApplication)this.Page.Site.GetService(typeof(IWebApplication));
                if (webApp != null)
                {
                    System.Configuration.Configuration config = webApp.OpenWebConfiguration(true);
                    if (config != null)
                    {
                        return config.AppSettings.Settings[name].Value;
                    }
                    return "CONFIG NULL";
                }
                return "APP NULL";
            }
            return System.Configuration.ConfigurationManager.AppSettings[name];
        }
    }
}
