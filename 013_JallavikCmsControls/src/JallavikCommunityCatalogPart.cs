/*
 * Builds a catalog of community web parts with one entry for each forum folder and each blog
 * folder that the content API returns, instead of one fixed entry per kind. Each call rebuilds a
 * table that maps a description ID to a prepared Forum or Blog control, and GetWebPart reads that
 * table later, so descriptions must be requested first on the same instance. When the community
 * feature is not licensed, the catalog is empty and its title shows the connection's error
 * message. In design mode it is also empty.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;

namespace Jallavik.Cms.Controls
{
    [DefaultProperty("Text")]
    [ToolboxData("<{0}:JallavikCommunityCatalogPart runat=server></{0}:JallavikCommunityCatalogPart>")]
    public class JallavikCommunityCatalogPart : CatalogPart
    {
        private ContentAPI _RefContentApi;
        private CmsConnection _Connection = new CmsConnection();
        private Hashtable _WebParts = new Hashtable();
        private bool _EnableBlogs = true;
        private bool _EnableForums = true;

        public JallavikCommunityCatalogPart()
        {
        }

        protected ContentAPI RefContentApi
        {
            get
            {
                // Created on first use and reused for the rest of this instance's life.
                if (_RefContentApi == null)
                {
                    _RefContentApi = new ContentAPI();
                }
                return _RefContentApi;
            }
        }

        protected CmsConnection Connection
        {
            get { return _Connection; }
        }

        protected Hashtable WebParts
        {
            get { return _WebParts; }
        }

        [Browsable(true)]
        [DefaultValue("Jallavik Catalog Part")]
        [Category("Jallavik")]
        [Description("The descriptive name of the Jallavik Community Catalog. The title appears as clickable link in the catalog when the Jallavik Catalog is not shown. The default title is Jallavik Community Catalog Part.")]
        public override string Title
        {
            get
            {
                if (!string.IsNullOrEmpty(base.Title))
                {
                    return base.Title;
                }
                return "Jallavik Community Catalog Part";
            }
            set { base.Title = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik")]
        [Description("When set to True, the option to add a blog control to a Web part is available.")]
        public bool EnableBlogs
        {
            get { return _EnableBlogs; }
            set { _EnableBlogs = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik")]
        [Description("When set to True, the option to add a Forum (Discussion Board) to a Web part is available.")]
        public bool EnableForums
        {
            get { return _EnableForums; }
            set { _EnableForums = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik")]
        [Description("When set to True, the option to add a Forum (Discussion Board) to a Web part is available.")]
        public bool EnableDiscussionBoards
        {
            get { return _EnableForums; }
            set { _EnableForums = value; }
        }

        public override WebPartDescriptionCollection GetAvailableWebPartDescriptions()
        {
            // Cleared before the license and design-mode checks, so an early empty return also
            // leaves GetWebPart with nothing to find.
            WebParts.Clear();
            if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.Community, true))
            {
                // Overwrites Title on this instance, so the message stays in place through later
                // calls.
                Title = string.Format(Connection.GetMessage("feature locked error"));
                return new WebPartDescriptionCollection();
            }
            if (this.DesignMode)
            {
                return new WebPartDescriptionCollection();
            }
            List<WebPartDescription> descriptions = new List<WebPartDescription>();
            WebPartDescription description;
            // Both lists start empty, so a skipped or failed fetch simply adds no entries.
            FolderData[] forums = new FolderData[0];
            FolderData[] blogs = new FolderData[0];
            if (EnableForums)
            {
                // Any exception from the API leaves forums empty, so one failing fetch does not
                // stop the blogs from being listed.
                try
                {
                    forums = RefContentApi.GetAllForums();
                }
                catch
                {
                }
            }
            if (EnableBlogs)
            {
                try
                {
                    blogs = RefContentApi.GetAllBlogs();
                }
                catch
                {
                }
            }
            if (forums.Length != 0 && EnableForums)
            {
                foreach (FolderData folder in forums)
                {
                    Forum forum = new Forum();
                    // Each folder ID makes the control ID and the description ID unique. For
                    // example, catalog "cat" with forum 12 gives "cat_forum_12" and
                    // "Jallavik.Cms.Controls.Forum.12".
                    forum.ID = string.Concat(this.ID, "_forum_", folder.Id);
                    forum.Page = this.Page;
                    forum.BoardID = folder.Id;
                    description = new WebPartDescription(string.Concat("Jallavik.Cms.Controls.Forum.", folder.Id), folder.Name + " [Forum]", folder.Description, "");
                    descriptions.Add(description);
                    // A folder ID that repeats in the list adds a second description but keeps the
                    // first control, since Hashtable.Add would throw on the repeated key.
                    if (!WebParts.Contains(description.ID))
                    {
                        WebParts.Add(description.ID, forum);
                    }
                }
            }
            // Blogs are listed after all forums, with IDs in the "_blog_" and ".Blog." forms, e.g.
            // blog 7 in catalog "cat" gives "cat_blog_7" and "Jallavik.Cms.Controls.Blog.7".
            if (blogs.Length != 0 && EnableBlogs)
            {
                foreach (FolderData folder in blogs)
                {
                    Blog blog = new Blog();
                    blog.ID = string.Concat(this.ID, "_blog_", folder.Id);
                    blog.Page = this.Page;
                    blog.BlogID = folder.Id;
                    description = new WebPartDescription(string.Concat("Jallavik.Cms.Controls.Blog.", folder.Id), folder.Name + " [Blog]", folder.Description, "");
                    descriptions.Add(description);
                    if (!WebParts.Contains(description.ID))
                    {
                        WebParts.Add(description.ID, blog);
                    }
                }
            }
            return new WebPartDescriptionCollection(descriptions);
        }

        public override WebPart GetWebPart(WebPartDescription description)
        {
            WebPart part = null;
            try
            {
                // Returns null for any ID that the last GetAvailableWebPartDescriptions call did
                // not put in the table.
                part = (WebPart)WebParts[description.ID];
            }
            catch (Exception)
            {
                throw;
            }
            return part;
        }
    }
}
