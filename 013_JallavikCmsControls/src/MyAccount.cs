/*
 * Renders a shopper's account page as an ASP.NET server control, covering personal details, the
 * billing address, the saved shipping addresses and any chosen custom user properties, and lets
 * the shopper edit them through script callbacks. A full page request goes through Fill and
 * BuildOutput. BuildOutput redirects visitors who are not logged in, handles the hidden login form
 * on postback, and otherwise loads the customer with RecoverUserInfo before building XML for the
 * XSLT in BuildMyAccountUI. A callback goes through RaiseCallbackEvent instead. It parses the
 * request into _callBackData and dispatches on its __opcode to an update method. The update
 * methods mutate the shared _customerData and address fields and persist them with UpdateUser, and
 * the page is then rebuilt and sent back as a length-prefixed packet that GetCallbackResult
 * returns. RecoverUserInfo has to run before any XML builder, because the builders read
 * _customerData and _address without loading them.
 */
namespace Jallavik.Cms.Controls
{
    #region Using

    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.IO;
    using System.Security.Permissions;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Controls.ECommerce.Support.XmlBuilders;
    using Microsoft.Practices.EnterpriseLibrary.Validation;
 
    #endregion

    /// <summary>
    /// Implements ICallbackEventHandler, so RaiseCallbackEvent and GetCallbackResult are the pair
    /// ASP.NET calls in that order for each client callback; state set in the first is read by the
    /// second within the same request.
    /// </summary>
    [DefaultProperty("DefaultMyAccountID")]
    [ToolboxData("<{0}:MyAccount runat=server></{0}:MyAccount>")]
    public class MyAccount : ECommerceControl, ICallbackEventHandler
    {
        #region  Members

        /// <summary>
        /// Created on first use by the UserApi property; the field itself is only read through that
        /// property.
        /// </summary>
        private UserAPI _userApi = null;
        /// <summary>
        /// _customer and _address are created by RecoverUserInfo, and most load and save methods
        /// assume it has already run.
        /// </summary>
        private CustomerApi _customer = null;
        /// <summary>
        /// Shared by every XML builder and update method; null until a logged-in customer is
        /// loaded, and the builders and updaters substitute an empty CustomerData when it is still
        /// null.
        /// </summary>
        private CustomerData _customerData = null;
        private AddressApi _address = null;
        /// <summary>
        /// Billing and shipping may point to the same AddressData object when the shipping address
        /// is the billing address (see UpdateUserShippingInfo), so editing one then edits both.
        /// </summary>
        private AddressData _addressData_billing = null;
        private AddressData _addressData_shipping = null;
        private long _shopperId = 0;
        private CountryApi _country = null;
        private RegionApi _region = null;
        private string _errorMessage = String.Empty;
        private string _shopperGUID = String.Empty;
        private string _displayXslt = String.Empty;
        /// <summary>
        /// Derived in RecoverUserInfo from equal billing and shipping ids, overridden by callbacks,
        /// and written into the XML as shippingIsBillingAddress.
        /// </summary>
        private bool _shippingIsBillingAddress = true;
        private bool _useMsAjax = false;
        private bool _WrapMe = true;
        private string _callbackresult = String.Empty;
        /// <summary>
        /// Parsed query-string form of the current callback's arguments; update methods do nothing
        /// while it is null, so they only act inside RaiseCallbackEvent.
        /// </summary>
        private NameValueCollection _callBackData = null;
        private string _stylesheet = String.Empty;
        private string _ajaxImage = String.Empty;
        /// <summary>
        /// Upper bound on the text length BuildDropDownText builds for one shipping address before
        /// it appends "...".
        /// </summary>
        private int _shippingAddressSelectMaxChars = 40;

        /// <summary>
        /// Set to true at the start of every callback pass and emitted as supressFragmentContainer,
        /// letting the XSLT render a fragment instead of the full container.
        /// </summary>
        private bool _supressFragmentContainer = false;
        /// <summary>
        /// Set only by the add_shippingaddress callback; it makes UpdateUserShippingInfo and
        /// UpdateUser treat the edited shipping address as a new record rather than an overwrite.
        /// </summary>
        private bool _addingNewShippingAddress = false;
        private MyAccount.ControlMode _controlMode = MyAccount.ControlMode.Normal;
        private string _customPropertyID = String.Empty;
        /// <summary>
        /// Read by UpdateUser only when adding a new shipping address: true makes the new address
        /// the default, false keeps the current default.
        /// </summary>
        private bool _setDefaultShippingAddress = false;
        private List<AddressData> adl = null;

        /// <summary>
        /// Produces the region and country XML for the address sections and holds DefaultCountryId
        /// for them.
        /// </summary>
        private LocationXml _locationXml = new LocationXml();

        #endregion

        #region Properties

