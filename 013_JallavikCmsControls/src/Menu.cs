/*
 * Renders a managed menu as a web control: it works out which menu to show, fetches that menu's
 * data as XML, transforms the XML with a chosen XSLT and writes the result. RenderContents calls
 * Fill. Fill either restores menu data, XML and rendered text from a per-user cache entry, or
 * calls ReadAll and then BuildOutput and stores a new entry. BuildOutput asks GetDisplay for
 * markup, and GetDisplay chooses between an XSLT document set on the control and one of two
 * built-in stylesheets picked by DisplayXslt. The menu id comes from DefaultMenuID or from the
 * query-string key named by DynamicParameter. Changing the menu id, stylesheet name or cache
 * interval marks the control dirty, so the next Fill runs again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls;
using Jallavik.Cms.Common;
using static Jallavik.Cms.UI.CommonUI.ApiSupport;
using Jallavik.Cms.Controls;
using ExtFunc = Jallavik.Cms.Common.EkFunctions;
using Jallavik.Cms.Content;
using Jallavik.Cms.ToolBar;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Designer metadata: the toolbox tag template, DefaultMenuID as the property selected first in
	/// the property grid, and nested markup kept as child controls.
	/// </summary>
	[
	ToolboxData("<{0}:Menu runat=server></{0}:Menu>"),
	DefaultProperty("DefaultMenuID"),
	PersistChildren(true)
	]
	public class Menu : EkXsltBase
	{
        /// <summary>
        /// Menu id set in markup or the designer; it stays 0 until assigned. It is used directly
        /// when the menu is static, and as the fallback when the dynamic query-string value is
        /// missing or does not convert.
        /// </summary>
        private long _MenuID = 0;
        /// <summary>
        /// Name of the query-string key that supplies a dynamic menu id. An empty value, or one
        /// matching the converter's second standard value, makes the menu static.
        /// </summary>
        private string _DynamicParameter = "";
        /// <summary>
        /// Stylesheet name, compared against the XsltMenuTypeConverter standard values. Index 0
        /// selects no built-in stylesheet, index 1 the list sample and index 2 the tree sample.
        /// </summary>
        private string _Xslt = "SampleMenu";
		/// <summary>
		/// Holds the last key built by GetIdentifier; each call overwrites it.
		/// </summary>
		private string _identifier = "";

		/// <summary>
		/// Held per instance, so concurrent requests never share it; it starts clear, and the
		/// first tree-menu render of this instance sets it.
		/// </summary>
		private bool s_bRenderedInclude = false;

		/// <summary>
		/// Menu data from the connection or from a cache hit; Fill writes a cache entry only when
		/// this is non-null.
		/// </summary>
		protected Jallavik.Cms.UI.CommonUI.ApiSupport.MenuDataResult m_menuData = null;

		/// <summary>
		/// Filled by reference in GetMenuData or copied from a cache entry. While it is true, Fill
		/// stores no cache entry.
		/// </summary>
		private bool _privateExists = false;
		/// <summary>
		/// Raw designer/markup setting; the run-time getter may still report true when this is
		/// false.
		/// </summary>
		private bool _SuppressAddEdit = false;
		/// <summary>
		/// Style sheet path relative to site root; RegisterCssTag does nothing while it is empty.
		/// </summary>
		private string m_Stylesheet = "";
		/// <summary>
		/// File name appended to the application's csslib folder to form the second path handed to
		/// RegisterCSS.
		/// </summary>
		private string m_DefaultStylesheet = "";

		[
		Category("Jallavik"), 
		Description("Gets or Sets the Default MenuID for this Control."),
		Bindable(true),
		DefaultValue(0),
		Editor(typeof(MenuUITypeEditor), typeof(UITypeEditor))
		]
		public long DefaultMenuID
		{
			get
			{
				return _MenuID;
			}
			set
			{
				// Only a real change marks the control dirty, so assigning the id it already has
				// causes no refetch on the next Fill.
				if (_MenuID != value)
				{
					SetDirty();
					_MenuID = value;

					// Runs after the field is updated so the designer pass sees the new id.
					DesignTimeFill();
				}
			}
		}

		[
		Category("Jallavik"), 
		Description("The parameter to query for a Dynamic Menu."),
		Bindable(true),
		DefaultValue("None - Use Default"),
		TypeConverter(typeof(DynamicMenuTypeConverter))
		]
		public string DynamicParameter
		{
			get
			{
				return _DynamicParameter;
			}
			set
			{
				// The check runs before the assignment; if it throws, the field keeps its previous
				// value.
				CheckForSpecialChars("DynamicParameter", value);
				_DynamicParameter = value;
			}
		}

		[
		Category("Jallavik"), 
		Description("The Xslt to use to render the Menu"),
		Bindable(true), 
		TypeConverter(typeof(XsltMenuTypeConverter)),
		DefaultValue("SampleMenu")
		]
		public override string DisplayXslt
		{
			get
			{
				return _Xslt;
			}
			set
			{
				// Assigning the same name again leaves the rendered Text alone.
				if (_Xslt != value)
				{
					SetDirty();
					// BuildOutput rebuilds only when Text is blank, so without this line the
					// markup produced with the previous stylesheet would be reused.
					Text = string.Empty;
					_Xslt = value;

					DesignTimeFill();
				}
			}
		}

		[
		Category("Jallavik"), 
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
		Bindable(true), 
		DefaultValue(0)
		]
		public virtual double CacheInterval
		{
			get
			{
				// Backed by the base class field, in seconds, and passed straight to GetMenuData
				// and PutCache.
				return base._CacheInterval;
			}
			set
			{
				// A changed interval marks the control dirty, so Fill runs again on the next
				// render.
				if (_CacheInterval != value)
				{
					_CacheInterval = value;
					SetDirty();

					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Setting this property to true causes the menu to hide the Add and Edit
		/// buttons for the menu. It is defaulted to false.
		/// </summary>
		[
		Category("Jallavik"), 
		Description("Setting this property to true causes the menu to hide the Add and Edit buttons for the menu. It is defaulted to false."),
		Bindable(true), 
		DefaultValue(false)
		]
		public virtual bool SuppressAddEdit
		{
			get
			{
				// The designer reads only the stored flag and never touches the connection.
				if (DesignTime)
				{
					return this._SuppressAddEdit;
				}
				else
				{
					// At run time the buttons are also suppressed whenever the request has borders
					// turned off. Example: stored false with ShowBorders false gives true; stored
					// true always gives true.
					return (this._SuppressAddEdit || (!Connection.contentapi.RequestInformationRef.ShowBorders));
				}
			}
			set
			{
				if (_SuppressAddEdit != value)
				{
					_SuppressAddEdit = value;
				}
			}
		}

		[
		Category("Jallavik"),
		Description("Specify the style sheet relative to site root. Leave blank for default."),
		Bindable(true),
        TypeConverterAttribute(typeof(StringConverter))
		]
		public virtual string Stylesheet
		{
			get
			{
				return m_Stylesheet;
			}
			set
			{
				m_Stylesheet = value;
			}
		}

		/// <summary>
		/// Recomputed on every read, so in dynamic mode each read consults the query string again.
		/// </summary>
		protected long MenuID
		{
			get
			{
				return GetMenuID();
			}
		}

		/// <summary>
		/// True when DynamicParameter, trimmed, is empty or equals the converter's second standard
		/// value. A value of only spaces therefore counts as static. A new converter is built on
		/// every read.
		/// </summary>
		protected bool Static
		{
			get
			{
				DynamicMenuTypeConverter converter = new DynamicMenuTypeConverter();
				TypeConverter.StandardValuesCollection svc = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

				// Both comparisons trim DynamicParameter, so surrounding spaces never make the
				// menu dynamic.
				if ((svc[1].ToString() == this.DynamicParameter.Trim()) || (this.DynamicParameter.Trim() == string.Empty))
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}
		/// <summary>
		/// Hidden from the property grid and from IntelliSense; subclasses set it to choose the
		/// fallback csslib file.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected string DefaultStylesheet
		{
			get
			{
				return m_DefaultStylesheet;
			}
			set
			{
				m_DefaultStylesheet = value;
			}
		}
		/// <summary>
		/// Read by the tree sample stylesheet, which embeds it as the sitepath parameter.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected string SitePath
		{
			get
			{
				if (_sitePath == null)
				{
					// Computed once and then served from _sitePath. The designer gets an empty
					// string and never reaches the connection.
					_sitePath = (DesignTime) ? "" : Connection.api.SitePath;
				}
				return _sitePath;
			}
		}

		/// <summary>
		/// Prefix for the icon and script URLs that the tree sample and WrapJSInclude emit.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected string AppPath
		{
			get
			{
				if (_appPath == null)
				{
					// Cached after the first read, like SitePath; the designer gets an empty
					// string.
					_appPath = (DesignTime) ? "" : ((CommonApi)Connection.api).ApplicationPath;
				}
				return _appPath;
			}
		}

		/// <summary>
		/// Reads the key named by DynamicParameter from the query string. Example: with
		/// DynamicParameter "menu", ?menu=42 gives 42, while a missing key or ?menu=abc gives
		/// DefaultMenuID.
		/// </summary>
		private long GetDynamicMenuID()
		{
			try
			{
				if (this.Page.Request.QueryString[this.DynamicParameter] != null)
				{
					// Convert.ToInt64 throws on non-numeric or out-of-range text; the catch below
					// turns that into the default id.
					return Convert.ToInt64(this.Page.Request.QueryString[this.DynamicParameter]);
				}
				
				return this.DefaultMenuID;
			}
			catch
			{
				return this.DefaultMenuID;
			}
		}

		protected long GetMenuID()
		{
			// Checked first so the designer never reaches Page.Request.
			if (DesignTime)
			{
				return(this.DefaultMenuID);
			}
			else if (Static)
			{
				return(this.DefaultMenuID);
			}
			else
			{
				// Only a run-time control whose DynamicParameter is set to a real key takes this
				// branch.
				return(GetDynamicMenuID());
			}
		}

		private string GetIdentifier()
		{
			// Builds the cache key from a hash of the stylesheet name, the menu id, the language
			// and the user id, so each combination gets its own entry. Example: menu 12, language
			// 1033 and user 7 give menu_<hash>_121033_7. The result is also stored in _identifier.
			return(_identifier = "menu_" + EkFunctions.GetComputeHash(this.DisplayXslt) + "_" + this.MenuID.ToString() + this.LanguageID.ToString() + "_" + this.Connection.UserID().ToString());
		}

		protected void ReadAll()
		{
			// In the designer with no web service available, nothing is fetched.
			if (!CmsConnection.WSExists && DesignTime)
			{
				return;
			}
		    try
		    {
                
		        // Outside run time, m_menuData and XmlDoc keep whatever they held before.
		        if(RunTime == false)
		        {
		            return;
        
		        }
		        // _privateExists goes by reference so the call can report private content; Fill
		        // later reads it to decide whether to cache.
		        m_menuData = Connection.GetMenuData(MenuID, Language, SuppressAddEdit, CacheInterval, ref _privateExists);
		        // The XML document built here is the input for every transform in GetDisplay.
		        XmlDoc = Connection.GetMenu(m_menuData);
		       
            }
		    catch (Exception)
		    {
		        
		    }
		}

		/// <summary>
		/// Built-in list stylesheet. The root item's Menu becomes a heading (image and/or title,
		/// linked when Link has text) followed by a ul of its Items. Each Item becomes an li whose
		/// ItemType selects an external href, a script onclick or an ordinary href.
		/// </summary>
		private string GetMenuSample()
		{
			StringBuilder sampleXSLTBuilder = new StringBuilder();
			sampleXSLTBuilder.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			sampleXSLTBuilder.Append("<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\">\n");
			sampleXSLTBuilder.Append("<xsl:output method=\"xml\" version=\"1.0\" encoding=\"UTF-8\" indent=\"yes\" omit-xml-declaration=\"yes\"/>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"/\">\n");
			sampleXSLTBuilder.Append("	<xsl:apply-templates select=\"MenuDataResult/Item\"/>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"Item[parent::MenuDataResult]\">\n");
			sampleXSLTBuilder.Append("	<xsl:call-template name=\"makelist\"/>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"Item[child::Menu]\">\n");
			sampleXSLTBuilder.Append("	<li>\n");
			sampleXSLTBuilder.Append("		<xsl:apply-templates select=\"Menu\"/>\n");
			sampleXSLTBuilder.Append("	</li>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template name=\"makelist\" match=\"Menu\">\n");
			sampleXSLTBuilder.Append("	<xsl:choose>\n");
			// A Menu whose Link is empty shows its image (with ImageOverride True, the image
			// only), otherwise an optional image plus the title in an anchor pointing at '#'.
			sampleXSLTBuilder.Append("		<xsl:when test=\"Link=''\">\n");
			sampleXSLTBuilder.Append("			<xsl:choose>\n");
			sampleXSLTBuilder.Append("				<xsl:when test=\"ImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					</img>\n");
			sampleXSLTBuilder.Append("				</xsl:when>	\n");
			sampleXSLTBuilder.Append("				<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					<xsl:if test=\"not(Image='')\">\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						</img><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("					</xsl:if>\n");
			sampleXSLTBuilder.Append("					<a><xsl:attribute name=\"href\">#</xsl:attribute><xsl:value-of select=\"Title\"/></a>\n");
			sampleXSLTBuilder.Append("				</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("			</xsl:choose>\n");
			sampleXSLTBuilder.Append("		</xsl:when>\n");
			// A Menu with no Link element at all renders no heading, but the ul of its items below
			// still renders.
			sampleXSLTBuilder.Append("		<xsl:when test=\"not(Link)\">\n");
			sampleXSLTBuilder.Append("		</xsl:when>\n");
			sampleXSLTBuilder.Append("		<xsl:otherwise>	\n");
			sampleXSLTBuilder.Append("			<xsl:choose>\n");
			sampleXSLTBuilder.Append("				<xsl:when test=\"ImageOverride='True'\">\n");
			// With ImageOverride True, the linked image stands in for the title text.
			sampleXSLTBuilder.Append("					<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',Link)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						</img>\n");
			sampleXSLTBuilder.Append("					</a>	\n");
			sampleXSLTBuilder.Append("				</xsl:when>		\n");
			sampleXSLTBuilder.Append("				<xsl:otherwise>\n");
			// Without the override, a non-empty Image adds a linked image before the linked title.
			sampleXSLTBuilder.Append("					<xsl:if test=\"not(Image='')\">\n");
			sampleXSLTBuilder.Append("						<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',Link)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						</img>");
			sampleXSLTBuilder.Append("						</a><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("					</xsl:if>\n");
			sampleXSLTBuilder.Append("					<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',Link)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<xsl:value-of select=\"Title\"/>\n");
			sampleXSLTBuilder.Append("					</a>	\n");
			sampleXSLTBuilder.Append("				</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("			</xsl:choose>\n");
			sampleXSLTBuilder.Append("		</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("	</xsl:choose>\n");
			// The child list is emitted after the heading, whichever heading branch ran.
			sampleXSLTBuilder.Append("	<ul><xsl:apply-templates select=\"Item\"/></ul>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"Item\">\n");
			sampleXSLTBuilder.Append("<xsl:variable name=\"targetLoc\">\n");
			sampleXSLTBuilder.Append("<xsl:choose>\n");
			// Maps ItemTarget to a frame target: 1 to _blank, 3 to _parent, 4 to _top; any other
			// value, or a missing element, gives _self.
			sampleXSLTBuilder.Append("	<xsl:when test=\"ItemTarget='1'\">_blank</xsl:when>\n");
			sampleXSLTBuilder.Append("	<xsl:when test=\"ItemTarget='3'\">_parent</xsl:when>\n");
			sampleXSLTBuilder.Append("	<xsl:when test=\"ItemTarget='4'\">_top</xsl:when>\n");
			sampleXSLTBuilder.Append("	<xsl:otherwise>_self</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("</xsl:choose>\n");
			sampleXSLTBuilder.Append("</xsl:variable>\n");
			sampleXSLTBuilder.Append("	<xsl:choose>\n");
			// Items with an empty ItemLink render as plain text in an li but still recurse into
			// nested Item and Menu nodes.
			sampleXSLTBuilder.Append("		<xsl:when test=\"ItemLink=''\">\n");
			sampleXSLTBuilder.Append("			<li>\n");
			sampleXSLTBuilder.Append("				<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("				<xsl:apply-templates select=\"Item|Menu\"/>\n");
			sampleXSLTBuilder.Append("			</li>\n");
			sampleXSLTBuilder.Append("		</xsl:when>\n");
			sampleXSLTBuilder.Append("		<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("			<li>");
			sampleXSLTBuilder.Append("			<xsl:choose>\n");
			// External links put ItemLink into href unchanged, together with the computed target.
			sampleXSLTBuilder.Append("				<xsl:when test=\"ItemType='ExternalLink'\">\n");
			sampleXSLTBuilder.Append("					<xsl:choose>\n");
			sampleXSLTBuilder.Append("						<xsl:when test=\"ItemImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"ItemLink\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:when>	\n");
			sampleXSLTBuilder.Append("						<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("							<xsl:if test=\"not(ItemImage='')\">\n");
			sampleXSLTBuilder.Append("								<a><xsl:attribute name=\"href\"><xsl:value-of select=\"ItemLink\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("										<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("										<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								</img></a><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("							</xsl:if>\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"ItemLink\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					</xsl:choose>\n");
			sampleXSLTBuilder.Append("				</xsl:when>\n");
			// Script items put ItemLink into onclick after "Javascript:", followed by ";return
			// false;", with href "#", so the page does not navigate.
			sampleXSLTBuilder.Append("				<xsl:when test=\"ItemType='Javascript'\">\n");
			sampleXSLTBuilder.Append("					<a>");
			sampleXSLTBuilder.Append("					<xsl:attribute name=\"onclick\">Javascript:<xsl:value-of select=\"ItemLink\"/>;return false;</xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<xsl:attribute name=\"href\">#</xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("					</a>\n");
			sampleXSLTBuilder.Append("				</xsl:when>\n");
			// All other item types build href from concat('', ItemLink), which gives the ItemLink
			// text.
			sampleXSLTBuilder.Append("				<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					<xsl:choose>\n");
			sampleXSLTBuilder.Append("						<xsl:when test=\"ItemImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',ItemLink)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:when>	\n");
			sampleXSLTBuilder.Append("						<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("							<xsl:if test=\"not(ItemImage='')\">\n");
			sampleXSLTBuilder.Append("								<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',ItemLink)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<img>\n");
			sampleXSLTBuilder.Append("										<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("										<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								</img></a><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("							</xsl:if>\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',ItemLink)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					</xsl:choose>\n");
			sampleXSLTBuilder.Append("				</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("			</xsl:choose>\n");
			// Nested items and menus render inside the same li, producing nested lists.
			sampleXSLTBuilder.Append("			<xsl:apply-templates select=\"Item|Menu\"/>\n");
			sampleXSLTBuilder.Append("			</li>\n");
			sampleXSLTBuilder.Append("		</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("	</xsl:choose>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<!-- identity template -->\n");
			// Identity template: any node no other template matches is copied through unchanged
			// with its attributes.
			sampleXSLTBuilder.Append("<xsl:template match=\"@*|node()\">\n");
			sampleXSLTBuilder.Append("<xsl:copy><xsl:apply-templates select=\"@*|node()\"/></xsl:copy>\n");
			sampleXSLTBuilder.Append("</xsl:template></xsl:stylesheet>\n");
			return(sampleXSLTBuilder.ToString());
        }

		protected string GetSitePath()
		{
			// Splits the site path on '/', the character char.Parse produces from the
			// one-character string.
			string[] siteparts =  CmsSitePath.Split(char.Parse("/"));

			System.Text.StringBuilder workingPath = new System.Text.StringBuilder();
			// Length - 1 drops the last segment. Example: "/site/page" splits into "", "site" and
			// "page" and yields "/site/"; "/site/" yields "/site/" because its last segment is
			// empty.
			for (int i = 0; i < siteparts.Length - 1; i++)
			{
				// Stops at the first "workarea" segment in any letter case. Example:
				// "/site/WorkArea/x" yields "/site/".
				if (siteparts[i].ToString().ToLower() == "workarea")
				{
					break;
				}
				else
				{
					workingPath.Append(siteparts[i] + "/");
				}
			}
			return workingPath.ToString();
		}

		/// <summary>
		/// Built-in tree stylesheet. Each Menu becomes a clickable span that calls showBranch,
		/// shows a closed-folder icon and the title, and is followed by a span.branch holding its
		/// items. The control ID, SitePath and AppPath are pasted into the text, so the output
		/// differs per control instance.
		/// </summary>
		private string GetTreeMenuSample()
		{
			StringBuilder sampleXSLTBuilder = new StringBuilder();
			sampleXSLTBuilder.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			sampleXSLTBuilder.Append("<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\">\n");
			sampleXSLTBuilder.Append("<xsl:output method=\"xml\" version=\"1.0\" encoding=\"UTF-8\" indent=\"yes\" omit-xml-declaration=\"yes\"/>\n");
			// The current SitePath becomes the default value of the sitepath parameter.
			sampleXSLTBuilder.Append("<xsl:param name=\"sitepath\">" + this.SitePath + "</xsl:param>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"/\">\n");
			sampleXSLTBuilder.Append("	<xsl:apply-templates select=\"MenuDataResult/Item\"/>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"Item[parent::MenuDataResult]\">\n");
			// The root item jumps straight to its child Items' Menu nodes, so the top level
			// renders as branches rather than items.
			sampleXSLTBuilder.Append("	<xsl:apply-templates select=\"Item/Menu\"/>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"Item[child::Menu]\">\n");
			sampleXSLTBuilder.Append("	<xsl:apply-templates select=\"Menu\"/>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"Menu\">\n");
			sampleXSLTBuilder.Append("	<xsl:choose>\n");
			sampleXSLTBuilder.Append("		<xsl:when test=\"Link=''\">\n");
			sampleXSLTBuilder.Append("			<span>\n");
			sampleXSLTBuilder.Append("				<xsl:attribute name=\"class\">handcur</xsl:attribute>\n");
			// Example: control ID "Menu1" and menu ID 5 give onclick showBranch('Menu1_5'), with
			// the icon id "IMenu1_5" on the next element.
			sampleXSLTBuilder.Append("				<xsl:attribute name=\"onclick\">showBranch('" + this.ID + "_<xsl:value-of select=\"ID\"/>')</xsl:attribute>\n");
			sampleXSLTBuilder.Append("				<img src=\"" + AppPath + "images/application/ico_menu-closed.gif\">\n");
			sampleXSLTBuilder.Append("					<xsl:attribute name=\"id\">I" + this.ID + "_<xsl:value-of select=\"ID\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("					<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("				</img>\n");
			sampleXSLTBuilder.Append("				<xsl:choose>\n");
			sampleXSLTBuilder.Append("					<xsl:when test=\"ImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						</img>\n");
			sampleXSLTBuilder.Append("					</xsl:when>	\n");
			sampleXSLTBuilder.Append("					<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("						<xsl:if test=\"not(Image='')\">\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("						</xsl:if>\n");
			sampleXSLTBuilder.Append("						<xsl:value-of select=\"Title\"/>\n");
			sampleXSLTBuilder.Append("					</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("				</xsl:choose>\n");
			sampleXSLTBuilder.Append("			</span>\n");
			sampleXSLTBuilder.Append("			<br/>\n");
			sampleXSLTBuilder.Append("		</xsl:when>\n");
			// A Menu with no Link element renders no clickable header, but its branch span below
			// is still emitted.
			sampleXSLTBuilder.Append("		<xsl:when test=\"not(Link)\">\n");
			sampleXSLTBuilder.Append("		</xsl:when>\n");
			sampleXSLTBuilder.Append("		<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("			<span>\n");
			sampleXSLTBuilder.Append("				<xsl:attribute name=\"class\">handcur</xsl:attribute>\n");
			// Linked menus get the same toggle span and icon as unlinked ones; only the title
			// becomes an anchor.
			sampleXSLTBuilder.Append("				<xsl:attribute name=\"onclick\">showBranch('" + this.ID + "_<xsl:value-of select=\"ID\"/>')</xsl:attribute>\n");
			sampleXSLTBuilder.Append("				<img src=\"" + AppPath + "images/application/ico_menu-closed.gif\">\n");
			sampleXSLTBuilder.Append("					<xsl:attribute name=\"id\">I" + this.ID + "_<xsl:value-of select=\"ID\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("				    <xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("				</img>\n");
			sampleXSLTBuilder.Append("				<xsl:choose>\n");
			sampleXSLTBuilder.Append("					<xsl:when test=\"ImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("						<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',Link)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						</img>\n");
			sampleXSLTBuilder.Append("						</a>\n");
			sampleXSLTBuilder.Append("					</xsl:when>	\n");
			sampleXSLTBuilder.Append("					<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("						<xsl:if test=\"not(Image='')\">\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',Link)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"src\"><xsl:value-of select=\"Image\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img>\n");
			sampleXSLTBuilder.Append("							</a><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("						</xsl:if>\n");
			sampleXSLTBuilder.Append("						<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',Link)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:value-of select=\"Title\"/>\n");
			sampleXSLTBuilder.Append("						</a>\n");
			sampleXSLTBuilder.Append("					</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("				</xsl:choose>\n");
			sampleXSLTBuilder.Append("			</span>\n");
			sampleXSLTBuilder.Append("			<br/>\n");
			sampleXSLTBuilder.Append("		</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("	</xsl:choose>\n");
			// The branch span's id is "<control ID>_<menu ID>", the same key handed to showBranch
			// in the header. The .branch style added in OnInit starts it hidden with a 20px
			// indent.
			sampleXSLTBuilder.Append("	<span class=\"branch\">\n");
			sampleXSLTBuilder.Append("		<xsl:attribute name=\"id\">" + this.ID + "_<xsl:value-of select=\"ID\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("		<xsl:apply-templates select=\"Item\"/>\n");
			sampleXSLTBuilder.Append("	</span>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"Item\">\n");
			// Uses the same ItemTarget-to-target mapping as the list sample.
			sampleXSLTBuilder.Append("<xsl:variable name=\"targetLoc\">\n");
			sampleXSLTBuilder.Append("<xsl:choose>\n");
			sampleXSLTBuilder.Append("	<xsl:when test=\"ItemTarget='1'\">_blank</xsl:when>\n");
			sampleXSLTBuilder.Append("	<xsl:when test=\"ItemTarget='3'\">_parent</xsl:when>\n");
			sampleXSLTBuilder.Append("	<xsl:when test=\"ItemTarget='4'\">_top</xsl:when>\n");
			sampleXSLTBuilder.Append("	<xsl:otherwise>_self</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("</xsl:choose>\n");
			sampleXSLTBuilder.Append("</xsl:variable>\n");
			sampleXSLTBuilder.Append("	<xsl:choose>\n");
			// Items without a link show an image and/or title in a span, then a line break, then
			// their nested nodes.
			sampleXSLTBuilder.Append("		<xsl:when test=\"ItemLink=''\">\n");
			sampleXSLTBuilder.Append("			<span class=\"handcur\">\n");
			sampleXSLTBuilder.Append("					<xsl:choose>\n");
			sampleXSLTBuilder.Append("						<xsl:when test=\"ItemImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img>\n");
			sampleXSLTBuilder.Append("						</xsl:when>	\n");
			sampleXSLTBuilder.Append("						<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("							<xsl:if test=\"not(ItemImage='')\">\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								</img><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("							</xsl:if>\n");
			sampleXSLTBuilder.Append("							<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("						</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					</xsl:choose>\n");
			sampleXSLTBuilder.Append("			</span><br/>\n");
			sampleXSLTBuilder.Append("			<xsl:apply-templates select=\"Item|Menu\"/>\n");
			sampleXSLTBuilder.Append("		</xsl:when>\n");
			sampleXSLTBuilder.Append("		<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("			<span>\n");
			sampleXSLTBuilder.Append("				<xsl:attribute name=\"class\">handcur</xsl:attribute>\n");
			sampleXSLTBuilder.Append("			<xsl:choose>\n");
			// External links put ItemLink straight into href with the computed target.
			sampleXSLTBuilder.Append("				<xsl:when test=\"ItemType='ExternalLink'\">\n");
			sampleXSLTBuilder.Append("					<xsl:choose>\n");
			sampleXSLTBuilder.Append("						<xsl:when test=\"ItemImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"ItemLink\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:when>	\n");
			sampleXSLTBuilder.Append("						<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("							<xsl:if test=\"not(ItemImage='')\">\n");
			sampleXSLTBuilder.Append("								<a><xsl:attribute name=\"href\"><xsl:value-of select=\"ItemLink\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								</img>\n");
			sampleXSLTBuilder.Append("								</a><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("							</xsl:if>\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"ItemLink\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					</xsl:choose>\n");
			sampleXSLTBuilder.Append("				</xsl:when>\n");
			// Script items use onclick with "return false;" and href "#", for both image and text
			// anchors.
			sampleXSLTBuilder.Append("				<xsl:when test=\"ItemType='Javascript'\">\n");
			sampleXSLTBuilder.Append("					<xsl:choose>\n");
			sampleXSLTBuilder.Append("						<xsl:when test=\"ItemImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"onclick\">Javascript:<xsl:value-of select=\"ItemLink\"/>;return false;</xsl:attribute><xsl:attribute name=\"href\">#</xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:when>	\n");
			sampleXSLTBuilder.Append("						<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("							<xsl:if test=\"not(ItemImage='')\">\n");
			sampleXSLTBuilder.Append("								<a><xsl:attribute name=\"onclick\">Javascript:<xsl:value-of select=\"ItemLink\"/>;return false;</xsl:attribute><xsl:attribute name=\"href\">#</xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								</img>\n");
			sampleXSLTBuilder.Append("								</a><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("							</xsl:if>\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"onclick\">Javascript:<xsl:value-of select=\"ItemLink\"/>;return false;</xsl:attribute><xsl:attribute name=\"href\">#</xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					</xsl:choose>\n");
			sampleXSLTBuilder.Append("				</xsl:when>\n");
			sampleXSLTBuilder.Append("				<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					<xsl:choose>\n");
			sampleXSLTBuilder.Append("						<xsl:when test=\"ItemImageOverride='True'\">\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',ItemLink)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							</img>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:when>	\n");
			sampleXSLTBuilder.Append("						<xsl:otherwise>\n");
			sampleXSLTBuilder.Append("							<xsl:if test=\"not(ItemImage='')\">\n");
			sampleXSLTBuilder.Append("								<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',ItemLink)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<img>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"border\">0</xsl:attribute>\n");
			sampleXSLTBuilder.Append("									<xsl:attribute name=\"src\"><xsl:value-of select=\"ItemImage\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("						<xsl:attribute name=\"alt\"><xsl:value-of select=\"Title\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("								</img>\n");
			sampleXSLTBuilder.Append("								</a><xsl:text> </xsl:text>\n");
			sampleXSLTBuilder.Append("							</xsl:if>\n");
			sampleXSLTBuilder.Append("							<a><xsl:attribute name=\"href\"><xsl:value-of select=\"concat('',ItemLink)\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:attribute name=\"target\"><xsl:value-of select=\"$targetLoc\"/></xsl:attribute>\n");
			sampleXSLTBuilder.Append("							<xsl:value-of select=\"ItemTitle\"/>\n");
			sampleXSLTBuilder.Append("							</a>\n");
			sampleXSLTBuilder.Append("						</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("					</xsl:choose>\n");
			sampleXSLTBuilder.Append("				</xsl:otherwise>\n");
			// The span closes before the line break, and nested nodes render after it at the same
			// branch level.
			sampleXSLTBuilder.Append("			</xsl:choose></span><br/>\n");
			sampleXSLTBuilder.Append("			<xsl:apply-templates select=\"Item|Menu\"/>\n");
			sampleXSLTBuilder.Append("		</xsl:otherwise>\n");
			sampleXSLTBuilder.Append("	</xsl:choose>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("<!-- identity template -->\n");
			sampleXSLTBuilder.Append("<xsl:template match=\"@*|node()\">\n");
			sampleXSLTBuilder.Append("<xsl:copy><xsl:apply-templates select=\"@*|node()\"/></xsl:copy>\n");
			sampleXSLTBuilder.Append("</xsl:template>\n");
			sampleXSLTBuilder.Append("</xsl:stylesheet>\n");
			return(sampleXSLTBuilder.ToString());
        }

        #region Helpers
		protected void RegisterCssTag()
		{
			// Nothing is registered in the designer or while Stylesheet is empty.
			if (this.RunTime && this.Stylesheet.Length > 0)
			{
                // Registers the chosen sheet under the key "ekGlobal", passing the application
                // path + "csslib/" + DefaultStylesheet as the second path.
                this.RegisterCSS(this.Stylesheet, "ekGlobal", this.Connection.GetApplicationPath() + "csslib/" + this.DefaultStylesheet);
			}
		}

		/// <summary>
		/// Overridable hook; this implementation returns DefaultStylesheet unchanged.
		/// </summary>
		protected virtual string GetDefaultStyleSheet()
		{
			return DefaultStylesheet;
		}

		/// <summary>
		/// Maps DisplayXslt to stylesheet text by its position in the converter's standard values,
		/// using an exact, untrimmed comparison. Index 0 or an empty name gives empty, index 1 the
		/// list sample, index 2 the tree sample. Any other name also gives empty.
		/// </summary>
		protected virtual string GetXslt()
		{
			XsltMenuTypeConverter converter = new XsltMenuTypeConverter();
			TypeConverter.StandardValuesCollection svc = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

			if (svc[0].ToString() == DisplayXslt || DisplayXslt == string.Empty)
			{
				return string.Empty;
			}
			else if (svc[1].ToString() == DisplayXslt)
			{
                return GetMenuSample();
			}
			else if (svc[2].ToString() == DisplayXslt)
			{
                return GetTreeMenuSample();
			}
			else
			{
				return "";
			}
		}

		/// <summary>
		/// Returns false when the trimmed DisplayXslt is empty or equals the first standard value,
		/// and true otherwise.
		/// </summary>
		private bool RenderMenu()
		{
			XsltMenuTypeConverter converter = new XsltMenuTypeConverter();
			TypeConverter.StandardValuesCollection svc = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

			if (svc[0].ToString() == DisplayXslt.Trim() || DisplayXslt.Trim() == string.Empty)
			{
				return false;
			}
			else
			{
				return true;
			}
		}

		/// <summary>
		/// Returns a script tag for cmsmenuapi.js under AppPath only when DisplayXslt is the third
		/// standard value, the tree stylesheet. Other stylesheets always get an empty string.
		/// </summary>
		private string WrapJSInclude()
		{
			string jsInclude = "";
			XsltMenuTypeConverter converter = new XsltMenuTypeConverter();
			TypeConverter.StandardValuesCollection svc = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

			if (svc[2].ToString() == DisplayXslt)
			{
				jsInclude = "\n<script src=\"" + AppPath + "java/cmsmenuapi.js\" type=\"text/javascript\"></script>\n";

				// The include is emitted only while this instance's flag is clear. Later renders
				// of the same instance get an empty string and rely on the script already on the
				// page.
				if (!s_bRenderedInclude)
				{
					s_bRenderedInclude = true;
					return (jsInclude);
				}
			}
			return "";
		}
		#endregion

		#region Events
		/// <summary>
		/// The identifier argument is not used; the key is recomputed from GetIdentifier. Preview
		/// mode never reads the cache.
		/// </summary>
		protected override object GetCache(string identifier)
		{
			if (!this.Preview)
			{
				CacheData objCacheData = Cache.GetCache(GetIdentifier()) as CacheData;
				if (objCacheData == null)
				{
					return null;
				}

				long id = 0;
				// Without the cookie the user id stays 0 and the request counts as anonymous.
				HttpCookie ecmCookie = CommonApiBase.GetEcmCookie();
				if (ecmCookie != null)
				{
					// A missing user_id value gives a null string, which Convert.ToInt64 turns
					// into 0.
					id = Convert.ToInt64(ecmCookie["user_id"]);
				}

                // Anonymous requests (id 0) get any entry; logged-in users get only entries not
                // marked Private. A negative id matches neither test and gets null.
                if (id == 0 || (id > 0 && !objCacheData.Private))
				{
					return objCacheData;
				}
				return null;
			}
			else
			{
				return null;
			}
		}

		public override void Fill()
		{
			// Runs only while the control is dirty and CallBackCheck passes; SetClean at the end
			// makes later calls do nothing until a setter dirties it again.
			if (Dirty && CallBackCheck())
			{
                this._FillCount++;
                this.Title = " ";

				CacheData cacheData = GetCache(GetIdentifier()) as CacheData;
				// A hit needs run time, an entry that carries menu data, and
				// Cache.Cacheable(false).
				if (RunTime && cacheData != null && cacheData.Data != null && Cache.Cacheable(false))
				{
					XmlDoc = cacheData.Document;
					m_menuData = cacheData.Data as MenuDataResult;
					XmlDoc = cacheData.Document;
					_privateExists = cacheData.Private;

					// At any cache level other than 2, the stored display text is restored and
					// BuildOutput runs on it. At level 2 the stored final Text is reused directly.
					if (Cache.CacheLevel() != 2)
					{
                        _DisplayText = new StringBuilder(cacheData.DisplayText);
						BuildOutput();
					}
					else
					{
						Text = cacheData.Text;
					}
				}
				else
				{
					// Cache miss: fetch fresh data and render it.
					ReadAll();
					BuildOutput();

					// Stores only non-preview results that have menu data and no private content,
					// so entries written here always carry Private false.
					if (RunTime && !Preview && (object)m_menuData != null && !_privateExists && Cache.Cacheable(false))
					{
						cacheData = new CacheData();
						cacheData.Data = m_menuData;
						cacheData.Private = _privateExists;
						cacheData.Text = Text;
                        // A null display-text builder is stored as an empty string.
                        cacheData.DisplayText = (_DisplayText == null) ? "" : _DisplayText.ToString();
						cacheData.Document = XmlDoc;

						// Stored under the same key GetCache reads, so a later Fill with an
						// unchanged menu, language, stylesheet and user hits it.
						PutCache(GetIdentifier(), cacheData, CacheInterval);
					}
				}
				SetClean();
			}
		}

		public override string Wrap(string Html)
		{
			// Only a run-time, non-preview render gets the extra markup; every other case returns
			// the input unchanged.
			if (RunTime)
			{
				if (!Preview)
				{
					EkWebMenu toolbarObj = (Jallavik.Cms.ToolBar.EkWebMenu)((CommonApi)Connection.api).CreateToolbarObj();
					// The toolbar's legacy popup header is appended after the menu markup.
					Html += toolbarObj.LegacyPopUpHeader().ToString();
					return (Html);
				}
				else
				{
					return (Html);
				}
			}
			else
			{
				return (Html);
			}
		}
		#endregion


		#region Render
		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				// Throws unless the control sits inside a server form; the catch below then
				// records the error, and in the designer it also writes it out.
				this.Page.VerifyRenderingInServerForm(this);
				bool bClear = false;
				// bClear records whether Text was blank before Fill, that is, whether this render
				// produces it.
				if (Text.Trim() == string.Empty)
				{
					bClear = true;
				}

				Fill();

				if (!Hide)
				{
					writer.Write(Text);
				}
				else
				{
					// A hidden control writes only the designer placeholder built from the menu
					// id.
					writer.Write(DesignTimeParse("Menu[ID=" + this.MenuID.ToString() + "]"));
				}
				// Text built during this render is cleared afterwards, so the next render builds
				// it again.
				if (bClear)
				{
					ClearText();
				}
				base.RenderContents(writer);
			}
			catch (Exception e)
			{
				// In the designer the error notice and full exception text are written into the
				// output; at run time the error is only stored in _Error.
				if (DesignTime)
				{
					writer.Write(ErrorNotice);
					writer.Write(e.ToString());
				}
				_Error = e.ToString();
			}
		}
		#endregion

		#region Display
		protected override void BuildOutput()
		{
			// Runs only when Text is blank, so text restored from the cache or built by an earlier
			// pass is kept.
			if (Text.Trim() == string.Empty)
			{
				try
				{
					string display = GetDisplay();
					RegisterCssTag();
					// Menu script registration is skipped in the designer.
					if (!DesignTime) RegisterMenuJs();
					if (display.Trim() != string.Empty)
					{
                        string strReturnValue = string.Empty;
						// The script include goes first. Example: the first tree render gives the
						// script tag, a newline and the markup; later renders give just a newline
						// and the markup.
						strReturnValue = WrapJSInclude() + "\n" + display;

						if (!DesignTime)
						{
							// Wrap runs only outside the designer, so designer output gets no
							// toolbar header.
							strReturnValue = Wrap(strReturnValue);
						}
                        Text = strReturnValue;
					}
					else
					{
						// Empty markup becomes the placeholder "Menu[ID=n]" built from the current
						// menu id.
						this.Text = DesignTimeParse("Menu[ID=" + this.MenuID.ToString() + "]");
					}
				}
				catch (WsDneException)
				{
					Text = DesignTimeParse("Menu[ID=" + this.MenuID.ToString() + "]");
				}
				catch(System.NullReferenceException)
				{
					Text = DesignTimeParse("Menu[ID=" + this.MenuID.ToString() + "]");
				}
				catch(Exception ex)
				{
					// Any other failure adds " - Error occured" to the placeholder and keeps the
					// exception text in _Error.
					Text = DesignTimeParse("Menu[ID=" + this.MenuID.ToString() + "] - Error occured");
					_Error = ex.ToString();
				}
			}
		}

		/// <summary>
		/// Produces the menu markup. Any exception inside gives an empty string, which BuildOutput
		/// turns into the placeholder.
		/// </summary>
		protected virtual string GetDisplay()
		{
			string strDisplay = string.Empty;
			try
			{
				XsltMenuTypeConverter converter = new XsltMenuTypeConverter();
				TypeConverter.StandardValuesCollection svc = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

				// When RenderXslt is false, the prebuilt display text is returned without any
				// transform.
				if (RenderXslt())
				{
					// No XSLT document loaded: the built-in sample chosen by DisplayXslt is tried
					// first, and XsltDoc is the fallback.
					if (this.XsltDoc.InnerXml.ToString() == string.Empty)
					{
						string strSampleXslt = GetXslt();
						if (strSampleXslt.Trim().Length == 0)
						{
							strSampleXslt = this.GetDisplayString();
						}
						else
						{
							strDisplay = Connection.TransformXslt(XmlDoc.InnerXml, strSampleXslt);
						}
						// An empty transform result counts as a failure and triggers the fallback
						// transform.
						if (strDisplay == string.Empty)
						{
							strDisplay = Connection.TransformXslt(XmlDoc.InnerXml, XsltDoc.InnerXml);
						}
					}
					else
					{
						// An XSLT document is loaded: it is tried first, and the built-in sample
						// is the fallback when its result is empty.
						strDisplay = Connection.TransformXslt(XmlDoc.InnerXml, XsltDoc.InnerXml);
						if (strDisplay == string.Empty)
						{
							strDisplay = Connection.TransformXslt(XmlDoc.InnerXml, GetXslt());
						}
					}
				}
				else
				{
					strDisplay = _DisplayText.ToString();
				}
			}
			catch { }
			return strDisplay;
		}
		#endregion
	
		#region OnInit
		protected override void OnInit(EventArgs e)
		{
			XsltMenuTypeConverter converter = new XsltMenuTypeConverter();
			TypeConverter.StandardValuesCollection svc = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

			// Only the tree stylesheet (third standard value) needs the style block.
			if (svc[2].ToString() == DisplayXslt)
			{
				// Gives .handCur a hand cursor and hides .branch spans with a 20px left margin
				// until they are shown.
				string strStyleBlock = "<style type=\"text/css\">.handCur {CURSOR: hand}\n";
				strStyleBlock += ".branch {DISPLAY: none; MARGIN-LEFT: 20px}\n";
				strStyleBlock += "</style>\n";

				// With a server-side head, the block goes into it as a literal. Otherwise it is
				// registered as a client script block under the key "styleCursor", which the page
				// emits once per type and key.
				if (this.Page != null && this.Page.Header != null)
				{
					this.Page.Header.Controls.Add(new LiteralControl(strStyleBlock));
				}
				else if (this.Page != null)
				{
					this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "styleCursor", strStyleBlock);
				}
			}

			// The base initialisation runs after the style block has been added.
			base.OnInit(e);
		}
		#endregion
	}
}
