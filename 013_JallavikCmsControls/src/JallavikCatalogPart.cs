/*
 * Offers a fixed catalog of up to seven CMS web parts (content block, calendar, collection, blog,
 * form block, threaded discussion and list summary) to the ASP.NET Web Parts framework.
 * Designer-visible properties hold an on/off flag for each kind plus default IDs.
 * GetAvailableWebPartDescriptions reads these to build one description and one ready-made control
 * for each enabled kind. The controls are kept in a table keyed by description ID, which
 * GetWebPart reads later, so a description list must be requested on the same instance before a
 * part can be fetched. Every kind is listed until its flag is turned off.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;

namespace Jallavik.Cms.Controls
{
    [DefaultProperty("Text")]
    [ToolboxData("<{0}:JallavikCatalogPart runat=server></{0}:JallavikCatalogPart>")]
    public class JallavikCatalogPart : CatalogPart
    {
        /// <summary>
        /// Backing stores for the ID properties below; each starts at 0, which matches the
        /// DefaultValue(0) declared on its property.
        /// </summary>
        private long _DefaultCalendarID;
        private long _DefaultContentID;
        private long _DefaultCollectionID;
        private long _BlogID;
        private long _DefaultFormID;
        private long _BoardID;
        private long _DefaultFolderID;

        /// <summary>
        /// Maps each WebPartDescription ID to the control built for it; every
        /// GetAvailableWebPartDescriptions call empties and refills it, and GetWebPart reads from
        /// it.
        /// </summary>
        private Hashtable webparts = new Hashtable();
        /// <summary>
        /// Per-kind switches, all true by default, so every kind appears in the catalog until it is
        /// turned off; the discussion flag is shared by two public properties.
        /// </summary>
        private bool m_ContentBlockControl = true;
        private bool m_CollectionControl = true;
        private bool m_CalendarControl = true;
        private bool m_BlogControl = true;
        private bool m_FormBlockControl = true;
        private bool m_ThreadedDiscussionsControl = true;
        private bool m_ListSummaryControl = true;
        /// <summary>
        /// Values behind the DynamicParameter properties; each starts empty to match the
        /// DefaultValue("") on its property.
        /// </summary>
        private string m_ContentBlockDP = "";
        private string m_CalendarDP = "";
        private string m_CollectionDP = "";
        private string m_FormBlockDP = "";

        public JallavikCatalogPart()
        {
        }

        [Browsable(true)]
        [DefaultValue("Jallavik Catalog Part")]
        [Category("Jallavik")]
        [Description("The descriptive name of the Jallavik Catalog. The title appears as clickable link in the catalog when the Jallavik Catalog is not shown.")]
        public override string Title
        {
            get
            {
                // A null or empty base title falls back to the fixed default, so the catalog link
                // always has text; assigning null or "" brings the default back.
                string title = base.Title;
                if (!string.IsNullOrEmpty(title))
                {
                    return title;
                }
                return "Jallavik Catalog Part";
            }
            set { base.Title = value; }
        }

        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Browsable(true)]
        [DefaultValue("")]
        [Category("Jallavik Content Block")]
        [Description("Select id. When you do, this server control uses the content block passed as a URL parameter.")]
        public string ContentBlockDynamicParameter
        {
            get { return m_ContentBlockDP; }
            set { m_ContentBlockDP = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik Content Block")]
        [Description("Set to True to allow a Content Block Control to appear in the catalog.")]
        public bool EnableContentBlockControl
        {
            get { return m_ContentBlockControl; }
            set { m_ContentBlockControl = value; }
        }

        [Editor(typeof(ContentBlockUITypeEditor), typeof(UITypeEditor))]
        [Browsable(true)]
        [DefaultValue(0)]
        [Category("Jallavik Content Block")]
        [Description("The ID of a content block that appears where you insert this server control.")]
        public long DefaultContentID
        {
            get { return _DefaultContentID; }
            set
            {
                // Negative values are dropped and the previous ID stays, e.g. setting -3 after 15
                // leaves 15; 0 is accepted.
                if (value >= 0L)
                {
                    _DefaultContentID = value;
                }
            }
        }

        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Browsable(true)]
        [DefaultValue("")]
        [Category("Jallavik Collection Control")]
        [Description("To make this collection dynamic, select id. When you do, this server control uses the collection passed as a URL parameter.")]
        public string CollectionDynamicParameter
        {
            get { return m_CollectionDP; }
            set { m_CollectionDP = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik Collection Control")]
        [Description("Set to True to allow a Collection control to appear in the Catalog.")]
        public bool EnableCollectionControl
        {
            get { return m_CollectionControl; }
            set { m_CollectionControl = value; }
        }

        [Browsable(true)]
        [DefaultValue(0)]
        [Editor(typeof(CollectionUITypeEditor), typeof(UITypeEditor))]
        [Category("Jallavik Collection Control")]
        [Description("The ID of a collection that appears where you inserted this server control if no other collection is identified, or is not available.")]
        public long DefaultCollectionID
        {
            get { return _DefaultCollectionID; }
            set
            {
                // Same guard as DefaultContentID: a negative value is ignored and the earlier
                // value is kept.
                if (value >= 0L)
                {
                    _DefaultCollectionID = value;
                }
            }
        }

        [TypeConverter(typeof(DynamicCalendarTypeConverter))]
        [Browsable(true)]
        [DefaultValue("")]
        [Category("Jallavik Calendar Control")]
        [Description("To make this calendar dynamic, select calendar_id. When you do, this server control uses the calendar passed as a URL parameter.")]
        public string CalendarDynamicParameter
        {
            get { return m_CalendarDP; }
            set { m_CalendarDP = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik Calendar Control")]
        [Description("Set to true to allow a Calendar control to appear in the Catalog.")]
        public bool EnableCalendarControl
        {
            get { return m_CalendarControl; }
            set { m_CalendarControl = value; }
        }

        [Editor(typeof(CalendarUITypeEditor), typeof(UITypeEditor))]
        [Browsable(true)]
        [DefaultValue(0)]
        [Category("Jallavik Calendar Control")]
        [Description("The ID number of the calendar that appears where you inserted this server control.")]
        public long DefaultCalendarID
        {
            get { return _DefaultCalendarID; }
            set
            {
                // Same guard as DefaultContentID: a negative value is ignored and the earlier
                // value is kept.
                if (value >= 0L)
                {
                    _DefaultCalendarID = value;
                }
            }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik Blog Control")]
        [Description("Set to True to allow a Blog Control to appear in the catalog.")]
        public bool EnableBlogControl
        {
            get { return m_BlogControl; }
            set { m_BlogControl = value; }
        }

        [Editor(typeof(DefaultBlogIDUITypeEditor), typeof(UITypeEditor))]
        [Browsable(true)]
        [DefaultValue(0)]
        [Category("Jallavik Blog Control")]
        [Description("The ID of the blog in CMS400.NET.")]
        public long BlogID
        {
            get { return _BlogID; }
            // Stored as given, negatives included; the value is copied into the Blog control each
            // time the catalog is built.
            set { _BlogID = value; }
        }

        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Browsable(true)]
        [DefaultValue("")]
        [Category("Jallavik FormBlock Control")]
        [Description("To make this form block dynamic, select ekfrm. When you do, this server control uses the form block passed as a URL parameter.")]
        public string FormBlockDynamicParameter
        {
            get { return m_FormBlockDP; }
            set { m_FormBlockDP = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik FormBlock Control")]
        [Description("Set to True to allow a FormBlock Control to appear in the catalog.")]
        public bool EnableFormBlockControl
        {
            get { return m_FormBlockControl; }
            set { m_FormBlockControl = value; }
        }

        [Editor(typeof(PollUITypeEditor), typeof(UITypeEditor))]
        [Browsable(true)]
        [DefaultValue(0)]
        [Category("Jallavik FormBlock Control")]
        [Description("The ID of a FormBlock that appears where you inserted this server control if no other form block is identified.")]
        public long DefaultFormID
        {
            get { return _DefaultFormID; }
            // Stored as given, negatives included; the value is copied into the FormBlock control
            // each time the catalog is built.
            set { _DefaultFormID = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik ListSummary")]
        [Description("Set to True to allow a ListSummary Control to appear in the catalog.")]
        public bool EnableListSummaryControl
        {
            get { return m_ListSummaryControl; }
            set { m_ListSummaryControl = value; }
        }

        [Editor(typeof(FolderIDUITypeEditor), typeof(UITypeEditor))]
        [Browsable(true)]
        [DefaultValue(0)]
        [Category("Jallavik ListSummary")]
        [Description("The folder that contains the content blocks which appear in the list summary.")]
        public long FolderID
        {
            get { return _DefaultFolderID; }
            set
            {
                // The comparison only skips a redundant store; unlike the guarded default-ID
                // setters, any value, negative included, is kept.
                if (value != _DefaultFolderID)
                {
                    _DefaultFolderID = value;
                }
            }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik Discussion Boards Control")]
        [Description("Set to True to allow a Forum (Discussion Board) control to appear in the catalog.")]
        public bool EnableThreadedDiscussionsControl
        {
            get { return m_ThreadedDiscussionsControl; }
            set { m_ThreadedDiscussionsControl = value; }
        }

        [Browsable(true)]
        [DefaultValue(true)]
        [Category("Jallavik Discussion Boards Control")]
        [Description("Set to True to allow a Forum (Discussion Board) control to appear in the catalog.")]
        public bool EnableDiscussionBoardsControl
        {
            // Alias of EnableThreadedDiscussionsControl: both read and write
            // m_ThreadedDiscussionsControl, so setting either one changes the other.
            get { return m_ThreadedDiscussionsControl; }
            set { m_ThreadedDiscussionsControl = value; }
        }

        [Browsable(true)]
        [DefaultValue(0)]
        [Category("Jallavik Discussion Boards Control")]
        [Description("The ID of the discussion board.")]
        [Editor(typeof(DefaultForumUITypeEditor), typeof(UITypeEditor))]
        public long BoardID
        {
            get { return _BoardID; }
            set { _BoardID = value; }
        }

        public override WebPartDescriptionCollection GetAvailableWebPartDescriptions()
        {
            // Cleared first so the result reflects the current flags and IDs, and so the
            // Hashtable.Add calls below don't throw on keys left by an earlier call.
            webparts.Clear();
            List<WebPartDescription> descriptions = new List<WebPartDescription>();
            try
            {
                WebPartDescription description;
                // Each enabled kind adds a description and a control under the same ID, in this
                // fixed order: content block, calendar, collection, blog, form block, discussion,
                // list summary. The description IDs all differ, so Add never meets a duplicate
                // within one call.
                if (EnableContentBlockControl)
                {
                    description = new WebPartDescription("Jallavik.Cms.Controls.ContentBlock", "Content Block Control", "Content Block Control", "");
                    descriptions.Add(description);
                    ContentBlock contentBlock = new ContentBlock();
                    // Child IDs are this part's ID plus a per-kind suffix, e.g. an ID of "cat"
                    // gives "cat_cb" here, and "cat_cal", "cat_col", "cat_BlogID", "cat_fb",
                    // "cat_fr" and "cat_ls" below.
                    contentBlock.ID = this.ID + "_cb";
                    // The control is not added to any control tree here, so it is given the page
                    // reference directly.
                    contentBlock.Page = this.Page;
                    // The default is copied when the catalog is built; a later change to
                    // DefaultContentID reaches a control only on the next call.
                    contentBlock.DefaultContentID = DefaultContentID;
                    webparts.Add(description.ID, contentBlock);
                }
                if (EnableCalendarControl)
                {
                    description = new WebPartDescription("Jallavik.Cms.Controls.Calendar", "Calendar Control", "Calendar Block Control", "");
                    descriptions.Add(description);
                    Calendar calendar = new Calendar();
                    calendar.ID = this.ID + "_cal";
                    calendar.Page = this.Page;
                    webparts.Add(description.ID, calendar);
                }
                if (EnableCollectionControl)
                {
                    description = new WebPartDescription("Jallavik.Cms.Controls.Collection", "Collection Control", "Collection Block Control", "");
                    descriptions.Add(description);
                    Collection collection = new Collection();
                    collection.ID = this.ID + "_col";
                    collection.Page = this.Page;
                    collection.DefaultCollectionID = DefaultCollectionID;
                    webparts.Add(description.ID, collection);
                }
                if (EnableBlogControl)
                {
                    description = new WebPartDescription("Jallavik.Cms.Controls.Blog", "Blog Control", "Blog Block Control", "");
                    descriptions.Add(description);
                    Blog blog = new Blog();
                    blog.ID = this.ID + "_BlogID";
                    blog.Page = this.Page;
                    blog.BlogID = BlogID;
                    webparts.Add(description.ID, blog);
                }
                if (EnableFormBlockControl)
                {
                    description = new WebPartDescription("Jallavik.Cms.Controls.FormBlock", "Form Block Control", "Form Block Control", "");
                    descriptions.Add(description);
                    FormBlock formBlock = new FormBlock();
                    formBlock.ID = this.ID + "_fb";
                    formBlock.Page = this.Page;
                    formBlock.DefaultFormID = DefaultFormID;
                    webparts.Add(description.ID, formBlock);
                }
                if (EnableThreadedDiscussionsControl)
                {
                    description = new WebPartDescription("Jallavik.Cms.Controls.Forum", "Threaded Discussion Control", "Threaded Discussion Control", "");
                    descriptions.Add(description);
                    Forum forum = new Forum();
                    forum.ID = this.ID + "_fr";
                    forum.Page = this.Page;
                    forum.BoardID = BoardID;
                    webparts.Add(description.ID, forum);
                }
                if (EnableListSummaryControl)
                {
                    description = new WebPartDescription("Jallavik.Cms.Controls.ListSummary", "ListSummary Control", "ListSummary Control", "");
                    descriptions.Add(description);
                    ListSummary listSummary = new ListSummary();
                    listSummary.ID = this.ID + "_ls";
                    listSummary.Page = this.Page;
                    listSummary.FolderID = FolderID;
                    webparts.Add(description.ID, listSummary);
                }
            }
            catch (Exception)
            {
                throw;
            }
            // The collection holds exactly the descriptions whose controls are now in the table;
            // when every flag is off it is empty.
            return new WebPartDescriptionCollection(descriptions);
        }

        public override WebPart GetWebPart(WebPartDescription description)
        {
            WebPart part = null;
            try
            {
                // Returns the control stored under this ID by the last
                // GetAvailableWebPartDescriptions call, the same instance on repeated calls. An ID
                // not in the table gives null from the Hashtable, and the cast keeps it null; a
                // null description throws NullReferenceException.
                part = (WebPart)webparts[description.ID];
            }
            catch (Exception)
            {
                throw;
            }
            return part;
        }
    }
}