        [Description("Specify the path to a style sheet for use with this server control. The location can be relative or absolute. Leave blank to use the default style sheet.")]
        [Category("Jallavik")]
        [TypeConverterAttribute(typeof(MyAccountCssTypeConverter))]
        [DefaultValue("Workarea/csslib/Commerce/MyAccount.css")]
        public string Stylesheet
        {
            // Stored as given; the constructor fills it with the managed MyAccount stylesheet's
            // file name, and OnInit passes it to AddCssLink.
            set { _stylesheet = value; }
            get { return _stylesheet; }
        }
        [Bindable(true), Category("Jallavik"), Description("Specify an external XSLT file to render the control. By default, the control uses MyAccount.xsl. This file is located in [Site Root]\\Workarea\\Xslt\\Commerce. Important: If you want to edit this file, it is strongly recommended that you make a copy, change its name and move it outside of the Workarea folder. If you make changes to this file and do not move it out of the Workarea, this file and the changes will be lost when you upgrade.")]
        [TypeConverterAttribute(typeof(XsltMyAccountTypeConverter))]
        [DefaultValue("MyAccount.xsl")]
        public override string DisplayXslt
        {
            get
            {
                return (_displayXslt);
            }
            set
            {
                // Work is skipped when the value is unchanged, so reassigning the same path
                // neither marks the control dirty nor refills it at design time.
                if (_displayXslt != value)
                {
                    _displayXslt = value;
                    // Only the bare default name, compared case-insensitively after trimming, is
                    // prefixed with the commerce XSLT folder; for example " MyAccount.XSL" becomes
                    // that folder plus " MyAccount.XSL", while any other value is kept exactly as
                    // given.
                    if ("myaccount.xsl" == _displayXslt.ToLower().Trim())
                        _displayXslt = CommerceXslPath() + _displayXslt;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }
        [Category("Jallavik"), Description(" Image to show while Ajax is fetching data (defaults to \"ajax-loader_circle_lg.gif\")."), TypeConverter(typeof(string)), DefaultValue("ajax-loader_circle_lg.gif")]
        public string LoadingImage
        {
            get
            {
                return (this._ajaxImage);
            }
            set
            {
                this._ajaxImage = value;
                // The comparison is exact and case-sensitive: only the default file name gets the
                // application image path prefixed, and any other value is used verbatim.
                if ("ajax-loader_circle_lg.gif" == this._ajaxImage)
                    this._ajaxImage = AppImgPath() + this._ajaxImage;
                SetDirty();
            }
        }
        [Category("Jallavik"), EditorBrowsable(EditorBrowsableState.Never), Browsable(false), Description("If true, uses Microsoft Ajax to perform callback. Otherwise uses Jallavik Library callback (default)."), TypeConverter(typeof(bool)), DefaultValue("false")]
        public bool UseMsAjax { get { return (this._useMsAjax); } set { this._useMsAjax = value; } }
        [Category("Jallavik"), Description("An ID or comma separated list of IDs for a Custom User Property (or properties) to expose in the UI. These properties are used to define information about a user beyond the standard Jallavik CMS400.NET user properties; such as Username, First Name, Password and email Address."), TypeConverter(typeof(string)), DefaultValue("")]
        public string CustomPropertyID
        {
            set 
            { 
                // Spaces are stripped so a list such as "12, 15" is stored as "12,15"; later code
                // splits on commas and compares each piece as text with attribute ids.
                _customPropertyID = value.Replace(" ",""); 
            }
            get 
            { 
                return (_customPropertyID); 
            }
        }
        [Bindable(true), Category("Jallavik"), Description("Returns the current CustomerData object"), PersonalizableAttribute(), Browsable(false)]
        public CustomerData EkItem { set { _customerData = value; } get { RecoverUserInfo(); return (_customerData); } }

        [Category("Jallavik"), Description("The numeric ID of the country to use by default, which is then used to obtain regions/states when country is unknown (for USA, DefaultCountryId=438).")]
        public int DefaultCountryId
        {
            get
            {
                // Passes straight through to _locationXml, which keeps the value.
                return (_locationXml.DefaultCountryId);
            }
            set
            {
                _locationXml.DefaultCountryId = value;
            }
        }

        [Category("Jallavik"), Description("This value may be set to point to a login page, when an unauthenticated visitor is detected."), TypeConverter(typeof(string)), DefaultValue("")]
        public string RedirectUrl
        {
            set
            {
                _redirectUrl = value;
            }
            get
            {
                return (_redirectUrl);
            }
        }
        #region ControlMode Enum
        //----- ControlMode Enumeration
        public enum ControlMode
        {
            Normal = 0,
            Error_UnhandledException = 1,
            Error_Unknown = 2
        }
        #endregion

        #endregion

        #region Lazy loaded properties

        private string _redirectUrl = string.Empty;

        /// <summary>
        /// Lazy, request-scoped API instance shared by login, custom properties and the admin
        /// checks.
        /// </summary>
        protected UserAPI UserApi
        {
            get
            {
                if (_userApi == null)
                {
                    _userApi = new UserAPI();
                }
                return _userApi;
            }
        }

        protected SiteAPI SiteApi
        {
            get
            {
                if (siteApi == null)
                {
                    siteApi = new SiteAPI();
                }
                return siteApi;
            }
        }
        private SiteAPI siteApi;

        /// <summary>
        /// Cached after the first successful load; it looks up site variables with
        /// _customerData.UserId, so _customerData must be set before the first read
        /// (CreateCommonXml and the directory checks read it).
        /// </summary>
        protected SettingsData SettingsData
        {
            get
            {
                if (settingsData == null)
                {
                    // The lookup runs only while the cache is null, so a null result means the
                    // next read tries again.
                    settingsData = SiteApi.GetSiteVariables(_customerData.UserId);
                }
                return settingsData;
            }
        }
        private SettingsData settingsData;

        #endregion

        /// <summary>
        /// DisplayXslt and LoadingImage are set through their properties so the default names get
        /// their folder prefixes, while the stylesheet goes straight to the field.
        /// </summary>
        public MyAccount()
        {
            this.ControlName = "MyAccount";
            this.DisplayXslt = "MyAccount.xsl";
            this._stylesheet = EkWebControl.GetFilenameFromPath(EkWebControl.GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.MyAccount));
            this.LoadingImage = "ajax-loader_circle_lg.gif";
            this.WrapTag = "div";
            this.LogLevel = System.Diagnostics.TraceLevel.Off;
        }

        public override void Fill()
        {
            // Rendering happens only while the control is marked dirty; SetClean afterwards stops
            // a second Fill in the same request from rebuilding the output.
            if (this.Dirty)
            {
                // ReadAll is an empty virtual hook here; subclasses can override it to load data
                // before output is built.
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        public override string Wrap(string Html)
        {
            string s;
            // In both branches the markup is returned unchanged; the runtime branch only adds a
            // logging catch around the assignment.
            if (this.RunTime)
            {
                try
                {
                    s = Html;
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    s = Html;
                }
            }
            else
            {
                return (Html);
            }

            return (s);
        }

        public override string ToString()
        {
            // _WrapMe starts true and nothing in this class changes it, so the Wrap path is the
            // one taken.
            if (_WrapMe)
            {
                return (Wrap(Text));
            }
            else
            {
                return (Text);
            }
        }

        #region Events
        protected override void OnInit(EventArgs e)
        {
            try
            {
                // Setup runs only at runtime; on the design surface none of the user lookup, CSS
                // or script registration happens.
                if (this.RunTime)
                {
                    // Picks the logged-in user id or the anonymous visitor id before anything else
                    // reads _shopperId or _shopperGUID.
                    this.SelectUserID();
                    this.AddCssLink(this.Stylesheet, Jallavik.Cms.API.Css.ManagedStyleSheet.MyAccount);
                    this.EmitJavascript();
                }
            }
            catch (Exception ex)
            {
                // A failure during setup is logged and turns Preview off, but base.OnInit still
                // runs so the page lifecycle continues.
                LogError(ex);
                Preview = false;
            }

            base.OnInit(e);
        }

        #endregion        
        #region ECommerceControl Overrides

        protected override void BuildOutput()
        {
            if (this.RunTime)
            {
                try
                {
                    // Redirect checks come first so no account data is loaded or rendered for a
                    // visitor being sent elsewhere; a configured RedirectUrl takes precedence over
                    // RedirectToLoginPage.
                    if (this.RedirectIfUnAuthenticatedAndUrlSet() || this.RedirectToLoginPage())
                        return;

                    // A callback rebuilds the UI directly, since its edits were already applied by
                    // RaiseCallbackEvent before it calls BuildOutput.
                    if (this.Page.IsCallback)
                    {
                        this.RecoverUserInfo();
                        this.BuildMyAccountUI();
                    }
                    else if (this.Page.IsPostBack && !this.Page.IsCallback)
                    {
                        // HandlePostback returns true only after a successful login has issued a
                        // redirect; rendering is skipped then because the page is about to reload.
                        if (!this.HandlePostback())
                        {
                            this.RecoverUserInfo();
                            this.BuildMyAccountUI();
                        }
                    }
                    else
                    {
                        this.RecoverUserInfo();
                        this.BuildMyAccountUI();
                    }
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    // The message is kept in _Error; the output for this pass is whatever was
                    // built before the exception.
                    _Error = ex.Message;
                }
            }
            else
            {
                // In the event the control is not running, we're trying to show
                // its visage on the design surface. ECommerceControl provides 
                // this basic view in response to being there at all...
                //
                base.BuildOutput();
            }
        }

        protected bool HandlePostback()
        {
            bool returnVal = false;

            try
            {
                string yummyCookie = HttpContext.Current.Request.Form["JallavikMyAccount_LoginBlock_Hidden_" + this.ClientID];

                NameValueCollection c = new NameValueCollection();
                // If the hidden field is absent, the value is null and ParseQueryString throws;
                // the catch below turns that into a false result, so the normal UI is rendered.
                c = HttpUtility.ParseQueryString(yummyCookie);

                string temp = c["__opcode"];
                if (temp != null && temp.Length > 0)
                {
                    // Lowercased first, so "LogCustomerIn" and "logcustomerin" both match the case
                    // below.
                    string opcode = temp.ToLowerInvariant();
                    switch (opcode)
                    {
                        case "logcustomerin":
                            {
                                string userName = c["param__email"];    // Email Address is used as the username.
                                string password = c["param__code"];
                                // Both values must be non-empty; otherwise nothing happens and the
                                // method returns false.
                                if ((userName != null && userName.Length > 0) && (password != null && password.Length > 0))
                                {
                                    if (this.Login(userName, password))
                                    {
                                        // Login was successful, redirect to self to present any login side effects (such as name changes, etc).
                                        //
                                        string retUrl = HttpContext.Current.Request.Url.ToString();
                                        // Passing false does not end the response, so the caller
                                        // gets the true result and returns without rendering.
                                        HttpContext.Current.Response.Redirect(retUrl, false);
                                        returnVal = true;
                                    }
                                }
                                break;
                            }
                    }
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
                returnVal = false;
            }

            return (returnVal);
        }

        /// <summary>
        /// Builds the XML and runs the transform, retrying after an exception with the control in
        /// error mode so the second pass renders the error view instead of the account data.
        /// </summary>
        protected void BuildMyAccountUI()
        {
            bool retryOp = false;
            int retryAttempts = 0;

            // An error mode with no message left over is reset to Normal; a message without an
            // error mode becomes Error_Unknown.
            if (IsErrorState())
            {
                if (_errorMessage.Length == 0)
                {
                    _controlMode = MyAccount.ControlMode.Normal;
                }
                else
                {
                    _controlMode = MyAccount.ControlMode.Error_Unknown;
                }
            }

            do
            {
                retryOp = false;
                try
                {
                    this.CreateXml();

                    this.ProcessXml();
                }
                catch (Exception ex)
                {
                    // The full exception text goes into _errorMessage, which CreateCommonXml emits
                    // as errorMessage for the error view.
                    string templabel ="Unhandled Exception in MyAccount.BuildMyAccountUI: ";
                    this.LogError(ex, templabel);
                    _controlMode = MyAccount.ControlMode.Error_UnhandledException;
                    retryOp = true;
                    _errorMessage = (templabel + ex.Message + ", Exception Details: " + ex.ToString());

                }

            } while (retryOp && retryAttempts++ < 3);
        }
        /// <summary>
        /// True when there is a stored error message or the mode is either error value; CreateXml,
        /// CreateCommonXml and RaiseCallbackEvent branch on it.
        /// </summary>
        protected bool IsErrorState()
        {
            return 
                (_errorMessage.Length > 0)||
                (_controlMode == MyAccount.ControlMode.Error_UnhandledException)||
                (_controlMode == MyAccount.ControlMode.Error_Unknown)
                ;

            
        }

        protected void CreateXmlForUserInfo(string mode, XmlTextWriter xtw)
        {
            try
            {
                // An empty CustomerData stands in when no customer is loaded, so an anonymous
                // visitor still gets a userInfo element with default values.
                if (_customerData == null)
                {
                    _customerData = new CustomerData();
                }

                xtw.WriteStartElement("userInfo");

                xtw.WriteElementString("id", _customerData.Id.ToString());
                xtw.WriteElementString("userId", _customerData.UserId.ToString());
                xtw.WriteElementString("userName", _customerData.UserName);
                xtw.WriteElementString("password", _customerData.Password);
                xtw.WriteElementString("firstName", _customerData.FirstName);
                xtw.WriteElementString("lastName", _customerData.LastName);
                xtw.WriteElementString("displayName", _customerData.DisplayName);
                xtw.WriteElementString("emailAddress", _customerData.EmailAddress);
                xtw.WriteElementString("isMembershipUser", GetBoolString(_customerData.IsMembershipUser));
                xtw.WriteElementString("billingAddressId", _customerData.BillingAddressId.ToString());
                xtw.WriteElementString("shippingAddressId", _customerData.ShippingAddressId.ToString());
                xtw.WriteElementString("orderValue", _customerData.TotalOrderValue.ToString());
                xtw.WriteElementString("totalOrders", _customerData.TotalOrders.ToString());
                // Membership users are tested as extranet users and all others as CMS users (see
                // ThirdPartyAuthenticationEnabled).
                xtw.WriteElementString("thirdPartyAuthenticationEnabled", GetBoolString(ThirdPartyAuthenticationEnabled(_customerData.IsMembershipUser)));

                // Custom properties are nested inside userInfo, before its end tag.
                CreateXmlForUserCustomProperties(_customerData.Id, xtw);
                xtw.WriteEndElement();
            }
            catch (Exception ex)
            {
                // Failures are published as events rather than rethrown, so the remaining sections
                // still get written.
                this.PublishEvent("", false, ex, System.Diagnostics.EventLogEntryType.Error);
            }
        }
        /// <summary>
        /// Writes a customProperties element holding only the attributes whose ids appear in
        /// CustomPropertyID; with an empty list or at design time the element is written empty.
        /// </summary>
        protected void CreateXmlForUserCustomProperties(long userId, XmlTextWriter xtw)
        {
            ArrayList AttributeIds = null;

            try
            {
                xtw.WriteStartElement("customProperties");
                if (this.CustomPropertyID.Length > 0)
                {
                    AttributeIds = new ArrayList();
                    // Ids are kept as strings; for example "12,15" matches attributes whose
                    // Id.ToString() is "12" or "15", and entries such as " 12" cannot occur
                    // because the setter strips spaces.
                    AttributeIds.AddRange(this.CustomPropertyID.Split(Convert.ToChar(",")));

                    if (AttributeIds.Count > 0 && !DesignTime)
                    {
                        CustomAttribute[] attributes = this.UserApi.GetUserCustomProperties(userId);
                        // The options catalogue and the active subscriptions are fetched once,
                        // before the loop, and shared by every list and subscription attribute.
                        UserCustomPropertyData[] attributeOptions = this.UserApi.EkUserRef.GetAllCustomProperty("");
                        SubscriptionData[] subscriptions = Connection.contentapi.GetAllActiveSubscriptions();

                        if (attributes != null)
                        {
                            for (int i = 0; i <= attributes.Length - 1; i++)
                            {
                                if (AttributeIds.Contains(attributes[i].Id.ToString()))
                                {
                                    xtw.WriteStartElement("property");
                                    xtw.WriteElementString("id", attributes[i].Id.ToString());
                                    xtw.WriteElementString("name", attributes[i].Name);
                                    // The value type is written in numeric form through
                                    // GetHashCode, and the XSLT branches on that number.
                                    xtw.WriteElementString("valuetype", attributes[i].ValueType.GetHashCode().ToString());
                                    xtw.WriteElementString("required", attributes[i].IsRequired.ToString().ToLower());
                                    switch (attributes[i].ValueType)
                                    {
                                        case EkEnumeration.CustomAttributeValueTypes.String:
                                            xtw.WriteElementString("value", attributes[i].Value.ToString());
                                            break;
                                        // List and MultilineList share one branch: the current
                                        // value plus an options element built by OutputOptionXML.
                                        case EkEnumeration.CustomAttributeValueTypes.List:                                        
                                        case EkEnumeration.CustomAttributeValueTypes.MultilineList:
                                            xtw.WriteElementString("value", attributes[i].Value.ToString());
                                            xtw.WriteStartElement("options");
                                            OutputOptionXML(attributeOptions, Int64.Parse(attributes[i].Id.ToString()), attributes[i].Value.ToString(), xtw);
                                            xtw.WriteEndElement();
                                            break;
                                        // Subscription attributes write no plain value element;
                                        // the selection is shown by the subscribed flags inside
                                        // subscriptions.
                                        case EkEnumeration.CustomAttributeValueTypes.Subscription:
                                            xtw.WriteStartElement("subscriptions");
                                            OutputSubscriptionXML(subscriptions, attributes[i].Value, xtw);
                                            xtw.WriteEndElement();
                                            break;
                                        default:
                                            // Other value types write their value, falling back to
                                            // an empty value if converting it to text throws.
                                            try 
                                            {
                                                xtw.WriteElementString("value", attributes[i].Value.ToString());
                                            }
                                            catch
                                            {
                                                xtw.WriteElementString("value", "");
                                            }
                                            break;
                                    }
                                    xtw.WriteEndElement();
                                }
                            }
                        }
                    }
                }
                xtw.WriteEndElement();
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
            finally
            {
                AttributeIds = null;
            }
        }

        protected void CreateXmlForBillingInfo(string mode, XmlTextWriter xtw)
        {
            try
            {
                // Relies on RecoverUserInfo having created _address and loaded _customerData; if
                // either is null the exception is published and the section is not completed.
                _addressData_billing = _address.GetItem(_customerData.BillingAddressId);

                // A missing billing address is replaced by an empty AddressData so the form still
                // renders with blank fields.
                if (_addressData_billing == null)
                {
                    _addressData_billing = new AddressData();
                }

                xtw.WriteStartElement("billingInfo");

                xtw.WriteElementString("customerId", _customerData.Id.ToString());
                xtw.WriteElementString("id", _addressData_billing.Id.ToString());
                // Name, company and both address lines go through NormalizeData before being
                // written; city, postal code and phone are written as stored.
                xtw.WriteElementString("name", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_billing.Name));
                xtw.WriteElementString("company", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_billing.Company));
                xtw.WriteElementString("address1", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_billing.AddressLine1));
                xtw.WriteElementString("address2", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_billing.AddressLine2));
                xtw.WriteElementString("city", _addressData_billing.City);
                xtw.WriteElementString("postalCode", _addressData_billing.PostalCode);
                xtw.WriteElementString("phone1", _addressData_billing.Phone);
                xtw.WriteElementString("phone2", String.Empty);
                xtw.WriteElementString("isDefaultBilling", GetBoolString((_addressData_billing.Id == _customerData.BillingAddressId)));
                xtw.WriteElementString("iscommercial", GetBoolString(_addressData_billing.IsCommercial));
                // Region and country XML is inserted raw, because LocationXml returns ready-made
                // markup that must not be escaped again.
                xtw.WriteRaw(_locationXml.CreateXmlForRegions(_addressData_billing));
                xtw.WriteRaw(_locationXml.CreateXmlForCountries(_addressData_billing));
                xtw.WriteEndElement();
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, System.Diagnostics.EventLogEntryType.Error);
            }
        }

