/*
 * Renders either a paged list of a user's orders or the full details of one order, by building an
 * XML document that the display XSLT turns into markup. Fill runs ReadAll, which picks the data
 * source (a guest order already stored in session, a posted guest lookup form, a page of orders
 * for the current user, or nothing), and then BuildOutput, which calls CreateXml to assemble
 * settings, localized labels, the order list, the single-order status and the paging sections in
 * that order. ReadAll leaves its results in shared fields (_orders, odr, page counters, _Error)
 * for the XML builders to read. Client callbacks go through RaiseCallbackEvent, which forces a
 * Fill and hands the rendered text back through GetCallbackResult.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.UI.CommonUI;
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Jallavik OrderList control
	/// </summary>
	[DefaultProperty("DefaultUserID"), ToolboxData("<{0}:OrderList runat=server></{0}:OrderList>")]
	public class OrderList : ECommerceControl, ICallbackEventHandler
	{
		// local vars
		protected XsltOverride _OverrideXslt;
		private bool _wrapMe = true;
		/// <summary>
		/// Content language saved by SetContentLanguage so ResetContentLanguage can put it back; it
		/// stays 0 when LanguageID is 0, and then the reset does nothing.
		/// </summary>
		private int _langIDBak;
		private long _defaultUserID;
		/// <summary>
		/// When above 0, GetOrderId returns this value and ignores the query string, which switches
		/// the control to single-order output.
		/// </summary>
		private long _defaultOrderID;
		/// <summary>
		/// Query-string key read by GetOrderId, written into each orderLink and added to the
		/// redirect after a successful guest lookup.
		/// </summary>
		private string _dynamicOrderParameter = "oid";

		private MarkupData _markupdata;
		/// <summary>
		/// Filled either from the request parameters in ReadAll or from the parsed callback
		/// arguments in RaiseCallbackEvent, and passed to Markup.ReadMarkup.
		/// </summary>
		private NameValueCollection PostBackData;
		private string _callbackresult = string.Empty;
		/// <summary>
		/// Set by RaiseCallbackEvent so that Fill runs its body even when the control is not dirty.
		/// </summary>
		private bool _ExecuteFillOnCallBack;

		/// <summary>
		/// Set by ReadAll: a page of orders for a signed-in user, otherwise an empty array, so the
		/// list section has no order elements in the single-order and guest cases.
		/// </summary>
		private Jallavik.Cms.Commerce.OrderData[] _orders;
		/// <summary>
		/// Page numbers start at 1; ReadAll sets the value from the olpage query parameter through
		/// GetPageId.
		/// </summary>
		protected int _pageIndex = 1;
		protected int _pageSize = 10;
		/// <summary>
		/// Both totals are filled by reference from Connection.GetOrders and drive the paging
		/// section.
		/// </summary>
		protected int _totalOrders;
		protected int _totalPages;
		/// <summary>
		/// The paging links write the same text "olpage=" literally, so a change here must also be
		/// made there.
		/// </summary>
		protected const string _ORDER_PAGE_KEYNAME = "olpage";
		private Jallavik.Cms.Commerce.AddressApi _address;

		private System.Collections.Generic.List<OrderData> _orderlist;
		/// <summary>
		/// The name of the chosen value (orderList or orderStatus) is written into the dataMode
		/// element for the XSLT.
		/// </summary>
		protected enum outputMode
		{
			orderList = 1,
			orderStatus
		}
		protected outputMode _outputMode = outputMode.orderList;
		/// <summary>
		/// The single order shown in the status section; ReadAll sets it on the guest paths and
		/// CreateOrderStatusXml loads it otherwise, then clears it when the viewer may not see it.
		/// </summary>
		private Jallavik.Cms.Commerce.OrderData odr;
		private Jallavik.Cms.Commerce.OrderApi orderApi;
		private bool guestOrderView;
		private string _templateProduct = string.Empty;
		private string _dynamicProductParameter = "id";
		private string _stylesheet = string.Empty;
		/// <summary>
		/// Form field names that the guest lookup form posts and that GetGuestOrderIdInput and
		/// GetGuestOrderEmailInput read.
		/// </summary>
		private string OrderIdInput = "ekGuestOrderNumber";
		private string emailAddressInput = "ekGuestEmailAddress";

		public OrderList()
		{
			this.ControlName = "OrderList";
			// Default stylesheet is the file name taken from the description of the managed
			// OrderList stylesheet enum value.
			this._stylesheet = EkWebControl.GetFilenameFromPath(EkWebControl.GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.OrderListCss));
			// Going through the setter means the bare default name gets the commerce XSLT folder
			// put in front of it.
			this.DisplayXslt = "OrderList.xsl";
		}

		// properties
		[
			Category("Jallavik"),
			Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, set the CacheInterval property to 300 (three hundred)."),
			Bindable(true),
			Personalizable(),
			DefaultValue(0)
		]
		public virtual double CacheInterval
		{
			get
			{
				return CacheIntervalBaseValue;
			}
			set
			{
				// Only a changed value marks the control dirty and refreshes the design-time
				// preview.
				if (!(CacheIntervalBaseValue == value))
				{
					CacheIntervalBaseValue = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// By default, the control displays the order list using OrderList.xsl.
		/// </summary>
		[
			Category("Jallavik"),
			Description("Specify an external XSLT file to render the control. By default, the control uses OrderList.xsl. This file is located in: [SiteRoot]\\Workarea\\Xslt\\Commerce"),
			Bindable(true),
			TypeConverter(typeof(Cms.Controls.XsltOrderTypeConverter)),
			Personalizable(),
			DefaultValue("OrderList.xsl")
		]
		public override string DisplayXslt
		{
			get
			{
				return DisplayXsltBaseValue;
			}
			set
			{
				if (DisplayXsltBaseValue != value)
				{
					DisplayXsltBaseValue = value;
					// The match ignores case and surrounding spaces, so only the bare default name
					// is prefixed: "OrderList.xsl" becomes CommerceXslPath() + "OrderList.xsl",
					// while any other path is kept as given.
					if ("orderlist.xsl" == DisplayXsltBaseValue.ToLower().Trim())
					{
						DisplayXsltBaseValue = CommerceXslPath() + DisplayXsltBaseValue;
					}
					SetDirty();
				}
			}
		}


		[
			Category("Jallavik"),
			Description("The default ID of the user for which to display a list of orders."),
			Bindable(true),
			DefaultValue(0)
		]
		public long DefaultUserID
		{
			get
			{
				return _defaultUserID;
			}
			set
			{
				if (_defaultUserID != value)
				{
					SetDirty();
					_defaultUserID = value;
					DesignTimeFill();
				}
			}
		}

		[
			Category("Jallavik"),
			Description("The default ID of the user for which to display a of its details."),
			Bindable(true),
			DefaultValue(0)
		]
		public long DefaultOrderID
		{
			get
			{
				return _defaultOrderID;
			}
			set
			{
				// Unlike the other setters here, this one calls neither SetDirty nor
				// DesignTimeFill.
				if (_defaultOrderID != value)
				{
					_defaultOrderID = value;
				}
			}
		}

		[
			Category("Jallavik"),
			Description("Allow users to access guest orders via the order number and email."),
			Bindable(true),
			DefaultValue(false)
		]
		public bool GuestOrderView
		{
			get
			{
				return guestOrderView;
			}
			set
			{
				if (guestOrderView != value)
				{
					SetDirty();
					guestOrderView = value;
					DesignTimeFill();
				}
			}
		}

		[
			Category("Jallavik"),
			Description("Sets the QueryString parameter name which is used to pass an order ID dynamically. By default, this parameter is OID."),
			DefaultValue("oid"),
			TypeConverter(typeof(Jallavik.Cms.Controls.DynamicContentIDTypeConverter))
		]
		public string DynamicOrderParameter
		{
			get
			{
				return _dynamicOrderParameter;
			}
			set
			{
				// The value is validated by CheckForSpecialChars before it is stored.
				CheckForSpecialChars("DynamicParameter", value);
				_dynamicOrderParameter = value;
			}
		}

		[
			Category("Jallavik"),
			Description("The URL path of the template that allows a site visitor to view the details of a product in an order. When a path is entered, the product’s title becomes a link that allows site visitors to navigate to the template containing details of the product; for example, the template containing a Product server control."),
			DefaultValue("")
		]
		public string TemplateProduct
		{
			get
			{
				return _templateProduct;
			}
			set
			{
				_templateProduct = value;
			}
		}

		[
			Category("Jallavik"),
			Description("The QueryString parameter name which is used to pass the product ID to the product details page. For example, if your QueryString parameter for products is PID, enter that in this property. Then, when site visitors click a product in their order list, this parameter is passed with the product’s ID to the product details page."),
			DefaultValue("id"),
			TypeConverter(typeof(Jallavik.Cms.Controls.DynamicContentIDTypeConverter))
		]
		public string DynamicProductParameter
		{
			get
			{
				return _dynamicProductParameter;
			}
			set
			{
				_dynamicProductParameter = value;
			}
		}


		[
			Category("Jallavik"),
			Description("Specifies the number of orders to show per page"),
			DefaultValue(10),
			TypeConverter(typeof(Int32))
		]
		public int PageSize
		{
			get
			{
				// Passed as the page length to Connection.GetOrders and echoed in the paging XML.
				return _pageSize;
			}
			set
			{
				_pageSize = value;
			}
		}

		[
			Category("Jallavik"),
			Description("Specify the path to a style sheet for use with this sever control. The location can be relative or absolute. Leave blank to use the default style sheet."),
			TypeConverter(typeof(Cms.Controls.OrderListCssTypeConverter)),
			DefaultValue("Workarea/csslib/Commerce/OrderList.css")
		]
		public string Stylesheet
		{
			get
			{
				return _stylesheet;
			}
			set
			{
				_stylesheet = value;
			}
		}

		[
		Category("Jallavik"),
		Description("Provides access to List of OrderData."),
		Browsable(false),
		Bindable(true),
		Personalizable(true)
		]
		public System.Collections.Generic.List<OrderData> EkItem
		{
			get { return _orderlist; }
			set { _orderlist = value; }
		}


		// methods
		protected void SetContentLanguage()
		{
			if (this.LanguageID != 0)
			{
				// Saves the current language before switching, so ResetContentLanguage can restore
				// it after the read.
				_langIDBak = this.Connection.api.ContentLanguage;
				Connection.api.ContentLanguage = this.LanguageID;
			}
			else
			{
				// With no LanguageID set, the support API is given the same language as the main
				// API so both read alike.
				Connection.api.ContentLanguage = Connection.api.ContentLanguage;
				Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
			}
		}

		protected void ResetContentLanguage()
		{
			// A zero backup means no switch happened, so nothing is restored.
			if (_langIDBak != 0)
			{
				Connection.api.ContentLanguage = _langIDBak;
			}
		}

		protected long UserID
		{
			get
			{
				// An explicit DefaultUserID wins; at run time a 0 falls back to the signed-in user
				// from the connection, while at design time 0 is returned as is.
				long l = 0;

				if (this.DesignTime)
				{
					return this.DefaultUserID;
				}
				else
				{
					l = this.DefaultUserID;
					if (0 == l)
					{
						l = this.Connection.UserID();
					}
				}

				return l;
			}
		}
		protected bool UsingGuestOrder()
		{
			// True only when the session holds a guest order id above 0; the session value is
			// unboxed as a long, so it must have been stored as one.
			bool b = false;
			if (DesignTime)
			{
				b = false;
			}
			else
			{
				if (System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUTORDER_ID] != null)
					b = (long)System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUTORDER_ID] > 0;
			}
			return b;
		}

		protected long GetGuestOrderId()
		{
			// Returns 0 when no guest order id is stored in session.
			long i = 0;
			if (System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUTORDER_ID] != null)
				return (long)System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUTORDER_ID];

			return i;
		}
		protected bool GetGuestOrder()
		{
			// Only a postback can carry the guest form; because GetGuestOrderIdInput returns 0 for
			// a missing or unparsable number, the id test fails only for a parsed negative number,
			// and the result mostly depends on a non-empty email field.
			bool b = false;
			if (DesignTime)
			{
				b = false;
			}
			else
			{
				if (this.Page.IsPostBack)
					b = (GetGuestOrderIdInput() >= 0) && GetGuestOrderEmailInput() != "";
			}
			return b;
		}
		protected long GetGuestOrderIdInput()
		{
			// A missing field or a non-numeric value such as "12a" yields 0, which ReadAll rejects
			// as an order id.
			if (this.Page.Request.Form[this.OrderIdInput] != null)
			{
				long l = 0;
				if (long.TryParse(this.Page.Request.Form[this.OrderIdInput].ToString(), out l))
				{
					return l;
				}
				return 0;
			}
			return 0;
		}
		protected string GetGuestOrderEmailInput()
		{
			if (this.Page.Request.Form[this.emailAddressInput] != null)
			{
				// The email is HTML-encoded here, and that encoded form is what the format check
				// and the order lookup receive.
				return Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.Page.Request.Form[this.emailAddressInput].ToString());
			}
			return "";
		}
		/// <summary>
		/// Chooses the data source in this priority: guest order in session that matches the URL
		/// order id, a posted guest lookup, a user's order list when no order id is given, and
		/// otherwise no list at all.
		/// </summary>
		protected void ReadAll()
		{
			if (!DesignTime)
			{
				try
				{
					SetContentLanguage();
					// The page index has to be set before GetOrders is called below.
					_pageIndex = GetPageId();
					// A guest who has already looked up an order and is viewing that same order id
					// gets it loaded into odr; the list stays empty so only the status section has
					// content.
					if (UsingGuestOrder() && GetOrderId() == GetGuestOrderId())
					{
						if (orderApi == null)
							orderApi = new OrderApi();
						odr = orderApi.GetItem(GetGuestOrderId());
						if (odr != null)
						{
							_orders = new Jallavik.Cms.Commerce.OrderData[0];
						}
						else
						{
							_Error = GetMessage("lbl order history order not found");
						}
					}
					else if (GetGuestOrder())
					{
						// Guest lookup checks run in order: email format, then an order number
						// above 0, then a lookup by both number and email; each failure sets its
						// own localized error.
						if (Jallavik.Cms.Common.EkFunctions.IsEmailFormatValid(GetGuestOrderEmailInput()))
						{
							if (GetGuestOrderIdInput() > 0)
							{
								if (orderApi == null)
									orderApi = new OrderApi();
								odr = orderApi.GetItem(GetGuestOrderIdInput(), GetGuestOrderEmailInput());
								if (odr != null)
								{
									// The id is stored in session so the redirected request takes
									// the first branch; passing false to Redirect does not end the
									// response, so the rest of ReadAll still runs.
									System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUTORDER_ID] = odr.Id;
									HttpContext.Current.Response.Redirect((HttpContext.Current.Request.Url.AbsolutePath + Jallavik.Cms.Common.EkFunctions.GetUrl(new string[] { this._dynamicOrderParameter }, new string[] { odr.Id.ToString() }, HttpContext.Current.Request.QueryString)), false);
								}
								else
								{
									_Error = GetMessage("lbl order history order not found");
								}
							}
							else
							{
								_Error = GetMessage("lbl order history order id");
							}
						}
						else
						{
							_Error = GetMessage("lbl order history email format");
						}
					}
					else if (0 < UserID && GetOrderId() == 0)
					{
						// Example: with _pageIndex 2 and _pageSize 10 the second page of up to 10
						// orders is returned, and the totals come back by reference for paging.
						_orders = Connection.GetOrders(UserID, _pageIndex, _pageSize, ref _totalOrders, ref _totalPages);
					}
					else
					{
						// A single order id with a known user also leaves the list empty;
						// CreateOrderStatusXml then fetches and checks that order.
						_orders = new Jallavik.Cms.Commerce.OrderData[0];
					}
					// Apply MarkupLanguage
					if (0 < this.MarkupLanguage.Length)
					{
						// Callback arguments already placed in PostBackData are kept; request
						// parameters are used only when none exist and the control is running
						// live.
						if ((null == PostBackData) && (this.RunTime))
						{
							PostBackData = HttpContext.Current.Request.Params;
						}
						_markupdata = Markup.ReadMarkup(this.MarkupLanguage, "OrderList", this.Page, this.PostBackData);
					}
					ResetContentLanguage();
				}
				catch (Exception ex)
				{
					LogError(ex);
					this._Error = ex.Message;
				}
			}

		}

		protected override void OnInit(System.EventArgs e)
		{
			try
			{
				// Turns off the base fill during init; the data is read later through Fill.
				this.DoInitFill = false;
				if (this.RunTime && !this.Page.IsCallback)
				{
					// Callbacks return only encoded text, so the stylesheet link is added only on
					// full page requests.
					this.AddCssLink(this.Stylesheet, Jallavik.Cms.API.Css.ManagedStyleSheet.OrderListCss);
				}
				base.OnInit(e);
			}
			catch (Exception ex)
			{
				LogError(ex);
			}
		}

		public override void Fill()
		{
			// Runs when the control is dirty and the callback check passes, or when a callback
			// forced it; SetClean then stops a second read in the same request.
			if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
			{
				_FillCount++;
				ReadAll();
				BuildOutput();
				SetClean();
			}

		}
		public override string Wrap(string Html)
		{
			// Returns the HTML unchanged, so no extra wrapper is added around the XSLT output.
			return Html;
		}

		protected override void Render(System.Web.UI.HtmlTextWriter writer)
		{
			if ((!this.Locked) && RunTime && (!this.Page.IsCallback) && MarkupLanguage != "")
			{
				// The returned script string is not used; the call is made so that ASP.NET
				// registers the client callback script this control needs when markup is in use.
				Page.ClientScript.GetCallbackEventReference((Control)this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
			}

			base.Render(writer);

		}

		protected override void BuildOutput()
		{
			if (RunTime)
			{
				// Output is built only while Text is empty, so text already set is never replaced.
				if (this.Text.Trim() == string.Empty)
				{
					try
					{
						this.CreateXml();
						this.ProcessXml();
					}
					catch (WsDneException)
					{
						// A missing web service or a null reference leaves a placeholder naming
						// the control and user id instead of the order markup.
						this.Text = DesignTimeParse(ControlName + "[UserId=" + this.UserID + "]");
					}
					catch (NullReferenceException)
					{
						this.Text = DesignTimeParse(ControlName + "[UserId=" + this.UserID + "]");
					}
					catch (Exception ex)
					{
						// Any other failure keeps the full exception text in _Error next to the
						// placeholder.
						this.Text = DesignTimeParse(ControlName + "[UserId=" + this.UserID + "] - error occured");
						this._Error = ex.ToString();
					}
				}
			}
			else
			{
				base.BuildOutput();
			}
		}

		public override string ToString()
		{
			if (_wrapMe)
				return Text;
			else
				return Text;
		}

		protected override void CreateXml()
		{
			StringBuilder xxml = null;
			try
			{
				// The XML is rebuilt only when the base class marks it dirty.
				if (XmlIsDirty)
				{
					long l = GetOrderId();
					xxml = new StringBuilder();
					xxml.Append("<root>");
					// The enum's name is written: an order id of 42 gives "orderStatus", an id of
					// 0 gives "orderList".
					xxml.Append("<dataMode>" + ((l > 0) ? outputMode.orderStatus : outputMode.orderList) + "</dataMode>");
					xxml.Append("<controlId>" + this.ClientID + "</controlId>");
					xxml.Append("<orderId>" + l + "</orderId>");
					xxml.Append("<appPath>" + this.AppPath() + "</appPath>");
					xxml.Append("<HasDefaultOrderId>" + ((this._defaultOrderID > 0) ? "true" : "false") + "</HasDefaultOrderId>");
					xxml.Append("<appImagePath>" + this.AppImgPath() + "</appImagePath>");
					xxml.Append("<isLoggedIn>" + GetBoolString(this.IsLoggedIn()) + "</isLoggedIn>");
					xxml.Append("<isCallback>" + GetBoolString(Page.IsCallback) + "</isCallback>");
					xxml.Append("<currencyCharacter>" + CurrencyCulture + "</currencyCharacter>");
					// _Error is read here, before the sections below are built, so a failure
					// raised inside those sections is not reflected in this document.
					xxml.Append("<error>" + GetBoolString((this._Error != string.Empty) && (this._Error != "")) + "</error>");
					xxml.Append("<errorMessage>" + Jallavik.Cms.Common.EkFunctions.XmlSafe(this._Error) + "</errorMessage>");
					xxml.Append("<guestOrderView>" + GetBoolString(guestOrderView) + "</guestOrderView>");
					// Each section builder returns its own XML fragment, and they are appended in
					// a fixed order inside root.
					xxml.Append(CreateXmlForResourceStrings());
					// Order List
					xxml.Append(CreateOrderListXml());
					// Order Status
					xxml.Append(CreateOrderStatusXml(l));
					// Paging
					xxml.Append(CreatePagingXml());
					xxml.Append(LoadCustomXml());
					xxml.Append("</root>");
					LoadXmlDoc(xxml.ToString());
				}
			}
			catch (Exception ex)
			{
				_Error = ex.Message;
			}
			finally
			{
				xxml = null;
			}
		}
		/// <summary>
		/// Gathers the localized labels the XSLT prints, each looked up by resource key through
		/// GetMessage.
		/// </summary>
		protected string CreateXmlForResourceStrings()
		{
			string xxml = string.Empty;
			StringBuilder sb = new StringBuilder();

			// Display Markup for Language Support
			sb.Append("<resourceStrings>");
			sb.Append("<orderHistory>" + GetMessage("lbl order history") + "</orderHistory>");
			sb.Append("<statusLabel>" + GetMessage("generic status") + "</statusLabel>");
			sb.Append("<orderStatus>" + GetMessage("lbl order status") + "</orderStatus>");
			sb.Append("<status>" + GetMessage("content status label") + "</status>");
			sb.Append("<trackingNumber>" + GetMessage("lbl tracking number") + "</trackingNumber>");
			sb.Append("<description>" + GetMessage("generic description") + "</description>");
			sb.Append("<quantity>" + GetMessage("lbl quantity") + "</quantity>");
			sb.Append("<salePrice>" + GetMessage("lbl sale price") + "</salePrice>");
			sb.Append("<total>" + GetMessage("lbl total") + "</total>");
			sb.Append("<subtotalLabel>" + GetMessage("lbl subtotal label") + "</subtotalLabel>");
			sb.Append("<viewOrdersStatusTrackPackages>" + GetMessage("lbl view recent orders check status and track packages") + "</viewOrdersStatusTrackPackages>");
			sb.Append("<orderDate>" + GetMessage("lbl order date") + "</orderDate>");
			sb.Append("<orderDateLabel>" + GetMessage("lbl order date label") + "</orderDateLabel>");
			sb.Append("<confirmationNumber>" + GetMessage("lbl confirmation number") + "</confirmationNumber>");
			sb.Append("<viewAllOrders>" + GetMessage("lbl view all the orders") + "</viewAllOrders>");
			sb.Append("<orderNumberLabel>" + GetMessage("lbl order number label") + "</orderNumberLabel>");
			sb.Append("<returnPeriodExpired>" + GetMessage("lbl return period expired") + "</returnPeriodExpired>");
			sb.Append("<shipToLabel>" + GetMessage("lbl ship to label") + "</shipToLabel>");
			sb.Append("<billToLabel>" + GetMessage("lbl bill to label") + "</billToLabel>");
			sb.Append("<totalCouponDiscountLabel>" + GetMessage("lbl total coupon discount") + "</totalCouponDiscountLabel>");
			sb.Append("<taxLabel>" + GetMessage("lbl tax label") + "</taxLabel>");
			sb.Append("<shippingLabel>" + GetMessage("lbl shipping label") + "</shippingLabel>");
			sb.Append("<totalLabel>" + GetMessage("lbl total label") + "</totalLabel>");
			sb.Append("<viewOrderStatus>" + GetMessage("lbl order history view order status") + "</viewOrderStatus>");
			//Guest Order
			sb.Append("<requiredFields>" + GetMessage("lbl order history required fields") + "</requiredFields>");
			sb.Append("<checkMessage>" + GetMessage("lbl order history check message") + "</checkMessage>");
			sb.Append("<orderNumber>" + GetMessage("lbl order history order number") + "</orderNumber>");
			sb.Append("<email>" + GetMessage("lbl order history email") + "</email>");
			sb.Append("<orderNotFound>" + GetMessage("lbl order history order not found") + "</orderNotFound>");
			sb.Append("<emailFormat>" + GetMessage("lbl order history email format") + "</emailFormat>");
			sb.Append("<shippingtax>" + GetMessage("lbl ship tax") + "</shippingtax>");
			sb.Append("</resourceStrings>");

			return sb.ToString();
		}
		/// <summary>
		/// Builds one order element per entry in _orders, with its parts, line items and kit
		/// options, and on failure stores the message in _Error and returns an empty string.
		/// </summary>
		protected string CreateOrderListXml()
		{
			string xxml = string.Empty;
			StringBuilder sb = null;
			try
			{
				sb = new StringBuilder();
				sb.Append("<orderList>");
				if (_orders != null)
				{
					string q = GetQueryWithoutKey(this.DynamicOrderParameter);
					// Example: a query of "?oid=5&x=2" without oid becomes "?x=2", then "?x=2&"
					// and, once HTML-encoded, "?x=2&amp;"; with no other keys it is just "?".
					q = Jallavik.Cms.Common.EkFunctions.HtmlEncode(q + ((q.Length > 0) ? "&" : "?"));
					if (!DesignTime)
					{
						// At run time the current page URL is put in front, so each orderLink
						// reads like "/page.aspx?x=2&amp;oid=7".
						q = HttpContext.Current.Request.ServerVariables["URL"] + q;
					}

					for (int i = 0; i < _orders.Length; i++)
					{
						sb.Append("<order>");
						sb.Append("<billingAddress>" + _orders[i].BillingAddressId.ToString() + "</billingAddress>");
						sb.Append("<customerId>" + _orders[i].Customer.Id.ToString() + "</customerId>");
						sb.Append("<couponTotal>" + FormatCurrency(_orders[i].CouponTotal, _orders[i].Currency.CultureCode) + "</couponTotal>");
						sb.Append("<couponUsed>" + GetBoolString(_orders[i].CouponUsed) + "</couponUsed>");
						sb.Append(Jallavik.Cms.Common.EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(_orders[i].DateCompleted, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone), "DateCompleted"));
						sb.Append(Jallavik.Cms.Common.EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(_orders[i].DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone), "DateCreated"));
						sb.Append(Jallavik.Cms.Common.EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(_orders[i].DateRequired, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone), "DateRequired"));
						sb.Append("<httpHost>" + _orders[i].HttpHost + "</httpHost>");
						sb.Append("<orderId>" + _orders[i].Id.ToString() + "</orderId>");
						sb.Append("<orderLink>" + q + this.DynamicOrderParameter + "=" + _orders[i].Id.ToString() + "</orderLink>");
						sb.Append("<orderTotal>" + FormatCurrency(_orders[i].OrderTotal, _orders[i].Currency.CultureCode) + "</orderTotal>");
						sb.Append("<parts>");
						// Orders hold parts (one per shipment) and parts hold lines, and the XML
						// follows that nesting.
						for (int j = 0; j < _orders[i].Parts.Count; j++)
						{
							sb.Append("<part>");
							sb.Append("<lines>");
							for (int k = 0; k < _orders[i].Parts[j].Lines.Count; k++)
							{
								// Print Each Line Item
								sb.Append("<line>");
								sb.Append("<lineItemId>" + _orders[i].Parts[j].Lines[k].LineItemId.ToString() + "</lineItemId>");
								sb.Append("<orderPartId>" + _orders[i].Parts[j].Lines[k].OrderPartId.ToString() + "</orderPartId>");
								sb.Append("<priceEach>" + FormatCurrency(_orders[i].Parts[j].Lines[k].PriceEach, _orders[i].Currency.CultureCode) + "</priceEach>");
								sb.Append("<priceTotal>" + FormatCurrency(_orders[i].Parts[j].Lines[k].PriceTotal) + "</priceTotal>");
								sb.Append("<productId>" + _orders[i].Parts[j].Lines[k].ProductId.ToString() + "</productId>");
								sb.Append("<productLanguage>" + _orders[i].Parts[j].Lines[k].ProductLanguage.ToString() + "</productLanguage>");
								sb.Append("<productName>" + _orders[i].Parts[j].Lines[k].ProductTitle + "</productName>");
								sb.Append("<quantity>" + _orders[i].Parts[j].Lines[k].Quantity + "</quantity>");
								sb.Append("<itemtype>" + _orders[i].Parts[j].Lines[k].ItemType.GetHashCode().ToString() + "</itemtype>");
								sb.Append("<configuration>");
								// Only bundled kits carry kit options; in this list every option
								// of one line is written inside a single option element.
								if (_orders[i].Parts[j].Lines[k].ItemType == Common.EkEnumeration.CatalogEntryType.BundledKit)
								{
									sb.Append("<option>");
									for (int l = 0; l < _orders[i].Parts[j].Lines[k].Configuration.KitOptions.Count; l++)
									{
										sb.Append("<groupname>" + _orders[i].Parts[j].Lines[k].Configuration.KitOptions[l].GroupName + "</groupname>");
										sb.Append("<groupoptionname>" + this.SingleEncode(_orders[i].Parts[j].Lines[k].Configuration.KitOptions[l].GroupOptionName) + "</groupoptionname>");
										sb.Append("<kitgroupid>" + _orders[i].Parts[j].Lines[k].Configuration.KitOptions[l].KitGroupId.ToString() + "</kitgroupid>");
										sb.Append("<kititemid>" + _orders[i].Parts[j].Lines[k].Configuration.KitOptions[l].KitItemId.ToString() + "</kititemid>");
										sb.Append("<pricemodification>" + FormatCurrency(_orders[i].Parts[j].Lines[k].Configuration.KitOptions[l].PriceModification, _orders[i].Currency.CultureCode) + "</pricemodification>");
									}
									sb.Append("</option>");
								}
								sb.Append("</configuration>");
								sb.Append("</line>");
							}
							sb.Append("</lines>");
							sb.Append("<orderId>" + _orders[i].Parts[j].OrderId.ToString() + "</orderId>");
							sb.Append("<partId>" + _orders[i].Parts[j].PartId.ToString() + "</partId>");
							sb.Append("<partTotal>" + FormatCurrency(_orders[i].Parts[j].PartTotal, _orders[i].Currency.CultureCode) + "</partTotal>");
							sb.Append("<shipMethod>" + _orders[i].Parts[j].ShippingMethod + "</shipMethod>");
							// Each part's shipping address is loaded through
							// CreateXmlForShippingInfo, so every part costs one address lookup.
							sb.Append("<shippingAddress>" + CreateXmlForShippingInfo((long)_orders[i].Parts[j].ShippingAddressId) + "</shippingAddress>");
							sb.Append("<status>" + _orders[i].Parts[j].Status.ToString() + "</status>");
							sb.Append("<subTotal>" + FormatCurrency(_orders[i].Parts[j].Subtotal, _orders[i].Currency.CultureCode) + "</subTotal>");
							sb.Append("<supplierId>" + _orders[i].Parts[j].SupplierId.ToString() + "</supplierId>");
							sb.Append("<taxCharge>" + FormatCurrency(_orders[i].Parts[j].TaxTotal, _orders[i].Currency.CultureCode) + "</taxCharge>");
							sb.Append("<shippingCharge>" + FormatCurrency(_orders[i].Parts[j].ShippingTotal, _orders[i].Currency.CultureCode) + "</shippingCharge>");
							sb.Append("<handlingCharge>" + FormatCurrency(_orders[i].Parts[j].HandlingTotal, _orders[i].Currency.CultureCode) + "</handlingCharge>");
							sb.Append("<shippingAndHandlingCharge>" + FormatCurrency((_orders[i].Parts[j].ShippingTotal + _orders[i].Parts[j].HandlingTotal), _orders[i].Currency.CultureCode) + "</shippingAndHandlingCharge>");
							sb.Append(EkFunctions.GetDateXML(_orders[i].Parts[j].DateShipped, "dateShipped"));
							sb.Append("<trackingNumber>" + _orders[i].Parts[j].TrackingNumber + "</trackingNumber>");
							sb.Append("</part>");
						}
						sb.Append("</parts>");
						sb.Append("<specialInstructions>" + _orders[i].SpecialInstructions + "</specialInstructions>");
						sb.Append("<stageId>" + _orders[i].StageId.ToString() + "</stageId>");
						sb.Append("<stageName>" + _orders[i].StageName + "</stageName>");
						sb.Append("<status>" + Enum.GetName(typeof(EkEnumeration.OrderStatus), _orders[i].Status) + "</status>");
						// i & 1 is 1 for odd indexes: index 0 gives false, index 1 gives true, for
						// alternating row styles.
						sb.Append("<oddRow>" + GetBoolString(1 == (i & 1)) + "</oddRow>");
						sb.Append("</order>");
					}
				}
				sb.Append("</orderList>");
				xxml = sb.ToString();
			}
			catch (Exception ex)
			{
				_Error = ex.Message;
			}
			finally
			{
				sb = null;
			}

			return xxml;
		}
		/// <summary>
		/// Writes the detail XML for one order id; the element stays empty for an id of 0 or when
		/// the viewer may not see the order.
		/// </summary>
		protected string CreateOrderStatusXml(long id)
		{
			if (orderApi == null)
				orderApi = new Jallavik.Cms.Commerce.OrderApi();
			string xxml = string.Empty;
			StringBuilder sb = null;
			try
			{
				sb = new StringBuilder();
				sb.Append("<orderStatus>");
				// ReadAll may already have loaded the order on the guest paths; otherwise it is
				// fetched here by id.
				if (id > 0 && odr == null)
					odr = orderApi.GetItem(id);
				// Unless the id is the guest order held in session, the order is kept only when
				// the signed-in user is its customer; anyone else gets an empty status section.
				if (!(UsingGuestOrder() && GetOrderId() == id))
				{
					if (odr != null && !(Connection.LoggedInRT() && Connection.UserID() == odr.Customer.Id))
						odr = null;
				}
				if (id > 0 && odr != null)
				{
					if (_address == null)
						_address = new AddressApi();
					Jallavik.Cms.Commerce.AddressData a = _address.GetItem(odr.BillingAddressId);
					sb.Append("<billingAddress>" + CreateXmlForBillingInfo((long)odr.BillingAddressId) + "</billingAddress>");
					sb.Append("<customerId>" + odr.Customer.Id.ToString() + "</customerId>");
					sb.Append("<couponTotal>" + FormatCurrency(odr.CouponTotal, odr.Currency.CultureCode) + "</couponTotal>");
					sb.Append("<couponUsed>" + GetBoolString(odr.CouponUsed) + "</couponUsed>");
					sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(odr.DateCompleted, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone), "dateCompleted"));
					sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(odr.DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone), "dateCreated"));
					sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(odr.DateRequired, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone), "dateRequired"));
					sb.Append("<httpHost>" + odr.HttpHost + "</httpHost>");
					sb.Append("<orderId>" + odr.Id.ToString() + "</orderId>");
					sb.Append("<orderTotal>" + FormatCurrency(odr.OrderTotal, odr.Currency.CultureCode) + "</orderTotal>");
					// Tells the XSLT whether shipping is taxed, read from the site commerce
					// settings.
					sb.Append("<ApplyTaxestoShipping>" + GetBoolString(Connection.api.RequestInformationRef.CommerceSettings.ApplyTaxestoShipping) + "</ApplyTaxestoShipping>");
					sb.Append("<specialInstructions>" + odr.SpecialInstructions + "</specialInstructions>");
					sb.Append("<stageId>" + odr.StageId + "</stageId>");
					sb.Append("<stageName>" + odr.StageName + "</stageName>");
					sb.Append("<status>" + odr.Status + "</status>");
					// Always written as false.
					sb.Append("<returnPeriodExpired>" + GetBoolString(false) + "</returnPeriodExpired>");
					sb.Append("<parts>");
					for (int j = 0; j < odr.Parts.Count; j++)
					{
						sb.Append("<part>");
						sb.Append("<orderId>" + odr.Parts[j].OrderId.ToString() + "</orderId>");
						sb.Append("<partId>" + odr.Parts[j].PartId.ToString() + "</partId>");
						sb.Append("<partTotal>" + FormatCurrency(odr.Parts[j].PartTotal, odr.Currency.CultureCode) + "</partTotal>");
						sb.Append("<shipMethod>" + odr.Parts[j].ShippingMethod + "</shipMethod>");
						sb.Append("<shippingAddress>" + CreateXmlForShippingInfo((long)odr.Parts[j].ShippingAddressId) + "</shippingAddress>");
						sb.Append("<status>" + GetOrderStatusFromInt(odr.Parts[j].Status) + "</status>");
						sb.Append("<subTotal>" + FormatCurrency(odr.Parts[j].Subtotal, odr.Currency.CultureCode) + "</subTotal>");
						sb.Append("<supplierId>" + odr.Parts[j].SupplierId.ToString() + "</supplierId>");
						sb.Append("<taxCharge>" + FormatCurrency(odr.Parts[j].TaxTotal, odr.Currency.CultureCode) + "</taxCharge>");
						sb.Append("<shippingCharge>" + FormatCurrency(odr.Parts[j].ShippingTotal, odr.Currency.CultureCode) + "</shippingCharge>");
						sb.Append("<handlingCharge>" + FormatCurrency(odr.Parts[j].HandlingTotal, odr.Currency.CultureCode) + "</handlingCharge>");
						sb.Append("<shippingtaxes>" + FormatCurrency(odr.Parts[j].ShippingTaxTotal, odr.Currency.CultureCode) + "</shippingtaxes>");
						sb.Append("<shippingAndHandlingCharge>" + FormatCurrency((odr.Parts[j].ShippingTotal + odr.Parts[j].HandlingTotal), odr.Currency.CultureCode) + "</shippingAndHandlingCharge>");
						sb.Append(EkFunctions.GetDateXML(odr.Parts[j].DateShipped, "dateShipped"));
						sb.Append("<trackingNumber>" + odr.Parts[j].TrackingNumber + "</trackingNumber>");
						// Tracking support and the tracking URL come from the configured shipment
						// provider; the URL is XML-escaped because it can contain query
						// characters.
						sb.Append("<trackingSupported>" + GetBoolString(Jallavik.Cms.Commerce.Shipment.Provider.ShipmentProviderManager.Provider.IsTrackingSupported) + "</trackingSupported>");
						sb.Append("<trackingURL>" + EkFunctions.XmlSafe(Jallavik.Cms.Commerce.Shipment.Provider.ShipmentProviderManager.Provider.GetTrackingUrl(odr.Parts[j].TrackingNumber)) + "</trackingURL>");
						// Alternating row flag per part, worked the same way as the order rows in
						// the list.
						sb.Append("<oddRow>" + GetBoolString(1 == (j & 1)) + "</oddRow>");
						//get lines
						sb.Append("<lines>");
						for (int k = 0; k < odr.Parts[j].Lines.Count; k++)
						{
							sb.Append("<line>");
							sb.Append("<lineItemId>" + odr.Parts[j].Lines[k].LineItemId.ToString() + "</lineItemId>");
							sb.Append("<orderPartId>" + odr.Parts[j].Lines[k].OrderPartId.ToString() + "</orderPartId>");
							sb.Append("<priceEach>" + FormatCurrency(odr.Parts[j].Lines[k].PriceEach, odr.Currency.CultureCode) + "</priceEach>");
							sb.Append("<priceSubTotal>" + FormatCurrency(odr.Parts[j].Lines[k].PriceSubTotal, odr.Currency.CultureCode) + "</priceSubTotal>");
							sb.Append("<priceTotal>" + FormatCurrency(odr.Parts[j].Lines[k].PriceTotal, odr.Currency.CultureCode) + "</priceTotal>");
							sb.Append("<productId>" + odr.Parts[j].Lines[k].ProductId.ToString() + "</productId>");
							sb.Append("<productLanguage>" + odr.Parts[j].Lines[k].ProductLanguage.ToString() + "</productLanguage>");
							sb.Append("<productName>" + odr.Parts[j].Lines[k].ProductTitle + "</productName>");
							sb.Append("<quantity>" + odr.Parts[j].Lines[k].Quantity + "</quantity>");
							sb.Append("<templateProduct>" + this.TemplateProduct + "</templateProduct>");
							sb.Append("<quickLink>" + odr.Parts[j].Lines[k].FileName + "</quickLink>");
							sb.Append("<dynamicProductParameter>" + this.DynamicProductParameter + "</dynamicProductParameter>");
							sb.Append("<oddRow>" + GetBoolString(1 == (k & 1)) + "</oddRow>");
							sb.Append("<itemtype>" + odr.Parts[j].Lines[k].ItemType.GetHashCode().ToString() + "</itemtype>");
							sb.Append("<configuration>");
							if (odr.Parts[j].Lines[k].ItemType == Common.EkEnumeration.CatalogEntryType.BundledKit)
							{
								// Here each kit option gets its own option element, unlike the
								// order list, which groups them in one.
								for (int l = 0; l < odr.Parts[j].Lines[k].Configuration.KitOptions.Count; l++)
								{
									sb.Append("<option>");
									sb.Append("<groupname>" + odr.Parts[j].Lines[k].Configuration.KitOptions[l].GroupName + "</groupname>");
									sb.Append("<groupoptionname>" + this.SingleEncode(odr.Parts[j].Lines[k].Configuration.KitOptions[l].GroupOptionName) + "</groupoptionname>");
									sb.Append("<kitgroupid>" + odr.Parts[j].Lines[k].Configuration.KitOptions[l].KitGroupId.ToString() + "</kitgroupid>");
									sb.Append("<kititemid>" + odr.Parts[j].Lines[k].Configuration.KitOptions[l].KitItemId.ToString() + "</kititemid>");
									sb.Append("<pricemodification>" + FormatCurrency(odr.Parts[j].Lines[k].Configuration.KitOptions[l].PriceModification, odr.Currency.CultureCode) + "</pricemodification>");
									sb.Append("</option>");
								}
							}
							sb.Append("</configuration>");
							sb.Append("</line>");
						}
						sb.Append("</lines>");
						//end get lines
						sb.Append("</part>");
					}
					sb.Append("</parts>");
				}
				sb.Append("</orderStatus>");
				xxml = sb.ToString();
			}
			catch (Exception ex)
			{
				_Error = ex.Message;
			}
			finally
			{
				sb = null;
			}

			return xxml;
		}
		/// <summary>
		/// An id of 0 or below, or an address that is not found, gives a billingInfo element
		/// holding only dataValid set to false.
		/// </summary>
		protected string CreateXmlForBillingInfo(long id)
		{
			string xxml = string.Empty;
			StringBuilder sb = new StringBuilder();
			AddressData a = null;
			if (id > 0)
			{
				if (_address == null)
					_address = new AddressApi();
				a = _address.GetItem(id);
			}
			sb.Append("<billingInfo>");
			sb.Append("<dataValid>" + GetBoolString(a != null) + "</dataValid>");
			if (a != null)
			{
				sb.Append("<id>" + a.Id + "</id>");
				sb.Append("<name>" + a.Name + "</name>");
				sb.Append("<company>" + a.Company + "</company>");
				sb.Append("<address1>" + a.AddressLine1 + "</address1>");
				sb.Append("<address2>" + a.AddressLine2 + "</address2>");
				sb.Append("<city>" + a.City + "</city>");
				sb.Append("<postalCode>" + a.PostalCode + "</postalCode>");
				sb.Append("<phone1>" + a.Phone + "</phone1>");
				sb.Append("<phone2></phone2>");
				sb.Append(CreateXmlForRegion(a.Region));
				sb.Append(CreateXmlForCountry(a.Country));
			}
			sb.Append("</billingInfo>");
			xxml = sb.ToString();
			sb = null;
			return xxml;
		}

		/// <summary>
		/// Same address fields as billing, but the result is built only when the address is found;
		/// otherwise an empty string is returned and the caller's shippingAddress element is empty.
		/// </summary>
		protected string CreateXmlForShippingInfo(long id)
		{
			string xxml = string.Empty;
			StringBuilder sb = new StringBuilder();
			AddressData a = null;
			if (id > 0)
			{
				if (_address == null)
					_address = new AddressApi();
				a = _address.GetItem(id);
			}
			sb.Append("<shippingInfo>");
			sb.Append("<dataValid>" + GetBoolString(a != null) + "</dataValid>");
			if (a != null)
			{
				sb.Append("<id>" + a.Id + "</id>");
				sb.Append("<name>" + a.Name + "</name>");
				sb.Append("<company>" + a.Company + "</company>");
				sb.Append("<address1>" + a.AddressLine1 + "</address1>");
				sb.Append("<address2>" + a.AddressLine2 + "</address2>");
				sb.Append("<city>" + a.City + "</city>");
				sb.Append("<postalCode>" + a.PostalCode + "</postalCode>");
				sb.Append("<phone1>" + a.Phone + "</phone1>");
				sb.Append("<phone2></phone2>");
				sb.Append(CreateXmlForRegion(a.Region));
				sb.Append(CreateXmlForCountry(a.Country));
				sb.Append("</shippingInfo>");

				xxml = sb.ToString();
			}
			sb = null;
			return xxml;
		}

		/// <summary>
		/// A null region gives an empty region element so the XSLT always finds the node.
		/// </summary>
		protected string CreateXmlForRegion(Jallavik.Cms.Commerce.RegionData parmRegionData)
		{
			string xxml = string.Empty;
			StringBuilder sb = null;
			sb = new StringBuilder();
			sb.Append("<region>");
			if (parmRegionData != null)
			{
				sb.Append("<id>" + parmRegionData.Id + "</id>");
				sb.Append("<name>" + parmRegionData.Name + "</name>");
			}
			sb.Append("</region>");
			xxml = sb.ToString();
			sb = null;
			return xxml;
		}

		/// <summary>
		/// A null country gives an empty country element, as with regions.
		/// </summary>
		protected string CreateXmlForCountry(Jallavik.Cms.Commerce.CountryData parmCountryData)
		{
			string xxml = string.Empty;
			StringBuilder sb = null;
			sb = new StringBuilder();
			sb.Append("<country>");
			if (parmCountryData != null)
			{
				sb.Append("<id>" + parmCountryData.Id + "</id>");
				sb.Append("<name>" + parmCountryData.Name + "</name>");
			}
			sb.Append("</country>");
			xxml = sb.ToString();
			sb = null;
			return xxml;
		}

		/// <summary>
		/// Writes previous and next links and a page list only for a list spanning more than one
		/// page; otherwise both links are disabled and pages is empty.
		/// </summary>
		protected string CreatePagingXml()
		{
			string xxml = string.Empty;
			StringBuilder sb = null;
			try
			{
				string q = GetQueryWithoutKey(_ORDER_PAGE_KEYNAME);
				q = Jallavik.Cms.Common.EkFunctions.HtmlEncode(q + ((q.Length > 0) ? "&" : "?"));
				sb = new StringBuilder();
				sb.Append("<paging>");
				if (_orders != null && _totalPages > 1)
				{
					// Example: page 2 of 3 enables previous with olpage=1 and next with olpage=3,
					// and lists pages 1 to 3 with page 2 active.
					if (_pageIndex > 1)
					{
						sb.Append("<enablePagingPrevious>" + GetBoolString(true) + "</enablePagingPrevious>");
						sb.Append("<previousPageLink>" + q + "olpage=" + (_pageIndex - 1).ToString() + "</previousPageLink>");
					}
					else
					{
						sb.Append("<enablePagingPrevious>" + GetBoolString(false) + "</enablePagingPrevious>");
					}
					if (_pageIndex < _totalPages)
					{
						sb.Append("<enablePagingNext>" + GetBoolString(true) + "</enablePagingNext>");
						sb.Append("<nextPageLink>" + q + "olpage=" + (_pageIndex + 1).ToString() + "</nextPageLink>");
					}
					else
					{
						sb.Append("<enablePagingNext>" + GetBoolString(false) + "</enablePagingNext>");
					}
					sb.Append("<pageIndex>" + _pageIndex.ToString() + "</pageIndex>");
					sb.Append("<pageSize>" + _pageSize.ToString() + "</pageSize>");
					sb.Append("<totalOrders>" + _totalOrders.ToString() + "</totalOrders>");
					sb.Append("<totalPages>" + _totalPages.ToString() + "</totalPages>");
					// The link ends with "olpage=" so the XSLT can append any page number.
					sb.Append("<pageLink>" + q + "olpage=</pageLink>");
					sb.Append("<pages>");
					for (int i = 1; i <= _totalPages; i++)
					{
						sb.Append("<page>");
						sb.Append("<id>" + i.ToString() + "</id>");
						sb.Append("<active>" + GetBoolString(_pageIndex == i) + "</active>");
						sb.Append("</page>");
					}
					sb.Append("</pages>");
				}
				else
				{
					sb.Append("<enablePagingPrevious>" + GetBoolString(false) + "</enablePagingPrevious>");
					sb.Append("<enablePagingNext>" + GetBoolString(false) + "</enablePagingNext>");
					sb.Append("<pages></pages>");
				}
				sb.Append("</paging>");
				xxml = sb.ToString();
			}
			catch (Exception ex)
			{
				_Error = ex.Message;
			}
			finally
			{
				sb = null;
			}

			return xxml;
		}

		/// <summary>
		/// Rebuilds the current query string without the given key, compared ignoring case,
		/// URL-encoding each key and value; it starts with "?", joins pairs with "&amp;", and
		/// returns an empty string when nothing remains or when an error is logged.
		/// </summary>
		protected string GetQueryWithoutKey(string omitKeyName)
		{
			string xxml = string.Empty;
			StringBuilder sb = null;
			try
			{
				sb = new StringBuilder();
				NameValueCollection req = this.Page.Request.QueryString;
				string sKey = string.Empty;
				for (int i = 0; i < req.Count; i++)
				{
					sKey = req.Keys[i];
					if (omitKeyName.ToLower() != sKey.ToLower())
					{
						if (sb.Length > 0)
						{
							sb.Append("&");
						}
						else
						{
							sb.Append("?");
						}
						sb.Append(HttpUtility.UrlEncode(sKey) + "=" + HttpUtility.UrlEncode(req[sKey]));
					}
				}
				xxml = sb.ToString();
			}
			catch (Exception ex)
			{
				LogError(ex);
			}
			finally
			{
				sb = null;
			}

			return xxml;
		}

		protected long GetOrderId()
		{
			try
			{
				// The query-string order id is used only when no DefaultOrderID is set; a value
				// that fails to convert, such as "abc", falls into the catch and gives 0.
				if ((this.Page.Request.QueryString[this.DynamicOrderParameter] != null) && (_defaultOrderID == 0))
				{
					return System.Convert.ToInt64(this.Page.Request.QueryString[this.DynamicOrderParameter]);
				}
				else
				{
					if (_defaultOrderID > 0)
					{
						return _defaultOrderID;
					}
					else
					{
						return 0;
					}
				}
			}
			catch
			{
				return 0;
			}
		}

		protected int GetPageId()
		{
			// Defaults to page 1 when olpage is absent or not a number; other values, including 0,
			// are returned unchanged.
			int id = 1;
			try
			{
				if (this.Page.Request.QueryString[_ORDER_PAGE_KEYNAME] != null)
				{
					id = System.Convert.ToInt32(this.Page.Request.QueryString[_ORDER_PAGE_KEYNAME]);
				}
			}
			catch
			{
				id = 1;
			}
			return id;
		}
		public string GetCallbackResult()
		{
			// Returns the URL-encoded text that RaiseCallbackEvent stored for this callback.
			return _callbackresult;
		}
		public void RaiseCallbackEvent(string eventArgs)
		{
			// The callback arguments pass through the AJAX filter first and are then parsed like a
			// query string into PostBackData, which ReadAll hands to the markup reader.
			eventArgs = this.FireFilterAjax(eventArgs);
			this._callbackresult = "";
			PostBackData = new NameValueCollection();

			PostBackData = HttpUtility.ParseQueryString(eventArgs);


			// Convert.ToInt64 gives 0 when __ecmid is missing and throws when it is not a number.
			long l = System.Convert.ToInt64(PostBackData["__ecmid"]);
			string s = PostBackData["__ecmmsgaction" + this.ClientID];

			// Forces Fill to run even if the control is clean, so the callback always returns
			// freshly built text.
			_ExecuteFillOnCallBack = true;
			Fill();
			// The rendered text is URL-encoded for the client script and returned by
			// GetCallbackResult.
			_callbackresult = Markup.UrlEncode(this.Text);
			this.callbackwrap = false;
		}
	}
}
