using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Controls.ECommerce.Checkout;
using Jallavik.Cms.Controls.ECommerce.Checkout.Support.Exceptions;
using Jallavik.Cms.Content;
using Jallavik.Cms.Controls.ECommerce.Support.XmlBuilders;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Commerce.Shipment.Provider;
using IUser = Jallavik.Cms.User.IUser;
using System;
using System.IO;
using System.Linq;
using System.Web;
using System.Xml;
using System.ComponentModel;
using System.Web.UI;
using System.Collections.Specialized;
using System.Text;
using System.Collections.Generic;
using Jallavik.Cms.Commerce.PaymentMethods;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// ECommerce Checkout Control
    /// </summary>
	[ToolboxData("<{0}:Checkout runat=server></{0}:Checkout>"), DefaultProperty("DefaultCheckoutID")]
    public class Checkout : ECommerceControl, ICallbackEventHandler
    {
        #region Constructor, PreRender, Init

        /// <summary>
        /// Sets the design-time-safe defaults; request-bound objects are only touched when RunTime
        /// is true, because HttpContext.Current is unavailable in the designer, which leaves
        /// _userApi null there (IsLoggedIn checks for that).
        /// </summary>
        public Checkout()
        {
            if (RunTime)
            {
                // The host header captured here is passed as the last argument to
                // OrderApi.PlaceOrder when an order is placed.
                _httphost = System.Web.HttpContext.Current.Request.ServerVariables["HTTP_HOST"];
                _userApi = new UserAPI();                
            }
            ControlName = "Checkout";
            // Assigning through the property rather than the field lets the DisplayXslt setter
            // expand the bare name into the full standard commerce XSLT path.
            DisplayXslt = "Checkout.xsl";
            // The default stylesheet name is taken from the managed stylesheet enum's description,
            // reduced to a file name, so it matches what AddCssLink registers in OnInit.
            _stylesheet = GetFilenameFromPath(GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.ecommerceCheckout));
            // Goes through the LoadingImage setter, which prefixes the default image name with the
            // application image path.
            LoadingImage = "ajax-loader_circle_lg.gif";
            WrapTag = "div";
        }        

        /// <summary>
        /// Init-time setup: shopper identity must be resolved before anything reads _shopperId or
        /// _shopperGUID, and the CSS and scripts must be registered early enough to reach the page
        /// head.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {            
            try
            {
                if (RunTime)
                {
                    // Fills _shopperId and _shopperGUID; RaiseCallbackEvent calls it again because
                    // a callback may arrive after the guest or login state changed.
                    SelectUserID();
                    AddCssLink(Stylesheet, Jallavik.Cms.API.Css.ManagedStyleSheet.ecommerceCheckout);
                    RegisterStylesheet(Jallavik.Cms.API.Css.ManagedStyleSheet.ecommerceBase);
                    // Registers the client scripts and the per-control initialization block that
                    // wires the browser object to this control's callback id.
                    EmitJavascript();                    
                }
            }
            catch (Exception ex)
            {
                // Any init failure is logged and preview mode is turned off, but base.OnInit still
                // runs below so the control stays in the page lifecycle.
                LogError(ex);
                Preview = false;
            }
            
            base.OnInit(e);
        }
        
        #endregion

        #region Property section

        /// <summary>
        /// The numeric order of these members is relied on: Login=0, BillingInfoEntry=1,
        /// BillingInfo=2, ShippingInfo=3, ShippingMethodSelect=4, ReviewOrder=5, SubmitOrder=6,
        /// Complete=7, EditAddress=8, Error_EmptyBasket=9, Error_UnhandledException=10.
        /// IncrementCurrentPhase and DecrementCurrentPhase add or subtract 1, and IsPhaseAllowed
        /// compares the integer values, so inserting or reordering members changes wizard
        /// navigation.
        /// </summary>
        public new enum ControlPhase
        {            
            Login,
            BillingInfoEntry,
            BillingInfo,
            ShippingInfo,
            ShippingMethodSelect,
            ReviewOrder,
            SubmitOrder,
            Complete,
            EditAddress,
            Error_EmptyBasket,
            Error_UnhandledException
        }

        /// <summary>
        /// Selects the rendering path; PrepBuildUI throws for Ekml, and the DisplayXslt setter
        /// switches back to Xslt whenever a stylesheet is assigned.
        /// </summary>
        private enum OutputMethod
        {
            Xslt = 1,
            Ekml = 2
        }

        private OutputMethod _outputMethod = OutputMethod.Xslt;

        // General
        private bool _enableWizard = true;
        /// <summary>
        /// Message fields emitted as XML elements by CreateCommonXml; a non-empty _errorMessage
        /// alone makes IsErrorState true, which suppresses every phase fragment.
        /// </summary>
        private string _errorMessage = string.Empty;
        private string _alertMessage = string.Empty;
        private string _authorizationErrorMessage = string.Empty;
        private string _cartValidationErrorMessage = string.Empty;
        /// <summary>
        /// Set by PlaceOrder after a successful order; with the wizard disabled it is what makes
        /// CreateXmlForOrderComplete produce output.
        /// </summary>
        private bool _orderComplete;

        // User
        private Jallavik.Cms.UserAPI _userApi;
        /// <summary>
        /// Customer API and record; RecoverUserInfo replaces the API object each pass and reloads
        /// the record only for logged-in or guest shoppers.
        /// </summary>
        private CustomerApi _customer;
        private CustomerData _customerData;

        // Address
        private AddressApi _address;
        /// <summary>
        /// Billing and shipping addresses of the current customer, reloaded by RecoverUserInfo and
        /// edited in place by the Update* methods before UpdateUser persists them.
        /// </summary>
        private AddressData _addressData_billing;
        private AddressData _addressData_shipping;        
        /// <summary>
        /// Anonymous visitor id used to find the visitor's basket when there is no member basket or
        /// when a guest checkout is in progress.
        /// </summary>
        private string _shopperGUID = string.Empty;
        /// <summary>
        /// True when one address serves as both billing and shipping; RecoverUserInfo recomputes it
        /// from the customer's address ids unless a new shipping address is being added.
        /// </summary>
        private bool _shippingIsBillingAddress = true;

        // Basket
        private Basket _basket;
        /// <summary>
        /// Id of the shopper whose basket and customer record are loaded: a guest checkout id or
        /// the logged-in user id.
        /// </summary>
        private long _shopperId;

        // RegionApi and CountryApi cache
        private CountryApi _country;
        private RegionApi _region;
        
        //XSLT Display
        private string _displayXslt;

        // Ajax
        private bool _useMsAjax;
        /// <summary>
        /// Key/value pairs parsed from the callback argument; it stays null outside
        /// RaiseCallbackEvent, and the Update* methods do nothing while it is null.
        /// </summary>
        private NameValueCollection _callBackData;
        /// <summary>
        /// Builds the region and country selection lists for address forms and holds the default
        /// country shown in them.
        /// </summary>
        private LocationXml _locationXml = new LocationXml();
        
        // For partial rendering
        private bool _supressFragmentContainer;
        /// <summary>
        /// Decides whether ToString passes Text through Wrap; it is initialized to true and not
        /// changed in this class.
        /// </summary>
        private bool _WrapMe = true;

        // For SPA (Single Page Application)
        public event PhaseChangeEventHandler PhaseChange;
        public event PostLoginEventHandler PostLogin;
        public event PostOrderEventHandler PostOrder;
        public event PayPalResponseEventHandler PayPalResponseEvent;

        // Processed Order
        private OrderData _order;

        #region (Public) Properties

        /// <summary>
        /// Result packet built by RaiseCallbackEvent and returned to the browser by
        /// GetCallbackResult.
        /// </summary>
        private string _callbackresult = string.Empty;

        /// <summary>
        /// Shown in place of exception text whenever ShowErrorDetails is false.
        /// </summary>
        private string _friendlyErrorMsg = "We're sorry, an error occurred while processing your request. Please try again later...";

        /// <summary>
        /// When false, GuestCheckoutId returns 0 and UsingGuestCheckout returns false regardless of
        /// what Session holds, so guest paths are switched off entirely.
        /// </summary>
        [
        Category("Jallavik"),
        Description("Specifies whether a guest checkout is allowed."),        
        ]
        public bool AllowGuestCheckout
        {
            get { return _allowGuestCheckout; }
            set { _allowGuestCheckout = value; }
        }

        /// <summary>
        /// The payment type the control starts from; GetPaymentMethod replaces the backing field
        /// with the type the shopper picked, so its value changes during a submit.
        /// </summary>
        [
        Category("Jallavik"),
        Description("Specifies the PaymentMethod used for the order. Change this to accept other types of payments, such as eChecks."),
        Browsable(false)
        ]
        public PaymentMethod PaymentMethod
        {
            get { return _paymentMethod; }
            set { _paymentMethod = value; }
        }

        /// <summary>
        /// Registered in OnInit through AddCssLink; the constructor sets it to the managed checkout
        /// stylesheet's file name.
        /// </summary>
        [
        Category("Jallavik"),
        Description("Specify the path to a style sheet for use with this sever control. The location can be relative or absolute. Leave blank to use the default style sheet."),
        TypeConverter(typeof(CheckoutCssTypeConverter)),
        DefaultValue("Workarea/csslib/Commerce/Checkout.css")
        ]
        public string Stylesheet
        {
            get { return _stylesheet; }
            set { _stylesheet = value; }
        }

        /// <summary>
        /// Fill redirects to the SSL page when this is set; combined with the commerce
        /// ComplianceMode setting it also makes IsLoggedIn and GetCurrentPhase compare the secure
        /// and non-secure login cookies.
        /// </summary>
        [
        Category("Jallavik"),
        Description("When set to True, switches to an SSL encrypted URL. For the SSL encryption to work, you must have an SSL certificate installed."),
        TypeConverter(typeof(bool)),
        DefaultValue(false)
        ]
        public bool IsSSLRequired
        {
            get { return _sslRequired; }
            set { _sslRequired = value; }
        }

        /// <summary>
        /// The setter acts only on a changed value; a value equal to "checkout.xsl" after
        /// lower-casing and trimming is prefixed with CommerceXslPath() + "Checkout/Standard/", so
        /// "Checkout.xsl" becomes the standard commerce checkout XSLT, while any other value is
        /// used as given.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Specify an external XSLT file to render the control. By default, the control uses Checkout.xsl."),
        TypeConverter(typeof(XsltCheckoutTypeConverter)),
        DefaultValue("Checkout.xsl")
        ]
        public override string DisplayXslt
        {
            get { return _displayXslt; }
            set
            {
                if (_displayXslt != value)
                {
                    _displayXslt = value;
                    if ("checkout.xsl" == _displayXslt.ToLower().Trim())
                    {
                        _displayXslt = CommerceXslPath() + "Checkout/Standard/" + _displayXslt;
                    }
                    // Marks the control dirty so Fill rebuilds the output with the new stylesheet.
                    SetDirty();
                    _outputMethod = OutputMethod.Xslt;
                }
            }
        }

        /// <summary>
        /// Only the exact, case-sensitive default name "ajax-loader_circle_lg.gif" is prefixed with
        /// AppImgPath(); any other value is used unchanged as the image URL in both the XML and the
        /// client initialization script.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The image to display while the control is fetching data. The default is: [siteroot]\\Workarea\\images\\application\\ajax-loader_circle_lg.gif."),
        DefaultValue("ajax-loader_circle_lg.gif")
        ]
        public string LoadingImage
        {
            get { return _ajaxImage; }
            set
            {
                _ajaxImage = value;
                if ("ajax-loader_circle_lg.gif" == _ajaxImage)
                {
                    _ajaxImage = AppImgPath() + _ajaxImage;
                }
                SetDirty();
            }
        }

        /// <summary>
        /// GetInitializationJavascript uses this to choose the client wiring: true installs a
        /// function built from GetCallbackEventReference, false passes UniqueID to the client
        /// object's own callback mechanism.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(bool)),
        Browsable(false),
        EditorBrowsable(EditorBrowsableState.Never),
        DefaultValue("false"),
        Description("If true, uses Microsoft Ajax to perform callback. Otherwise, the control uses Jallavik Library callback (default).")
        ]
        public bool UseMsAjax
        {
            get { return _useMsAjax; }
            set { _useMsAjax = value; }
        }

        //
        // Wizard Mode!
        //
        [
        Category("Jallavik"),
        TypeConverter(typeof(ControlPhase)),
        Browsable(false),
        Description("Reports or selects the current page (or phase) of the control, particularly useful if wizard mode is enabled."),
        DefaultValue("")
        ]
        public ControlPhase CurrentPhase
        {
            // Reads through GetCurrentPhase(false), which can also correct the stored phase (for
            // example, moving a logged-in shopper off Login), so a read may write Session.
            get
            {
                return GetCurrentPhase(false);
            }
            set
            {
                // The setter only acts at run time; it writes Session only when the stored phase
                // is missing or different, and calls SetDirty on every run-time assignment, even
                // an unchanged one.
                if (RunTime)
                {
                    try
                    {
                        // A stored value that is not a ControlPhase makes the cast throw; the
                        // catch below then resets Session to the default phase.
                        if ((System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] == null)
                            || ((ControlPhase)System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] != value))
                        {
                            if (PhaseChange != null)
                            {
                                // GetCurrentPhase(true) reads Session without the getter's
                                // corrective assignments, which would otherwise call back into
                                // this setter.
                                PhaseChangeEventArgs e = new PhaseChangeEventArgs(GetCurrentPhase(true), value);
                                PhaseChange(this, e);
                                // The handler's TargetPhase is what gets stored, so a PhaseChange
                                // subscriber can redirect the wizard to a different phase than the
                                // one requested.
                                System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] = e.TargetPhase;
                            }
                            else
                            {
                                System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] = value;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        LogError(ex);                        
                        // On any failure the wizard falls back to Login rather than keeping an
                        // unknown stored value.
                        System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] = GetDefaultPhase();
                    }
                    SetDirty();
                }
            }
        }

        /// <summary>
        /// Emitted as urlBasket in the common XML; an empty value gives the XSLT an empty element,
        /// and no link to the cart is shown.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The URL path of the template that contains the Cart server control. This path can be relative or absolute. When a path is entered, a link appears in the Review Order part of the process that allows a user to navigate back to the template containing the Cart server control."),
        DefaultValue(""),
        ]
        public string TemplateCart
        {
            get { return _urlBasket; }
            set { _urlBasket = value; }
        }

        /// <summary>
        /// Emitted as urlHistory in the common XML for the completion page.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The URL path of the template that contains the OrderList server control. This path can be relative or absolute. When a path is entered, a link appears at the end of checkout process that allows a user to navigate to the template containing the OrderList server control."),
        DefaultValue(""),
        ]
        public string TemplateOrderHistory
        {
            get { return _urlHistory; }
            set { _urlHistory = value; }
        }

        /// <summary>
        /// Emitted as urlShopping in the common XML for the completion and empty-basket pages.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The URL path of the template that allows the site visitor to continue shopping. When a path is entered, a link appears at the end of checkout process that allows a user to navigate to the template that would allow them to continue shopping; for example, the template containing a ProductList or ProductSearch server control."),
        DefaultValue("")
        ]
        public string TemplateShopping
        {
            get { return _urlShopping; }
            set { _urlShopping = value; }
        }

        /// <summary>
        /// Emitted as urlRecoverPassword in the common XML for the login step.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The URL path of the template that helps site visitors recover their password. This path can be relative or absolute. When a path is entered and a site visitor has not logged in, a link appears at the beginning of checkout process that allows him to navigate to a template containing information to recover his password. The Membership server control contains an option for recovering passwords."),
        DefaultValue("")
        ]
        public string TemplateRecoverPassword
        {
            get { return _urlRecoverPassword; }
            set { _urlRecoverPassword = value; }
        }

        /// <summary>
        /// Query-string key read by SetPhaseFromQuerystring; an empty name disables query-string
        /// phase selection.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The name of the parameter on the query string that identifies desired phase ID."),
        DefaultValue("phase")
        ]
        public string DynamicPhaseParameter
        {
            get { return _queryStringPhaseParamName; }
            set { _queryStringPhaseParamName = value; }
        }

        /// <summary>
        /// DefaultCountryId property, sets what is selected by default in the
        /// Billing and Shipping UI.
        /// </summary>
        [
        Category("Jallavik"),
        Description("The ID of the default country that appears in the Billing Address and Shipping Address. Set this ID to the country from which the majority of your customers will be making purchases. If the site visitor is from a different country, he can change it when editing the Billing or Shipping Address..")
        ]
        public int DefaultCountryId
        {
            // Forwards to _locationXml, which uses it to preselect a country in the billing and
            // shipping address lists.
            get { return _locationXml.DefaultCountryId; }
            set { _locationXml.DefaultCountryId = value; }
        }

        /// <summary>
         ///FriendlyErrorMessage 
         ///</summary>
         [
         Category("Jallavik"),
         TypeConverter(typeof(string)),
         Description("The message that is shown when an unhandled error occurs. Details are sent to the event log. The default message is \"We're sorry, an error occurred while processing your request. Please try again later...\""),
         DefaultValue("We're sorry, an error occurred...")
         ]
        public string FriendlyErrorMessage
        {
            // Returned into _errorMessage by BuildCheckoutUI and RaiseCallbackEvent whenever
            // ShowErrorDetails is false.
            get
            {
                return _friendlyErrorMsg;
            }
            set
            {
                _friendlyErrorMsg = value;
            }
        }

        /// <summary>
        /// When true, raw exception messages reach the error page instead of FriendlyErrorMessage.
        /// </summary>
        [
         Category("Jallavik"),
         TypeConverter(typeof(bool)),
         Browsable(false),
         EditorBrowsable(EditorBrowsableState.Never),
         DefaultValue("false"),
         Description("When true, displays detailed error message, otherwise shows friendly error message (default).")
         ]
        public bool ShowErrorDetails
        {
            get
            {
                return _showErrorDetails;
            }
            set
            {
                _showErrorDetails = value;
            }
        }

        /// <summary>
        /// When false, IsPhaseAllowed returns true for every phase, so query-string jumps and
        /// stored phases are never rejected.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(bool)),
        DefaultValue("true"),
        Description("When true (default) ensures current phase is allowed. Set to false to override, allowing any phase order")
        ]
        public bool ValidatePhase
        {
            get { return _validatePhase; }
            set { _validatePhase = value; }
        }
        
        //
        // Read-only properties: Exposes eCommerce objects to developers
        //
        [
        Category("Jallavik"),
        TypeConverter(typeof(Basket)),
        Bindable(true),
        Description(""),
        DefaultValue("null")
        ]
        public Basket Cart
        {
            // The basket loaded by the latest RecoverUserInfo call; null until one has run.
            get { return _basket; }            
        }

        /// <summary>
        /// The customer record loaded or built during this request; UpdateUser reads Customer.Id
        /// from it to record a new guest checkout id.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(Basket)),
        Bindable(true),
        Description(""),
        DefaultValue("null")
        ]
        public CustomerData Customer
        {
            get { return _customerData; }
        }

        #endregion

        #endregion

        #region Settings

        /// <summary>
        /// Site settings, loaded once per control instance with GetSiteVariables(-1) on first
        /// access and reused for the password regex and payment settings.
        /// </summary>
        private SettingsData _settingsData;
        protected SettingsData SettingsData
        {
            get
            {
                if (_settingsData == null)
                {
                    _settingsData = (new SiteAPI()).GetSiteVariables(-1);
                }
                return _settingsData;
            }
        }

        #endregion

        #region Provider
        /// <summary>
        /// User provider created lazily from the object factory; used for random guest passwords
        /// and for finding an existing user by email.
        /// </summary>
        protected IUser UserManager
        {
            get
            {
                if (_iuser == null)
                {
                    _iuser = Jallavik.Cms.ObjectFactory.GetUser();
                }
                return _iuser;
            }
        }

        private IUser _iuser;
        #endregion

        #region Manager

        /// <summary>
        /// _paypalManager value.
        /// </summary>
        private IPayPal _paypalManager;
        /// <summary>
        /// Returns an Initialize IPayPal manager.
        /// </summary>
        protected IPayPal paypalManager
        {
            // Created on first use and initialized from the payment gateway right away, so every
            // caller gets a manager that is ready to call.
            get
            {
                if (null == _paypalManager)
                {
                    _paypalManager = Jallavik.Cms.ObjectFactory.GetPayPal();
                    _paypalManager.InitializeFromGateway();
                }
                return _paypalManager;
            }
        }

        #endregion
        #region Accessors

        private BasketApi _basketApi;
        /// <summary>
        /// Lazily created basket API whose only use here is creating the basket calculator.
        /// </summary>
        protected BasketApi BasketApiAccessor
        {
            get
            {
                if (_basketApi == null)
                {
                    _basketApi = new BasketApi();
                }
                return _basketApi;
            }
        }

        private BasketCalculator _basketCalculator;
        /// <summary>
        /// Created for the current basket on first access and cached; SaveShippingMethodId sets the
        /// field back to null so the next access recalculates with the new method. It reads
        /// _basket.Id, so a basket must already be loaded.
        /// </summary>
        protected BasketCalculator BasketCalc
        {
            get
            {
                if (_basketCalculator == null)
                {
                    _basketCalculator = BasketApiAccessor.CalculateBasket(_basket.Id);
                }

                return _basketCalculator;
            }
        }

        /// <summary>
        /// Returns 0 for a missing basket or one with only non-tangible items; otherwise it may
        /// first choose a default shipping method and then reads the calculated total shipping
        /// cost.
        /// </summary>
        protected decimal GetShippingFee()
        {
            decimal shippingFee = 0.00M;

            if (_basket != null && _basket.HasTangibleItems)
            {
                // If no method is stored, SetDefaultShipping saves the first rate, which clears
                // the cached calculator and reloads the basket, so the next check sees a null
                // calculator and recalculates with that method.
                CheckShipping();
                // The field is tested rather than the property: the first property access creates
                // the calculator, and Calculate then runs once per calculator instance.
                if (_basketCalculator == null)
                    BasketCalc.Calculate();

                // Invalid results (for example an address the shipping provider rejects) raise
                // CmsException carrying every validation message, which BuildCheckoutUI turns into
                // the error phase.
                if (!BasketCalc.ValidationResults.IsValid)
                    throw new CmsException(EkFunctions.GetAllValidationMessages(BasketCalc.ValidationResults), BasketCalc.ValidationResults);

                shippingFee = BasketCalc.TotalShippingCost;
            }
            return shippingFee;
        }

        /// <summary>
        /// Same flow as GetShippingFee but reads the shipping tax total; when called right after
        /// GetShippingFee it reuses the calculator that call already calculated.
        /// </summary>
        protected decimal GetShippingTax()
        {
            
            decimal shippingTax = 0.00M;

            if (_basket != null && _basket.HasTangibleItems)
            {
                CheckShipping();
                if (_basketCalculator == null)
                    BasketCalc.Calculate();
                if (!BasketCalc.ValidationResults.IsValid)
                    throw new CmsException(EkFunctions.GetAllValidationMessages(BasketCalc.ValidationResults), BasketCalc.ValidationResults);
                shippingTax = BasketCalc.TotalShippingTaxes;
            }
            return shippingTax;
        }

        /// <summary>
        /// Returns null when there is no basket; unlike the fee methods it does not check for
        /// tangible items, and the returned array keeps the calculator's rate order, which
        /// SetDefaultShipping and the method list treat as priority order.
        /// </summary>
        protected ShippingOptionData[] GetShippingOptions()
        {
            ShippingOptionData[] rates = null;

            if (_basket != null)
            {
                if (_basketCalculator == null)
                    BasketCalc.Calculate();

                if (!BasketCalc.ValidationResults.IsValid)
                    throw new CmsException(EkFunctions.GetAllValidationMessages(BasketCalc.ValidationResults), BasketCalc.ValidationResults);

                rates = BasketCalc.ShippingRates.ToArray();
            }

            return rates;
        }

        /// <summary>
        /// A return of 0 means no method has been chosen yet; CheckShipping and the method list
        /// both rely on that.
        /// </summary>
        protected long RecallShippingMethodId()
        {
            long shippingMethodId = 0;

            if (_basket != null)
                shippingMethodId = _basket.ShippingMethodId;

            return shippingMethodId;
        }

        /// <summary>
        /// Does nothing when the id is unchanged; otherwise it saves the basket, clears the cached
        /// calculator so rates and totals are recomputed, and reloads basket, customer and
        /// addresses through RecoverUserInfo.
        /// </summary>
        protected void SaveShippingMethodId(long id)
        {
            if (_basket != null && _basket.ShippingMethodId != id)
            {
                _basket.ShippingMethodId = id;
                _basket.SaveBasket();
                _basketCalculator = null;
                RecoverUserInfo();
            }
        }

        /// <summary>
        /// Only tangible baskets with no stored method (id 0) get a default; baskets with only
        /// non-tangible items never have a method assigned here.
        /// </summary>
        protected void CheckShipping()
        {
            if (_basket != null && _basket.HasTangibleItems && _basket.ShippingMethodId == 0)
            {
                SetDefaultShipping();
            }
        }

        /// <summary>
        /// Picks the first available rate; for example, rates with ids 5 and 9 in that order save
        /// 5, and an empty rate list leaves the basket unchanged.
        /// </summary>
        protected void SetDefaultShipping()
        {
            if (_basket != null)
            {
                ShippingOptionData[] rates = GetShippingOptions();

                if (rates != null && rates.Length > 0)
                {
                    SaveShippingMethodId(rates[0].Id);
                }
            }
        }

        /// <summary>
        /// Reads the cached calculator without calling Calculate, so it relies on an earlier caller
        /// such as GetShippingFee having run the calculation on the current instance.
        /// </summary>
        protected decimal GetTaxFee()
        {
            decimal tax = 0.00M;

            if (BasketCalc != null)
                tax = BasketCalc.TotalTaxes;

            return tax;
        }

        /// <summary>
        /// Coupon discount from the cached calculator; CreateXmlForReviewOrder uses a value above 0
        /// to show the discount row.
        /// </summary>
        protected decimal GetDiscount()
        {
            decimal discount = 0.00M;

            if (BasketCalc != null)
                discount = BasketCalc.TotalCouponDiscount;

            return discount;
        }

        /// <summary>
        /// Basket grand total from the cached calculator, also without calling Calculate itself.
        /// </summary>
        protected decimal GetTotal()
        {
            decimal total = 0.00M;

            if (BasketCalc != null)
                total = BasketCalc.BasketTotal;

            return total;
        }
        #endregion

        #region Functions

        /// <summary>
        /// Outside the designer an SSL requirement is enforced first; the output is rebuilt only
        /// when the control is dirty and the request is not a callback, because callbacks build
        /// their markup inside RaiseCallbackEvent.
        /// </summary>
        public override void Fill()
        {
            if (DesignTime == false)
            {
                if (_sslRequired)
                {
                    RedirectToSSLPage();
                }
            }
            if ((this.Dirty == true) && (false == Page.IsCallback))
            {
                BuildOutput();
                // Clearing the flag keeps repeated Fill calls in the same request from rebuilding
                // the XML and HTML again.
                SetClean(); //reset the flag
            }
        }

        /// <summary>
        /// Overrides the base Wrap so no wrapper markup is added; every branch returns the markup
        /// it was given.
        /// </summary>
        public override string Wrap(string Html)
        {
            string returnStr;
            if (RunTime)
            {
                try
                {
                    returnStr = Html;
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    returnStr = Html;
                }
            }
            else
            {
                return Html;
            }

            return returnStr;
        }

        /// <summary>
        /// _WrapMe is true in this class, so the Wrap path is the one taken.
        /// </summary>
        public override string ToString()
        {
            if (_WrapMe)
            {
                return Wrap(Text);
            }
            else
            {
                return Text;
            }
        }

        /// <summary>
        /// Run-time builds send no-cache headers and then choose a path by request type; in the
        /// designer the base class output is used instead.
        /// </summary>
        protected override void BuildOutput()
        {
            // A locked control keeps its current output untouched.
            if (Locked) return;

            if (RunTime)
            {
                // The wizard page content depends on Session state, so browsers and proxies are
                // told not to reuse a cached copy of a previous step.
                Page.Response.Expires = -1;
                Page.Response.AddHeader("Pragma", "no-cache");
                Page.Response.AddHeader("Cache-Control", "no-store, no-cache, must-revalidate, max-age=1");

                if (Page.IsCallback)
                {
                    RecoverUserInfo();
                    BuildCheckoutUI();
                }
                else if (Page.IsPostBack && !Page.IsCallback)
                {
                    // A successful postback login has already issued a redirect, so the UI is
                    // built only when HandlePostback reports that nothing was handled.
                    if (!HandlePostback())
                    {
                        RecoverUserInfo();
                        BuildCheckoutUI();
                    }
                }
                else
                {
                    RecoverUserInfo();
                    BuildCheckoutUI();
                }
            }
            else
            {
                base.BuildOutput();
            }
        }

        /// <summary>
        /// Handles the non-callback login form: the posted hidden field carries
        /// query-string-encoded data, and only the logcustomerin opcode with a non-empty email and
        /// password is acted on. Returns true only when login succeeded and a redirect was issued.
        /// </summary>
        protected bool HandlePostback()
        {
            bool postbackDetected = false;

            if (RunTime)
            {
                try
                {
                    // Login via postback

                    string controlData = Page.Request.Form["JallavikCheckout_LoginBlock_Hidden_" + ClientID];

                    // The hidden field's name includes ClientID, so several checkout controls on
                    // one page each read only their own login form.
                    if (!string.IsNullOrEmpty(controlData))
                    {
                        NameValueCollection controlDataCol = new NameValueCollection();
                        // Decodes a value such as
                        // "__opcode=logcustomerin&param__email=...&param__code=..." into keys; the
                        // new collection created on the line above is replaced by this result.
                        controlDataCol = HttpUtility.ParseQueryString(controlData);

                        string eventArgOpcode = controlDataCol["__opcode"];

                        if (eventArgOpcode != null && 0 < eventArgOpcode.Length)
                        {
                            switch (eventArgOpcode.ToLowerInvariant())
                            {
                                case "logcustomerin":
                                    string eventArgEmail = controlDataCol["param__email"];
                                    string eventArgPassword = controlDataCol["param__code"];

                                    // Both credentials must be present and non-empty; otherwise
                                    // the request is treated as unhandled and the normal UI is
                                    // built.
                                    if (eventArgEmail != null && 0 < eventArgEmail.Length && eventArgPassword != null && 0 < eventArgPassword.Length)
                                    {
                                        // Passing true makes Login throw NotAuthenticatedException
                                        // on bad credentials, which is caught below so its message
                                        // can be shown.
                                        if (Login(eventArgEmail, eventArgPassword, true))
                                        {
                                            if (_enableWizard)
                                            {
                                                // After login the wizard moves to BillingInfo, the
                                                // first step for logged-in shoppers.
                                                CurrentPhase = ControlPhase.BillingInfo;
                                            }

                                            string _redirect = Page.Request.Url.ToString();
                                            // Redirecting with endResponse false avoids a
                                            // ThreadAbortException and lets the page lifecycle
                                            // finish; the redirect to the same URL gives a fresh
                                            // request carrying the new authentication cookie.
                                            Page.Response.Redirect(_redirect, false);
                                            postbackDetected = true;
                                        }
                                    }

                                    break;
                            }
                        }
                    }
                }
                catch (NotAuthenticatedException nax)
                {
                    // The failure message is kept in _authorizationErrorMessage, which
                    // CreateCommonXml emits so the login step can display it.
                    LogError(nax);
                    _authorizationErrorMessage = nax.Message;
                    postbackDetected = false;
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    postbackDetected = false;
                }
            }

            return postbackDetected;
        }

        /// <summary>
        /// Builds the XML document and renders it, recovering from expected failures by switching
        /// phase and trying again. The loop condition retry &amp;&amp; retryCount++ &lt; 3 allows
        /// at most four attempts: after failures the counter goes 0, 1, 2, then 3 &lt; 3 is false.
        /// </summary>
        protected void BuildCheckoutUI()
        {

            bool retry;
            int retryCount = 0;

            // A valid, allowed phase named on the query string is applied before anything else
            // reads CurrentPhase.
            SetPhaseFromQuerystring();

            // An error phase stored in Session from an earlier request, with no error message in
            // this request, is not shown again; the wizard restarts at the default phase instead.
            if (IsErrorState() && _errorMessage.Length == 0)
            {
                CurrentPhase = GetDefaultPhase();
            }

            do
            {
                retry = false;
                try
                {
                    PrepBuildUI();
                    CreateXmlManager();
                    PostBuildUI();
                    ProcessXml();
                }
                catch (NotAuthenticatedException)
                {
                    // Each mapped exception sets the phase that renders the matching page, and the
                    // retry runs the build again with that phase.
                    CurrentPhase = ControlPhase.Login;
                    retry = true;
                }
                catch (EmptyBasketException)
                {
                    CurrentPhase = ControlPhase.Error_EmptyBasket;
                    retry = true;
                }
                catch (IllegalPhaseException)
                {
                    // An illegal jump goes back to the last phase the shopper completed, as
                    // recorded in Session.
                    CurrentPhase = GetLastCompletedPhase();
                    retry = true;
                }
                catch (Jallavik.Cms.Commerce.Exceptions.Shipping.NoRatesAvailableException nrex)
                {
                    // Shipping-rate and address failures show the exception's own message even
                    // when ShowErrorDetails is false.
                    LogError(nrex, "Checkout.BuildCheckoutUI: CurrentPhase = " + CurrentPhase.ToString());
                    _errorMessage = nrex.Message;
                    CurrentPhase = ControlPhase.Error_UnhandledException;
                    retry = true;
                }
                catch (Jallavik.Cms.Commerce.Exceptions.Shipping.InvalidAddressException iex)
                {
                    LogError(iex, "Checkout.BuildCheckoutUI: CurrentPhase = " + CurrentPhase.ToString());
                    _errorMessage = iex.Message;
                    CurrentPhase = ControlPhase.Error_UnhandledException;
                    retry = true;
                }
                catch (Exception ex)
                {
                    LogError(ex, "Checkout.BuildCheckoutUI: CurrentPhase = " + CurrentPhase.ToString());
                    // All other failures show either the raw message or FriendlyErrorMessage,
                    // depending on ShowErrorDetails.
                    _errorMessage = ShowErrorDetails ? ex.Message : FriendlyErrorMessage;
                    CurrentPhase = ControlPhase.Error_UnhandledException;
                    retry = true;
                }

            } while (retry && retryCount++ < 3);

        }

        /// <summary>
        /// Pre-build checks: guards the render method, moves to the empty-basket page when nothing
        /// is in the cart, restarts after a completed order, and validates phase access and
        /// inventory. IllegalPhaseException thrown from here is handled in BuildCheckoutUI.
        /// </summary>
        protected void PrepBuildUI()
        {
            // Only XSLT output is built by this control.
            if (OutputMethod.Ekml == _outputMethod)
            {
                throw new Exception("EkML support has not been implemented!");
            }

            // Error and Complete phases are rendered without a basket; every other phase needs at
            // least one item.
            if (this.CurrentPhase != ControlPhase.Error_EmptyBasket && this.CurrentPhase != ControlPhase.Error_UnhandledException && this.CurrentPhase != ControlPhase.Complete)
            {
                if (_basket == null || _basket.Id <= 0 || _basket.Items == null || _basket.Items.Count == 0)
                {
                    CurrentPhase = ControlPhase.Error_EmptyBasket;
                }
            }

            // For OrderComplete only
            if (ControlPhase.Complete == CurrentPhase
                && _basket != null && _basket.Id > 0 && _basket.Items != null && _basket.Items.Count > 0)
            {
                // Reaching Complete with a non-empty basket means the shopper started a new cart
                // after ordering, so the wizard restarts at Login.
                Reset();
            }

            ValidatePhaseAllowed();
            // The result is not used here; ValidateCart's effects are the cart validation message
            // and a possible move from SubmitOrder to ShippingMethodSelect.
            ValidateCart();
        }

        /// <summary>
        /// Either a stored error message or one of the two error phases counts as an error state.
        /// </summary>
        protected bool IsErrorState()
        {
            return (0 < _errorMessage.Length || ControlPhase.Error_EmptyBasket == CurrentPhase || ControlPhase.Error_UnhandledException == CurrentPhase);
        }

        /// <summary>
        /// Throws only for shoppers who are neither logged in nor guests, are not in an error
        /// state, and are on a phase IsPhaseAllowed rejects; logged-in shoppers are never rejected
        /// here.
        /// </summary>
        protected void ValidatePhaseAllowed()
        {
            if (_enableWizard == true && IsErrorState() == false && IsLoggedIn() == false && IsPhaseAllowed(CurrentPhase) == false)
            {
                throw new IllegalPhaseException("IllegalPhaseException in Checkout Control");
            }
        }

        /// <summary>
        /// Logged-in shoppers may go up to GetMaxJumpToPhase, plus EditAddress from anywhere; for
        /// example, a customer with a billing address but no shipping address has a maximum of
        /// ShippingInfo (3), so ReviewOrder (5) is refused. Others may go up to the last completed
        /// phase.
        /// </summary>
        protected bool IsPhaseAllowed(ControlPhase phase)
        {
            bool isAllowed = true;

            if (IsErrorState() == false && ValidatePhase == true)
            {
                // Compares raw enum values, which is why the order of the ControlPhase members
                // matters.
                int rawPhase = (int)phase;
                int rawLast = (int)GetLastCompletedPhase();

                if (IsLoggedIn())
                {
                    isAllowed = (rawPhase <= (int)GetMaxJumpToPhase() || phase == ControlPhase.EditAddress);
                }
                else {
                    // A last-completed value of Login (0) is raised to 1, so an anonymous shopper
                    // can always reach BillingInfoEntry; BillingInfo (2) stays refused until a
                    // later phase is recorded.
                    if (rawLast == 0) rawLast = 1;
                    isAllowed = rawPhase <= rawLast;
                }
            }

            return isAllowed;
        }

        /// <summary>
        /// The farthest phase a shopper may jump to: for logged-in shoppers it depends on which
        /// default addresses exist, for others it is the last completed phase (at least
        /// BillingInfoEntry).
        /// </summary>
        protected ControlPhase GetMaxJumpToPhase()
        {
            if (IsLoggedIn() == true)
            {
                // With no billing address yet the shopper must fill in billing first; a missing
                // customer record is treated the same way.
                if (_customerData == null || 0 == _customerData.BillingAddressId)
                {
                    return ControlPhase.BillingInfo;
                }
                else if (0 == _customerData.ShippingAddressId)
                {
                    return ControlPhase.ShippingInfo;
                }
                else
                {
                    // With both addresses present everything up to SubmitOrder is reachable.
                    return ControlPhase.SubmitOrder;
                }
            }
            else
            {
                // Same rule as IsPhaseAllowed for anonymous shoppers: 0 becomes 1, the first entry
                // page.
                int last = (int)GetLastCompletedPhase();
                if (last == 0)
                {
                    last = 1; //1st page
                }
                return (ControlPhase)last;
            }
        }

        /// <summary>
        /// Returns Login when Session has no entry or at design time; the value is written by
        /// SetLastCompletedPhase, which runs after a successful billing save and in Reset.
        /// </summary>
        protected ControlPhase GetLastCompletedPhase()
        {
            object objLastCompletedPage = null;
            ControlPhase returnPhase = GetDefaultPhase();
            if (RunTime)
            {
                objLastCompletedPage = System.Web.HttpContext.Current.Session[_CACHE__LAST_COMPLETED_WIZARD_PAGE];
                if (objLastCompletedPage != null)
                {
                    returnPhase = (ControlPhase)objLastCompletedPage;
                }
            }
            return returnPhase;
        }

        /// <summary>
        /// Stores the phase the shopper has finished, which limits how far an anonymous shopper may
        /// jump.
        /// </summary>
        protected void SetLastCompletedPhase(ControlPhase phase)
        {
            if (RunTime)
            {
                System.Web.HttpContext.Current.Session[_CACHE__LAST_COMPLETED_WIZARD_PAGE] = phase;
            }
        }

        /// <summary>
        /// Has no body; BuildCheckoutUI calls it between CreateXmlManager and ProcessXml.
        /// </summary>
        protected void PostBuildUI()
        {
        }

        ///<summary>
        ///CreateXml 
        ///</summary>
		override protected void CreateXml()
		{
            // The base class calls this to produce its XML; basket and customer are reloaded first
            // because CreateXmlManager reads them, and failures are only logged so the base build
            // continues.
            try
            {
                bool oldDirty = XmlIsDirty;      //Find out whether this is the Load-time call
                RecoverUserInfo();
                CreateXmlManager();
                // Restores the dirty flag it read before, so this call leaves the base class's
                // XML-dirty state as it found it.
                XmlIsDirty = oldDirty; //Preserve state

            }
            catch (Exception ex)
            {
                LogError(ex);                
            }
        }

        /// <summary>
        /// Assembles the &lt;root&gt; document for the current phase: common data and server
        /// variables always, then (outside error states) each phase fragment, which returns an
        /// empty string unless its phase matches or the wizard is off. The PayPal and
        /// order-complete builders take the mode by reference and can change the phase mid-build.
        /// </summary>
        protected void CreateXmlManager()
        {
            // modeSaved keeps the original name so the <dataMode> element written by
            // CreateCommonXml can be found and rewritten later.
            string modeFirst = CurrentPhase.ToString();
            string modeSaved = modeFirst;

            // Error and completion pages are rendered without a basket; any other phase with an
            // empty basket switches to Error_EmptyBasket before the XML is written.
            if (modeFirst == ControlPhase.Error_EmptyBasket.ToString() || modeFirst == ControlPhase.Error_UnhandledException.ToString() || modeFirst == ControlPhase.Complete.ToString())
            {
                //No basket!
            }
            else if (_basket == null || _basket.Id <= 0 || _basket.Items == null || _basket.Items.Count == 0)
            {
                CurrentPhase = ControlPhase.Error_EmptyBasket;
                modeSaved = modeFirst = CurrentPhase.ToString();
            }

            // When the XML is not dirty the existing document is kept and no builder runs.
            if (true == XmlIsDirty)
            {
                StringBuilder sb = new StringBuilder();
                
                sb.Append("<root>");
                sb.Append(CreateCommonXml(modeFirst));
                sb.Append(CreateServerVariablesXml());

                // In an error state only the common data and server variables are emitted, so no
                // phase builder touches missing basket or customer data.
                if (false == IsErrorState())
                {
                    // Runs before the phase fragments so a PayPal return can place the order or
                    // move Login to BillingInfoEntry before the fragment choice is made.
                    sb.Append(CreateXmlForPayPal(ref modeFirst));
                    // Rewrites the already emitted mode; for example, a completed PayPal pay-now
                    // turns <dataMode>SubmitOrder</dataMode> into <dataMode>Complete</dataMode>,
                    // and the later builders receive "Complete".
                    if (modeFirst != modeSaved)
                        sb.Replace(
                            "<dataMode>" + modeSaved + "</dataMode>",
                            "<dataMode>" + modeFirst + "</dataMode>"
                        );
                    // User info comes first among the phase fragments because it creates an empty
                    // CustomerData when none is loaded, which the billing, shipping and edit
                    // builders then dereference.
                    sb.Append(CreateXmlForUserInfo(modeFirst));
                    sb.Append(CreateXmlForBillingInfo(modeFirst));
                    sb.Append(CreateXmlForShippingInfo(modeFirst));
                    sb.Append(CreateXmlForShippingMethod(modeFirst));
                    sb.Append(CreateXmlForEditAddress(modeFirst));
                    sb.Append(CreateXmlForReviewOrder(modeFirst));
                    sb.Append(CreateXmlForSubmitOrder(modeFirst));
                    sb.Append(CreateXmlForOrderComplete(ref modeFirst));
                    if (modeFirst != modeSaved)
                        sb.Replace(
                            "<dataMode>" + modeSaved + "</dataMode>",
                            "<dataMode>" + modeFirst + "</dataMode>"
                        );
                    // Custom XML is appended last, inside <root>, after all built-in fragments.
                    sb.Append(LoadCustomXml());
                }

                sb.Append("</root>");                
                // The assembled string becomes the document that ProcessXml renders through the
                // XSLT.
                LoadXmlDoc(sb.ToString());

                sb = null;
            }
		}

        /// <summary>
        /// Acts only when Session holds both a PayPal payer id and token. With the paypalpaynow
        /// query flag on SubmitOrder it places the order; otherwise it fetches the express checkout
        /// details and may build a customer from them. Always returns a &lt;paypalInfo&gt; element,
        /// empty when there is nothing to report.
        /// </summary>
        protected string CreateXmlForPayPal(ref string mode)
        {
            StringBuilder sbPayPal = new StringBuilder();

            sbPayPal.Append("<paypalInfo>");
            if (!string.IsNullOrEmpty(PayPalPayerId()) && !string.IsNullOrEmpty(PayPalPayerToken()))
            {
                // The pay-now return completes the order in this request; the mode is refreshed so
                // a successful PlaceOrder (phase Complete) renders the completion page.
                if (Page.Request.QueryString["paypalpaynow"] != null && ControlPhase.SubmitOrder.ToString() == mode)
                {
                    ProcessOrder(true);
                    mode = CurrentPhase.ToString();
                }
                else
                {

                    // Kept in the paypalResponse field so the billing and shipping builders can
                    // reuse it in the same build without another gateway call.
                    paypalResponse = paypalManager.GetExpressCheckoutDetails(PayPalPayerToken(), PayPalPayerId());

                    if (this.PayPalResponseEvent != null)
                    {
                        PayPalResponseEventArgs e = new PayPalResponseEventArgs(this.paypalResponse);
                        this.PayPalResponseEvent(this, e);
                    }

                    // Only an acknowledged response produces an address; other acknowledgement
                    // values leave customer and address untouched.
                    if (AcknowledgementStatus.Success == paypalResponse.Ack)
                    {
                        paypalAddress = paypalManager.GetAddressFromResponse(_shopperId, paypalResponse);
                        // A customer record is built from PayPal data only when none is loaded,
                        // that is, for a shopper who has not logged in.
                        if (_customerData == null)
                        {
                            _customerData = new CustomerData();
                            _customerData.EmailAddress = paypalManager.GetEmailFromResponse(paypalResponse);
                            // When the shipping name differs from the composed first and last
                            // name, the name is split: "Ana Maria Lopez" gives first "Ana" and
                            // last "Maria Lopez".
                            if (paypalAddress != null && (paypalAddress.Name != (_customerData.FirstName + " " + _customerData.LastName)))
                            {
                                _customerData.FirstName = GetEstimatedFirstName(paypalAddress.Name);
                                _customerData.LastName = GetEstimatedLastName(paypalAddress.Name);
                            }
                            else
                            {
                                _customerData.FirstName = paypalManager.GetFirstNameFromResponse(paypalResponse);
                                _customerData.LastName = paypalManager.GetLastNameFromResponse(paypalResponse);
                            }
                            // A new anonymous shopper on the login step whose PayPal email is not
                            // yet a user name skips login and goes to account creation.
                            if ((ControlPhase.Login.ToString() == mode) && !Page.IsCallback && (!_userApi.IsLoggedIn) && _userApi.IsUserNameAvailable(_customerData.EmailAddress))
                            {
                                //Must make sure that email is available. However, email is case-insensitive!
                                CurrentPhase = ControlPhase.BillingInfoEntry;
                                mode = CurrentPhase.ToString();
                            }
                            // showMessage is emitted only when a customer was built from the
                            // PayPal response, so the XSLT can show the returning-from-PayPal
                            // text.
                            sbPayPal.Append("<showMessage>" + GetBoolString(true) + "</showMessage>");
                        }
                    }
                }
            }
            sbPayPal.Append("</paypalInfo>");
            
            return sbPayPal.ToString();
        }

        /// <summary>
        /// Builds the general settings, flags and messages that every phase, including error pages,
        /// needs; the &lt;dataMode&gt; element written here is the one CreateXmlManager later
        /// rewrites.
        /// </summary>
        protected string CreateCommonXml(string mode)
        {
            //
            //General Info
            //
            StringBuilder sbCommon = new StringBuilder();
            
            // Boolean values go through GetBoolString so the XSLT receives one consistent boolean
            // format.
            sbCommon.Append("<enableWizardMode>" + GetBoolString(_enableWizard) + "</enableWizardMode>");
            sbCommon.Append("<dataMode>" + mode + "</dataMode>");
            sbCommon.Append("<controlId>" + ClientID + "</controlId>");
            sbCommon.Append("<sitePath>" + SitePath() + "</sitePath>");
            sbCommon.Append("<appPath>" + AppPath() + "</appPath>");
            sbCommon.Append("<appImagePath>" + AppImgPath() + "</appImagePath>");
            sbCommon.Append("<loadingImage>" + LoadingImage + "</loadingImage>");
            sbCommon.Append("<isLoggedIn>" + GetBoolString(IsLoggedIn()) + "</isLoggedIn>");
            sbCommon.Append("<isCallback>" + GetBoolString(this.Page.IsCallback) + "</isCallback>");
            sbCommon.Append("<shippingIsBillingAddress>" + GetBoolString(_shippingIsBillingAddress) + "</shippingIsBillingAddress>");
            sbCommon.Append("<orderComplete>" + GetBoolString(_orderComplete) + "</orderComplete>");
            sbCommon.Append("<supressFragmentContainer>" + GetBoolString(_supressFragmentContainer) + "</supressFragmentContainer>");

            // CurrencyCulture is emitted as the currency value used by the XSLT.
            sbCommon.Append("<currencyCharacter>" + CurrencyCulture + "</currencyCharacter>");
            sbCommon.Append("<urlBasket>" + TemplateCart + "</urlBasket>");
            sbCommon.Append("<urlHistory>" + TemplateOrderHistory + "</urlHistory>");
            sbCommon.Append("<urlShopping>" + TemplateShopping + "</urlShopping>");
            sbCommon.Append("<urlRecoverPassword>" + TemplateRecoverPassword + "</urlRecoverPassword>");

            sbCommon.Append("<currencyCharacter>" + CurrencyCulture + "</currencyCharacter>");

            // Error managers
            sbCommon.Append("<error>" + GetBoolString(IsErrorState()) + "</error>");
            // The four message elements come from fields set by earlier steps of the same request:
            // build errors, UpdateUser alerts, login failures and cart inventory validation.
            sbCommon.Append("<errorMessage>" + _errorMessage + "</errorMessage>");
            sbCommon.Append("<alertMessage>" + _alertMessage + "</alertMessage>");
            sbCommon.Append("<authorizationErrorMessage>" + _authorizationErrorMessage + "</authorizationErrorMessage>");
            sbCommon.Append("<cartValidationErrorMessage>" + _cartValidationErrorMessage + "</cartValidationErrorMessage>");

            // Misc
            sbCommon.Append("<basketHasTangibleItems>" + GetBoolString((_basket == null) ? false : _basket.HasTangibleItems) + "</basketHasTangibleItems>");
            // IsZeroCost reads the calculator total; a failure there yields false rather than
            // stopping the build.
            sbCommon.Append("<isZeroCost>" + GetBoolString(IsZeroCost()) + "</isZeroCost>");
            sbCommon.Append("<allowGuestCheckout>" + GetBoolString(_allowGuestCheckout) + "</allowGuestCheckout>");
            sbCommon.Append("<usingGuestCheckout>" + GetBoolString(UsingGuestCheckout()) + "</usingGuestCheckout>");

            // Password rules default to empty strings when site settings are unavailable, so the
            // XSLT still receives both elements.
            string passwordRegex = string.Empty;
            string passwordRegexErrMsg = string.Empty;
            if (SettingsData != null)
            {
                passwordRegex = SettingsData.PasswordRegexSettings.PasswordRegex;
                passwordRegexErrMsg = SettingsData.PasswordRegexSettings.PasswordRegexErrorMsg;
            }
            sbCommon.Append("<passworderrorregex>" + passwordRegex + "</passworderrorregex>");
            sbCommon.Append("<passwordregexerrorMessage>" + passwordRegexErrMsg + "</passwordregexerrorMessage>");
            //
            //Resource strings
            //
            sbCommon.Append(CreateXmlForResourceStrings());
            
            return sbCommon.ToString();
        }

		/// <summary>
		/// Writes the localized labels through XmlTextWriter, so the message text is escaped by the
		/// writer rather than concatenated. The JavaScript validation messages go into a nested
		/// element inside resourceStrings.
		/// </summary>
		protected string CreateXmlForResourceStrings()
		{
			string xml = string.Empty;
            StringWriter wt = new StringWriter();
            // The writer targets an in-memory StringWriter whose text becomes the fragment.
            XmlTextWriter xmlWt = new XmlTextWriter(wt);
			
			try
			{
                // Element names are what the XSLT looks up; the argument to GetMessage is the
                // resource key for the text.
                xmlWt.WriteStartElement("resourceStrings");
                xmlWt.WriteElementString("returningCustomer", GetMessage("alt returning customer"));
                xmlWt.WriteElementString("enterEmailAndPassword", GetMessage("lbl enter email and password"));
                xmlWt.WriteElementString("emailAddress", GetMessage("lbl email address"));
                xmlWt.WriteElementString("password", GetMessage("lbl password"));
                xmlWt.WriteElementString("confirmPassword", GetMessage("lbl confirm password"));
                xmlWt.WriteElementString("recoverPassword", GetMessage("lbl recover password"));
                xmlWt.WriteElementString("newCustomer", GetMessage("alt new customer"));
                xmlWt.WriteElementString("guestCustomer", GetMessage("alt guest customer"));
                xmlWt.WriteElementString("login", GetMessage("generic login msg"));
                xmlWt.WriteElementString("enterFollowingInformation", GetMessage("lbl enter following information"));
                xmlWt.WriteElementString("alwaysCreateProfileLater", GetMessage("lbl always create profile later"));
                xmlWt.WriteElementString("checkoutWithoutProfile", GetMessage("lbl checkout without profile"));
                xmlWt.WriteElementString("createProfileAndCheckout", GetMessage("lbl create profile and checkout"));
                xmlWt.WriteElementString("enterInformationOnFollowingPages", GetMessage("lbl enter information on the following pages"));
                xmlWt.WriteElementString("cartIsEmpty", GetMessage("lbl your cart is empty"));
                xmlWt.WriteElementString("shopForItems", GetMessage("lbl please shop for items to purchase"));
                xmlWt.WriteElementString("continueShopping", GetMessage("lbl continue shopping"));
                xmlWt.WriteElementString("orderHistory", GetMessage("lbl order history"));
                xmlWt.WriteElementString("billing", GetMessage("lbl billing"));
                xmlWt.WriteElementString("shipping", GetMessage("lbl shipping"));
                xmlWt.WriteElementString("method", GetMessage("lbl method"));
                xmlWt.WriteElementString("review", GetMessage("lbl review"));
                xmlWt.WriteElementString("payment", GetMessage("lbl payment"));
                xmlWt.WriteElementString("waitWhileAccountCreated", GetMessage("lbl wait while account created"));
                xmlWt.WriteElementString("enterBllingInformation", GetMessage("lbl please enter your billing information"));
                xmlWt.WriteElementString("phone", GetMessage("lbl phone"));
                xmlWt.WriteElementString("enterAddress", GetMessage("lbl please enter the address where your package will be shipped"));
                xmlWt.WriteElementString("usingBillingAddress", GetMessage("lbl using billing address"));
                xmlWt.WriteElementString("separateShipToAddress", GetMessage("lbl use separate ship-to address"));
                xmlWt.WriteElementString("shipToThisAddress", GetMessage("lbl ship to this address"));
                xmlWt.WriteElementString("saveAndShipToThisAddress", GetMessage("lbl save and ship to this address"));
                xmlWt.WriteElementString("deleteThisAddress", GetMessage("btn delete"));
                xmlWt.WriteElementString("currentAddress", GetMessage("lbl ship to current address"));
                xmlWt.WriteElementString("currentBillToAddress", GetMessage("lbl bill to current address"));
                xmlWt.WriteElementString("returnToAddressBook", GetMessage("lbl return to address book"));
                xmlWt.WriteElementString("editInfo", GetMessage("lbl edit info"));
                xmlWt.WriteElementString("edit", GetMessage("generic edit title"));
                xmlWt.WriteElementString("addNewAddress", GetMessage("lbl add new address"));
                xmlWt.WriteElementString("previousPage", GetMessage("lbl previous page"));
                xmlWt.WriteElementString("nextPage", GetMessage("lbl next page"));
                xmlWt.WriteElementString("saveChanges", GetMessage("alt save changes"));
                xmlWt.WriteElementString("cancel", GetMessage("btn cancel"));
                xmlWt.WriteElementString("name", GetMessage("lbl name"));
                xmlWt.WriteElementString("firstName", GetMessage("lbl first name"));
                xmlWt.WriteElementString("lastName", GetMessage("lbl last name"));
                xmlWt.WriteElementString("company", GetMessage("lbl address company"));
                xmlWt.WriteElementString("address", GetMessage("lbl address"));
                xmlWt.WriteElementString("city", GetMessage("lbl address city"));
                xmlWt.WriteElementString("stateProvince", GetMessage("lbl address state province"));
                xmlWt.WriteElementString("postalCode", GetMessage("lbl address postal"));
                xmlWt.WriteElementString("country", GetMessage("lbl address country"));
                xmlWt.WriteElementString("phone", GetMessage("lbl address phone"));
                xmlWt.WriteElementString("editBillingInfo", GetMessage("lbl edit billing info"));
                xmlWt.WriteElementString("indicateRequiredFields", GetMessage("lbl astrisk indicate required fields"));
                xmlWt.WriteElementString("editShippingInformation", GetMessage("lbl edit shipping information"));
                xmlWt.WriteElementString("sameAsBilling", GetMessage("lbl same as billing"));
                xmlWt.WriteElementString("addShippingInformation", GetMessage("lbl add shipping information"));
                xmlWt.WriteElementString("saveAddress", GetMessage("lbl save address"));
                xmlWt.WriteElementString("productDescription", GetMessage("lbl product description"));
                xmlWt.WriteElementString("editYourCart", GetMessage("lbl edit your cart"));
                xmlWt.WriteElementString("quantity", GetMessage("lbl quantity"));
                xmlWt.WriteElementString("subTotal", GetMessage("lbl subtotal"));
                xmlWt.WriteElementString("tax", GetMessage("lbl wa tax"));
                xmlWt.WriteElementString("total", GetMessage("lbl total"));
                xmlWt.WriteElementString("creditCardType", GetMessage("lbl cc type"));
                xmlWt.WriteElementString("creditCardNumber", GetMessage("lbl credit card number"));
                xmlWt.WriteElementString("ccid", GetMessage("lbl credit card ccid"));
                xmlWt.WriteElementString("expirationDate", GetMessage("lbl expiration date"));
                xmlWt.WriteElementString("month", GetMessage("month"));
                xmlWt.WriteElementString("year", GetMessage("year"));
                xmlWt.WriteElementString("selectHyphen", GetMessage("lbl select hyphen"));
                xmlWt.WriteElementString("submitOrder", GetMessage("lbl submit order"));
                xmlWt.WriteElementString("emailIsSecureExplanation", GetMessage("lbl email is secure explanation"));
                xmlWt.WriteElementString("enterBillingInformationPreventDelays", GetMessage("lbl enter your billing information to prevent delays"));
                xmlWt.WriteElementString("discount", GetMessage("lbl coupon discount"));
                xmlWt.WriteElementString("orderComplete", GetMessage("lbl order complete"));
                xmlWt.WriteElementString("thankYou", GetMessage("lbl thank you"));
                xmlWt.WriteElementString("orderApproved", GetMessage("lbl order approved"));
                xmlWt.WriteElementString("orderId", GetMessage("lbl order id"));
                xmlWt.WriteElementString("startDate", GetMessage("lbl start date"));
                xmlWt.WriteElementString("issueNumber", GetMessage("lbl issue number"));
                xmlWt.WriteElementString("cardBankName", GetMessage("lbl card bank name"));
                xmlWt.WriteElementString("cardHolderName", GetMessage("lbl card holder name"));
                xmlWt.WriteElementString("shippingtax", GetMessage("lbl ship tax"));
                xmlWt.WriteElementString("bankName", GetMessage("lbl bank name"));
                xmlWt.WriteElementString("bankaccountNumber", GetMessage("lbl bank account number"));
                xmlWt.WriteElementString("bankABARouting", GetMessage("lbl bank aba routing"));
                xmlWt.WriteElementString("bankABARouting", GetMessage("lbl bank aba routing"));
                xmlWt.WriteElementString("paymentMethod", GetMessage("lbl payment method checkout control"));
                xmlWt.WriteElementString("paymentMethodCreditCard", GetMessage("lbl payment method checkout control cc"));
                xmlWt.WriteElementString("paymentMethodCheck", GetMessage("lbl payment method checkout control check"));
                xmlWt.WriteElementString("paymentMethodPayPal", GetMessage("lbl payment method checkout control paypal"));
                xmlWt.WriteElementString("paymentMethodGoogle", GetMessage("lbl payment method checkout control google"));
                xmlWt.WriteElementString("paypalUserMessage", GetMessage("lbl coming from paypal message"));

                // Opened inside resourceStrings; the two WriteEndElement calls below close this
                // element first and then resourceStrings.
                xmlWt.WriteStartElement("javascriptResourceStrings");

                xmlWt.WriteElementString("jsEnterValueForRequiredField", GetMessage("js: enter a value for the required field"));
                xmlWt.WriteElementString("jsEnterNumericValueForRequiredField", GetMessage("js: enter a numeric value for the required field"));
                xmlWt.WriteElementString("jsEnterValidTelephoneNumberForRequiredField", GetMessage("js: enter a valid telephone number for the required field"));
                xmlWt.WriteElementString("jsEnterValidValueForRequiredField", GetMessage("js: enter a valid value for the required field"));
                xmlWt.WriteElementString("jsEnterValidEmailAddressForRequiredField", GetMessage("js: enter a valid email address for the required field"));
                xmlWt.WriteElementString("jsInsufficientCharactersForRequiredField", GetMessage("js: insufficient characters for the required field"));
                xmlWt.WriteElementString("jsTooManyCharactersForRequiredField", GetMessage("js: too many characters for the required field"));
                xmlWt.WriteElementString("jsPasswordsDontMatch", GetMessage("js: passwords do not match"));

                xmlWt.WriteEndElement();
                xmlWt.WriteEndElement();
                // Read only after both end elements are written; if any GetMessage call throws,
                // this line is skipped and the method returns an empty string.
                xml = wt.ToString();
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
            finally
            {
                // Both writers are closed in finally, on success and failure alike.
                xmlWt.Close();
                wt.Close();

                xmlWt = null;
                wt = null;
            }
            return xml;
		}

        /// <summary>
        /// Emitted in every non-error build regardless of mode, so the XSLT always has the
        /// customer's identity, default address ids and order totals.
        /// </summary>
        protected string CreateXmlForUserInfo(string mode)
        {
            //
            //User Info
            //
            StringBuilder sb = null;

            // The blank record created here stays in the field, which is what keeps later builders
            // from hitting a null customer.
            if (_customerData == null)
            {
                _customerData = new CustomerData();
            }

            sb = new StringBuilder();

            sb.Append("<userInfo>");
            sb.Append("<id>" + _customerData.Id + "</id>");
            sb.Append("<userId>" + _customerData.UserId + "</userId>");
            sb.Append("<userName>" + _customerData.UserName + "</userName>");
            sb.Append("<password>" + _customerData.Password + "</password>");
            sb.Append("<firstName>" + _customerData.FirstName + "</firstName>");
            sb.Append("<lastName>" + _customerData.LastName + "</lastName>");
            sb.Append("<displayName>" + _customerData.DisplayName + "</displayName>");
            sb.Append("<emailAddress>" + _customerData.EmailAddress + "</emailAddress>");
            sb.Append("<isMembershipUser>" + GetBoolString(_customerData.IsMembershipUser) + "</isMembershipUser>");
            sb.Append("<billingAddressId>" + _customerData.BillingAddressId + "</billingAddressId>");
            // Name elements appear only for addresses RecoverUserInfo actually loaded.
            if (_addressData_billing != null)
            {
                sb.Append("<billingName>" + _addressData_billing.Name + "</billingName>");
            }
            if (_addressData_shipping != null)
            {
                sb.Append("<shippingName>" + _addressData_shipping.Name + "</shippingName>");
            }
            sb.Append("<shippingAddressId>" + _customerData.ShippingAddressId + "</shippingAddressId>");
            sb.Append("<orderValue>" + _customerData.TotalOrderValue + "</orderValue>");
            sb.Append("<totalOrders>" + _customerData.TotalOrders + "</totalOrders>");

            sb.Append("</userInfo>");

            string returnStr = sb.ToString();
            sb = null;
            return returnStr;
        }

        /// <summary>
        /// Produces the billing form data for BillingInfoEntry and BillingInfo (or always with the
        /// wizard off), reconciling a PayPal address with the stored billing address when a PayPal
        /// session is active.
        /// </summary>
        protected string CreateXmlForBillingInfo(string mode)
        {
            //
            //Billing Info
            //
            string xml = string.Empty;

            if (!_enableWizard || (ControlPhase.BillingInfoEntry.ToString() == mode) || (ControlPhase.BillingInfo.ToString() == mode))
            {
				StringBuilder sb = new StringBuilder();

				// The address is reloaded by id here, replacing whatever RecoverUserInfo loaded.
				if (_customerData.BillingAddressId > 0)
				{
					_addressData_billing = _address.GetItem(_customerData.BillingAddressId);
				}
            

				// PayPal reconciliation requires both session values and a response already
				// fetched in this build by CreateXmlForPayPal.
				if (PayPalPayerId() != "" && PayPalPayerToken() != "" && paypalResponse != null)
				{
					if (paypalAddress == null)
					{
						paypalAddress = paypalManager.GetAddressFromResponse(_shopperId, paypalResponse);
					}

					// A billing address matching PayPal's city, region code, postal code and
					// country code is kept as it is.
					if (_addressData_billing != null && _addressData_billing.City == paypalAddress.City && _addressData_billing.Region.Code == paypalAddress.Region.Code && _addressData_billing.PostalCode == paypalAddress.PostalCode && _addressData_billing.Country.ShortIsoCode == paypalAddress.Country.ShortIsoCode)
					{
					}
					else if (_customerData.Id > 0 && _customerData.BillingAddressId == 0 && _customerData.ShippingAddressId == 0)
					{
						// A saved customer with no addresses at all gets the PayPal address stored
						// and made both the default billing and shipping address; the cached
						// address list is loaded first so it can include the new entry.
						if (adl == null)
						{
						adl = _address.GetList(_customerData.Id);
						}

						// Add returns the new address id, which the customer's default address
						// updates below need.
						paypalAddress.Id = _address.Add(paypalAddress, _customerData.Id);
						_customer.ChangeBillingAddress(_customerData.Id, paypalAddress.Id);
						_customer.ChangeShippingAddress(_customerData.Id, paypalAddress.Id);

						adl.Add(paypalAddress);
						_addressData_billing = paypalAddress;
					}
					else if (_customerData.Id == 0 && _customerData.BillingAddressId == 0 && _customerData.ShippingAddressId == 0)
					{
						// A shopper with no customer record yet is shown the PayPal address
						// without saving it; a customer who already has addresses keeps the stored
						// billing address.
						_addressData_billing = paypalAddress;
					}
					
					
				}

				// A blank address keeps the fragment well formed when nothing is stored yet.
				if (_addressData_billing == null)
				{
					_addressData_billing = new AddressData();
				}
				sb.Append("<billingInfo>");
				sb.Append("<customerId>" + _customerData.Id + "</customerId>");				
				sb.Append(CreateXmlForAddress(_addressData_billing));
				// The default flags compare ids; for example, with BillingAddressId 12 and this
				// address's id 12, isDefaultBilling is true.
				sb.Append("<isDefaultBilling>" + GetBoolString(_addressData_billing.Id == _customerData.BillingAddressId) + "</isDefaultBilling>");
				sb.Append("<isDefaultShipping>" + GetBoolString(_addressData_billing.Id == _customerData.ShippingAddressId) + "</isDefaultShipping>");
				// Only logged-in shoppers get a validation failure flag; new shoppers see an
				// unflagged form.
				sb.Append("<validationFailure>" + GetBoolString(IsLoggedIn() ? !ValidateBillingInfo() : false) + "</validationFailure>");
				// Region and country lists are built with this address's current selections
				// preselected.
				sb.Append(_locationXml.CreateXmlForRegions(_addressData_billing));
				sb.Append(_locationXml.CreateXmlForCountries(_addressData_billing));
				sb.Append("</billingInfo>");
				xml = sb.ToString();
            }

            return xml;
        }

        /// <summary>
        /// Produces the edit form for one address chosen by _editAddressIndex, a 1-based position
        /// in the customer's address list that is converted to 0-based here; "editaddress3" in
        /// RaiseCallbackEvent edits the third address.
        /// </summary>
        protected string CreateXmlForEditAddress(string mode)
        {
            //
            //Editing
            //
            string xml = string.Empty;
            // Used as is when the index is beyond the end of the list, giving an empty form.
            AddressData adt = new AddressData();

            if (!_enableWizard || (ControlPhase.EditAddress.ToString() == mode))
            {
                StringBuilder sb = new StringBuilder();

                sb.Append("<editAddress>");
                // Address API and list are created on demand because this phase can be reached by
                // callback before any shipping build loaded them.
                if (_address == null) _address = new AddressApi();
                if (adl == null) adl = _address.GetList(_customerData.Id);

                // The field is decremented in place, so each call shifts it by one more position.
                _editAddressIndex -= 1;

                if (adl.Count > _editAddressIndex) adt = adl[_editAddressIndex];

                sb.Append("<customerId>" + _customerData.Id + "</customerId>");                
                sb.Append(CreateXmlForAddress(adt));
                sb.Append("<isDefaultBilling>" + GetBoolString(adt.Id == _customerData.BillingAddressId) + "</isDefaultBilling>");
                sb.Append("<isDefaultShipping>" + GetBoolString(adt.Id == _customerData.ShippingAddressId) + "</isDefaultShipping>");
                sb.Append("<validationFailure>" + GetBoolString(IsLoggedIn() ? !ValidateShippingInfo() : false) + "</validationFailure>");
                // Lets the XSLT offer a way back to the address list only when there is more than
                // one address.
                sb.Append("<hasMultipleAddresses>" + GetBoolString(adl != null && adl.Count > 1) + "</hasMultipleAddresses>");
                sb.Append(_locationXml.CreateXmlForRegions(_addressData_shipping));
                sb.Append(_locationXml.CreateXmlForCountries(_addressData_shipping));
                sb.Append("</editAddress>");
                xml = sb.ToString();
            }

            return xml;
        }

        /// <summary>
        /// Produces the shipping form and address book for ShippingInfo (or always with the wizard
        /// off). With a PayPal session it matches the PayPal address against the current and saved
        /// addresses, saving it as a new address when nothing matches.
        /// </summary>
        protected string CreateXmlForShippingInfo(string mode)
        {
            //
            //ShippingInfo
            //
            string xml = string.Empty;
            StringBuilder sb = null;

            if (!_enableWizard || (ControlPhase.ShippingInfo.ToString() == mode))
            {
                sb = new StringBuilder();

                // Reloads the default shipping address by id, replacing what RecoverUserInfo
                // loaded.
                if (_customerData.ShippingAddressId > 0)
                {
                    _addressData_shipping = _address.GetItem(_customerData.ShippingAddressId);
                }

                if (PayPalPayerId() != "" && PayPalPayerToken() != "" && paypalResponse != null)
                {
                    if (paypalAddress == null)
                    {
                        paypalAddress = paypalManager.GetAddressFromResponse(_shopperId, paypalResponse);
                    }
                    bool IsMatch = false;
                    long matchedAddressId = 0;

                    if (_addressData_shipping != null 
                        && _addressData_shipping.AddressLine1.ToLower() == paypalAddress.AddressLine1.ToLower()
                        && _addressData_shipping.City == paypalAddress.City 
                        && _addressData_shipping.Region.Code == paypalAddress.Region.Code 
                        && _addressData_shipping.PostalCode == paypalAddress.PostalCode 
                        && _addressData_shipping.Country.ShortIsoCode == paypalAddress.Country.ShortIsoCode)
                    {
                        IsMatch = true;
                        matchedAddressId = _addressData_shipping.Id;
                    }
                    else
                    {
                        if (adl == null)
                            adl = _address.GetList(_customerData.Id);

                        foreach (AddressData adt in adl)
                        {
                            if (adt.City == paypalAddress.City && adt.Region.Code == paypalAddress.Region.Code && adt.PostalCode == paypalAddress.PostalCode && adt.Country.ShortIsoCode == paypalAddress.Country.ShortIsoCode)
                            {
                                matchedAddressId = adt.Id;
                            }
                        }
                        IsMatch = matchedAddressId > 0;

                        // An unmatched PayPal address is saved to the customer's address book and
                        // appended to the cached list so it appears in the list below.
                        if (!IsMatch)
                        {
                            paypalAddress.Id = _address.Add(paypalAddress, _customerData.Id);
                            adl.Add(paypalAddress);
                        }

                        // The new PayPal address becomes the default shipping address only when
                        // the shopper has not just picked an address in this request.
                        if (!_shippingChangeRequest && !IsMatch)
                        {
                            _customerData.ShippingAddressId = paypalAddress.Id;
                            _addressData_shipping = paypalAddress;
                            _customer.ChangeShippingAddress(_customerData.Id, paypalAddress.Id);
                        }
                    }
                }
                
				// A blank address keeps the fragment well formed when nothing is stored.
				if (_addressData_shipping == null)
				{
					_addressData_shipping = new AddressData();
				}
                sb.Append("<shippingInfo>");
                sb.Append("<customerId>" + _customerData.Id + "</customerId>");                
                sb.Append(CreateXmlForAddress(_addressData_shipping));
                sb.Append("<isDefaultBilling>" + GetBoolString(_addressData_shipping.Id == _customerData.BillingAddressId) + "</isDefaultBilling>");
                sb.Append("<isDefaultShipping>" + GetBoolString(_addressData_shipping.Id == _customerData.ShippingAddressId) + "</isDefaultShipping>");
                // As for billing, validation failures are flagged only for logged-in shoppers.
                sb.Append("<validationFailure>" + GetBoolString(IsLoggedIn() ? !ValidateShippingInfo() : false) + "</validationFailure>");
                if (_address == null) _address = new AddressApi();
                // Loaded here if the PayPal branch did not already load it.
                if (adl == null) adl = _address.GetList(_customerData.Id);
                sb.Append("<hasMultipleAddresses>" + GetBoolString(adl != null && adl.Count > 1) + "</hasMultipleAddresses>");

                // Each saved address is listed with its fields and flags so the XSLT can build the
                // address selector and edit links.
                if (adl != null)
                {
                    sb.Append("<shippingAddresses>");
                    for (int i = 0; i < adl.Count; i += 1)
                    {
                        sb.Append("<shippingAddress>");
                        sb.Append("<id>" + adl[i].Id.ToString() + "</id>");
                        sb.Append("<selected>" + GetBoolString(_addressData_shipping.Id == adl[i].Id) + "</selected>");
                        sb.Append("<name>" + adl[i].Name + "</name>");
                        sb.Append("<company>" + adl[i].Company + "</company>");
                        sb.Append("<addressLine1>" + adl[i].AddressLine1 + "</addressLine1>");
                        sb.Append("<addressLine2>" + adl[i].AddressLine2 + "</addressLine2>");
                        sb.Append("<city>" + adl[i].City + "</city>");
                        sb.Append("<region>" + adl[i].Region.Name + "</region>");
                        sb.Append("<regionCode>" + adl[i].Region.Code + "</regionCode>");
                        sb.Append("<postalCode>" + adl[i].PostalCode + "</postalCode>");
                        sb.Append("<country>" + adl[i].Country.Name + "</country>");
                        sb.Append("<countryLongIsoCode>" + adl[i].Country.LongIsoCode + "</countryLongIsoCode>");
                        sb.Append("<countryShortIsoCode>" + adl[i].Country.ShortIsoCode + "</countryShortIsoCode>");
                        sb.Append("<phone>" + adl[i].Phone + "</phone>");
                        // These flags use bool.ToString ("True"/"False") rather than
                        // GetBoolString, so the XSLT must test them with that format.
                        sb.Append("<isDefaultBilling>" + (adl[i].Id == _customerData.BillingAddressId).ToString() + "</isDefaultBilling>");
                        sb.Append("<isDefaultShipping>" + (adl[i].Id == _customerData.ShippingAddressId).ToString() + "</isDefaultShipping>");
                        // Marks the address the basket will actually ship to, which can differ
                        // from the customer's default shipping address.
                        sb.Append("<isCurrentShipping>" + (adl[i].Id == _basket.ShippingAddressId).ToString() + "</isCurrentShipping>");
                        sb.Append("<iscommercial>" + GetBoolString(adl[i].IsCommercial) + "</iscommercial>");
                        // Short one-line summary for the drop-down, cut at
                        // _shippingAddressSelectMaxChars characters.
                        sb.Append("<dropDownText>" + BuildDropDownText(adl[i]) + "</dropDownText>");                        
                        sb.Append("</shippingAddress>");
                    }
                    sb.Append("</shippingAddresses>");
                }
                // Clearing the cached list makes the next build reload it, so addresses added or
                // deleted later in the request appear.
                adl = null;

                sb.Append(_locationXml.CreateXmlForRegions(_addressData_shipping));
                sb.Append(_locationXml.CreateXmlForCountries(_addressData_shipping));
                sb.Append("</shippingInfo>");
                xml = sb.ToString();
            }
            sb = null;
            return xml;
        }

        /// <summary>
        /// Lists every available shipping rate for ShippingMethodSelect (or always with the wizard
        /// off), with its formatted charge and which one is selected.
        /// </summary>
        protected string CreateXmlForShippingMethod(string mode)
        {
            //
            //Shipping
            //
            string xml = string.Empty;
            StringBuilder sb = null;

            if (!_enableWizard || (ControlPhase.ShippingMethodSelect.ToString() == mode))
            {
                // Throws CmsException when the calculator's validation fails; BuildCheckoutUI
                // turns that into the error page.
                ShippingOptionData[] rates = GetShippingOptions();

                sb = new StringBuilder();

                sb.Append("<shippingMethod>");
                sb.Append("<methodTypes>");

                if (rates != null)
                {
                    for (int i = 0; i < rates.Length; i += 1)
                    {
                        sb.Append("<methodType>");
                        sb.Append("<id>" + rates[i].Id.ToString() + "</id>");
                        sb.Append("<name>" + rates[i].Name + "</name>");
                        sb.Append("<details></details>");
                        sb.Append("<charge>" + FormatCurrency(rates[i].ShippingFee, CurrencyCulture) + "</charge>");
                        // With no stored method (0) the first rate is selected; for example,
                        // stored 0 with rate ids 5 and 9 selects 5, while stored 9 selects 9.
                        sb.Append("<selected>" + GetBoolString((RecallShippingMethodId() == rates[i].Id) || ((RecallShippingMethodId() == 0) && (i == 0))) + "</selected>");
                        // The first rate is always flagged as default, independently of which one
                        // is selected.
                        sb.Append("<default>" + GetBoolString(i == 0) + "</default>");
                        sb.Append("</methodType>");
                    }
                }

                sb.Append("</methodTypes>");
                sb.Append("</shippingMethod>");
                xml = sb.ToString();
            }

            sb = null;
            return xml;
        }

        /// <summary>
        /// Produces the order review for ReviewOrder (or always with the wizard off): line items
        /// with prices and kit choices, then subtotal, shipping, tax, discount and total.
        /// </summary>
        protected string CreateXmlForReviewOrder(string mode)
        {
            //
            //Review Order
            //
            string xml = string.Empty;
            StringBuilder sb = null;
            int i = 0;
            decimal taxFee = 0.00M;
            decimal shippingFee = 0.00M;
            decimal shippingTax = 0.00M;

            if (!_enableWizard || (ControlPhase.ReviewOrder.ToString() == mode))
            {
                sb = new StringBuilder();

                // Shipping is priced only when the address the order will ship to has a saved id;
                // otherwise fee and tax stay 0.
                if ((_shippingIsBillingAddress && _addressData_billing != null && _addressData_billing.Id != 0) ||
                    (!_shippingIsBillingAddress && _addressData_shipping != null && _addressData_shipping.Id != 0))
                {
                    shippingFee = GetShippingFee();
					shippingTax = GetShippingTax();
                }

                sb.Append("<reviewOrderInfo>");

                // A basket without a positive id makes this builder throw EmptyBasketException,
                // which BuildCheckoutUI maps to the empty-basket page.
                if (_basket != null && _basket.Id > 0)
                {
                    string sku = string.Empty;
                    string title = string.Empty;

                    sb.Append("<orderItems>");

                    for (i = 0; i < _basket.Items.Count; i += 1)
                    {
                        sb.Append("<orderItem>");

                        sku = _basket.Items[i].ProductSku;
                        title = _basket.Items[i].ProductTitle;
                        var configurationDescription = "";

                        // Complex products show the chosen variant's SKU, and the variant title
                        // becomes the auxiliary description.
                        if (_basket.Items[i].ProductType == EkEnumeration.CatalogEntryType.ComplexProduct)
                        {
                            sku = _basket.Items[i].Variant.Sku;
                            title = _basket.Items[i].ProductTitle;
                            configurationDescription = _basket.Items[i].Variant.Title;
                        }

                        // SKU and title pass through XmlSafe before being placed in the document.
                        sb.Append("<sku>" + EkFunctions.XmlSafe(sku) + "</sku>");
                        sb.Append("<skuName>" + EkFunctions.XmlSafe(title) + "</skuName>");
                        sb.Append("<skuAuxullaryName>" + configurationDescription + "</skuAuxullaryName>");
                        sb.Append("<quantity>" + _basket.Items[i].Quantity.ToString() + "</quantity>");
                        sb.Append("<listPrice>" + FormatCurrency(_basket.Items[i].ListPrice, CurrencyCulture) + "</listPrice>");
                        sb.Append("<salePrice>" + FormatCurrency(_basket.Items[i].SalePrice, CurrencyCulture) + "</salePrice>");
                        sb.Append("<adjustedPrice>" + FormatCurrency(_basket.Items[i].AdjustedTotal, CurrencyCulture) + "</adjustedPrice>");
                        sb.Append("<id>" + _basket.Items[i].Id.ToString() + "</id>");
                        sb.Append("<productId>" + _basket.Items[i].ProductId.ToString() + "</productId>");
                        sb.Append("<productType>" + _basket.Items[i].ProductType.ToString() + "</productType>");
                        sb.Append("<productLanguage>" + _basket.Items[i].ProductLanguage.ToString() + "</productLanguage>");
                        // Alternating rows by index parity: items at index 1, 3, 5 get altRow
                        // true.
                        sb.Append("<altRow>" + GetBoolString((i & 1) == 1) + "</altRow>");
                        sb.Append("<isBundle>" + GetBoolString(EkEnumeration.CatalogEntryType.BundleProduct == _basket.Items[i].ProductType) + "</isBundle>");
                        sb.Append("<isComplexProduct>" + GetBoolString(EkEnumeration.CatalogEntryType.ComplexProduct == _basket.Items[i].ProductType) + "</isComplexProduct>");
                        sb.Append("<isKit>" + GetBoolString(EkEnumeration.CatalogEntryType.KitProduct == _basket.Items[i].ProductType) + "</isKit>");
                        sb.Append("<isProduct>" + GetBoolString(EkEnumeration.CatalogEntryType.Product == _basket.Items[i].ProductType) + "</isProduct>");

                        sb.Append("<kitItems>");
                        // Kit items list each option group with the first option of that group.
                        if (_basket.Items[i].ProductType == EkEnumeration.CatalogEntryType.KitProduct && _basket.Items[i].Configuration != null)
                        {
                            foreach (OptionGroupData optGroup in _basket.Items[i].Configuration.Groups)
                            {
                                sb.Append("<kitItem>");
                                sb.Append("<name>" + EkFunctions.XmlSafe(optGroup.Name) + "</name>");
                                sb.Append("<optionName>" + EkFunctions.XmlSafe(optGroup.Options[0].Name) + "</optionName>");
                                sb.Append("</kitItem>");
                            }
                        }
                        sb.Append("</kitItems>");

                        sb.Append("</orderItem>");
                    }

                    sb.Append("</orderItems>");
                }
                else
                {
                    throw new EmptyBasketException("Empty Basket Detected in Checkout Control (Checkout.CreateXmlForReviewOrder)");
                }

                // Tax is read from the calculator after shipping was priced above, so it reflects
                // the calculation GetShippingFee triggered.
                taxFee = GetTaxFee();

                // Negative tax or shipping stops the build with an exception, which
                // BuildCheckoutUI turns into the error page.
                if (taxFee < 0.00M)
                {
                    throw new Exception("Error: Taxes cannot be less than zero!");
                }
                if (shippingFee < 0.00M)
                {
                    throw new Exception("Error: Taxes cannot be less than zero!");
                }

                // The subtotal comes from the basket, while tax, discount and total come from the
                // calculator.
                sb.Append("<subTotal>" + FormatCurrency(_basket.Subtotal, CurrencyCulture) + "</subTotal>");
                sb.Append("<shipping>" + FormatCurrency(shippingFee, CurrencyCulture) + "</shipping>");
                sb.Append("<tax>" + FormatCurrency(taxFee, CurrencyCulture) + "</tax>");
                sb.Append("<hasDiscount>" + GetBoolString(GetDiscount() > 0.00M) + "</hasDiscount>");
                sb.Append("<discount>" + FormatCurrency(GetDiscount(), CurrencyCulture) + "</discount>");
                sb.Append("<total>" + FormatCurrency(GetTotal(), CurrencyCulture) + "</total>");
                // Tells the XSLT whether to show the shipping-tax line, following the site's
                // commerce setting.
                sb.Append("<ApplyTaxestoShipping>" + GetBoolString(Connection.api.RequestInformationRef.CommerceSettings.ApplyTaxestoShipping) + "</ApplyTaxestoShipping>");
                sb.Append("<shippingtaxestotal>" + FormatCurrency(shippingTax, CurrencyCulture) + "</shippingtaxestotal>");
                sb.Append("</reviewOrderInfo>");

                xml = sb.ToString();
            }

            sb = null;
            return xml;
        }

        /// <summary>
        /// Produces the payment form for SubmitOrder (or always with the wizard off): accepted card
        /// types, expiry and start years, which payment methods are available and which one is
        /// preselected.
        /// </summary>
        protected string CreateXmlForSubmitOrder(string mode)
        {
            CreditCardApi cards = new CreditCardApi();

            //
            //Submit Order
            //
            string xml = string.Empty;
            StringBuilder sb = null;

            if (!_enableWizard || (ControlPhase.SubmitOrder.ToString() == mode))
            {
                SettingsData _sd = null;
                // The SettingsData getter already loads lazily, so the fallback branch only runs
                // when that load returned null.
                if (SettingsData != null)
                {
                    _sd = SettingsData;
                }
                else
                {
                    SiteAPI _siteApi = new SiteAPI();
                    _sd = _siteApi.GetSiteVariables(-1);
                }


                sb = new StringBuilder();

                //
                // Credit Card Types
                //
                sb.Append("<submitOrder>");
                sb.Append("<cardTypes>");
                // Accepted card types are loaded once and cached in ccTypes, which
                // GetPaymentMethod also uses to resolve the submitted card id.
                if (ccTypes == null)
                    ccTypes = cards.GetAcceptedCreditCardList();

                for (int i = 0; i < ccTypes.Count; i += 1)
                {
                    // Only card types flagged as accepted reach the form.
                    if (ccTypes[i].IsAccepted == true)
                    {
                        sb.Append("<cardType>");
                        sb.Append("<name>" + ccTypes[i].Name + "</name>");
                        sb.Append("<type>" + ccTypes[i].Name + "</type>");
                        sb.Append("<id>" + ccTypes[i].Id + "</id>");
                        sb.Append("<image>" + ccTypes[i].Image + "</image>");
                        sb.Append("<selected>" + GetBoolString(false) + "</selected>");
                        sb.Append("<isAccepted>" + ccTypes[i].IsAccepted + "</isAccepted>");
                        // The card number pattern is wrapped in CDATA so regex characters need no
                        // escaping in the XML.
                        sb.Append("<regex><![CDATA[" + ccTypes[i].Regex + "]]></regex>");
                        sb.Append("</cardType>");
                    }
                }
                sb.Append("</cardTypes>");

                //
                // Current year + 10
                //
                sb.Append("<expirationYears>");
                // Ten expiry years starting with the current UTC year: year Y gives Y through Y+9.
                int currentYear = DateTime.UtcNow.Year;
                for (int i = 0; i < 10; i += 1)
                {
                    sb.Append("<year>" + (currentYear + i).ToString() + "</year>");
                }
                sb.Append("</expirationYears>");

                //
                // Current year - 20
                //
                sb.Append("<startingYears>");
                // Twenty-one start years ending with the current UTC year: Y-20 through Y.
                currentYear = DateTime.UtcNow.Year;
                for (int i = -20; i <= 0; i += 1)
                {
                    sb.Append("<year>" + (currentYear + i).ToString() + "</year>");
                }
                sb.Append("</startingYears>");

                string defaultPaymentMethod = "";
                int defaultPaymentId = 0;
                int paymentsAccepted = 0;
                var paymentManager = new PaymentManager();
                // When a gateway record with a positive id exists, its settings decide card and
                // check acceptance; otherwise the payment provider's own capabilities do.
                bool acceptsCCPayment = null != paymentManager.Provider.GatewayData && paymentManager.Provider.GatewayData.Id > 0 ? paymentManager.Provider.GatewayData.AllowsCreditCardPayments : paymentManager.Provider.SupportsCreditCardPayments;
				bool acceptsCheckPayment = null != paymentManager.Provider.GatewayData && paymentManager.Provider.GatewayData.Id > 0 ? paymentManager.Provider.GatewayData.AllowsCheckPayments : paymentManager.Provider.SupportsCheckPayments;
				
                bool acceptsPayPalPayment = _sd.PaymentSettings.PayPal;
                // Google payment is offered only when the GoogleCheckout setting is on and the
                // basket has no recurring items.
                bool acceptsGooglePayment = !_basket.HasRecurringItems && _sd.PaymentSettings.GoogleCheckout; // google checkout does not support recurring products.              
                // True when PayPal is allowed and Session already holds a PayPal token and payer
                // id, meaning the shopper is returning from PayPal.
                bool requiresPayPalPayment = RequiresPayPalPayment(acceptsPayPalPayment);

                // Preselection priority is card, then check, then PayPal, with card and check
                // skipped on a PayPal return. The ids 0, 1 and 2 match the
                // param__paymenttypeselect values GetPaymentMethod reads; with none accepted the
                // method is "" and the id stays 0.
                if (acceptsCCPayment && !requiresPayPalPayment)
                {
                    defaultPaymentMethod = "cc";
                    defaultPaymentId = 0;
                }
                else if (acceptsCheckPayment && !requiresPayPalPayment)
                {
                    defaultPaymentMethod = "check";
                    defaultPaymentId = 1;
                }
                else if (acceptsPayPalPayment)
                {
                    defaultPaymentMethod = "paypal";
                    defaultPaymentId = 2;
                }

                // Counts every accepted method; for example, card and PayPal accepted, check and
                // Google not, gives 2.
                paymentsAccepted += acceptsCCPayment ? 1 : 0;
                paymentsAccepted += acceptsCheckPayment ? 1 : 0;
                sb.Append("<acceptsCCPayment>" + GetBoolString(acceptsCCPayment) + "</acceptsCCPayment>");
                sb.Append("<acceptsCheckPayment>" + GetBoolString(acceptsCheckPayment) + "</acceptsCheckPayment>");

                paymentsAccepted += acceptsPayPalPayment ? 1 : 0;
                sb.Append("<acceptsPayPalPayment>" + GetBoolString(acceptsPayPalPayment) + "</acceptsPayPalPayment>");
                sb.Append("<requiresPayPalPayment>" + GetBoolString(requiresPayPalPayment) + "</requiresPayPalPayment>");
                sb.Append("<PayPalPaymentToken>" + PayPalPayerToken() + "</PayPalPaymentToken>");
                sb.Append("<PayPalPaymentPayerId>" + PayPalPayerId() + "</PayPalPaymentPayerId>");

                
                paymentsAccepted += acceptsGooglePayment ? 1 : 0;
                sb.Append("<acceptsGooglePayment>" + GetBoolString(acceptsGooglePayment) + "</acceptsGooglePayment>");
                sb.Append("<requiresGooglePayment>" + GetBoolString(false) + "</requiresGooglePayment>");

                sb.Append("<defaultPaymentMethod>" + defaultPaymentMethod + "</defaultPaymentMethod>");
                sb.Append("<defaultPaymentId>" + defaultPaymentId.ToString() + "</defaultPaymentId>");
                sb.Append("<paymentsAccepted>" + paymentsAccepted.ToString() + "</paymentsAccepted>");

                sb.Append("</submitOrder>");

                xml = sb.ToString();
            }
            sb = null;
            return xml;
        }

        /// <summary>
        /// Produces the completion page for the Complete phase, or after an order when the wizard
        /// is off, then ends any guest checkout session.
        /// </summary>
        protected string CreateXmlForOrderComplete(ref string mode)
        {
            //
            //Order Complete
            //(Must come at the end, to allow a redirect)
            string xml = string.Empty;
            StringBuilder sb = null;

            // With the wizard off, _orderComplete (set by PlaceOrder) is what triggers this
            // fragment.
            if ((!_enableWizard && _orderComplete == true) || (ControlPhase.Complete.ToString() == mode))
            {
                sb = new StringBuilder();

                sb.Append("<orderComplete>");
                // Each header field is empty when _order is null, which is the case on any request
                // after the one that placed the order.
                sb.Append("<customerId>" + ((_order == null) ? "" : _order.Customer.Id.ToString())  + "</customerId>");
                // Order dates are stored in UTC and shown in the requesting user's time zone.
                sb.Append("<dateCompleted>" + ((_order == null) ? "" : EkFunctions.ConvertDateTimeUtcToClient(_order.DateCompleted, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString()) + "</dateCompleted>");
                sb.Append("<dateCreated>" + ((_order == null) ? "" : EkFunctions.ConvertDateTimeUtcToClient(_order.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString()) + "</dateCreated>");
                sb.Append("<dateRequired>" + ((_order == null) ? "" : EkFunctions.ConvertDateTimeUtcToClient(_order.DateRequired, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString()) + "</dateRequired>");
                sb.Append("<orderId>" + ((_order == null) ? "" : _order.Id.ToString()) + "</orderId>");
                sb.Append("<orderTotal>" + ((_order == null) ? "" : _order.OrderTotal.ToString()) + "</orderTotal>");
                sb.Append("<status>" + ((_order == null) ? "" : _order.Status.ToString()) + "</status>");

                // The detailed section, with addresses, coupon, dates and parts, is emitted only
                // when the order object exists in this request.
                if (_order != null)
                {
                    if (_address == null) _address = new AddressApi();
                    _address.GetItem(_order.BillingAddressId);

                    // The billing address shown is the one RecoverUserInfo loaded for the
                    // customer.
                    sb.Append("<billingAddress>" + CreateXmlForAddress(_addressData_billing) + "</billingAddress>");
                    sb.Append("<couponTotal>" + FormatCurrency(_order.CouponTotal, _order.Currency.CultureCode) + "</couponTotal>");
                    sb.Append("<couponUsed>" + GetBoolString(_order.CouponUsed) + "</couponUsed>");
                    sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(_order.DateCompleted, CommonApi.Current.RequestInformationRef.UserTimeZone), "dateCompleted"));
                    sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(_order.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone), "dateCreated"));
                    sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(_order.DateRequired, CommonApi.Current.RequestInformationRef.UserTimeZone), "dateRequired"));
                    sb.Append("<httpHost>" + _order.HttpHost + "</httpHost>");
                    sb.Append("<specialInstructions>" + _order.SpecialInstructions + "</specialInstructions>");
                    sb.Append("<stageId>" + _order.StageId + "</stageId>");
                    sb.Append("<stageName>" + _order.StageName + "</stageName>");
                    sb.Append("<status>" + _order.Status + "</status>");
                    sb.Append("<returnPeriodExpired>" + GetBoolString(false) + "</returnPeriodExpired>");
                    sb.Append("<parts>");
                    // One part element per order part, each with its totals, tracking data and
                    // lines.
                    for (int i = 0; i < _order.Parts.Count; i += 1)
                    {
                        sb.Append("<part>");
                        sb.Append("<orderId>" + _order.Parts[i].OrderId.ToString() + "</orderId>");
                        sb.Append("<partId>" + _order.Parts[i].PartId.ToString() + "</partId>");
                        sb.Append("<partTotal>" + FormatCurrency(_order.Parts[i].PartTotal, _order.Currency.CultureCode) + "</partTotal>");
                        sb.Append("<shipMethod>" + _order.Parts[i].ShippingMethod + "</shipMethod>");
                        sb.Append("<shippingAddress>" + CreateXmlForAddress(_addressData_shipping) + "</shippingAddress>");
                        sb.Append("<status>" + GetOrderStatusFromInt(_order.Parts[i].Status) + "</status>");
                        sb.Append("<subTotal>" + FormatCurrency(_order.Parts[i].Subtotal, _order.Currency.CultureCode) + "</subTotal>");
                        sb.Append("<supplierId>" + _order.Parts[i].SupplierId.ToString() + "</supplierId>");
                        sb.Append("<taxCharge>" + FormatCurrency(_order.Parts[i].TaxTotal, _order.Currency.CultureCode) + "</taxCharge>");
                        sb.Append("<shippingCharge>" + FormatCurrency(_order.Parts[i].ShippingTotal, _order.Currency.CultureCode) + "</shippingCharge>");
                        sb.Append("<handlingCharge>" + FormatCurrency(_order.Parts[i].HandlingTotal, _order.Currency.CultureCode) + "</handlingCharge>");
                        // Shipping and handling are also summed into one combined charge for
                        // display.
                        sb.Append("<shippingAndHandlingCharge>" + FormatCurrency(_order.Parts[i].ShippingTotal + _order.Parts[i].HandlingTotal, _order.Currency.CultureCode) + "</shippingAndHandlingCharge>");
                        sb.Append(EkFunctions.GetDateXML(_order.Parts[i].DateShipped, "dateShipped"));
                        sb.Append("<trackingNumber>" + _order.Parts[i].TrackingNumber + "</trackingNumber>");
                        // Tracking support and URL come from the configured shipment provider; the
                        // URL is passed through XmlSafe.
                        sb.Append("<trackingSupported>" + GetBoolString(ShipmentProviderManager.Provider.IsTrackingSupported) + "</trackingSupported>");
                        sb.Append("<trackingURL>" + EkFunctions.XmlSafe(ShipmentProviderManager.Provider.GetTrackingUrl(_order.Parts[i].TrackingNumber)) + "</trackingURL>");
                        // Parity of the part index: parts 1, 3, 5 get oddRow true; lines use the
                        // same rule with their own index.
                        sb.Append("<oddRow>" + GetBoolString((1 == (i % 2))) + "</oddRow>");
                        sb.Append("<lines>");
                        
                        for (int j = 0; j < _order.Parts[i].Lines.Count; j += 1)
                        {
                            sb.Append("<line>");
                            sb.Append("<lineItemId>" + _order.Parts[i].Lines[j].LineItemId.ToString() + "</lineItemId>");
                            sb.Append("<orderPartId>" + _order.Parts[i].Lines[j].OrderPartId.ToString() + "</orderPartId>");
                            sb.Append("<priceEach>" + FormatCurrency(_order.Parts[i].Lines[j].PriceEach, _order.Currency.CultureCode) + "</priceEach>");
                            sb.Append("<priceSubTotal>" + FormatCurrency(_order.Parts[i].Lines[j].PriceSubTotal, _order.Currency.CultureCode) + "</priceSubTotal>");
                            sb.Append("<priceTotal>" + FormatCurrency(_order.Parts[i].Lines[j].PriceTotal, _order.Currency.CultureCode) + "</priceTotal>");
                            sb.Append("<productId>" + _order.Parts[i].Lines[j].ProductId.ToString() + "</productId>");
                            sb.Append("<productLanguage>" + _order.Parts[i].Lines[j].ProductLanguage.ToString() + "</productLanguage>");
                            sb.Append("<productName>" + _order.Parts[i].Lines[j].ProductTitle + "</productName>");
                            sb.Append("<quantity>" + _order.Parts[i].Lines[j].Quantity + "</quantity>");
                            sb.Append("<quickLink>" + EkFunctions.XmlSafe(_order.Parts[i].Lines[j].FileName) + "</quickLink>");
                            sb.Append("<oddRow>" + GetBoolString((1 == (j % 2))) + "</oddRow>");
                            // Emits the item type's hash code, which for an int-based enum equals
                            // its numeric value.
                            sb.Append("<itemtype>" + _order.Parts[i].Lines[j].ItemType.GetHashCode().ToString() + "</itemtype>");
                            sb.Append("<configuration>");
                            // Kit lines also list each chosen option with its group and price
                            // modification.
                            if (_order.Parts[i].Lines[j].ItemType == Jallavik.Cms.Common.EkEnumeration.CatalogEntryType.KitProduct)
                            {
                                for (int k = 0; k < _order.Parts[i].Lines[j].Configuration.KitOptions.Count; k++)
                                {
                                    sb.Append("<option>");
                                    sb.Append("<groupname>" + _order.Parts[i].Lines[j].Configuration.KitOptions[k].GroupName + "</groupname>");
                                    sb.Append("<groupoptionname>" + SingleEncode(_order.Parts[i].Lines[j].Configuration.KitOptions[k].GroupOptionName) + "</groupoptionname>");
                                    sb.Append("<kitgroupid>" + _order.Parts[i].Lines[j].Configuration.KitOptions[k].KitGroupId + "</kitgroupid>");
                                    sb.Append("<kititemid>" + _order.Parts[i].Lines[j].Configuration.KitOptions[k].KitItemId + "</kititemid>");
                                    sb.Append("<pricemodification>" + FormatCurrency(_order.Parts[i].Lines[j].Configuration.KitOptions[k].PriceModification, _order.Currency.CultureCode) + "</pricemodification>");
                                    sb.Append("</option>");
                                }
                            }
                            sb.Append("</configuration>");
                            sb.Append("</line>");
                        }
                        sb.Append("</lines>");

                        sb.Append("</part>");
                    }
                    sb.Append("</parts>");
                }
                sb.Append("</orderComplete>");
                xml = sb.ToString();

                // Clearing both guest session values after showing the completion page makes the
                // next checkout start without guest state.
                if (UsingGuestCheckout())
                {
                    ClearGuestCheckoutId();
                    ClearGuestCheckout();
                }
            }

            sb = null;
            return xml;
        }

        /// <summary>
        /// Builds a minimal document for the region drop-down of one country, used by the
        /// getsubfragment_regions callback; only the common data and the region list are included.
        /// </summary>
        protected void CreateXmlSubfragment_Regions(int countryId)
        {
            //
            // Region
            //
            StringBuilder sb = new StringBuilder();


            sb.Append("<root>");
            // The special mode name lets the XSLT render just the region list fragment.
            sb.Append(CreateCommonXml("MakeSubfragment_Regions"));
            // A null region means no region is preselected.
            sb.Append(_locationXml.CreateXmlForRegions((RegionData)null, countryId));
            sb.Append("</root>");

            LoadXmlDoc(sb.ToString());
            sb = null;
        }        

        /// <summary>
        /// Registers the shared commerce and checkout scripts and this control's initialization
        /// block; script include failures are logged separately so the init block is still
        /// registered.
        /// </summary>
        protected void EmitJavascript()
        {
            try
            {
                // A locked control emits no scripts.
                if (false == Locked)
                {
                    
                    try
                    {
                       Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.ekMetaScripts);
                       Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.ekCommerceControlScripts);
                       Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.ekCheckoutControlScripts);
                    }
                    catch (Exception e)
                    {
                        LogError(e);
                    }

                    // The block key includes ClientID, so each checkout control on a page
                    // registers its own block exactly once.
                    if (Page != null && !Page.ClientScript.IsClientScriptBlockRegistered("ECommerce_AjaxJavascript_" + ClientID))
                    {
                        Page.ClientScript.RegisterClientScriptBlock(GetType(), "ECommerce_AjaxJavascript_" + ClientID, GetInitializationJavascript());

                    }

                }
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
        }

        /// <summary>
        /// Returns a script block that configures the browser-side checkout object for this
        /// control; it is empty during callbacks and at design time.
        /// </summary>
        protected string GetInitializationJavascript()
        {
            string initJS = string.Empty;
            StringBuilder sb = null;

            if (RunTime && !Page.IsCallback)
            {
                sb = new StringBuilder();

                sb.Append("<script type=\"text/javascript\" language=\"javascript\">");
                sb.Append("<!-- " + Environment.NewLine);

                // Built in both modes but used only with UseMsAjax; it routes results and errors
                // to the client object's display handlers and passes useAsync false.
                string cbAppendix = Page.ClientScript.GetCallbackEventReference(this, "args", "Jallavik_Ecommerce_CheckoutClass.GetObject('"
                    + this.ClientID + "').AjaxCallback_DisplayResult", "context", "Jallavik_Ecommerce_CheckoutClass.GetObject('"
                    + this.ClientID + "').AjaxCallback_DisplayError", false);

                sb.Append("// Initialize Jallavik_Ecommerce_CheckoutClass Object:" + Environment.NewLine);
                sb.Append("function Initialize_Jallavik_Ecommerce_CheckoutClass_" + ClientID + "(){" + Environment.NewLine);

                sb.Append("  if ('undefined' != typeof Jallavik_Ecommerce_CheckoutClass){" + Environment.NewLine);

                sb.Append("    Jallavik_Ecommerce_CheckoutClass.addLoadEvent(function() {" + Environment.NewLine);
                sb.Append("      var checkoutObj = Jallavik_Ecommerce_CheckoutClass.GetObject('" + ClientID + "');" + Environment.NewLine);
                // The chosen mode decides how the client object issues callbacks to this control.
                if (UseMsAjax)
                {
                    sb.Append("      checkoutObj.SetAjaxCall(function (id, args, context) {" + cbAppendix + " });" + Environment.NewLine);
                }
                else
                {
                    sb.Append("      checkoutObj.SetAjaxCallbackId('" + UniqueID + "');" + Environment.NewLine);
                }
                sb.Append("      checkoutObj.SetAjaxImage('" + LoadingImage + "');" + Environment.NewLine);
                sb.Append("      checkoutObj.SetImagePath('" + AppImgPath() + "');" + Environment.NewLine);
                sb.Append("      checkoutObj.SetAppPath('" + AppPath() + "');" + Environment.NewLine);
                sb.Append("    });" + Environment.NewLine);

                sb.Append("  }" + Environment.NewLine);
                sb.Append("  else{" + Environment.NewLine);
                // When the client class is not loaded yet, the function retries itself every 50 ms
                // until it is.
                sb.Append("    setTimeout('Initialize_Jallavik_Ecommerce_CheckoutClass_" + ClientID + "()', 50);" + Environment.NewLine);
                sb.Append("  }" + Environment.NewLine);
                sb.Append("}" + Environment.NewLine);

                sb.Append("" + Environment.NewLine);
                // Runs the initializer immediately when the script block loads.
                sb.Append("         Initialize_Jallavik_Ecommerce_CheckoutClass_" + ClientID + "();" + Environment.NewLine);
                sb.Append("//-->");
                sb.Append("</script>");

                initJS = sb.ToString();
                sb = null;
            }

            return initJS;
        }
        #endregion

        #region Member Helpers

        /// <summary>
        /// Decides whose basket is used: a guest checkout id when guest checkout is active,
        /// replaced by the logged-in user's id when there is one; the visitor GUID is kept only for
        /// shoppers without a logged-in user, including guests.
        /// </summary>
        protected void SelectUserID()
        {
            _shopperGUID = string.Empty;
            _shopperId = 0;
            // Guest ids come from Session and are ignored when guest checkout is not allowed.
            if (_allowGuestCheckout && UsingGuestCheckout() && GuestCheckoutId() > 0)
                _shopperId = GuestCheckoutId();
            
            if (Connection.contentapi.UserId > 0)
            {
                _shopperId = Connection.contentapi.UserId;
            }
            else
            {
                // For a guest with id 55 and no logged-in user, _shopperId is 55 and _shopperGUID
                // is the visitor id.
                _shopperGUID = Jallavik.Cms.CommonApi.GetVisitorID(Page);
            }
        }

        /// <summary>
        /// GetIntVal 
        /// </summary>
        /// <param name="rawVal"></param>
        /// <returns></returns>
        private int GetIntVal(string rawVal)
        {
            // Non-numeric or out-of-range text gives 0, so "12" returns 12 and "x" returns 0.
            int intRetVal = 0;

            if(int.TryParse(rawVal, out intRetVal))
            {
                return intRetVal;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Callback entry point; passes false so an order is placed only during a callback with
        /// parsed data.
        /// </summary>
        protected void ProcessOrder()
        {
            ProcessOrder(false);
        }

        /// <summary>
        /// Places the order after checking that customer, addresses and shipping method are usable,
        /// filling PayPal credentials from Session when needed. Each check throws
        /// AuthorizationException, which the submitcustomerorder callback shows as an alert.
        /// </summary>
        protected void ProcessOrder(bool overrideCallBack)
        {
            // A PayPal pay-now return passes true, which allows placing the order outside a
            // callback and without callback data.
            if ((Page.IsCallback || overrideCallBack) && (_callBackData != null || overrideCallBack))
            {
                // Reloads basket, customer and addresses so the order uses current stored data
                // rather than values from earlier in the request.
                RecoverUserInfo();

                if (_customerData == null)
                {
                    throw new Jallavik.Cms.Commerce.Exceptions.AuthorizationException("Missing Customer Data");
                }
                if (_addressData_billing == null)
                {
                    throw new Jallavik.Cms.Commerce.Exceptions.AuthorizationException("Missing Billing-Address Data");
                }
                // A separate shipping address is required only when shipping is not the billing
                // address.
                if (!_shippingIsBillingAddress && _addressData_shipping == null)
                {
                    throw new Jallavik.Cms.Commerce.Exceptions.AuthorizationException("Missing Shipping-Address Data");
                }

                // Only negative ids are rejected here; 0 passes.
                if (RecallShippingMethodId() < 0)
                {
                    throw new Jallavik.Cms.Commerce.Exceptions.AuthorizationException("Invalid shipping method");
                }

                // Determines the concrete payment type from the submitted form values; PayPal
                // pay-now with no data also yields a PayPal payment.
                PaymentMethod currentPayment = GetPaymentMethod(_callBackData);
                // An exact type comparison, so only PayPalPayment itself takes the credential
                // checks below.
                if (currentPayment.GetType() == typeof(PayPalPayment))
                {
                    PayPalPayment payment = (PayPalPayment)currentPayment;
                    // A PayPal payment with neither value set is filled from the PayPal session
                    // values.
                    if (payment.PayerId == "" && payment.Token == "")
                    {
                        payment.Token = PayPalPayerToken();
                        payment.PayerId = PayPalPayerId();
                        currentPayment = payment;
                    }
                    // Both values must be non-empty before the order is placed.
                    if (payment.PayerId == "")
                    {                        
                        throw new Jallavik.Cms.Commerce.Exceptions.Payment.PayPal.InvalidPayerIdException("Invalid PayerId");
                    }
                    if (payment.Token == "")
                    {                        
                        throw new Jallavik.Cms.Commerce.Exceptions.Payment.PayPal.InvalidTokenException("Invalid Token");
                    }
                }

                PlaceOrder(currentPayment);
                
                // After placing a PayPal order its session token and payer id are cleared, so a
                // later visit does not reuse them.
                if (currentPayment.GetType() == typeof(PayPalPayment))
                {
                    System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_TOKEN + CommonApi.GetVisitorID(Page)] = null;
                    System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_PAYERID + CommonApi.GetVisitorID(Page)] = null;                    
                }
            }
        }

        /// <summary>
        /// GetPayment 
        /// </summary>
        /// <param name="postBackData"></param>
        /// <returns>PaymentMethod</returns>
        protected PaymentMethod GetPaymentMethod(NameValueCollection postBackData)
        {
            // Resolves the concrete payment from the posted values: a PayPal return, a check,
            // PayPal, or a card type looked up by id. Whenever a choice is made, the
            // _paymentMethod field is replaced, so later calls start from that type.
            PaymentMethod paymentMethod = new PaymentMethod();
            bool isComplete = false;

            // Resolution from the posted values only happens while the configured payment is
            // exactly CreditCardPayment or CheckPayment.
            if ((_paymentMethod.GetType() == typeof(CreditCardPayment)) ||
                (_paymentMethod.GetType() == typeof(CheckPayment))) 
            {
                // With no callback data, PayPal session values and the paypalpaynow flag, the
                // result is a PayPal payment carrying the session token and payer id.
                if ((postBackData == null) && (this.PayPalPayerId() != "") && (this.PayPalPayerToken() != null) && (Page.Request.QueryString["paypalpaynow"] != null))
                {
                    PayPalPayment paymentMethodTemp = new PayPalPayment();
                    if (this.PayPalPayerToken() != "" && this.PayPalPayerId() != "")
                    {
                        paymentMethodTemp.Token = this.PayPalPayerToken();
                        paymentMethodTemp.PayerId = this.PayPalPayerId();
                    }
                    isComplete = true;
                    paymentMethod = paymentMethodTemp;
                }
            }


            if ((_paymentMethod.GetType() == typeof(CreditCardPayment)) ||
                (_paymentMethod.GetType() == typeof(CheckPayment))) 
            {
                // Value 1 selects check and 2 selects PayPal, matching defaultPaymentId in
                // CreateXmlForSubmitOrder; any other number means a card.
                if ((postBackData != null) && (postBackData["param__paymenttypeselect"] != null))
                {
                    int paymentselectindex = 0;


                    if (int.TryParse(postBackData["param__paymenttypeselect"], out paymentselectindex))
                    {
                        switch (paymentselectindex)
                        {
                            case 1:
                                _paymentMethod = new CheckPayment();
                                isComplete = true;
                                paymentMethod = _paymentMethod.GetPayment(postBackData);
                                break;
                            case 2:
                                _paymentMethod = new PayPalPayment();
                                isComplete = true;
                                paymentMethod = _paymentMethod.GetPayment(postBackData);
                                break;
                            // The submitted card type id is looked up in the accepted card list,
                            // whose names choose the payment class.
                            default:
                                long i = EkFunctions.ReadDbLong(postBackData["param__creditcardtypeselect"]);
                                if (ccTypes == null)
                                    ccTypes = (new CreditCardApi()).GetAcceptedCreditCardList();
                                for (int l = 0; l < ccTypes.Count; l += 1)
                                {
                                    if (ccTypes[l].Id == i)
                                    {
                                        // Card names are compared in lower case: "Solo" gives
                                        // SoloCardPayment, "Maestro" gives MaestroCardPayment, and
                                        // any other name gives CreditCardPayment with TypeName set
                                        // to that name.
                                        if (ccTypes[l].Name.ToLower() == "solo")
                                        {
                                            _paymentMethod = new SoloCardPayment();
                                            paymentMethod = _paymentMethod.GetPayment(postBackData);
                                            isComplete = true;
                                            // Leaves the card loop after the first id match; the
                                            // switch's own break follows after the loop.
                                            break;
                                        }
                                        else if (ccTypes[l].Id == i && ccTypes[l].Name.ToLower() == "maestro")
                                        {
                                            _paymentMethod = new MaestroCardPayment();
                                            paymentMethod = _paymentMethod.GetPayment(postBackData);
                                            isComplete = true;
                                            break;
                                        }
                                        else
                                        {
                                            _paymentMethod = new CreditCardPayment();
                                            paymentMethod = _paymentMethod.GetPayment(postBackData);
                                            ((CreditCardPayment)paymentMethod).TypeName = ccTypes[l].Name;
                                            isComplete = true;
                                            break;
                                        }
                                    }
                                }
                                break;
                        }
                    }
                }
            }

            // When nothing matched (an unknown card id or a non-numeric selection) the current
            // payment type parses the data itself.
            if (!isComplete)
            {
                paymentMethod = _paymentMethod.GetPayment(postBackData);
            }

            return paymentMethod;
        }

        /// <summary>
        /// Places the order through OrderApi and moves to Complete on success; it returns silently
        /// when there is no basket or customer.
        /// </summary>
        protected void PlaceOrder(PaymentMethod payment)
        {
            if (_basket == null || _customerData == null)
            {
                return;
            }
            else
            {
                // A null payment uses the configured payment method; IncrementCurrentPhase passes
                // null for zero-cost orders.
                if (payment == null)
                {
                    payment = this._paymentMethod;
                }
                
                OrderApi order = new OrderApi();

                // Disabled order processing on the site raises AuthorizationException before any
                // order is attempted.
                if (Connection.api.RequestInformationRef.CommerceSettings.OrderProcessingDisabled)
                {
                    throw new Jallavik.Cms.Commerce.Exceptions.AuthorizationException("Order Processing is disabled on this site.");
                }
                else if(!Connection.LoggedInRT())
                {
                    // Shoppers who are not logged in may order only during an active guest
                    // checkout that already has a guest id.
                    if (!_allowGuestCheckout || !UsingGuestCheckout() || GuestCheckoutId() <= 0)
                        throw new Jallavik.Cms.Exceptions.NotLoggedInException(GetMessage("lbl not logged in", "You are not logged in."));
                }

                // Uses the customer's default billing and shipping address ids, not the basket's
                // shipping address id.
                _order = order.PlaceOrder(_basket.Id, _customerData.Id, _customerData.BillingAddressId, _customerData.ShippingAddressId, RecallShippingMethodId(), payment, _specialinstructions, _httphost);

                // Any non-null order with an id of 0 or more counts as placed.
                if (_order != null && _order.Id >= 0)
                {

                    CurrentPhase = ControlPhase.Complete;
                    _orderComplete = true;

                    // PostOrder subscribers receive the placed order after the phase has already
                    // moved to Complete.
                    if (null != PostOrder)
                    {
                        PostOrderEventArgs e = new PostOrderEventArgs(_order);
                        PostOrder(this, e);
                    }
                }
            }
        }

        /// <summary>
        /// Two-argument form used after creating an account: bad credentials give false instead of
        /// an exception.
        /// </summary>
        protected bool Login(string userName, string password)
        {
            return Login(userName, password, false);
        }
       
        /// <summary>
        /// Logs the user in, sets the user id on both APIs and writes the authentication cookie. On
        /// a bad login it throws NotAuthenticatedException when viaPostBack is true and returns
        /// false otherwise; any other exception also yields false.
        /// </summary>
        protected bool Login(string userName, string password, bool viaPostBack)
        {
            bool isSuccess = false;

            try
            {
                UserData userData = null;

                // Member is passed as the auto-add user type to logInUser.
                userData = _userApi.logInUser(userName, password, string.Empty, string.Empty, string.Empty, Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.Member);

                if (null != userData && userData.Id > 0)
                {
                    _userApi.UserId = userData.Id;
                    Connection.api.UserId = userData.Id;
                    // The cookie carries the site's commerce currency and the user's own language.
                    _userApi.SetAuthenticationCookie(userData, Connection.api.RequestInformationRef.CommerceSettings.CurrencyId, userData.LanguageId);
                    isSuccess = true;

                    // PostLogin fires only after a successful login.
                    if (null != PostLogin)
                    {
                        PostLoginEventArgs e = new PostLoginEventArgs(userData);
                        PostLogin(this, e);
                    }
                }
                else if (viaPostBack == true)
                {
                    // This exception is rethrown by the catch below so it bypasses the general
                    // catch that returns false.
                    throw new NotAuthenticatedException(GetMessage("invalid username or password", "Invalid username or password."));
                }
            }
            catch (NotAuthenticatedException nex)
            {
                throw nex;
            }
            catch (Exception)
            {
                // Any other failure, including in a PostLogin handler, is reported as an
                // unsuccessful login.
                isSuccess = false;
            }

            return isSuccess;
        }

        /// <summary>
        /// Reloads basket, customer and addresses for the current shopper with fresh APIs each
        /// call. The basket field is cleared first, so a shopper who is neither logged in nor a
        /// guest only gets a basket from the visitor-id fallback at the end.
        /// </summary>
        protected void RecoverUserInfo()
        {
            BasketApi ba = new BasketApi();
            
            _basket = null;
            _customer = new CustomerApi();
            _address = new AddressApi();

            if (IsLoggedIn())
            {
                // The built-in account may not check out; this sets an error and stops before any
                // basket is loaded.
                if (_userApi.UserId == EkConstants.BuiltIn) // built-in user
                {
                    _errorMessage = GetMessage("lbl cannot proceed using built in user account");
                    CurrentPhase = ControlPhase.Error_UnhandledException;
                    return;
                }
                else
                {
                    // A guest's basket is still the anonymous visitor basket, while the customer
                    // record is read by the guest id.
                    if (_allowGuestCheckout && UsingGuestCheckout() && GuestCheckoutId() > 0)
                    {
                        _shopperId = GuestCheckoutId();
                        _basket = ba.GetDefaultBasket(_shopperGUID);
                    }
                    else
                    {
                        // Members use their own basket, and the basket's user id is reassigned to
                        // the current user in memory.
                        _shopperId = _userApi.UserId;
                        _basket = ba.GetDefaultBasket(_shopperId);

                        // reset userid.
                        _basket.UserId = _userApi.UserId;
                    }
                }
                // The customer record is read by _shopperId; for shoppers who are neither logged
                // in nor guests this block is skipped and _customerData keeps its previous value.
                _customerData = _customer.GetItem(_shopperId);

                if (_customerData != null)
                {
                    _addressData_billing = _address.GetItem(_customerData.BillingAddressId);
                    _addressData_shipping = _address.GetItem(_customerData.ShippingAddressId);
                    // Keeps the basket's shipping address in step with the customer's default
                    // shipping address, saving only when they differ.
                    if (_basket.ShippingAddressId != _customerData.ShippingAddressId)
                    {
                        _basket.ShippingAddressId = _customerData.ShippingAddressId;
                        _basket.SaveBasket();
                    }
                    // While a new shipping address is being added, the flag set by the callback is
                    // kept instead of being recomputed from the address ids.
                    if (_addingNewShippingAddress == false)
                    {
                        _shippingIsBillingAddress = ((_customerData.BillingAddressId == _customerData.ShippingAddressId) ? true : false);
                    }
                }
            }
            // An empty cart after the member or guest lookup falls back to the visitor-id basket,
            // but only when that basket actually has items.
            if (IsCartEmpty() == true) //To handle anonymous user private domain cookies!
            {
                _shopperGUID = Jallavik.Cms.CommonApi.GetVisitorID(Page);
                Basket tempBasket = ba.GetDefaultBasket(_shopperGUID);
                if (tempBasket != null &&  tempBasket.Id >0 && tempBasket.Items != null && tempBasket.Items.Count >0)
                {
                    _basket = tempBasket;
                }
            }
        }

        /// <summary>
        /// Missing basket, id 0, null items or zero items all count as empty.
        /// </summary>
        protected bool IsCartEmpty()
        {
            return (_basket == null || _basket.Id == 0 || _basket.Items == null || _basket.Items.Count == 0);
        }

        /// <summary>
        /// Applies billing form fields from the callback to the customer and billing address, then
        /// saves through UpdateUser. Each field is overwritten only when its key is present, and
        /// values arrive HTML-encoded from GetCallbackValue.
        /// </summary>
        protected void UpdateUserBillingInfo()
        {
            long lTemp = 0;

            // Does nothing outside a callback.
            if (_callBackData != null)
            {
                string tmpStr = string.Empty;

                // Starts from freshly loaded data so the form values are applied on top of what is
                // stored.
                RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();
                }

                if (_addressData_billing == null)
                {
                    _addressData_billing = new AddressData();
                }

                // The customer's billing id follows the address being edited.
                _customerData.BillingAddressId = _addressData_billing.Id;

                // The first name also starts the address name; with last name "Lopez" after first
                // name "Ana" the address name becomes "Ana Lopez", and a param__name value, if
                // sent, replaces it entirely.
                string firstName = GetCallbackValue("param__firstname");
                if (firstName != null)
                {
                    _customerData.FirstName = firstName;
                    _addressData_billing.Name = firstName;
                }

                tmpStr = GetCallbackValue("param__lastname");
                if (tmpStr != null)
                {
                    if (firstName != null && firstName.Length > 0)
                    {
                        _addressData_billing.Name = firstName + " " + tmpStr;
                    }
                    else
                    {
                        _addressData_billing.Name = tmpStr;
                    }
                    _customerData.LastName = tmpStr;
                }

                tmpStr = GetCallbackValue("param__name");
                if (tmpStr != null)
                {
                    _addressData_billing.Name = tmpStr;
                }

                tmpStr = GetCallbackValue("param__company");
                if (tmpStr != null)
                {
                    _addressData_billing.Company = tmpStr;
                }

                tmpStr = GetCallbackValue("param__addressline1");
                if (tmpStr != null)
                {
                    _addressData_billing.AddressLine1 = tmpStr;
                }

                tmpStr = GetCallbackValue("param__addressline2");
                if (tmpStr != null)
                {
                    _addressData_billing.AddressLine2 = tmpStr;
                }

                tmpStr = GetCallbackValue("param__city");
                if (tmpStr != null)
                {
                    _addressData_billing.City = tmpStr;
                }

                // A missing or non-numeric region selection gives an empty RegionData rather than
                // keeping the old region.
                tmpStr = GetCallbackValue("param__regionselect");
                if (tmpStr != null && long.TryParse(tmpStr, out lTemp))
                {
                    if (_region == null) _region = new RegionApi();
                    _addressData_billing.Region = _region.GetItem(lTemp);
                }
                else
                {
                    _addressData_billing.Region = new RegionData();
                }

                tmpStr = GetCallbackValue("param__postalcode");
                if (tmpStr != null)
                {
                    _addressData_billing.PostalCode = tmpStr;
                }

                // Countries follow the same rule: missing or non-numeric gives an empty
                // CountryData.
                tmpStr = GetCallbackValue("param__countryselect");
                if (tmpStr != null && long.TryParse(tmpStr, out lTemp))
                {
                    if (_country == null) _country = new CountryApi();
                    _addressData_billing.Country = _country.GetItem((int)lTemp);
                }
                else
                {
                    _addressData_billing.Country = new CountryData();
                }

                tmpStr = GetCallbackValue("param__phone");
                if (tmpStr != null)
                {
                    _addressData_billing.Phone = tmpStr;
                }

                // The email also becomes the user name and display name for new customers and
                // guests; existing members keep their user name.
                tmpStr = GetCallbackValue("param__emailaddress");
                if (tmpStr != null)
                {
                    _customerData.EmailAddress = tmpStr;
                    if ((_allowGuestCheckout && UsingGuestCheckout()) || _customerData.Id == 0)
                    {
                        _customerData.UserName = tmpStr;
                        _customerData.DisplayName = _customerData.UserName;
                    }
                }

                // New customers need a password: guests get a random one that meets the site's
                // default rule, others take param__password; a missing password throws.
                if (_customerData.Id <= 0)
                {
                    string password = "";
                    if (_allowGuestCheckout && UsingGuestCheckout())
                    {
                        password = UserManager.GetRandomPasswordforDefaultRegex();
                        tmpStr = password;
                    }
                    else
                    {
                        password = GetCallbackValue("param__password");
                        tmpStr = GetCallbackValue("param__password");
                    }
                    if (tmpStr != password) //confirm password
                    {
                        throw new Exception("Password mis-match! (Checkout.UpdateUserBillingInfo)");
                    }
                    else if (tmpStr != null && password != null)
                    {
                        _customerData.Password = password;   //set password.
                    }
                    else
                    {
                        throw new Exception("Invalid Password: Cannot be NULL! (Checkout.UpdateUserBillingInfo)");
                    }
                }

                // Persists the customer and addresses; for a new customer this creates the
                // account.
                UpdateUser();
            }
        }

        /// <summary>
        /// Applies edit form fields to one saved address picked by param__id and stores it; with
        /// markAsShipping it also becomes the customer's default shipping address and the basket's
        /// shipping address.
        /// </summary>
        protected void UpdateAddressInfo(bool markAsShipping)
        {
            long ltmp = 0;
            long lCountryId = 0;
            long lRegionId = 0;
            // This local list hides the adl field, so the field's cached address list is not
            // updated here.
            List<AddressData> adl =  new List<AddressData>();
            AddressData adt = new AddressData();

            if (_callBackData != null)
            {
                string tmpStr = string.Empty;

                tmpStr = GetCallbackValue("param__id");
                
                if (tmpStr != null)
                {
                    // long.Parse throws on a non-numeric id; RaiseCallbackEvent's catch then
                    // switches to the error page.
                    ltmp = long.Parse(tmpStr);
                }
                
                if (_address == null) _address = new AddressApi();
                adl = _address.GetList(_customerData.Id);
                
                // If no saved address has the id, the fresh blank AddressData created above is the
                // one edited and stored.
                for (int i = 0; i < adl.Count; i++)
                {               
                    if (adl[i].Id == ltmp)
                    {
                        adt = adl[i];                        
                        break;
                    }
                }

                tmpStr = GetCallbackValue("param__name");
                if (tmpStr != null)
                {
                    adt.Name = tmpStr;
                }

                tmpStr = GetCallbackValue("param__company");
                if (tmpStr != null)
                {
                    adt.Company = tmpStr;
                }

                tmpStr = GetCallbackValue("param__addressline1");
                if (tmpStr != null)
                {
                    adt.AddressLine1 = tmpStr;
                }

                tmpStr = GetCallbackValue("param__addressline2");
                if (tmpStr != null)
                {
                    adt.AddressLine2 = tmpStr;
                }

                tmpStr = GetCallbackValue("param__city");
                if (tmpStr != null)
                {
                    adt.City = tmpStr;
                }

                tmpStr = GetCallbackValue("param__regionselect");
                // Only region ids above 0, or -1, are applied to the edited address.
                if (tmpStr != null && long.TryParse(tmpStr, out lRegionId) && (lRegionId > 0 || lRegionId == -1))
                {
                    if (_region == null) _region = new RegionApi();
                    adt.Region = _region.GetItem(lRegionId);
                }
                else
                {
                    _addressData_billing.Region = new RegionData();
                }
                
                tmpStr = GetCallbackValue("param__postalcode");
                if (tmpStr != null)
                {
                    adt.PostalCode = tmpStr;
                }

                tmpStr = GetCallbackValue("param__countryselect");
                // Only positive country ids are applied to the edited address.
                if (tmpStr != null && long.TryParse(tmpStr, out lCountryId) && lCountryId > 0)
                {
                    if (_country == null) _country = new CountryApi();
                    adt.Country = _country.GetItem((int)lCountryId);
                }
                else
                {
                    _addressData_billing.Country = new CountryData();
                }

                tmpStr = GetCallbackValue("param__phone");
                if (tmpStr != null)
                {
                    adt.Phone = tmpStr;
                }

                // The edited address is saved through Update even when it is the blank one.
                _address.Update(adt);
                ltmp = adt.Id;

                // The new default shipping id is written to both the customer and the basket.
                if (markAsShipping == true)
                {
                    _customer.ChangeShippingAddress(_customerData.Id, ltmp);
                    _basket.ShippingAddressId = ltmp;
                    _basket.SaveBasket();
                }
            }
        }

        /// <summary>
        /// Applies shipping form fields from the callback and saves through UpdateUser; when
        /// shipping equals billing, the billing address object is used as the shipping address
        /// instead.
        /// </summary>
        protected void UpdateUserShippingInfo()
        {
            long lTemp = 0;
            bool shippingisbilling = false;

            if (_callBackData != null)
            {
                string tmpStr = string.Empty;

                RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();
                }

                // Turning "same as billing" off while both ids are equal starts a new blank
                // shipping address and marks it as being added, so UpdateUser creates it instead
                // of overwriting billing.
                tmpStr = GetCallbackValue("param__shippingisbillingaddress");

                if (tmpStr != null && bool.TryParse(tmpStr, out shippingisbilling))
                {
                    if (shippingisbilling == false && _customerData.BillingAddressId == _customerData.ShippingAddressId)
                    {
                        _addressData_shipping = new AddressData();
                        _addingNewShippingAddress = true;
                    }
                    _shippingIsBillingAddress = shippingisbilling;
                }

                // Same-as-billing makes both fields refer to one AddressData instance, so edits to
                // one show in the other.
                if (_shippingIsBillingAddress && !_addingNewShippingAddress) //simple copy
                {
                    if (_addressData_billing == null)
                    {
                        _addressData_billing = new AddressData();
                    }

                    _addressData_shipping = _addressData_billing;
                }
                else
                {
                    // A new blank address is used when none is loaded or when a new one is being
                    // added.
                    if (_addressData_shipping == null || _addingNewShippingAddress)
                    {
                        _addressData_shipping = new AddressData();
                    }

                    // Names combine as for billing: first and last give "First Last", and
                    // param__name, if present, replaces the result.
                    string firstName = GetCallbackValue("param__firstname");
                    if (firstName != null)
                    {
                        _addressData_shipping.Name = firstName;
                    }

                    tmpStr = GetCallbackValue("param__lastname");
                    if (tmpStr != null)
                    {
                        if (firstName != null && firstName.Length > 0)
                        {
                            _addressData_shipping.Name = firstName + " " + tmpStr;
                        }
                        else
                        {
                            _addressData_shipping.Name = tmpStr;
                        }
                    }

                    tmpStr = GetCallbackValue("param__name");
                    if (tmpStr != null)
                    {
                        _addressData_shipping.Name = tmpStr;
                    }

                    tmpStr = GetCallbackValue("param__company");
                    if (tmpStr != null)
                    {
                        _addressData_shipping.Company = tmpStr;
                    }

                    tmpStr = GetCallbackValue("param__addressline1");
                    if (tmpStr != null)
                    {
                        _addressData_shipping.AddressLine1 = tmpStr;
                    }

                    tmpStr = GetCallbackValue("param__addressline2");
                    if (tmpStr != null)
                    {
                        _addressData_shipping.AddressLine2 = tmpStr;
                    }

                    tmpStr = GetCallbackValue("param__city");
                    if (tmpStr != null)
                    {
                        _addressData_shipping.City = tmpStr;
                    }

                    // Region ids above 0 or equal to -1 are looked up; anything else gives an
                    // empty RegionData.
                    tmpStr = GetCallbackValue("param__regionselect");
                    if (tmpStr != null && long.TryParse(tmpStr, out lTemp) && (lTemp > 0 || lTemp == -1))
                    {
                        if (_region == null) _region = new RegionApi();
                        _addressData_shipping.Region = _region.GetItem(lTemp);
                    }
                    else
                    {
                        _addressData_shipping.Region = new RegionData();
                    }

                    tmpStr = GetCallbackValue("param__postalcode");
                    if (tmpStr != null)
                    {
                        _addressData_shipping.PostalCode = tmpStr;
                    }

                    tmpStr = GetCallbackValue("param__countryselect");
                    if (tmpStr != null && long.TryParse(tmpStr, out lTemp) && lTemp > 0)
                    {
                        if (_country == null) _country = new CountryApi();
                        _addressData_shipping.Country = _country.GetItem((int)lTemp);
                    }
                    else
                    {
                        _addressData_shipping.Country = new CountryData();
                    }

                    tmpStr = GetCallbackValue("param__phone");
                    if (tmpStr != null)
                    {
                        _addressData_shipping.Phone = tmpStr;
                    }
                }

                // Persists the shipping address and customer, and updates the basket when needed.
                UpdateUser();
            }
        }

        /// <summary>
        /// Makes a saved address of the current customer the default shipping address; ids that are
        /// zero, negative, non-numeric or not in the customer's address list are ignored.
        /// </summary>
        protected void SelectUserShippingAddress()
        {
            long tmpAddrId = 0;

            if (_callBackData != null)
            {
                string tmpStr = string.Empty;

                RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();
                }

                tmpStr = GetCallbackValue("param__addressid");

                if (tmpStr != null && long.TryParse(tmpStr, out tmpAddrId))
                {
                    if (tmpAddrId > 0 && IsCustomerAddress(tmpAddrId))
                    {
                        // _shippingChangeRequest tells UpdateUser to move the basket to the new
                        // address and stops CreateXmlForShippingInfo from overriding the choice
                        // with a PayPal address.
                        if (tmpAddrId != _customerData.ShippingAddressId)
                        {
                            _shippingChangeRequest = true;
                        }

                        _customerData.ShippingAddressId = tmpAddrId;
                        _addressData_shipping = _address.GetItem(_customerData.ShippingAddressId);

                        // Recomputed from ids unless a new shipping address is being added.
                        if (_addingNewShippingAddress == false)
                        {
                            _shippingIsBillingAddress = ((_customerData.BillingAddressId == _customerData.ShippingAddressId) ? true : false);
                        }

                        UpdateUser();
                    }
                }
            }
        }

        /// <summary>
        /// Guest checkout state lives in Session: a bool flag set by the guestcheckout callback and
        /// a long customer id set when a guest account is created.
        /// </summary>
        protected void ClearGuestCheckoutId()
        {
            System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT_ID] = null;
        }
        protected void SetGuestCheckoutId(long customerid)
        {
            System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT_ID] = customerid;
        }
        /// <summary>
        /// Returns 0 when guest checkout is not allowed or no id is stored; the stored object is
        /// unboxed as long, matching what SetGuestCheckoutId writes.
        /// </summary>
        protected long GuestCheckoutId()
        {
            if(!this._allowGuestCheckout)
                return 0;
            if(System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT_ID] != null)
                return (long)System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT_ID];
            return 0;
        }
        protected void ClearGuestCheckout()
        {
            System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT] = null;
        }
        protected void SetGuestCheckout(bool flag)
        {
            System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT] = flag;
        }
        /// <summary>
        /// True only when guest checkout is allowed and Session holds a true flag.
        /// </summary>
        protected bool UsingGuestCheckout()
        {
            if (!this._allowGuestCheckout)
                return false;
            return ((System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT] != null) && (bool)System.Web.HttpContext.Current.Session[_CACHE__GUESTCHECKOUT]);
        }

        /// <summary>
        /// Deletes one of the customer's saved addresses; when it was the default shipping address,
        /// shipping falls back to the billing address, and a basket shipping to it is moved to the
        /// billing address too.
        /// </summary>
        protected void DeleteUserShippingAddress()
        {
            long tmpAddrId = 0;

            if (_callBackData != null)
            {
                string tmpStr = string.Empty;

                RecoverUserInfo();

                if (_customerData == null)
                {
                    _customerData = new CustomerData();
                }

                tmpStr = GetCallbackValue("param__addressid");

                if (tmpStr != null && long.TryParse(tmpStr, out tmpAddrId))
                {
                    // Ownership is checked against the customer's address list before deleting, so
                    // ids of other customers' addresses are ignored.
                    if (tmpAddrId > 0 && IsCustomerAddress(tmpAddrId))
                    {
                        //Delete the specified address first!
                        _address.Delete(tmpAddrId);

                        // The customer record and the cached address list are updated only when
                        // the deleted address was the default shipping address.
                        if (_customerData.ShippingAddressId == tmpAddrId)
                        {
                            //If selected address is the shipping address, update user's shipping address to billing address.
                            _customerData.ShippingAddressId = _customerData.BillingAddressId;
                            _customer.ChangeShippingAddress(_customerData.Id, _customerData.BillingAddressId);

                            //Remove deleted address from collection.
                            if (adl != null)
                            {
                                for (int i = 0; i < adl.Count; i++)
                                {
                                    if (adl[i].Id == tmpAddrId)
                                    {
                                        adl.RemoveAt(i);
                                        break;
                                    }
                                }
                            }
                        }
                        // The basket is checked separately because its shipping address can differ
                        // from the customer's default.
                        if (_basket != null && _basket.ShippingAddressId == tmpAddrId)
                        {
                            _basket.ShippingAddressId = _customerData.BillingAddressId;
                            _basket.SaveBasket();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Saves the shipping method chosen on the form; missing or non-numeric values leave it
        /// unchanged, and an unchanged id is skipped by SaveShippingMethodId.
        /// </summary>
        protected void UpdateUserShippingMethod()
        {
            long lTemp = 0;

            if (_callBackData != null)
            {
                string tmpStr = string.Empty;

                tmpStr = GetCallbackValue("param__methodselect");

                if (tmpStr != null && long.TryParse(tmpStr, out lTemp))
                {
                    SaveShippingMethodId(lTemp);
                }
            }
        }

        /// <summary>
        /// UpdateUser 
        /// </summary>
        protected void UpdateUser()
        {
            // Runs only on postbacks, which in ASP.NET includes client callbacks, so the callback
            // update methods reach this code.
            if (this.Page.IsPostBack)
            {
                if (_customer != null && _customerData != null)
                {
                    // A customer with no user name yet takes the email as user name.
                    if (_customerData.EmailAddress != null && _customerData.EmailAddress.Length > 0 &&
                        _customerData.UserName.Equals(string.Empty)) // only update if new user
                    {
                        _customerData.UserName = _customerData.EmailAddress;
                    }

                    // Existing customers have their addresses updated or added; new customers get
                    // an account, addresses and either a guest id or a login.
                    if (_customerData.Id > 0) //is Existing Account
                    {
                        // Same-address path: the billing address is saved and used for both
                        // default ids.
                        if (_shippingIsBillingAddress && !_addingNewShippingAddress) //simple copy
                        {
                            //BillingAddress
                            if (_addressData_billing.Id > 0)
                            {
                                _address.Update(_addressData_billing);
                            }
                            else
                            {
                                _address.Add(_addressData_billing, _customerData.Id);
                            }

                            //CustomerData
                            if (_allowGuestCheckout && UsingGuestCheckout())
                            {
                                // Guests only change address ids, while members are updated as a
                                // whole record including their language.
                                _customerData.BillingAddressId = _addressData_billing.Id;
                                _customerData.ShippingAddressId = _customerData.BillingAddressId;
                                _customer.ChangeBillingAddress(_customerData.Id, _addressData_billing.Id);
                                _customer.ChangeShippingAddress(_customerData.Id, _customerData.BillingAddressId);
                            }
                            else
                            {
                                _customerData.BillingAddressId = _addressData_billing.Id;
                                _customerData.ShippingAddressId = _customerData.BillingAddressId;
                                _customerData.LanguageId = GetUserLanguage();
                                _customer.Update(_customerData);
                            }

                            //CustomerBasket
                            if (_shippingChangeRequest && _customerData.ShippingAddressId != _basket.ShippingAddressId)
                            {
                                // When the request changed the shipping choice, the basket follows
                                // the billing address if both ids are now equal, and the shipping
                                // address otherwise.
                                if (_customerData.BillingAddressId == _customerData.ShippingAddressId) //now the same
                                {
                                    _basket.ShippingAddressId = _addressData_billing.Id;
                                }
                                else //now different
                                {
                                    _basket.ShippingAddressId = _addressData_shipping.Id;
                                }
                                _basket.SaveBasket();
                            }
                        }
                        else //different address
                        {
                            //BillingAddress
                            if (_addressData_billing.Id > 0)
                            {
                                // Different-address path: billing is saved first, then the
                                // shipping address is either added as new or updated.
                                _address.Update(_addressData_billing);
                            }
                            else
                            {
                                _address.Add(_addressData_billing, _customerData.Id);
                            }

                            //CustomerData
                            _customerData.BillingAddressId = _addressData_billing.Id;

                            // A newly added shipping address becomes the default shipping address
                            // and the basket's shipping address.
                            if (_addingNewShippingAddress)
                            {
                                _address.Add(_addressData_shipping, _customerData.Id);
                                _basket.ShippingAddressId = _addressData_shipping.Id;
                                _basket.SaveBasket();
                                _customerData.ShippingAddressId = _addressData_shipping.Id;
                                _customer.ChangeShippingAddress(_customerData.Id, _addressData_shipping.Id);
                            }
                            else
                            {
                                _address.Update(_addressData_shipping);
                                _customerData.ShippingAddressId = _addressData_shipping.Id;
                                // As above, guests only change the shipping id while members get a
                                // full update.
                                if (_allowGuestCheckout && UsingGuestCheckout())
                                {
                                    _customer.ChangeShippingAddress(_customerData.Id, _customerData.ShippingAddressId);
                                }
                                else
                                {
                                    _customerData.LanguageId = GetUserLanguage();
                                    _customer.Update(_customerData);
                                }
                                //CustomerBasket
                                if (_shippingChangeRequest)
                                {
                                    _basket.ShippingAddressId = _addressData_shipping.Id;
                                    _basket.SaveBasket();
                                }
                            }
                        }
                    }
                    else //is New Account
                    {
                        // New account path: an existing user with the same email stops a member
                        // sign-up with an alert, while a guest continues under a unique user name.
                        long adrsId = 0;
                        UserData existingUd = null;
                        Jallavik.Cms.User.UserCriteria uc = new Jallavik.Cms.User.UserCriteria();
                        uc.AddFilter(Jallavik.Cms.User.UserProperty.Email, CriteriaFilterOperator.EqualTo, _customerData.UserName);
                        // Searches users by email using the current user name, which was set from
                        // the email earlier.
                        existingUd = UserManager.GetList(uc).FirstOrDefault();

                        if (existingUd != null && existingUd.Id > 0)
                        {
                            // _alertMessage makes save_billinginfo_getnextpage show an alert
                            // instead of advancing.
                            if (!_allowGuestCheckout || !UsingGuestCheckout())
                            {
                                _alertMessage = string.Format(GetMessage(RES_MEMBR_EXISTS,"Username(email) {0} already exists!"), _customerData.UserName);
                                return;
                            }
                        }
                        if (existingUd != null && existingUd.Id > 0 && _allowGuestCheckout && UsingGuestCheckout())
                        {
                            // A guest whose email already exists gets a user name made of the
                            // email, a hyphen and a new GUID, so the account can still be created.
                            _customerData.UserName = _customerData.EmailAddress + "-" + Guid.NewGuid().ToString();
                            _customerData.DisplayName = _customerData.UserName;
                        }

                        _customerData.IsMembershipUser = true;
                        // Guest status is passed to Add so the created customer is marked as a
                        // guest account.
                        bool isGuest = _allowGuestCheckout && UsingGuestCheckout();
                        // With one address only billing is passed to Add; with separate addresses
                        // both are passed, and the basket later ships to the shipping one.
                        if (_shippingIsBillingAddress) //simple copy
                        {
                            _customerData.LanguageId = LanguageID;
                            _customerData.LanguageId = GetUserLanguage();
                            _customer.Add(_customerData, _addressData_billing, null, isGuest);
                            adrsId = _addressData_billing.Id;
                        }
                        else //different address
                        {
                            _customerData.LanguageId = LanguageID;
                            _customerData.LanguageId = GetUserLanguage();
                            _customer.Add(_customerData, _addressData_billing, _addressData_shipping, isGuest);
                            adrsId = _addressData_shipping.Id;
                        }
                        
                        // Guests get their new customer id recorded in Session; members are logged
                        // in with the new credentials and the basket is reassigned to them.
                        if(UsingGuestCheckout())
                            SetGuestCheckoutId(Customer.Id);
                        else {
                            //Login as New User
                            Login(_customerData.UserName, _customerData.Password);
                            _basket.UserId = _customerData.Id;
                        }

                        // Saves the basket with the address chosen above as its shipping address.
                        _basket.ShippingAddressId = adrsId;
                        _basket.SaveBasket();
                    }
                }
            }
        }

        /// <summary>
        /// True only when a basket exists and its calculated total is exactly 0; a calculator
        /// failure counts as not zero.
        /// </summary>
        protected bool IsZeroCost()
        {
            //
            // Check Zero Dollar Checkout
            //
            try
            {
                return ((_basket != null) && ((new decimal(0.00)) == BasketCalc.BasketTotal));
            }
            catch (Exception)
            {
                // Note: this happens when region/state was not provided.
                return false;
            }
        }

        /// <summary>
        /// Moves the wizard one step forward and returns true, unless the phase is already Complete
        /// or paging is blocked for a shopper who is not logged in. From ReviewOrder with a zero
        /// total it places the order directly instead of going to SubmitOrder.
        /// </summary>
        protected bool IncrementCurrentPhase()
        {
            ControlPhase currentPhase = CurrentPhase;

            // _ignoreNotLoggedInForWizardPaging is true, so anonymous shoppers may page as well.
            if (_ignoreNotLoggedInForWizardPaging || this.IsLoggedIn())
            {
                if (ControlPhase.Complete != currentPhase)
                {
                    if ((ControlPhase.ReviewOrder == CurrentPhase) && IsZeroCost())
                    {
                        PlaceOrder(null);
                    }
                    else
                    {
                        // Relies on the numeric order of ControlPhase; for example, BillingInfo
                        // (2) becomes ShippingInfo (3).
                        CurrentPhase = (ControlPhase)(((int)currentPhase) + 1);
                        // Baskets with only non-tangible items skip both shipping pages by
                        // recursion: from BillingInfo the phase goes to 3, the nested call moves
                        // it to 4, a further nested call moves it to ReviewOrder (5), and the
                        // second check here then sees 5 and stops.
                        if (_basket.HasTangibleItems == false && ControlPhase.ShippingInfo == CurrentPhase)
                        {
                            IncrementCurrentPhase(); //skipping shipping info page
                        }

                        if (_basket.HasTangibleItems == false && ControlPhase.ShippingMethodSelect == CurrentPhase)
                        {
                            IncrementCurrentPhase(); //skipping shipping method page
                        }
                    }
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Moves the wizard one step back and returns true when it moved; shipping pages are
        /// skipped for non-tangible baskets, and logged-in shoppers cannot go back past
        /// BillingInfo.
        /// </summary>
        protected bool DecrementCurrentPhase()
        {
            bool result = false;
            ControlPhase currentPhase = CurrentPhase;

            if (_ignoreNotLoggedInForWizardPaging || this.IsLoggedIn())
            {
                if (ControlPhase.BillingInfo != currentPhase)
                {
                    CurrentPhase = (ControlPhase)(((int)currentPhase) - 1);
                    // The method page is checked before the info page because it is met first
                    // going down: from ReviewOrder (5) a non-tangible basket goes 4, then 3, then
                    // lands on BillingInfo (2).
                    if (_basket.HasTangibleItems == false && ControlPhase.ShippingMethodSelect == CurrentPhase)
                    {
                        CurrentPhase = (ControlPhase)(((int)CurrentPhase) - 1); //skipping shipping method page
                    }
                    if (_basket.HasTangibleItems == false && ControlPhase.ShippingInfo == CurrentPhase)
                    {
                        CurrentPhase = (ControlPhase)(((int)CurrentPhase) - 1); //skipping shipping info page
                    }

                    result = true;
                    return result;
                }
            }
            // Anonymous shoppers (or any shopper when paging needs a login) step back one phase at
            // a time down to Login.
            if (!IsLoggedIn() && (int)currentPhase != 0)
            {
                CurrentPhase = (ControlPhase)(((int)currentPhase) - 1);
                // Returning to Login this way ends the guest checkout flag.
                if ((int)CurrentPhase == 0)
                {
                    ClearGuestCheckout();
                }
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Returns the billing or shipping address according to the same-as-billing flag,
        /// substituting a blank address so callers never get null.
        /// </summary>
        public AddressData GetDestinationAddress()
        {
            AddressData dest = null;

            if (_shippingIsBillingAddress)
            {
                dest = _addressData_billing;
            }
            else
            {
                dest = _addressData_shipping;
            }

            if (dest == null)
            {
                dest = new AddressData();
            }

            return dest;
        }

        /// <summary>
        /// Login is the starting and fallback phase throughout the control.
        /// </summary>
        protected ControlPhase GetDefaultPhase()
        {
            return ControlPhase.Login;
        }


        /// <summary>
        /// Reset the control state by going back to the first page of Checkout process.
        /// </summary>
        public void Reset() {
            // Both the current and the last completed phase go back to Login.
            CurrentPhase = GetDefaultPhase();
            SetLastCompletedPhase(GetDefaultPhase());
        }

        /// <summary>
        /// Redirects to the current URL without ending the response, so the lifecycle continues as
        /// with the postback login.
        /// </summary>
        protected void ReloadPage()
        {
            if (RunTime)
            {
                string _redirect = Page.Request.Url.ToString();
                Page.Response.Redirect(_redirect, false);
            }
        }

        /// <summary>
        /// Applies a phase named on the query string, by name in any case or by number; only
        /// outside callbacks and error states, with the wizard on and a parameter name set. Returns
        /// true only when the requested phase was applied.
        /// </summary>
        protected bool SetPhaseFromQuerystring()
        {
            bool result = false;

            if (RunTime && _enableWizard && DynamicPhaseParameter.Length > 0 && IsErrorState() == false && Page.IsCallback == false)
            {
                // The phase parameter is read from the current request's query string.
                string rawVal = System.Web.HttpContext.Current.Request.QueryString[DynamicPhaseParameter];

                if (rawVal != null && rawVal.Length > 0)
                {
                    ControlPhase selPhase = GetDefaultPhase(); //Default for invalid values
                    object eVal = null;

                    try
                    {
                        // Enum.Parse also accepts numbers: "3" gives ShippingInfo, while "42"
                        // parses but fails IsDefined below and leaves the phase unchanged.
                        eVal = Enum.Parse(typeof(ControlPhase), rawVal, true);

                        if (eVal != null && Enum.IsDefined(typeof(ControlPhase), eVal))
                        {
                            // Set CurrentPage to Specified Page
                            selPhase = (ControlPhase)eVal;

                            // A refused phase goes to the farthest allowed one instead; an
                            // anonymous shopper whose last completed phase is Login asking for
                            // ReviewOrder lands on BillingInfoEntry.
                            if (IsPhaseAllowed(selPhase))
                            {
                                CurrentPhase = selPhase;
                                result = true;
                            }
                            else
                            {
                                CurrentPhase = GetMaxJumpToPhase();
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // An unparsable name such as "abc" makes Enum.Parse throw, and the wizard
                        // returns to Login.
                        LogError(ex, "Checkout.SetPhaseFromQuerystring: Value out of range, value = " + rawVal);
                        CurrentPhase = GetDefaultPhase();
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Joins the non-empty address parts with ", " into one line for the drop-down, ending with
        /// "..." when the text reaches MaxChars. A null part makes the method log and return an
        /// empty string.
        /// </summary>
        protected string BuildDropDownText(AddressData ad)
        {
            string ddt = string.Empty;
            StringBuilder sb = null;
            bool eol = false;
            List<string> lines = null;
            // 40 characters by default.
            int MaxChars = _shippingAddressSelectMaxChars;
            try
            {
                if (ad != null)
                {
                    lines = new List<string>();
                    if (ad.Name.Length > 0) lines.Add(ad.Name);
                    if (ad.Company.Length > 0) lines.Add(ad.Company);
                    if (ad.AddressLine1.Length > 0) lines.Add(ad.AddressLine1);
                    if (ad.AddressLine2.Length > 0) lines.Add(ad.AddressLine2);
                    if (ad.City.Length > 0) lines.Add(ad.City);
                    if (ad.Region.Name.Length > 0) lines.Add(ad.Region.Name);
                    if (ad.PostalCode.Length > 0) lines.Add(ad.PostalCode);
                    if (ad.Country.Name.Length > 0) lines.Add(ad.Country.Name);

                    sb = new StringBuilder();
                    for (int i = 0; i < lines.Count; i += 1)
                    {
                        // A first part longer than the limit is cut to exactly MaxChars before
                        // "..." is added.
                        if (sb.Length == 0) //first line
                        {
                            sb.Append(lines[i]);
                            if (sb.Length >= MaxChars)
                            {
                                sb.Length = MaxChars;
                                eol = true;
                                break;
                            }
                        }
                        else if ((sb.Length + lines[i].Length) >= MaxChars) //reached MaxChars
                        {
                            // The check counts the next part but not its two-character separator;
                            // parts of 9, 15 and 10 characters give 9, then 26, then 38
                            // characters, and a further part of 9 stops the line since 38 + 9
                            // reaches 40.
                            eol = true;
                            break;
                        }
                        else //fits Max
                        {
                            sb.Append(", " + lines[i]);
                        }
                    }
                    if (eol == true)
                    {
                        sb.Append("...");
                    }

                    ddt = sb.ToString();
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
            finally
            {
                sb = null;
                lines = null;
            }
            return ddt;
        }

        protected bool ValidateBillingInfo()
        {
            bool result = false;

            if (_addressData_billing != null)
            {
                try
                {
                    result = true;
                    result = result && (_addressData_billing.Name.Length > 0);
                    result = result && (_addressData_billing.AddressLine1.Length > 0);
                    result = result && (_addressData_billing.City.Length > 0);
                    result = result && (_addressData_billing.Country != null && _addressData_billing.Country.Id > 0);
                    result = result && (_addressData_billing.Region != null && (_addressData_billing.Region.Id > 0 || _addressData_billing.Region.Id == -1));
                    result = result && (_addressData_billing.PostalCode.Length > 0);
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    result = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Same rules as ValidateBillingInfo applied to the shipping address.
        /// </summary>
        protected bool ValidateShippingInfo()
        {
            bool result = false;

            if (_addressData_shipping != null)
            {
                try
                {
                    result = true;
                    result = result && (_addressData_shipping.Name.Length > 0);
                    result = result && (_addressData_shipping.AddressLine1.Length > 0);
                    result = result && (_addressData_shipping.City.Length > 0);
                    result = result && (_addressData_shipping.Country != null && _addressData_shipping.Country.Id > 0);
                    result = result && (_addressData_shipping.Region != null && (_addressData_shipping.Region.Id > 0 || _addressData_shipping.Region.Id == -1));
                    result = result && (_addressData_shipping.PostalCode.Length > 0);
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    result = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Validates the raw callback fields: phone, email and password must be non-empty only when
        /// they are sent, the address fields must always be present and non-empty, and the name
        /// must be either param__name or both first and last names. With no callback data it
        /// returns false.
        /// </summary>
        protected bool ValidateCB_BillingInfo()
        {
            bool result = false;

            if (_callBackData != null)
            {
                try
                {
                    result = true;
                    result = result && (GetCallbackValue("param__phone") != null ? GetCallbackValue("param__phone").Length > 0 : true);
                    result = result && (GetCallbackValue("param__emailaddress") != null ? GetCallbackValue("param__emailaddress").Length > 0 : true);
                    result = result && (GetCallbackValue("param__password") != null ? GetCallbackValue("param__password").Length > 0 : true);
                    result = result && (GetCallbackValue("param__addressline1") != null && GetCallbackValue("param__addressline1").Length > 0);
                    result = result && (GetCallbackValue("param__city") != null && GetCallbackValue("param__city").Length > 0);
                    result = result && (GetCallbackValue("param__regionselect") != null && GetCallbackValue("param__regionselect").Length > 0);
                    result = result && (GetCallbackValue("param__postalcode") != null && GetCallbackValue("param__postalcode").Length > 0);
                    result = result && (GetCallbackValue("param__countryselect") != null && GetCallbackValue("param__countryselect").Length > 0);

                    if (GetCallbackValue("param__name") != null)
                    {
                        result = result && (GetCallbackValue("param__name") != null && GetCallbackValue("param__name").Length > 0);
                    }
                    else
                    {
                        result = result && (GetCallbackValue("param__firstname") != null && GetCallbackValue("param__firstname").Length > 0);
                        result = result && (GetCallbackValue("param__lastname") != null && GetCallbackValue("param__lastname").Length > 0);
                    }
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    result = false;
                }
            }
            return result;
        }

        protected bool ValidateCB_ShippingInfo()
        {
            bool result = false;

            return result;
        }

        /// <summary>
        /// A member login counts only when the user id is positive; a guest id counts too. With SSL
        /// required and compliance mode on, the member login is cross-checked against the secure
        /// and non-secure login cookies.
        /// </summary>
        protected bool IsLoggedIn()
        {
            bool isLoggedIn = (_userApi != null && _userApi.UserId > 0);
            bool isGuest = GuestCheckoutId() > 0;
            if (IsSSLRequired && Connection.api.RequestInformationRef.CommerceSettings.ComplianceMode)
            {
                bool resetLogin = false;

                // A member login needs the secure cookie present with a positive user id in it;
                // otherwise the state is reset.
                if (isLoggedIn) //using http(false)
                {
                    bool isSecure = (HttpContext.Current.Request.Cookies["ecmSecure"] != null && EkFunctions.ReadDbLongNumber(Cms.CommonApiBase.GetEcmCookie(true)["user_id"], 0) > 0);

                    if (isLoggedIn != isSecure)
                    {
                        resetLogin = true;
                    }
                }
                else //using https
                {
                    // A user id in the non-secure cookie while no login is known here also counts
                    // as a mismatch.
                    bool isSecure = (EkFunctions.ReadDbLongNumber(Cms.CommonApiBase.GetEcmCookie(false)["user_id"], 0) > 0);

                    if (isLoggedIn != isSecure)
                    {
                        resetLogin = true;
                    }
                }

                if (resetLogin)
                {
                    isLoggedIn = false; //reset flag

                    // Session is written directly, so PhaseChange does not fire; the wizard shows
                    // the empty-basket page and the login cookies expire now.
                    HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] = ControlPhase.Error_EmptyBasket;
                    HttpContext.Current.Session[_CACHE__LAST_COMPLETED_WIZARD_PAGE] = null;
                    HttpContext.Current.Response.Cookies["ecm"].Expires = DateTime.UtcNow;
                    HttpContext.Current.Response.Cookies["ecmSecure"].Expires = DateTime.UtcNow;
                }
            }
            // Guests count as logged in even after a reset, since only the member flag is cleared.
            return isLoggedIn || isGuest;
        }

        /// <summary>
        /// Checks basket inventory through OrderApi and stores any failure messages in
        /// _cartValidationErrorMessage; returns false for an empty cart, an invalid inventory or
        /// any exception.
        /// </summary>
        public bool ValidateCart()
        {
            _cartValidationErrorMessage = string.Empty;

            ValidationResults results = null;

            try
            {
                if (IsCartEmpty() == true)
                {
                    return false;
                }

                OrderApi validate = new OrderApi();
                results = validate.ValidateOrderInventory(_basket);
                
                if (!results.IsValid)
                {
                    _cartValidationErrorMessage = EkFunctions.GetAllValidationMessages(results);
                    return false;
                }
                
                // A tangible basket that reaches SubmitOrder without a shipping method is sent
                // back to method selection.
                if (true == _basket.HasTangibleItems && ControlPhase.SubmitOrder == CurrentPhase && _basket.ShippingMethodId == 0)
                {
                    CurrentPhase = ControlPhase.ShippingMethodSelect;
                }
                
                return true;
            }
            catch (Exception ex)
            {
                LogError(ex);
                return false;
            }
            finally
            {
                results = null; // cleanup
            }
        }

        #region (Private) Members

        /// <summary>
        /// PayPal is required when it is allowed at run time and Session already holds both PayPal
        /// values, meaning the shopper is returning from PayPal.
        /// </summary>
        private bool RequiresPayPalPayment(bool payPalPaymentAllowed)
        {
            if (payPalPaymentAllowed && RunTime && PayPalPayerId() != "" && PayPalPayerToken() != "")
                return true;
            return false;
        }

        /// <summary>
        /// The Session key combines a fixed prefix with the visitor id, so each visitor's PayPal
        /// data is kept apart; returns "" when absent, empty or at design time.
        /// </summary>
        private string PayPalPayerToken()
        {
            if (RunTime && (System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_TOKEN + CommonApi.GetVisitorID(Page)] != null) && ((string)System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_TOKEN + CommonApi.GetVisitorID(Page)] != ""))
            {
                return (string)System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_TOKEN + CommonApi.GetVisitorID(Page)];
            }
            return "";
        }

        private string PayPalPayerId()
        {
            if (RunTime && (System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_PAYERID + CommonApi.GetVisitorID(Page)] != null) && ((string)System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_PAYERID + CommonApi.GetVisitorID(Page)] != ""))
            {
                return (string)System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_PAYERID + CommonApi.GetVisitorID(Page)];
            }
            return "";
        }

        /// <summary>
        /// Reads the stored phase and, unless called from the setter, corrects it for login state,
        /// syncs the basket shipping address, captures PayPal return values from the query string
        /// and, under compliance mode, resets state for a request without the secure cookie.
        /// </summary>
        private ControlPhase GetCurrentPhase(bool fromSetCurrentPhase)
        {
            ControlPhase retPhase = GetDefaultPhase();

            if (RunTime)
            {
                try
                {
                    if (!fromSetCurrentPhase)
                    {
                        // Login has value 0, so this initializes a missing value or a negative one
                        // through the setter.
                        if (System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] == null || (int)((ControlPhase)System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER]) < (int)GetDefaultPhase())
                        {
                            CurrentPhase = retPhase;
                        }
                    }
                    retPhase = (ControlPhase)System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER];
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    retPhase = GetDefaultPhase(); //Default
                }

                try
                {
                    if (!fromSetCurrentPhase)
                    {
                        if (!fromSetCurrentPhase && IsLoggedIn())
                        {
                            // Logged-in shoppers on Login or BillingInfoEntry are moved to
                            // BillingInfo, since those steps only serve anonymous shoppers.
                            if ((int)retPhase == 0 || retPhase == ControlPhase.BillingInfoEntry)
                            {
                                retPhase = ControlPhase.BillingInfo;
                                CurrentPhase = retPhase;
                            }
                        }
                        // Anonymous shoppers past the first two steps are sent back to Login
                        // through the setter.
                        if (IsLoggedIn() == false && (int)retPhase != 0 && retPhase != ControlPhase.BillingInfoEntry)
                        {
                            CurrentPhase = ControlPhase.Login;
                        }
                        // A logged-in shopper on ShippingInfo whose basket has no shipping address
                        // gets the customer's default shipping address saved to the basket.
                        if (IsLoggedIn() && retPhase == ControlPhase.ShippingInfo && _basket != null && _basket.ShippingAddressId == 0)
                        {
                            _basket.ShippingAddressId = _customerData.ShippingAddressId;
                            _basket.SaveBasket();
                        }
                    }
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    retPhase = GetDefaultPhase(); //Default
                }
                
                // PayPal return parameters are captured only on the entry, billing and payment
                // phases.
                if(retPhase == ControlPhase.BillingInfoEntry || (int)retPhase == 0 || retPhase == ControlPhase.BillingInfo || retPhase == ControlPhase.SubmitOrder){
                    // The TOKEN and PayerID values from the return URL are stored per visitor for
                    // CreateXmlForPayPal and ProcessOrder.
                    if (System.Web.HttpContext.Current.Request.QueryString["TOKEN"] != null && System.Web.HttpContext.Current.Request.QueryString["PayerID"] != null)
                    {
                        System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_TOKEN + CommonApi.GetVisitorID(Page)] = HttpContext.Current.Request.QueryString["TOKEN"];
                        System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_PAYERID + CommonApi.GetVisitorID(Page)] = HttpContext.Current.Request.QueryString["PayerID"];                    
                    }
                }
                
                // With SSL required, compliance mode on and guests not allowed, a logged-in
                // request without the secure cookie past the entry steps clears the phase, expires
                // both cookies and logs the user out.
                if (IsSSLRequired && IsLoggedIn() && Connection.api.RequestInformationRef.CommerceSettings.ComplianceMode //ComplianceMode
                    && RunTime && !AllowGuestCheckout && (HttpContext.Current.Request.Cookies["ecmSecure"] == null )
                    && (int)retPhase != 0 && retPhase != ControlPhase.BillingInfoEntry)
                {
                    //Request is not SSL, reset all states
                    HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] = null;
                    HttpContext.Current.Response.Cookies["ecm"].Expires = DateTime.UtcNow;
                    HttpContext.Current.Response.Cookies["ecmSecure"].Expires = DateTime.UtcNow;
                    Connection.api.EkUserRef.LogOutUser(Connection.UserID(), Cms.CommonApiBase.GetEcmCookie(true)["site_id"]);
                }
            }
            return retPhase;
        }

        /// <summary>
        /// Takes the first space-separated token: "Ana Maria Lopez" gives "Ana", and a leading
        /// space gives an empty string.
        /// </summary>
        protected string GetEstimatedFirstName(string fullName)
        {
            string[] names = fullName.Split(new char[] { ' ' });
            return names[0];
        }

        /// <summary>
        /// Picks the first positive value of user language, content language and then the default
        /// content language; the designer uses LanguageID.
        /// </summary>
        protected int GetUserLanguage()
        {
            if (DesignTime)
                return LanguageID;
            
            if (Connection.api.UserLanguage > 0)
                return Connection.api.UserLanguage;
            else if (Connection.api.ContentLanguage > 0)
                return Connection.api.ContentLanguage;
            else
                return Connection.api.DefaultContentLanguage;
        }

        /// <summary>
        /// Joins every token after the first: "Ana Maria Lopez" gives "Maria Lopez", while a single
        /// word such as "Cher" is returned as the last name too.
        /// </summary>
        protected string GetEstimatedLastName(string fullName)
        {
            string[] names = fullName.Split(new char[] { ' ' });
            if (names.Length > 1)
            {
                return String.Join(" ", names, 1, names.Length - 1);
            }
            else
            {
                return names[0];
            }
        }

        /// <summary>
        /// Rebuilds the absolute URL of the current page without its query string, used to reload
        /// the page after a billing save.
        /// </summary>
        protected string GetBasePath()
        {
            string portStr = (HttpContext.Current.Request.Url.Port == 80) ? string.Empty : ":" + HttpContext.Current.Request.Url.Port;
            string tmpStr =  HttpContext.Current.Request.Url.Scheme + "://" + HttpContext.Current.Request.Url.Host + portStr + HttpContext.Current.Request.RawUrl;
            // Everything from the first "?" on is removed.
            int i = tmpStr.IndexOf("?"); //Strip off any ?query=string here!

            if (i > 0)
            {
                return tmpStr.Substring(0, i);
            }
            else
            {
                return tmpStr;
            }
        }
        /// <summary>
        /// Returns null when the key is missing, or the HTML-encoded value otherwise; callers treat
        /// null as "field not sent".
        /// </summary>
        protected string GetCallbackValue(string key)
        {
            string val = string.Empty;

            try
            {
                val = _callBackData[key];

                if (val != null) //HTML Encode all callback retrieved data.
                {
                    val = Jallavik.Cms.Common.EkFunctions.HtmlEncode(val);
                }
            }
            catch (Exception e)
            {
                LogError(e, "Unhandled Exception in MyAccount.GetCallbackValue: ");
                // A failure such as a null _callBackData yields "" instead of null, which callers
                // treat as a field that was sent empty.
                val = string.Empty;
            }

            return val;
        }

        /// <summary>
        /// Checks ownership by loading the customer's full address list on every call; false when
        /// there is no saved customer.
        /// </summary>
        private bool IsCustomerAddress(long addressId)
        {
            if (_customerData == null || _customerData.Id <= 0)
            {
                return false;
            }
            if (_address == null) _address = new AddressApi();
            // The list may be null, and entries inside it may be null; both are handled.
            List<AddressData> addresses = _address.GetList(_customerData.Id);
            return addresses != null && addresses.Exists(a => a != null && a.Id == addressId);
        }

        #endregion

        #region RaiseCallbackEvent and GetCallbackResult

        /*
         * Note: Response.Flush not allowed CallbackEvent
         * Asynchronous communication using client callbacks
         * ASP.NET introduces the ClientCallback framework to allow an asynchronous call to go back to the Web server, execute Web form event code specific to the content of the callback, and update the client contents without reloading the page.
         */
        public string GetCallbackResult()
        {
            // The browser-side handler expects this fixed prefix before the packet built by
            // RaiseCallbackEvent.
            return (RES_JALLAVIK_CALLBACK_PACKET_START + _callbackresult);
        }

        /// <summary>
        /// Handles one client callback: parses the arguments, runs the opcode's update, rebuilds
        /// the affected markup and builds the packet "1|&lt;script length&gt;|&lt;html
        /// length&gt;|&lt;panel selector&gt;|1|&lt;script&gt;&lt;html&gt;". A failure switches to
        /// the error phase and the next pass renders the error page, with at most four passes as in
        /// BuildCheckoutUI.
        /// </summary>
        public void RaiseCallbackEvent(String eventArgs)
        {
            bool retry;
            int retryCount = 0;
            string opcode = string.Empty;

            // The argument string goes through FireFilterAjax before it is parsed.
            eventArgs = FireFilterAjax(eventArgs);

            do
            {
                retry = false;
                try
                {
                    string syncSig = "1";
                    string contentSize = "1";
                    string callbackSize = "0";
                    string contentPanelId = string.Empty;

                    string fragmentScript = string.Empty;
                    string fragmentHtml = string.Empty;

                    // Text is cleared so each BuildOutput call yields only this pass's markup.
                    this.Text = string.Empty;

                    // In an error state the arguments are not processed; the whole control is
                    // re-rendered into its outer container.
                    if (IsErrorState() == true)
                    {
                        contentPanelId = "#JallavikCheckout_" + ClientID;
                        BuildOutput();

                        fragmentHtml = Text;
                    }
                    else
                    {
                        _callBackData = HttpUtility.ParseQueryString(eventArgs);
                        _callbackresult = string.Empty;
                        // Identity and basket are reloaded because callback state may differ from
                        // what OnInit saw.
                        SelectUserID();
                        RecoverUserInfo();

                        if (GetCallbackValue("__opcode") != null)
                        {
                            opcode = GetCallbackValue("__opcode");
                            if (opcode != null && opcode.Length > 0)
                            {
                                // The "editaddress" prefix is matched case-insensitively and the
                                // trailing number becomes the 1-based address index:
                                // "editaddress2" edits the second address.
                                if (opcode.ToLower().Contains("editaddress"))
                                {
                                    _editAddressIndex = int.Parse(opcode.Substring("editaddress".Length));
                                    opcode = "editaddress";
                                }

                                // Opcode names are matched case-sensitively here, and an unknown
                                // opcode produces an empty packet.
                                switch (opcode)
                                {
                                    // Login is handled by the postback form in HandlePostback, not
                                    // by callback.
                                    case "logcustomerin":
                                        break;

                                    // Navigation opcodes change the phase and re-render the wizard
                                    // body selected by the WizardMode class.
                                    case "nextpage":
                                        IncrementCurrentPhase();
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                        BuildOutput();

                                        fragmentHtml = Text;
                                        break;

                                    case "prevpage":
                                        DecrementCurrentPhase();
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                        BuildOutput();

                                        fragmentHtml = Text;
                                        break;

                                    case "rebuildpage":
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                        BuildOutput();

                                        fragmentHtml = Text;
                                        break;

                                    // Saving billing re-renders only the billing section; without
                                    // the wizard the phase also advances.
                                    case "save_billinginfo":
                                        UpdateUserBillingInfo();
                                        _supressFragmentContainer = true;
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_BillingInfo";

                                        if (_enableWizard)
                                        {
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        else
                                        {
                                            IncrementCurrentPhase();
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }

                                        break;

                                    // Only in wizard mode: on success the phase advances, is
                                    // recorded as last completed, and the browser reloads the
                                    // page; an alert from UpdateUser keeps the shopper on the
                                    // form.
                                    case "save_billinginfo_getnextpage":
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_BillingInfo";

                                        if (_enableWizard)
                                        {

                                            UpdateUserBillingInfo();
                                            // The alert text comes from UpdateUser, for example
                                            // when the email already belongs to a member.
                                            if (!string.IsNullOrEmpty(_alertMessage))
                                            {
                                                fragmentScript = "Jallavik_Ecommerce_CheckoutClass.GetObject('"
                                                    + ClientID + "').ShowMutableClearBusy();$jallavik(\".JallavikCheckout_waitCreatingAccountMessageContainer\").hide();alert('" 
                                                    + _alertMessage + "');";
                                            }
                                            else
                                            {
                                                IncrementCurrentPhase();
                                                SetLastCompletedPhase(CurrentPhase);
                                                // Only a script is returned here, so no HTML
                                                // replaces the panel and the browser reloads the
                                                // page instead.
                                                fragmentScript = "location.href='" +  GetBasePath() + "'"; // at order complete, should refresh the page.
                                            }
                                               
                                        }
                                        break;

                                    // Saving shipping re-renders the shipping section, forcing the
                                    // ShippingInfo phase when the wizard is off.
                                    case "save_shippinginfo":
                                        UpdateUserShippingInfo();
                                        _supressFragmentContainer = true;
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_ShippingInfo";

                                        if (_enableWizard)
                                        {
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        else
                                        {
                                            CurrentPhase = ControlPhase.ShippingInfo;
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        break;

                                    // Saves the shipping form, then shows the next wizard step.
                                    case "save_shippinginfo_getnextpage":
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_ShippingInfo";

                                        if (_enableWizard)
                                        {
                                            UpdateUserShippingInfo();
                                            IncrementCurrentPhase();
                                            contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        break;

                                    // Saves the chosen method (dropping the cached calculator if
                                    // it changed) before moving forward or, in the next case,
                                    // backward.
                                    case "save_shipmethod_nextpage":
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_ShippingInfo";

                                        if (_enableWizard)
                                        {
                                            UpdateUserShippingMethod();
                                            IncrementCurrentPhase();
                                            contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        break;

                                    case "save_shipmethod_prevpage":
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_ShippingInfo";

                                        if (_enableWizard)
                                        {
                                            UpdateUserShippingMethod();
                                            DecrementCurrentPhase();
                                            contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        break;

                                    // Places the order and renders the result; authorization and
                                    // expired-card failures become alerts, while any other
                                    // exception reaches the outer catch and the error page.
                                    case "submitcustomerorder":
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_SubmitOrder";

                                        try
                                        {
                                            if (_enableWizard)
                                            {
                                                ProcessOrder();
                                                contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                                BuildOutput();
                                                fragmentHtml = Text;
                                            }
                                            else
                                            {
                                                ProcessOrder();
                                                BuildOutput();
                                                fragmentHtml = Text;
                                            }
                                        }
                                        catch (Jallavik.Cms.Commerce.Exceptions.AuthorizationException axe)
                                        {
                                            // The reason is also kept in
                                            // _authorizationErrorMessage; the alert falls back to
                                            // a generic message when the exception has none.
                                            LogError(axe, "Authorization Exception in Checkout: ");
                                            _authorizationErrorMessage = axe.Message;

                                            fragmentHtml = string.Empty;
                                            fragmentScript = "Jallavik_Ecommerce_CheckoutClass.GetObject('" + ClientID + "').ShowMutableClearBusy();alert('" +
                                                (((axe.Message != null) && (axe.Message.Length > 0)) ? axe.Message : GetMessage("msg authorization failure")) + "');";
                                        }
                                        catch (Jallavik.Cms.Commerce.Exceptions.Payment.CreditCard.CardExpiredException ex)
                                        {
                                            // An expired card produces a localized alert and no
                                            // HTML, so the form stays as it is.
                                            LogError(ex, "Checkout.RaiseCallbackEvent: opcode = " + opcode + " (CardExpiredException)");     // Error...

                                            fragmentHtml = string.Empty;
                                            fragmentScript = "Jallavik_Ecommerce_CheckoutClass.GetObject('" + ClientID + "').ShowMutableClearBusy();alert('" +
                                                GetMessage("msg expired credit card") + "');";
                                        }
                                        break;

                                    // Returns only the region list for a country, for a container
                                    // id and a positive numeric country id sent by the form; other
                                    // input yields an empty packet.
                                    case "getsubfragment_regions":
                                        {
                                            string containerId = GetCallbackValue("param__containerid");
                                            string countryId = GetCallbackValue("param__countryid");
                                            int nCountryId = 0;

                                            if (containerId != null && containerId.Length > 0
                                                && countryId != null
                                                && int.TryParse(countryId, out nCountryId)
                                                && nCountryId > 0)
                                            {
                                                // The region-only document is loaded first and then
                                                // rendered by BuildCheckoutUI.
                                                CreateXmlSubfragment_Regions(nCountryId);
                                                BuildCheckoutUI();

                                                fragmentHtml = Text;

                                                // A bare id gets a "#" prefix so it works as a
                                                // selector: "regionSelect" becomes "#regionSelect".
                                                if (containerId.StartsWith("#") == false)
                                                {
                                                    containerId = "#" + containerId;
                                                }

                                                contentPanelId = containerId;
                                                // The script re-enables the container element once
                                                // its new content is in place.
                                                fragmentScript = "$jallavik('" + containerId + "').removeAttr('disabled');";
                                            }
                                        }
                                        break;

                                    // A picked address moves the wizard straight to shipping
                                    // method selection.
                                    case "select_shippingaddress":
                                        SelectUserShippingAddress();
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                        CurrentPhase = ControlPhase.ShippingMethodSelect;
                                        BuildOutput();
                                        fragmentHtml = Text;
                                        break;

                                    // After deleting an address the shipping section is
                                    // re-rendered with the updated list.
                                    case "delete_shippingaddress":
                                        DeleteUserShippingAddress();
                                        _supressFragmentContainer = true;
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_ShippingInfo";

                                        if (_enableWizard)
                                        {
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        else
                                        {
                                            CurrentPhase = ControlPhase.ShippingInfo;
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        break;

                                    case "editaddress":
                                        CurrentPhase = ControlPhase.EditAddress;
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                        BuildOutput();
                                        fragmentHtml = Text;
                                        break;

                                    // Starts a guest checkout: the Session flag is set and the
                                    // account entry step is shown.
                                    case "guestcheckout":
                                        SetGuestCheckout(true);
                                        CurrentPhase = ControlPhase.BillingInfoEntry;
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                        BuildOutput();
                                        fragmentHtml = Text;
                                        break;

                                    // update saves the address and makes it the shipping address
                                    // before going to method selection; return saves without
                                    // marking and goes back to the list; cancel saves nothing.
                                    case "update_shippingaddress":
                                    case "return_shippingaddress":
                                    case "cancelupdate_shippingaddress":
                                        if (opcode != "cancelupdate_shippingaddress")
                                        {
                                            UpdateAddressInfo(opcode == "update_shippingaddress");
                                        }

                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_WizardMode";
                                        if (opcode == "update_shippingaddress")
                                        {
                                            CurrentPhase = ControlPhase.ShippingMethodSelect;
                                        }
                                        else
                                        {
                                            CurrentPhase = ControlPhase.ShippingInfo;
                                        }
                                        BuildOutput();
                                        fragmentHtml = Text;
                                        break;

                                    // The flags are set before UpdateUserShippingInfo so it builds
                                    // a new blank address, which UpdateUser then adds instead of
                                    // overwriting billing.
                                    case "add_shippingaddress":
                                        _addingNewShippingAddress = true;
                                        this._shippingIsBillingAddress = false;
                                        UpdateUserShippingInfo();
                                        _supressFragmentContainer = true;
                                        contentPanelId = "#JallavikCheckout_" + ClientID + " .JallavikCheckout_ShippingInfo";

                                        if (_enableWizard)
                                        {
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }
                                        else
                                        {
                                            CurrentPhase = ControlPhase.ShippingInfo;
                                            BuildOutput();
                                            fragmentHtml = Text;
                                        }

                                        break;
                                }
                            }
                        }
                    }

                    // Lengths let the client split the combined tail into script and HTML:
                    // contentSize is the script length, callbackSize the HTML length.
                    callbackSize = fragmentHtml.Length.ToString();
                    contentSize = fragmentScript.Length.ToString();

                    _callbackresult = syncSig + "|" +
                                      contentSize + "|" +
                                      callbackSize + "|" +
                                      contentPanelId + "|" +
                                      syncSig + "|" +
                                      fragmentScript + fragmentHtml;
                }
                catch (Exception ex)
                {
                    // The error message follows the same ShowErrorDetails rule as page builds, and
                    // the retry renders the error page.
                    LogError(ex, "Checkout.RaiseCallbackEvent: opcode = " + opcode);     // Error...
                    _errorMessage = ShowErrorDetails ? ex.Message : FriendlyErrorMessage;
                    CurrentPhase = ControlPhase.Error_UnhandledException;
                    retry = true;
                }

            } while (retry && retryCount++ < 3);

        }

        #endregion

        #region Delegates & Events

        /// <summary>
        /// Delegate types for the four public events raised during phase changes, login, order
        /// placement and PayPal responses.
        /// </summary>
        public delegate void PhaseChangeEventHandler(object sender, PhaseChangeEventArgs e);
        public delegate void PostLoginEventHandler(object sender, PostLoginEventArgs e);
        public delegate void PostOrderEventHandler(object sender, PostOrderEventArgs e);
        public delegate void PayPalResponseEventHandler(object sender, PayPalResponseEventArgs e);

        #endregion

        #endregion

        #region External Variables

        /// <summary>
        /// Set by the add_shippingaddress callback or when "same as billing" is turned off; it
        /// stops the same-as-billing flag from being recomputed and makes UpdateUser add the
        /// shipping address instead of updating it.
        /// </summary>
        private bool _addingNewShippingAddress;
        /// <summary>
        /// 1-based position of the address being edited, set from the editaddress opcode and
        /// decremented by CreateXmlForEditAddress.
        /// </summary>
        private int _editAddressIndex = 1;

        #endregion

        #region Private Members
        /// <summary>
        /// Backs IsSSLRequired, which drives the SSL redirect in Fill and the compliance cookie
        /// checks.
        /// </summary>
        private bool _sslRequired;
        /// <summary>
        /// Backs ShowErrorDetails.
        /// </summary>
        private bool _showErrorDetails;
        /// <summary>
        /// The express checkout details fetched in this build; the billing and shipping builders
        /// skip PayPal reconciliation while it is null.
        /// </summary>
        private PayPalResponse paypalResponse = null;
        /// <summary>
        /// PayPal address built from the response, shared by the billing and shipping builders in
        /// the same build.
        /// </summary>
        private AddressData paypalAddress;
        /// <summary>
        /// Cached address list of the current customer; the shipping info builder clears it after
        /// use so the next build reloads it.
        /// </summary>
        private List<AddressData> adl;
        /// <summary>
        /// Accepted card types, loaded once and shared by the payment form and payment resolution.
        /// </summary>
        private List<CreditCardTypeData> ccTypes;
        /// <summary>
        /// Set when the shopper picks a different shipping address; it changes how UpdateUser
        /// updates the basket and whether a PayPal address may become the default.
        /// </summary>
        private bool _shippingChangeRequest;
        /// <summary>
        /// Backs AllowGuestCheckout; every guest helper checks it first.
        /// </summary>
        private bool _allowGuestCheckout;
        /// <summary>
        /// Passed to OrderApi.PlaceOrder as the order's special instructions.
        /// </summary>
        private string _specialinstructions = "";
        /// <summary>
        /// Request host captured in the constructor for the placed order.
        /// </summary>
        private string _httphost = "";
        /// <summary>
        /// Backing values for the style, image and template URL properties, all emitted into the
        /// XML or scripts.
        /// </summary>
        private string _stylesheet = string.Empty;
        private string _ajaxImage = string.Empty;
        private string _urlBasket = string.Empty;
        private string _urlHistory = string.Empty;
        private string _urlShopping = string.Empty;
        private string _urlRecoverPassword = string.Empty;
        /// <summary>
        /// Default query-string parameter name for phase selection.
        /// </summary>
        private string _queryStringPhaseParamName = "phase";
        /// <summary>
        /// Character limit used by BuildDropDownText for address summaries.
        /// </summary>
        private int _shippingAddressSelectMaxChars = 40;
        /// <summary>
        /// With this true, IncrementCurrentPhase and DecrementCurrentPhase page for shoppers who
        /// are not logged in.
        /// </summary>
        private bool _ignoreNotLoggedInForWizardPaging = true;
        /// <summary>
        /// Backs ValidatePhase; false makes IsPhaseAllowed accept any phase.
        /// </summary>
        private bool _validatePhase = true;
        /// <summary>
        /// Starts as a card payment, which is one of the two types GetPaymentMethod resolves from
        /// the submitted form values.
        /// </summary>
        private PaymentMethod _paymentMethod = new CreditCardPayment();
        #endregion

    }

}