        protected void CreateXmlForShippingInfo(string mode, XmlTextWriter xtw)
        {
            try
            {
                // The customer's current default shipping address is loaded fresh here,
                // overwriting any shipping object held from an earlier step.
                _addressData_shipping = _address.GetItem(_customerData.ShippingAddressId);

                if (_addressData_shipping == null)
                {
                    _addressData_shipping = new AddressData();
                }

                xtw.WriteStartElement("shippingInfo");

                xtw.WriteElementString("customerId", _customerData.Id.ToString());
                xtw.WriteElementString("id", _addressData_shipping.Id.ToString());
                xtw.WriteElementString("name", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_shipping.Name));
                xtw.WriteElementString("company", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_shipping.Company));
                xtw.WriteElementString("address1", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_shipping.AddressLine1));
                xtw.WriteElementString("address2", Jallavik.Cms.Common.EkFunctions.NormalizeData(_addressData_shipping.AddressLine2));
                xtw.WriteElementString("city", _addressData_shipping.City);
                xtw.WriteElementString("postalCode", _addressData_shipping.PostalCode);
                xtw.WriteElementString("phone1", _addressData_shipping.Phone);
                xtw.WriteElementString("iscommercial", GetBoolString(_addressData_shipping.IsCommercial));
                xtw.WriteElementString("phone2", String.Empty);
                xtw.WriteElementString("isDefaultShipping", String.Empty);

                if (!DesignTime && _address == null)
                {
                    _address = new AddressApi();
                }
                // All of the customer's addresses are listed, and the billing address is among
                // them when it is stored for the customer; each one becomes an option in the
                // shipping selector.
                List<AddressData> list = _address.GetList(_customerData.Id);

                // True only with at least two addresses, for example a billing address plus one
                // extra shipping address.
                xtw.WriteElementString("hasMultipleAddresses", GetBoolString(((list != null)&&(list.Count > 1))));

                if (list != null)
                {
                    xtw.WriteStartElement("shippingAddresses");
                    for (int i = 0; i < list.Count; i++)
                    {
                        xtw.WriteStartElement("shippingAddress");

                        xtw.WriteElementString("id", list[i].Id.ToString());
                        // Marks the list entry matching the shipping address loaded above, which
                        // is the customer's current default.
                        xtw.WriteElementString("selected", GetBoolString((_addressData_shipping.Id == list[i].Id)));
                        xtw.WriteElementString("name", list[i].Name);
                        xtw.WriteElementString("company", list[i].Company);
                        xtw.WriteElementString("addressLine1", list[i].AddressLine1);
                        xtw.WriteElementString("addressLine2", list[i].AddressLine2);
                        xtw.WriteElementString("city", list[i].City);
                        xtw.WriteElementString("region", list[i].Region.Name);
                        xtw.WriteElementString("postalCode", list[i].PostalCode);
                        xtw.WriteElementString("country", list[i].Country.Name);
                        xtw.WriteElementString("phone", list[i].Phone);
                        // Written with bool.ToString(), giving "True" or "False", while the other
                        // flags go through GetBoolString.
                        xtw.WriteElementString("isDefaultShipping", (list[i].Id == _customerData.ShippingAddressId).ToString());
                        // Drop-down label capped near _shippingAddressSelectMaxChars characters;
                        // see BuildDropDownText.
                        xtw.WriteElementString("dropDownText", BuildDropDownText(list[i]));
                        xtw.WriteElementString("iscommercial", GetBoolString(list[i].IsCommercial));

                        xtw.WriteEndElement();
                    }
                    xtw.WriteEndElement();
                }

                list = null;

                xtw.WriteRaw(_locationXml.CreateXmlForRegions(_addressData_shipping));
                xtw.WriteRaw(_locationXml.CreateXmlForCountries(_addressData_shipping));
                xtw.WriteEndElement();
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, System.Diagnostics.EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Builds a reduced document for the region-list callback: the common header plus the
        /// regions of one country, with no user, billing or shipping sections.
        /// </summary>
        protected void CreateXmlSubfragment_Regions(int countryId)
        {
            StringWriter sw = new StringWriter();
            XmlTextWriter xtw = new XmlTextWriter(sw);
            try
            {
                xtw.WriteStartElement("root");

                // The mode string written here becomes dataMode, which the XSLT can use to render
                // only the region fragment.
                CreateCommonXml("MakeSubfragment_Regions", xtw);
                
                // The regions markup is appended to the writer's underlying buffer rather than
                // through the XmlTextWriter, so it is inserted as-is ahead of root's end tag.
                sw.GetStringBuilder().Append(_locationXml.CreateXmlForRegions(null, countryId));

                xtw.WriteEndElement();

                LoadXmlDoc(sw.ToString());
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, System.Diagnostics.EventLogEntryType.Error);
            }
            finally
            {
                // The writers are closed in finally so they are released even when building or
                // loading fails.
                xtw.Close();
                sw.Close();
                xtw = null;
                sw = null;
            }
        }
 
        /// <summary>
        /// Writes localised labels looked up by message key for the XSLT, with a nested
        /// javascriptResourceStrings element for client-side validation text.
        /// </summary>
        protected void CreateXmlForResourceStrings(XmlTextWriter xtw)
        {
            try
            {
                xtw.WriteStartElement("resourceStrings");
                
                xtw.WriteElementString("selectHyphen", GetMessage("lbl select hyphen"));
                xtw.WriteElementString("saveChanges", GetMessage("alt save changes"));
                xtw.WriteElementString("cancel", GetMessage("btn cancel"));
                xtw.WriteElementString("name", GetMessage("lbl name"));
                xtw.WriteElementString("firstName", GetMessage("lbl first name"));
                xtw.WriteElementString("lastName", GetMessage("lbl last name"));
                xtw.WriteElementString("company", GetMessage("lbl address company"));
                xtw.WriteElementString("address", GetMessage("lbl address"));
                xtw.WriteElementString("city", GetMessage("lbl address city"));
                xtw.WriteElementString("stateProvince", GetMessage("lbl address state province"));
                xtw.WriteElementString("postalCode", GetMessage("lbl address postal"));
                xtw.WriteElementString("country", GetMessage("lbl address country"));
                xtw.WriteElementString("phone", GetMessage("lbl address phone"));
                xtw.WriteElementString("emailAddress", GetMessage("lbl email address"));
                xtw.WriteElementString("password", GetMessage("lbl password"));
                xtw.WriteElementString("confirmPassword", GetMessage("lbl confirm password"));
                xtw.WriteElementString("sameAsBilling", GetMessage("lbl same as billing"));
                xtw.WriteElementString("addNewAddress", GetMessage("lbl add new address"));
                xtw.WriteElementString("deleteAddress", GetMessage("lbl delete address"));
                xtw.WriteElementString("billingAddress", GetMessage("lbl billing address"));
                xtw.WriteElementString("edit", GetMessage("btn edit"));
                xtw.WriteElementString("shippingAddress", GetMessage("lbl shipping address"));
                xtw.WriteElementString("personalInformation", GetMessage("lbl personal information"));
                xtw.WriteElementString("setAsDefault", GetMessage("lbl set as default"));
                xtw.WriteElementString("sameAsBilling", GetMessage("lbl same as billing address parenthesis"));
                xtw.WriteElementString("editPersonalInformation", GetMessage("lbl edit personal information"));
                xtw.WriteElementString("anAsteriskIndicatesRequired", GetMessage("lbl an asterisk indicates a required field"));
                xtw.WriteElementString("emailIsUsername", GetMessage("lbl remember email is username"));
                xtw.WriteElementString("editBillingAddress", GetMessage("lbl edit billing address"));
                xtw.WriteElementString("editShippingAddress", GetMessage("lbl edit shipping address"));
                xtw.WriteElementString("defaultAddress", GetMessage("lbl default address"));
                xtw.WriteElementString("addShippingAddress", GetMessage("lbl add shipping address"));
                xtw.WriteElementString("youAreNotLoggedIn", GetMessage("lbl not logged in"));
                xtw.WriteElementString("unrecognizedUser", GetMessage("lbl unrecognized user"));
                xtw.WriteElementString("iscommercial", GetMessage("lbl iscommercial"));

                // This element sits inside resourceStrings, so the XSLT reaches these under
                // resourceStrings/javascriptResourceStrings.
                xtw.WriteStartElement("javascriptResourceStrings");

                xtw.WriteElementString("jsEnterValueForRequiredField", GetMessage("js: enter a value for the required field"));
                xtw.WriteElementString("jsEnterNumericValueForRequiredField", GetMessage("js: enter a numeric value for the required field"));
                xtw.WriteElementString("jsEnterValidTelephoneNumberForRequiredField", GetMessage("js: enter a valid telephone number for the required field"));
                xtw.WriteElementString("jsEnterValidValueForRequiredField", GetMessage("js: enter a valid value for the required field"));
                xtw.WriteElementString("jsEnterValidEmailAddressForRequiredField", GetMessage("js: enter a valid email address for the required field"));
                xtw.WriteElementString("jsInsufficientCharactersForRequiredField", GetMessage("js: insufficient characters for the required field"));
                xtw.WriteElementString("jsTooManyCharactersForRequiredField", GetMessage("js: too many characters for the required field"));
                xtw.WriteElementString("jsPasswordsDontMatch", GetMessage("js: passwords do not match"));

                xtw.WriteEndElement();

                xtw.WriteEndElement();
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, System.Diagnostics.EventLogEntryType.Error);
            }
        }
        #endregion
        #region XmlBuilders

        protected override void CreateXml()
        {
            // XmlIsDirty guards the rebuild, so repeated calls within one pass reuse the document
            // already loaded.
            if (XmlIsDirty)
            {
                StringWriter sw = new StringWriter();
                XmlTextWriter xtw = new XmlTextWriter(sw);

                // Post-condition: 'xtw' must be closed when creation of XML is done.
                //
                try
                {
                    // The current ControlMode name, such as "Normal" or
                    // "Error_UnhandledException", becomes the dataMode element the XSLT switches
                    // on.
                    string mode = _controlMode.ToString();
                    xtw.WriteStartElement("root");

                    this.CreateCommonXml(mode, xtw);

                    // Resource strings are written even in error mode, so the error view has its
                    // labels.
                    this.CreateXmlForResourceStrings(xtw);

                    // In an error state only the common and resource sections are written, leaving
                    // out all customer data.
                    if (!this.IsErrorState())
                    {
                        this.CreateXmlForUserInfo(mode, xtw);
                        this.CreateXmlForBillingInfo(mode, xtw);
                        this.CreateXmlForShippingInfo(mode, xtw);

                        // Custom XML is appended raw to the buffer, after the shipping section and
                        // before root closes.
                        sw.GetStringBuilder().Append(LoadCustomXml());
                    }

                    xtw.WriteEndElement();

                    // The whole buffer is loaded as one document, for example
                    // <root><dataMode>Normal</dataMode>...<shippingInfo>...</shippingInfo></root>.
                    LoadXmlDoc(sw.ToString());
                }
                catch (Exception ex)
                {
                    this.PublishEvent("", false, ex, System.Diagnostics.EventLogEntryType.Error);
                    _Error = ex.Message;
                }
                finally
                {
                    xtw.Close();
                    sw.Close();
                    xtw = null;
                    sw = null;
                }
            }
        }

        /// <summary>
        /// Writes the flags and settings every view needs: mode, ids, paths, login and callback
        /// state, browser, validation results, directory settings, error details and password
        /// rules.
        /// </summary>
        protected void CreateCommonXml(string mode, XmlTextWriter xtw)
        {
            try
            {
                xtw.WriteElementString("dataMode", mode);
                xtw.WriteElementString("controlId", this.ClientID);
                xtw.WriteElementString("appPath", AppPath());
                xtw.WriteElementString("appImagePath", AppImgPath());
                xtw.WriteElementString("loadingImage", this.LoadingImage);
                // IsLoggedIn, IsErrorState and GetValidationFailingSectionName are evaluated at
                // writing time, so they reflect any updates made earlier in the same callback.
                xtw.WriteElementString("isLoggedIn", GetBoolString(IsLoggedIn()));
                xtw.WriteElementString("isCallback", GetBoolString(this.Page.IsCallback));
                xtw.WriteElementString("shippingIsBillingAddress", GetBoolString(_shippingIsBillingAddress));
                xtw.WriteElementString("supressFragmentContainer", GetBoolString(_supressFragmentContainer));
                xtw.WriteElementString("currencyCharacter", CurrencyCulture);
                xtw.WriteElementString("browser", this.Page.Request.Browser.Browser.ToLower());
                xtw.WriteElementString("browserMajorVersion", this.Page.Request.Browser.MajorVersion.ToString());
                xtw.WriteElementString("browserMinorVersion", this.Page.Request.Browser.MinorVersion.ToString());
                // Names the first invalid section, checked in the order user, billing, shipping,
                // or writes an empty string when all three pass.
                xtw.WriteElementString("validationFailingSectionName", GetValidationFailingSectionName());
                // Both directory checks read SettingsData and _customerData, so they depend on a
                // customer already being loaded.
                xtw.WriteElementString("activeDirectoryEnabled", GetBoolString(ActiveDirectoryEnabled()));
                xtw.WriteElementString("activeDirectoryIntegrationEnabled", GetBoolString(ActiveDirectoryIntegrationEnabled()));
                xtw.WriteElementString("error", GetBoolString(IsErrorState()));
                xtw.WriteElementString("errorMessage", this._errorMessage);

                IPasswordValidation pv = ObjectFactory.GetPasswordValidation();
                // Administrators, by flag or by role, get the admin password pattern and everyone
                // else the member pattern.
                if (UserApi.IsAdmin() || UserApi.IsARoleMember(EkEnumeration.CmsRoleIds.Administrator))
                {
                    // Double quotes and tabs are escaped so the pattern can sit inside a script
                    // string; for example a"b becomes a\"b and a tab becomes \t.
                    xtw.WriteElementString("passwordValidationString", pv.GetRegexForAdmin().Replace("\"", "\\\"").Replace("\t", "\\t"));
                }
                else
                {
                    xtw.WriteElementString("passwordValidationString", pv.GetRegexForMember().Replace("\"", "\\\"").Replace("\t", "\\t"));
                }

                string passworderrorregex = String.Empty;
                string regexerrormsg = String.Empty;
                // If the site settings cannot be loaded, the regex and its error message are
                // written as empty strings.
                if (this.SettingsData != null)
                {
                    passworderrorregex = this.SettingsData.PasswordRegexSettings.PasswordRegex;
                    regexerrormsg = this.SettingsData.PasswordRegexSettings.PasswordRegexErrorMsg;
                }
                xtw.WriteElementString("passworderrorregex", passworderrorregex);
                xtw.WriteElementString("passwordregexerrorMessage", regexerrormsg);
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, System.Diagnostics.EventLogEntryType.Error);
                _Error = ex.Message;
            }
        }

        #endregion

        #region Javascript

        /// <summary>
        /// Registers the shared scripts and the per-control initialisation block; nothing is
        /// registered while the control is Locked.
        /// </summary>
        protected void EmitJavascript()
        {
            try
            {
                if (!Locked)
                {
                    try
                    {
                        ////Register required controls if they havent been loaded
                        JS.RegisterJS(this, JS.ManagedScript.JallavikJS33);

                        JS.RegisterJS(this, JS.ManagedScript.JallavikCommerceMyAccount);
                    }
                    catch (Exception ex)
                    {
                        LogError(ex);
                    }

                    if (Page != null)
                    {
                        // The key includes ClientID, so each MyAccount instance on a page
                        // registers its own block exactly once.
                        if (!(Page.ClientScript.IsClientScriptBlockRegistered("ECommerce_AjaxJavascript_" + ClientID)))
                        {
                            Page.ClientScript.RegisterClientScriptBlock(GetType(), "ECommerce_AjaxJavascript_" + ClientID, GetInitializationJavascript());
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
        }

        /// <summary>
        /// Returns a script that waits for the client class and then configures this control's
        /// client object; it returns an empty string at design time and during callbacks, where the
        /// block is already on the page.
        /// </summary>
        protected string GetInitializationJavascript()
        {
            string html = string.Empty;
            StringBuilder sb = null;

            if (this.RunTime && !this.Page.IsCallback)
            {
                sb = new StringBuilder();
                sb.Append("<script type=\"text/javascript\" language=\"javascript\">");
                sb.Append("<!-- " + Environment.NewLine);

                // Both callback targets are methods of this control's client object, found by
                // ClientID; the final false makes the call asynchronous.
                string callingJavascriptFunction = this.Page.ClientScript.GetCallbackEventReference(this, "args", "Jallavik_Ecommerce_MyAccountClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayResult", "context", "Jallavik_Ecommerce_MyAccountClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayError",false);

                // Initialize Jallavik_Ecommerce_MyAccountClass Object:                                
                sb.Append("// Initialize Jallavik_Ecommerce_MyAccountClass Object:" + Environment.NewLine);
                sb.Append("function Initialize_Jallavik_Ecommerce_MyAccountClass_" + this.ClientID + "(){" + Environment.NewLine);

                // If the client class has not loaded yet, the function reschedules itself every 50
                // ms (see the else branch) until it exists.
                sb.Append("  if ('undefined' != typeof Jallavik_Ecommerce_MyAccountClass){" + Environment.NewLine);
                sb.Append("    Jallavik_Ecommerce_MyAccountClass.addLoadEvent(function() {" + Environment.NewLine);
                sb.Append("      var myaccountObj = Jallavik_Ecommerce_MyAccountClass.GetObject('" + this.ClientID + "');" + Environment.NewLine);

                if (this.UseMsAjax)
                {
                    sb.Append("      myaccountObj.SetAjaxCall(function (id, args, context) {" + callingJavascriptFunction + " });" + Environment.NewLine);
                }
                else
                {
                    // Without Microsoft Ajax the client is given the control's UniqueID, which
                    // identifies the control when a callback is posted.
                    sb.Append("      myaccountObj.SetAjaxCallbackId('" + this.UniqueID + "');" + Environment.NewLine);
                }

                sb.Append("      myaccountObj.SetAjaxImage('" + this.LoadingImage + "');" + Environment.NewLine);

                sb.Append("      myaccountObj.SetImagePath('" + AppImgPath() + "');" + Environment.NewLine);

                sb.Append("    });" + Environment.NewLine);
                sb.Append("  }" + Environment.NewLine);
                sb.Append("  else{" + Environment.NewLine);
                sb.Append("    setTimeout('Initialize_Jallavik_Ecommerce_MyAccountClass_" + this.ClientID + "()', 50);" + Environment.NewLine);
                sb.Append("  }" + Environment.NewLine);
                sb.Append("}" + Environment.NewLine);

                sb.Append(Environment.NewLine);

                // The initialiser is invoked immediately when the block is parsed; the load-event
                // registration inside it defers the actual setup.
                sb.Append("         Initialize_Jallavik_Ecommerce_MyAccountClass_" + this.ClientID + "();" + Environment.NewLine);

                sb.Append("//-->");
                sb.Append("</script>");

                html = sb.ToString();

                sb = null;
            }

            return (html);
        }

        #endregion		
        #region Common CSR/GA Business Logic/Presentation Methods

        /// <summary>
        /// Both ids are reset first, so exactly one of _shopperId or _shopperGUID is set
        /// afterwards.
        /// </summary>
        protected void SelectUserID()
        {
            _shopperGUID = String.Empty;
            _shopperId = 0;

            if (Connection.contentapi.UserId > 0)
            {
                _shopperId = Connection.contentapi.UserId;
            }
            else
            {
                // Anonymous visitors are identified by a visitor id taken from the page instead of
                // a numeric user id.
                _shopperGUID = CommonApi.GetVisitorID(this.Page);
            }
        }

        /// <summary>
        /// Parses a whole number, returning 0 for null, empty, non-numeric or out-of-range text;
        /// for example "42" gives 42 and "4x" gives 0.
        /// </summary>
        private int GetIntVal(string rawVal)
        {
            int returnVal = 0;
            if (int.TryParse(rawVal, out returnVal))
            {
                return (returnVal);
            }
            return (0);
        }

        /// <summary>
        /// Logs a user in and sets the authentication cookie; any exception, a null result, or an
        /// Id of 0 or less counts as failure.
        /// </summary>
        protected bool Login(string userName, string password)
        {
            bool loginSuccess = false;
            try
            {
                // The empty strings leave the optional login arguments blank, and ASPUser selects
                // the auto-add user type.
                UserData result = this.UserApi.logInUser(userName, password, string.Empty, string.Empty, string.Empty, EkEnumeration.AutoAddUserTypes.ASPUser);
                if (result != null)
                {
                    if (result.Id > 0)
                    {
                        this.UserApi.SetAuthenticationCookie(result);
                        loginSuccess = true;
                    }
                }
            }
            catch (Exception)
            {
                loginSuccess = false;
            }

            return (loginSuccess);
        }

        /// <summary>
        /// Creates the customer and address APIs when missing and, for a logged-in user, reloads
        /// the customer and both addresses; for a visitor who is not logged in the previously held
        /// data is left untouched.
        /// </summary>
        protected void RecoverUserInfo()
        {
            if (_customer == null)
            {
                _customer = new CustomerApi();
            }

            if (_address == null)
            {
                _address = new AddressApi();
            }

            if (this.IsLoggedIn())
            {
                _shopperId = this.UserApi.UserId;
                _customerData = _customer.GetItem(_shopperId);

                if (_customerData != null)
                {
                    _addressData_billing = _address.GetItem(_customerData.BillingAddressId);
                    _addressData_shipping = _address.GetItem(_customerData.ShippingAddressId);

                    // Equal ids mean one stored address serves both purposes; for example billing
                    // 7 and shipping 7 set the flag, while 7 and 9 clear it.
                    if (_customerData.BillingAddressId == _customerData.ShippingAddressId)
                    {
                        _shippingIsBillingAddress = true;
                    }
                    else
                    {
                        _shippingIsBillingAddress = false;
                    }
                }
            }
        }

        /// <summary>
        /// Applies the personal-information callback: each field is changed only when its parameter
        /// is present, and a password is validated before saving.
        /// </summary>
        protected void UpdateUserInfo()
        {
            if (_callBackData != null)
            {
                string contents = string.Empty;

                this.RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();

                }

                contents = this.GetCallbackValue("param__firstname");
                // A null value means the parameter was not sent, so the stored value is kept; an
                // empty string still overwrites it.
                if (contents != null)
                {
                    _customerData.FirstName = contents;
                }

                contents = this.GetCallbackValue("param__lastname");
                if (contents != null)
                {
                    _customerData.LastName = contents;
                }

                contents = this.GetCallbackValue("param__emailaddress");
                if (contents != null)
                {
                    _customerData.EmailAddress = contents;
                }

                contents = this.GetCallbackValue("param__password");
                if (contents != null && contents.Length > 0)
                {
                    // The literal "unchanged" means the password field was left untouched, and the
                    // save proceeds without changing or validating the password.
                    if ("unchanged" != contents)
                    {
                        _customerData.Password = contents;
                        
                        ValidationResults pwValidationResults;

                        IPasswordValidation pv = ObjectFactory.GetPasswordValidation();
                        // Validation strength follows the user type: administrators first, then
                        // non-membership (author) users, then membership users.
                        if (this.UserApi.IsAdmin() || this.UserApi.IsARoleMember(EkEnumeration.CmsRoleIds.Administrator))
                        {
                            pwValidationResults = pv.ValidateForAdmin(_customerData.Password);
                        }
                        else if(!_customerData.IsMembershipUser)
                        {
                            pwValidationResults = pv.ValidateForAuthor(_customerData.Password);
                        }
                        else
                        {
                            pwValidationResults = pv.ValidateForMember(_customerData.Password);
                        }

                        if (pwValidationResults.IsValid)
                        {
                            UpdateUser();
                        }
                        else
                        {
                            // The first validation message is thrown and RaiseCallbackEvent
                            // catches it, switching to error mode so the client shows it in an
                            // alert.
                            throw new Exception(Jallavik.Cms.Common.EkFunctions.GetFirstValidationMessage(pwValidationResults));
                        }
                    }
                    else
                    {
                        UpdateUser();
                    }
                }
                else
                {
                    UpdateUser();
                }
            }
        }

        /// <summary>
        /// Applies the billing callback to the loaded or a new billing address, sets the password
        /// for a customer not yet stored, and saves through UpdateUser.
        /// </summary>
        protected void UpdateUserBillingInfo()
        {
            long value = 0;

            if (_callBackData != null)
            {
                string contents = string.Empty;

                this.RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();                    
                }

                if (_addressData_billing == null)
                {
                    _addressData_billing = new AddressData();                    
                }

                // Taken before any field changes; for a new, unsaved address this is its default
                // Id, which UpdateUser replaces after adding it.
                _customerData.BillingAddressId = _addressData_billing.Id;

                string first = this.GetCallbackValue("param__firstname");
                if (first != null)
                {
                    // The name is built in three steps: the first name alone, then first plus last
                    // name, and finally an explicit param__name overrides both; for example "Ann"
                    // and "Lee" give "Ann Lee".
                    _addressData_billing.Name = first;
                }

                contents = this.GetCallbackValue("param__lastname");
                if (contents != null)
                {
                    if (first != null && first.Length > 0)
                    {
                        _addressData_billing.Name = first + " " + contents;
                    }
                    else
                    {
                        _addressData_billing.Name = contents;
                    }
                }

                contents = this.GetCallbackValue("param__name");
                if (contents != null)
                {
                    _addressData_billing.Name = contents;
                }

                contents = this.GetCallbackValue("param__company");
                if (contents != null)
                {
                    _addressData_billing.Company = contents;
                }

                contents = this.GetCallbackValue("param__addressline1");
                if (contents != null)
                {
                    _addressData_billing.AddressLine1 = contents;
                }

                contents = this.GetCallbackValue("param__addressline2");
                if (contents != null)
                {
                    _addressData_billing.AddressLine2 = contents;
                }

                contents = this.GetCallbackValue("param__city");
                if (contents != null)
                {
                    _addressData_billing.City = contents;
                }

                contents = this.GetCallbackValue("param__regionselect");
                // A missing or non-numeric region clears the region to an empty RegionData; any
                // number, including 0, is looked up.
                if (contents != null && long.TryParse(contents, out value))
                {
                    if (_region == null)
                    {
                        _region = new RegionApi();
                    }
                    _addressData_billing.Region = _region.GetItem(value);
                }
                else
                {
                    _addressData_billing.Region = new RegionData();
                }

                contents = this.GetCallbackValue("param__postalcode");
                if (contents != null)
                {
                    _addressData_billing.PostalCode = contents;
                }

                contents = this.GetCallbackValue("param__countryselect");
                if (contents != null && long.TryParse(contents, out value))
                {
                    if (_country == null)
                    {
                        _country = new CountryApi();
                    }
                    // The country id is narrowed to int for the CountryApi lookup.
                    _addressData_billing.Country = ((Jallavik.Cms.Commerce.CountryApi)(_country)).GetItem((int)value);
                }
                else
                {
                    _addressData_billing.Country = new CountryData();
                }

                contents = this.GetCallbackValue("param__phone");
                if (contents != null)
                {
                    _addressData_billing.Phone = contents;
                }

                contents = this.GetCallbackValue("param__iscommercial");
                if (contents != null)
                {
                    // Only the exact text "true" sets commercial; any other value present clears
                    // it, and an absent parameter keeps the current setting.
                    if (contents == "true")
                    {
                        _addressData_billing.IsCommercial = true;
                    }
                    else
                    {
                        _addressData_billing.IsCommercial = false;
                    }
                }

                // A customer with no stored id is about to be created, so the password has to come
                // from the callback; a null value throws and the callback reports it as an error.
                if (_customerData.Id <= 0)
                {
                    string passwordBilling = this.GetCallbackValue("param__password");
                    string confirmPasswordBilling = this.GetCallbackValue("param__password");

                    if (confirmPasswordBilling != passwordBilling)
                    {
                        throw new Exception("Password mis-match! (MyAccount.UpdateUserBillingInfo)");                        
                    }
                    else if (confirmPasswordBilling != null && passwordBilling != null)
                    {
                        _customerData.Password = passwordBilling;
                    }
                    else
                    {
                        throw new Exception("Invalid Password: Cannot be NULL! (MyAccount.UpdateUserBillingInfo)");                                                
                    }
                }
                this.UpdateUser();
            }
        }

        /// <summary>
        /// Applies the shipping callback: either ties shipping to the billing address or fills a
        /// separate (possibly new) shipping address, then saves through UpdateUser.
        /// </summary>
        protected void UpdateUserShippingInfo()
        {
            long value = 0;
            bool returnVal = false;

            if (_callBackData != null)
            {
                string contents = string.Empty;

                this.RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();                    
                }

                contents = this.GetCallbackValue("param__shippingisbillingaddress");
                if (contents != null && bool.TryParse(contents, out returnVal))
                {
                    // Unticking "same as billing" while both ids match starts a fresh AddressData,
                    // so the edits go into a new shipping record instead of overwriting the shared
                    // billing record.
                    if (!returnVal && _customerData.BillingAddressId == _customerData.ShippingAddressId)
                    {
                        _addressData_shipping = new AddressData();                        
                    }
                    _shippingIsBillingAddress = returnVal;
                }

                if (_shippingIsBillingAddress && !_addingNewShippingAddress)
                {
                    if (_addressData_billing == null)
                    {
                        _addressData_billing = new AddressData();                        
                    }
                    // Shipping is set to the billing object itself, so UpdateUser saves one
                    // address and points both ids at it.
                    _addressData_shipping = _addressData_billing;
                }
                else
                {
                    // An add always starts from an empty address, even when a shipping address is
                    // already loaded.
                    if (_addressData_shipping == null || _addingNewShippingAddress)
                    {
                        _addressData_shipping = new AddressData();                                                
                    }

                    string first = this.GetCallbackValue("param__firstname");
                    if (first != null)
                    {
                        _addressData_shipping.Name = first;
                    }

                    contents = this.GetCallbackValue("param__lastname");
                    if (contents != null)
                    {
                        if (first != null && first.Length > 0)
                        {
                            _addressData_shipping.Name = first + " " + contents;
                        }
                        else
                        {
                            _addressData_shipping.Name = contents;
                        }
                    }

                    contents = this.GetCallbackValue("param__name");
                    if (contents != null)
                    {
                        _addressData_shipping.Name = contents;
                    }

                    contents = this.GetCallbackValue("param__company");
                    if (contents != null)
                    {
                        _addressData_shipping.Company = contents;
                    }

                    contents = this.GetCallbackValue("param__addressline1");
                    if (contents != null)
                    {
                        _addressData_shipping.AddressLine1 = contents;
                    }

                    contents = this.GetCallbackValue("param__addressline2");
                    if (contents != null)
                    {
                        _addressData_shipping.AddressLine2 = contents;
                    }

                    contents = this.GetCallbackValue("param__city");
                    if (contents != null)
                    {
                        _addressData_shipping.City = contents;
                    }

                    contents = this.GetCallbackValue("param__regionselect");
                    // Unlike billing, a region or country id must also be greater than 0 to be
                    // looked up; 0 or text leaves an empty RegionData or CountryData.
                    if (contents != null && long.TryParse(contents, out value) && value > 0)
                    {
                        if (_region == null)
                        {
                            _region = new RegionApi();
                        }
                        _addressData_shipping.Region = _region.GetItem(value);
                    }
                    else
                    {
                        _addressData_shipping.Region = new RegionData();
                    }

                    contents = this.GetCallbackValue("param__postalcode");
                    if (contents != null)
                    {
                        _addressData_shipping.PostalCode = contents;
                    }

                    contents = this.GetCallbackValue("param__countryselect");
                    if (contents != null && long.TryParse(contents, out value) && value > 0)
                    {
                        if (_country == null)
                        {
                            _country = new CountryApi();
                        }
                        _addressData_shipping.Country = ((Jallavik.Cms.Commerce.CountryApi)(_country)).GetItem((int)value);
                    }
                    else
                    {
                        _addressData_shipping.Country = new CountryData();
                    }

                    contents = this.GetCallbackValue("param__phone");
                    if (contents != null)
                    {
                        _addressData_shipping.Phone = contents;
                    }

                    contents = this.GetCallbackValue("param__iscommercial");
                    if (contents != null)
                    {
                        if (contents == "true")
                        {
                            _addressData_shipping.IsCommercial = true;
                        }
                        else
                        {
                            _addressData_shipping.IsCommercial = false;
                        }
                    }

                    contents = this.GetCallbackValue("param__defaultaddress");
                    // Parsed only when it is valid bool text such as "true" or "False"; anything
                    // else leaves _setDefaultShippingAddress unchanged.
                    if ((contents != null)&&(bool.TryParse(contents, out returnVal)))
                    {
                        _setDefaultShippingAddress = returnVal;
                    }
                }

                this.UpdateUser();
            }
        }

        /// <summary>
        /// Switches the default shipping address to one of the customer's own addresses, chosen by
        /// param__addressid, and saves.
        /// </summary>
        protected void SelectUserShippingAddress()
        {
            long addressValue = 0;

            if (_callBackData != null)
            {
                string contents = string.Empty;

                this.RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();                    
                }

                contents = this.GetCallbackValue("param__addressid");
                if (contents != null && long.TryParse(contents, out addressValue))
                {
                    // Ids of 0 or less, and ids not in the customer's address list, are ignored
                    // without saving anything.
                    if (addressValue > 0 && this.IsCustomerAddress(addressValue))
                    {
                        _customerData.ShippingAddressId = addressValue;

                        _addressData_shipping = _address.GetItem(_customerData.ShippingAddressId);

                        // Recomputed after the switch, so picking the billing address again turns
                        // "same as billing" back on.
                        if (_customerData.BillingAddressId == _customerData.ShippingAddressId)
                        {
                            _shippingIsBillingAddress = true;
                        }
                        else
                        {
                            _shippingIsBillingAddress = false;
                        }

                        this.UpdateUser();
                    }
                }
            }
        }

        /// <summary>
        /// Deletes one of the customer's own addresses; if it was the default shipping address,
        /// shipping falls back to the billing address.
        /// </summary>
        protected void DeleteUserShippingAddress()
        {
            long addressValue = 0;

            if (_callBackData != null)
            {
                string contents = string.Empty;

                this.RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();                    
                }

                contents = this.GetCallbackValue("param__addressid");
                if (contents != null && long.TryParse(contents, out addressValue))
                {
                    if (addressValue > 0 && this.IsCustomerAddress(addressValue))
                    {
                        _address.Delete(addressValue);

                        if (_customerData.ShippingAddressId == addressValue)
                        {
                            _customerData.ShippingAddressId = _customerData.BillingAddressId;
                            // The fallback is saved directly through ChangeShippingAddress instead
                            // of UpdateUser.
                            _customer.ChangeShippingAddress(_customerData.Id, _customerData.BillingAddressId);

                            // Also drops the deleted entry from the adl list when one is held,
                            // removing only the first matching id.
                            if (adl != null)
                            {
                                for (int i = 0; i < adl.Count; i++)
                                {
                                    if (adl[i].Id == addressValue)
                                    {
                                        adl.RemoveAt(i);
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Checks ownership by scanning the customer's stored addresses; returns false with no
        /// stored customer (Id 0 or less) or no AddressApi.
        /// </summary>
        private bool IsCustomerAddress(long addressId)
        {
            if (_customerData == null || _customerData.Id <= 0 || _address == null)
            {
                return (false);
            }
            List<AddressData> list = _address.GetList(_customerData.Id);
            if (list != null)
            {
                foreach (AddressData item in list)
                {
                    if (item != null && item.Id == addressId)
                    {
                        return (true);
                    }
                }
            }
            return (false);
        }

        /// <summary>
        /// Persists _customerData and the address fields: updates an existing customer (Id above 0)
        /// or creates a new one and logs it in; it does nothing unless Page.IsPostBack is true.
        /// </summary>
        protected void UpdateUser()
        {
            if (this.Page.IsPostBack)
            {
                if (_customer != null)
                {
                    if (_customerData != null)
                    {
                        // An empty username is filled from the email address, since the email
                        // doubles as the login name.
                        if (_customerData.EmailAddress != null && _customerData.EmailAddress.Length > 0 && _customerData.UserName.Equals(String.Empty))
                        {
                            _customerData.UserName = _customerData.EmailAddress;
                        }

                        if (_customerData.Id > 0)
                        {
                            // When shipping equals billing (and no new shipping address is being
                            // added), only the billing address is written and both customer ids
                            // are pointed at it.
                            if (_shippingIsBillingAddress && !_addingNewShippingAddress)
                            {
                                if (_addressData_billing != null)
                                {
                                    if (_addressData_billing.Id > 0)
                                    {
                                        _address.Update(_addressData_billing);
                                    }
                                    else
                                    {
                                        _address.Add(_addressData_billing, _customerData.Id);
                                    }
                                    // The Id is read after Update or Add, so a newly added billing
                                    // address supplies its id to the customer record.
                                    _customerData.BillingAddressId = _addressData_billing.Id;
                                    _customerData.ShippingAddressId = _customerData.BillingAddressId;
                                }

                                _customer.Update(_customerData);
                            }
                            else
                            {
                                if (_addressData_billing != null)
                                {
                                    if (_addressData_billing.Id > 0)
                                    {
                                        _address.Update(_addressData_billing);
                                    }
                                    else
                                    {
                                        _address.Add(_addressData_billing, _customerData.Id);
                                    }

                                    _customerData.BillingAddressId = _addressData_billing.Id;

                                    // When adding, the new address is stored; it becomes the
                                    // default only if requested, otherwise the previous default
                                    // shipping address is reloaded for display.
                                    if (_addingNewShippingAddress)
                                    {
                                        _address.Add(_addressData_shipping, _customerData.Id);

                                        if (_setDefaultShippingAddress)
                                        {
                                            _customerData.ShippingAddressId = _addressData_shipping.Id;
                                        }
                                        else
                                        {
                                            _addressData_shipping = _address.GetItem(_customerData.ShippingAddressId);
                                        }
                                    }
                                    else
                                    {
                                        // A separate shipping address is updated when it already
                                        // has an id and added otherwise, and it then becomes the
                                        // default shipping address.
                                        if (_addressData_shipping.Id > 0)
                                        {
                                            _address.Update(_addressData_shipping);
                                        }
                                        else
                                        {
                                            _address.Add(_addressData_shipping, _customerData.Id);
                                        }
                                        _customerData.ShippingAddressId = _addressData_shipping.Id;
                                    }
                                }
                                _customer.Update(_customerData);                                
                            }
                            // Custom properties are saved only for customers that already exist,
                            // after the customer record itself.
                            UpdateUserCustomProperties();
                        }
                        else
                        {
                            if (_shippingIsBillingAddress)
                            {
                                // A new customer is added with one address when shipping equals
                                // billing, or with both otherwise.
                                _customer.Add(_customerData, _addressData_billing);                                
                            }
                            else
                            {
                                _customer.Add(_customerData, _addressData_billing, _addressData_shipping);                                
                            }
                            // The new account is logged in at once with the username and password
                            // just stored.
                            this.Login(_customerData.UserName, _customerData.Password);
                        }

                        
                    }
                }
            }
        }

        /// <summary>
        /// Writes the custom-property callback fields back to the user record, restricted to
        /// properties that are both listed in CustomPropertyID and returned for this user.
        /// </summary>
        protected void UpdateUserCustomProperties()
        {
            if (_customerData != null && _customerData.Id > 0)
            {
                Dictionary<string, Object> attributesToWrite = new Dictionary<string, Object>();
                CustomAttribute[] attributes = this.UserApi.GetUserCustomProperties((int)_customerData.Id);
                if (attributes != null)
                {
                    List<string> propertiesToShow = new List<string>(this.CustomPropertyID.Split(Convert.ToChar(",")));
                    // Maps attribute id text to attribute name; only ids in this whitelist are
                    // written, and values are stored by name.
                    Dictionary<string, string> whitelist = new Dictionary<string, string>();
                    
                    ////build white list
                    for (int i = 0; i <= attributes.Length - 1; i++)
                    {
                        if (propertiesToShow.Contains(attributes[i].Id.ToString()))
                        {
                            whitelist.Add(attributes[i].Id.ToString(), attributes[i].Name);
                        }
                    }

                    string id;
                    id = string.Empty;
                    foreach (string key in _callBackData.Keys)
                    {
                        // Keys take two forms: "param__custompropertyitem12" carries a plain value
                        // for property 12, and "param__custompropertyitem12-5" is a checkbox
                        // meaning option 5 of property 12.
                        if (key.Contains("param__custompropertyitem"))
                        {
                            id = key.Replace("param__custompropertyitem", "");
                            if (id.IndexOf("-") > -1)
                            {
                                long val = 0;
                                val = long.Parse(id.Split(Convert.ToChar("-"))[1]);
                                id = id.Split(Convert.ToChar("-"))[0];
                                // A checked box ("true") adds its option id; the first checked
                                // option stores a single string and later ones build a long[]: for
                                // example options 5 then 7 of property 12 give "5" and then [5,
                                // 7], and a third option 9 gives [5, 7, 9].
                                if (GetCallbackValue(key) == "true")
                                {
                                    if (whitelist.ContainsKey(id) && !attributesToWrite.ContainsKey(whitelist[id]))
                                    {
                                        attributesToWrite.Add(whitelist[id], val.ToString());
                                    }
                                    else
                                    {
                                        List<long> arrValue = new List<long>();
                                        if (attributesToWrite[whitelist[id]].GetType().IsArray)
                                        {
                                            Array temparr = (Array)attributesToWrite[whitelist[id]];
                                            for (int i = 0; i < temparr.Length; i++)
                                            {
                                                arrValue.Add(long.Parse(temparr.GetValue(i).ToString()));
                                            }
                                            arrValue.Add(val);
                                        }
                                        else
                                        {
                                            long temp = long.Parse(attributesToWrite[whitelist[id]].ToString());
                                            arrValue.Add(temp);
                                            arrValue.Add(val);
                                        }
                                        attributesToWrite[whitelist[id]] = arrValue.ToArray();
                                    }
                                }
                                else
                                {
                                    // An unchecked box records an empty long[] only when nothing
                                    // is stored for the property yet, so a property whose boxes
                                    // are all unchecked is written as empty without discarding any
                                    // checked ones.
                                    List<long> arrValue = new List<long>();
                                    if (whitelist.ContainsKey(id) && !attributesToWrite.ContainsKey(whitelist[id]))
                                    {
                                        attributesToWrite.Add(whitelist[id], arrValue.ToArray());
                                    }
                                }
                            }
                            else
                            {
                                if (whitelist.ContainsKey(id))
                                {
                                    // A plain field value is stored as the HTML-encoded text
                                    // returned by GetCallbackValue.
                                    attributesToWrite.Add(whitelist[id], GetCallbackValue(key));
                                }
                            }
                        }
                    }
                    ////write attributes
                    if (attributesToWrite.Count > 0)
                    {
                        Jallavik.Cms.UserData user = this.UserApi.GetUserById(_customerData.Id, true, false);
                        if (user != null)
                        {
                            foreach (string name in attributesToWrite.Keys)
                            {
                                // Only properties that exist on the loaded user are assigned, and
                                // a value the property rejects is skipped silently before the user
                                // is saved once.
                                if (user.CustomProperties[name].DoesAtrributeExist)
                                {
                                    try
                                    {
                                        user.CustomProperties[name].Value = attributesToWrite[name];
                                    }
                                    catch (Exception) { }
                                }
                            }
                            this.UserApi.UpdateUser(user);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Redirects to the current URL without ending the response, making the browser reload the
        /// page.
        /// </summary>
        protected void ReloadPage()
        {
            string retUrl = HttpContext.Current.Request.Url.ToString();
            HttpContext.Current.Response.Redirect(retUrl, false);            
        }

        /// <summary>
        /// Builds a one-line label from an address's non-empty parts joined by ", ", stopping
        /// before it grows past _shippingAddressSelectMaxChars and then adding "...".
        /// </summary>
        protected string BuildDropDownText(AddressData ad)
        {
            string text = string.Empty;
            StringBuilder sb = null;
            bool truncated = false;
            List<string> parts = null;
            // Parts are added in the order name, company, two address lines, city, region, postal
            // code, country.
            int maxChars = _shippingAddressSelectMaxChars;

            try
            {
                if (ad != null)
                {
                    parts = new List<string>();
                    if (ad.Name.Length > 0)
                    {
                        parts.Add(ad.Name);
                    }
                    if (ad.Company.Length > 0)
                    {
                        parts.Add(ad.Company);
                    }
                    if (ad.AddressLine1.Length > 0)
                    {
                        parts.Add(ad.AddressLine1);
                    }
                    if (ad.AddressLine2.Length > 0)
                    {
                        parts.Add(ad.AddressLine2);
                    }
                    if (ad.City.Length > 0)
                    {
                        parts.Add(ad.City);
                    }
                    if (ad.Region.Name.Length > 0)
                    {
                        parts.Add(ad.Region.Name);
                    }
                    if (ad.PostalCode.Length > 0)
                    {
                        parts.Add(ad.PostalCode);
                    }
                    if (ad.Country.Name.Length > 0)
                    {
                        parts.Add(ad.Country.Name);
                    }

                    sb = new StringBuilder();
                    for (int i = 0; i < parts.Count; i++)
                    {
                        if (sb.Length == 0)
                        {
                            sb.Append(parts[i]);
                            // A first part of 40 or more characters is cut to exactly 40 and
                            // marked truncated, giving 43 characters with the "...".
                            if (sb.Length >= maxChars)
                            {
                                sb.Length = maxChars;
                                truncated = true;
                                break;
                            }
                        }
                        else
                        {
                            // The check adds the part's length but not the ", " separator; with a
                            // limit of 40 and parts of 8, 14, 11 and 12 characters the text grows
                            // 8, 24, 37, the fourth part fails (37+12 is at least 40), and the
                            // result is 37 characters plus "...".
                            if (sb.Length + parts[i].Length >= maxChars)
                            {
                                truncated = true;
                                break;
                            }
                            sb.Append(", " + parts[i]);
                        }
                    }

                    if (truncated)
                    {
                        sb.Append("...");
                    }

                    text = sb.ToString();
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                sb = null;
                parts = null;
            }

            return (text);
        }

        protected virtual void ReadAll()
        {
        }

        /// <summary>
        /// Returns the name of the first section that fails validation, which the XSLT uses to open
        /// that section.
        /// </summary>
        protected string GetValidationFailingSectionName()
        {
            if (!ValidateUserInfo())
            {
                return ("UserInfo");
            }
            if (!ValidateBillingInfo())
            {
                return ("BillingInfo");
            }
            if (!ValidateShippingInfo())
            {
                return ("ShippingInfo");
            }
            return (string.Empty);
        }

        /// <summary>
        /// Requires first name, last name and email to be non-empty; a null customer or a null
        /// field yields false.
        /// </summary>
        protected bool ValidateUserInfo()
        {
            bool isValid = false;
            if (_customerData != null)
            {
                try
                {
                    isValid = true;
                    isValid = isValid && _customerData.FirstName.Length > 0;
                    isValid = isValid && _customerData.LastName.Length > 0;
                    isValid = isValid && _customerData.EmailAddress.Length > 0;
                }
                catch (Exception)
                {
                    isValid = false;
                }
            }
            return (isValid);
        }

        /// <summary>
        /// Billing needs name, first address line, city, postal code, and a country and region with
        /// ids above 0; an exception from a null field yields false.
        /// </summary>
        protected bool ValidateBillingInfo()
        {
            bool isValid = false;
            if (_addressData_billing != null)
            {
                try
                {
                    isValid = true;
                    isValid = isValid && _addressData_billing.Name.Length > 0;
                    isValid = isValid && _addressData_billing.AddressLine1.Length > 0;
                    isValid = isValid && _addressData_billing.City.Length > 0;
                    isValid = isValid && (_addressData_billing.Country != null && _addressData_billing.Country.Id > 0);
                    isValid = isValid && (_addressData_billing.Region != null && _addressData_billing.Region.Id > 0);
                    isValid = isValid && _addressData_billing.PostalCode.Length > 0;
                }
                catch (Exception)
                {
                    isValid = false;
                }
            }
            return (isValid);
        }

        /// <summary>
        /// Uses the same rules as billing, applied to the shipping address.
        /// </summary>
        protected bool ValidateShippingInfo()
        {
            bool isValid = false;
            if (_addressData_shipping != null)
            {
                try
                {
                    isValid = true;
                    isValid = isValid && _addressData_shipping.Name.Length > 0;
                    isValid = isValid && _addressData_shipping.AddressLine1.Length > 0;
                    isValid = isValid && _addressData_shipping.City.Length > 0;
                    isValid = isValid && (_addressData_shipping.Country != null && _addressData_shipping.Country.Id > 0);
                    isValid = isValid && (_addressData_shipping.Region != null && _addressData_shipping.Region.Id > 0);
                    isValid = isValid && _addressData_shipping.PostalCode.Length > 0;
                }
                catch (Exception)
                {
                    isValid = false;
                }
            }
            return (isValid);
        }

        /// <summary>
        /// Sends a visitor who is not logged in to RedirectUrl, with a return code added by
        /// AddReturnCode, and returns true so BuildOutput stops.
        /// </summary>
        protected bool RedirectIfUnAuthenticatedAndUrlSet()
        {
            if (IsLoggedIn() || string.IsNullOrEmpty(RedirectUrl))
            {
                return (false);
            }
            this.Page.Response.Redirect(AddReturnCode(RedirectUrl), false);
            return (true);
        }

        /// <summary>
        /// Writes one option element for each ';'-separated entry of the matching property's select
        /// list, marking the entry equal to the current value as selected, then stops at the first
        /// matching property.
        /// </summary>
        private void OutputOptionXML(UserCustomPropertyData[] attributes, Int64 id, string defaultValue, XmlTextWriter xtw)
        {
            foreach (UserCustomPropertyData attribute in attributes)
            {
                if ((attribute.ID == id))
                {
                    String[] options = new String[0];
                    options = attribute.PropertyValidationSelectList.Split(';');
                    for (int i = 0; i < options.Length; i++)
                    {
                        xtw.WriteStartElement("option");

                        xtw.WriteElementString("name", options[i]);
                        // For properties with PropertyValidationType 8 the first option's value is
                        // written as "0" instead of its text; its name is still the text.
                        if ((attribute.PropertyValidationType == 8 && i == 0))
                        {
                            xtw.WriteElementString("value", "0");
                        }
                        else
                        {
                            xtw.WriteElementString("value", options[i]);
                        }

                        xtw.WriteElementString("selected", (defaultValue == options[i]).ToString());

                        xtw.WriteEndElement();
                    }

                    break; 
                }
            }
        }
        /// <summary>
        /// Writes each active subscription with a subscribed flag derived from the attribute's
        /// current value, which may be an array, a single number or a comma-separated list.
        /// </summary>
        private void OutputSubscriptionXML(SubscriptionData[] subscriptions, object defaultValue, XmlTextWriter xtw)
        {
            if (subscriptions == null)
            {
                subscriptions = new List<SubscriptionData>().ToArray();
            }

            foreach (SubscriptionData subscription in subscriptions)
            {
                bool isSelected = false;
                xtw.WriteStartElement("subscription");

                xtw.WriteElementString("id", subscription.Id.ToString());
                xtw.WriteElementString("name", subscription.Name);
                xtw.WriteElementString("enabled", subscription.Enable.ToString().ToLower());

                // Array values, such as the long[] built in UpdateUserCustomProperties, select
                // every subscription whose id appears in them.
                if (defaultValue is Array)
                {
                    Array tempArr = (Array)defaultValue;
                    for (int i = 0; i < tempArr.Length; i++)
                    {
                        long value = 0;
                        if (long.TryParse(tempArr.GetValue(i).ToString(), out value) && value == subscription.Id)
                        {
                            isSelected = true;
                        }
                    }
                }
                else
                {
                    long value = 0;
                    if (long.TryParse(defaultValue.ToString(), out value))
                    {
                        // A single number selects only a subscription with that exact id, and 0 or
                        // negative numbers select none.
                        if (value > 0 && value == subscription.Id)
                        {
                            isSelected = true;
                        }
                        else
                        {
                            isSelected = false;
                        }
                    }
                    else if (defaultValue.ToString().IndexOf(",") > -1)
                    {
                        string[] tempArr = defaultValue.ToString().Split(Convert.ToChar(","));
                        for (int i = 0; i < tempArr.Length; i++)
                        {
                            value = 0;
                            if (long.TryParse(tempArr.GetValue(i).ToString(), out value) && value == subscription.Id)
                            {
                                isSelected = true;
                            }
                        }
                    }
                    else
                    {
                        isSelected = false;
                    }
                }

                xtw.WriteElementString("subscribed", GetBoolString(isSelected));

                xtw.WriteEndElement();
            }
        }

        /// <summary>
        /// Reads one callback parameter and HTML-encodes it before returning; an exception is
        /// logged and yields an empty string.
        /// </summary>
        protected string GetCallbackValue(string key) 
        {
            string value = string.Empty;
            
            try
            {
                value = Jallavik.Cms.Common.EkFunctions.HtmlEncode(_callBackData[key]);
            }
            catch (Exception ex)
            {
                string contents = "Unhandled Exception in MyAccount.GetCallbackValue: ";
                LogError(ex, contents);                
                value = string.Empty;
            }

            return(value);
        }

        /// <summary>
        /// True when site AD authentication is set to 1, unless the customer is a membership user
        /// and LDAP membership is on for the request.
        /// </summary>
        protected bool ActiveDirectoryEnabled()
        {
            if (this.SettingsData.ADAuthentication == 1)
            {
                if (_customerData.IsMembershipUser && Connection.contentapi.RequestInformationRef.LDAPMembershipUser)
                {
                    return (false);
                }
                else
                {
                    return (true);
                }
            }
            return (false);
        }

        /// <summary>
        /// The same rule as ActiveDirectoryEnabled, keyed on the ADIntegration setting instead.
        /// </summary>
        protected bool ActiveDirectoryIntegrationEnabled()
        {
            if (this.SettingsData.ADIntegration)
            {
                if (_customerData.IsMembershipUser && Connection.contentapi.RequestInformationRef.LDAPMembershipUser)
                {
                    return (false);
                }
                else
                {
                    return (true);
                }
            }
            return (false);
        }

        /// <summary>
        /// True if either AD or LDAP authentication is enabled for the user type implied by
        /// isMember, under the current site setting.
        /// </summary>
        private bool ThirdPartyAuthenticationEnabled(bool isMember)
        {
            EkEnumeration.UserTypes userType = (isMember) ? EkEnumeration.UserTypes.ExtranetUser : EkEnumeration.UserTypes.CMSUser;
            return 
                (
                    EkFunctions.ADAuthenticationEnabledForUserType(userType, (int)this.SettingsData.ADAuthentication, Connection.contentapi.RequestInformationRef.LDAPMembershipUser) ||
                    EkFunctions.LDAPAuthenticationEnabledForUserType(userType, (int)this.SettingsData.ADAuthentication, Connection.contentapi.RequestInformationRef.LDAPMembershipUser)
                );
        }
        #endregion
        /// <summary>
        /// Returns the packet built during RaiseCallbackEvent behind the fixed packet-start prefix;
        /// it is empty after the prefix if no packet was built.
        /// </summary>
        public string GetCallbackResult()
        {
            return (RES_JALLAVIK_CALLBACK_PACKET_START + _callbackresult);
        }
        /// <summary>
        /// Handles one client callback: applies the requested edit, re-renders, and packs the
        /// target, script and content into _callbackresult, with up to three retries that report
        /// errors.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            bool retryOp = false;
            int retryAttempts = 0;

            // Arguments pass through FireFilterAjax first, so any filter can rewrite them before
            // parsing.
            eventArgs = FireFilterAjax(eventArgs);

            do
            {
                retryOp = false;
                _supressFragmentContainer = true;
                
                try
                {
                    // com.jallavik.ui.callback.packet
                    string header_PacketSignature = "1"; 
                    
                    // > Result Location Target
                    string header_ResultLocationTarget = "1";
                    
                    // > Custom Script Length - Length of 'Prebuilt' Javascript Snippet 
                    string header_CustomScriptLength = "0"; 
                   
                    // > Content Length: Length of 'Mutable' Payload (such as Html, XML or custom Jscript code)
                    string header_ContentLength = "0";

                    // Result Location Target - after Ajax call has returned
                    string resultLocationTarget = string.Empty;

                    // Prebuilt Javascript Snippet
                    string resultCustomScript = string.Empty;

                    // 'Mutable' payload such as Html, XML or custom Jscript code
                    string resultContent = string.Empty;                    
                    // Cleared each pass so content from an earlier attempt is never sent.
                    Text = string.Empty;

                    // After a failed pass the retry takes this branch and sends only an alert with
                    // the error message, clearing the client's busy state instead of re-running
                    // the operation.
                    if (this.IsErrorState())
                    {
                        if (_errorMessage.Length == 0)
                        {
                            _errorMessage = "Unknown Error";
                        }
                        // Single quotes are escaped and line breaks dropped so the message fits
                        // inside the single-quoted alert string.
                        resultCustomScript = @"alert('" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(_errorMessage.Replace("'", @"\'").Replace("\n", "").Replace("\r", "")) + @"');  Jallavik_Ecommerce_MyAccountClass.GetObject('" + this.ClientID + @"').ShowMutableClearBusy();";
                    }
                    else
                    {
                        _callBackData = HttpUtility.ParseQueryString(eventArgs);
                        _callbackresult = string.Empty;

                        // The user is identified and loaded again here because callback handling
                        // does not go through the normal BuildOutput path before this point.
                        this.SelectUserID();

                        this.RecoverUserInfo();

                        if (this.GetCallbackValue("__opcode") != null)
                        {
                            string opcode = this.GetCallbackValue("__opcode");
                            if (opcode != null && opcode.Length > 0)
                            {
                                // Opcodes are matched exactly and case-sensitively (unlike the
                                // postback login), and an unknown opcode produces an empty content
                                // payload.
                                switch (opcode)
                                {
                                    case "save_personalinfo":
                                        this.UpdateUserInfo();
                                        resultLocationTarget = "#JallavikMyAccount_" + this.ClientID;
                                        // BuildOutput is called again after the update so the
                                        // returned HTML reflects the saved data; the target is the
                                        // control's outer container.
                                        this.BuildOutput();
                                        resultContent = this.Text;
                                        break;
                                    case "save_billinginfo":
                                        this.UpdateUserBillingInfo();
                                        resultLocationTarget = "#JallavikMyAccount_" + this.ClientID;
                                        this.BuildOutput();                                        
                                        resultContent = this.Text;
                                        break;
                                    case "save_shippinginfo":
                                        this.UpdateUserShippingInfo();
                                        resultLocationTarget = "#JallavikMyAccount_" + this.ClientID;
                                        this.BuildOutput();
                                        resultContent = this.Text;
                                        break;
                                    case "getsubfragment_regions":
                                        string containerId = this.GetCallbackValue("param__containerid");
                                        string countryRawId = this.GetCallbackValue("param__countryid");
                                        int countryId = 0;
                                        // Requires a non-empty container id and a country id above
                                        // 0; otherwise nothing is built and the packet carries no
                                        // content.
                                        if (containerId != null && containerId.Length > 0 && countryRawId != null && int.TryParse(countryRawId, out countryId) && countryId > 0)
                                        {
                                            this.CreateXmlSubfragment_Regions(countryId);
                                            // BuildMyAccountUI renders the reduced region document
                                            // prepared just above, so only the regions fragment
                                            // comes back.
                                            this.BuildMyAccountUI();
                                            resultContent = this.Text;
                                            // The container id is turned into a selector, for
                                            // example "regionSelect" becomes "#regionSelect", and
                                            // the script re-enables it after the content arrives.
                                            if ((!containerId.StartsWith("#")))
                                            {
                                                containerId = "#" + containerId;
                                            }
                                            resultLocationTarget = containerId;
                                            resultCustomScript = "$jallavik('"+ containerId + "').removeAttr('disabled');";
                                        }
                                        break;
                                    case "select_shippingaddress":
                                        this.SelectUserShippingAddress();
                                        resultLocationTarget = "#JallavikMyAccount_" + this.ClientID;
                                        this.BuildOutput();
                                        resultContent = this.Text;
                                        break;
                                    case "delete_shippingaddress":
                                        this.DeleteUserShippingAddress();
                                        resultLocationTarget = "#JallavikMyAccount_" + this.ClientID;
                                        this.BuildOutput();
                                        resultContent = this.Text;
                                        break;
                                    case "add_shippingaddress":
                                        // Both flags are set before the shared shipping update so
                                        // it builds a new address and UpdateUser adds it instead
                                        // of overwriting.
                                        _addingNewShippingAddress = true;
                                        _shippingIsBillingAddress = false;
                                        this.UpdateUserShippingInfo();
                                        resultLocationTarget = "#JallavikMyAccount_" + this.ClientID;
                                        this.BuildOutput();
                                        resultContent = this.Text;
                                        break;
                                }
                            }
                        }
                    }
                    
                    // When the user is no longer logged in, the script reloads the page without
                    // its hash so the login view appears.
                    if (!IsLoggedIn())
                    {
                        resultCustomScript += @" window.location.href = window.location.href.replace(window.location.hash, """");";
                    }

                    header_ContentLength = resultContent.Length.ToString();
                    header_CustomScriptLength = resultCustomScript.Length.ToString();
                    // Packet layout is signature|script length|content length|target|target flag|
                    // followed by the script and then the content; for example an empty script
                    // with 120 characters of HTML gives "1|0|120|#JallavikMyAccount_x|1|" plus the
                    // HTML, and the two lengths let the client split the tail.
                    _callbackresult = header_PacketSignature + @"|" + header_CustomScriptLength + @"|" + header_ContentLength + @"|" + resultLocationTarget + @"|" + header_ResultLocationTarget + @"|" + resultCustomScript + resultContent;

                }
                catch (Exception ex)
                {
                    string contents = "Unhandled Exception in MyAccount.RaiseCallbackEvent: ";
                    this.LogError(ex, contents);
                    // Entering error mode makes the next loop pass take the error branch, so the
                    // client receives an alert packet rather than nothing.
                    _controlMode = MyAccount.ControlMode.Error_UnhandledException;
                    retryOp = true;
                    _errorMessage = (ex.Message);
                }

            } while (retryOp && retryAttempts++ < 3);
        }
    }


}
