/*
 * Defines the content-targeting rule templates and exports each one through MEF under the
 * IRuleTemplate contract, with an Order value that a catalog can use to sort them for the UI. Each
 * template has a text pattern with {placeholders}, a title, and a Fields dictionary that is built
 * and cached the first time it is read. Evaluate reads the rule's stored settings from rule.Values
 * by the same keys that Fields declares. It takes a live value from the visitor's referrer, query
 * string, cookies or detected device, and either hands both to an operator field or matches device
 * Ids directly. Localized strings come from an EkMessageHelper created from the current request
 * information each time one is needed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Web;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    #region Export Attribute
    /// <summary>
    /// Attribute used to export rule templates so they can be found in assembly catalogs.
    /// </summary>
    [MetadataAttribute]
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class ExportRuleTemplateAttribute : ExportAttribute
    {
        /// <summary>
        /// Creates a new instance of <see cref="ExportRuleTemplateAttribute"/>.
        /// </summary>
        public ExportRuleTemplateAttribute()
            : base(typeof(IRuleTemplate))
        {
        }

        /// <summary>
        /// The sort order of the rule when listed in UI.
        /// </summary>
        public Int32 Order { get; set; }
    }
    #endregion

    #region Referrer Rule Templates
    /// <summary>
    /// The MetadataAttribute on ExportRuleTemplateAttribute publishes Order as export metadata. The
    /// values 1100 through 1550 put the search engine templates first, then referrer host, query
    /// string, cookie, device and breakpoint.
    /// </summary>
    [ExportRuleTemplateAttribute(Order = 1100)]
    public class SearchEngineUsedRuleTemplate : RuleTemplate
    {
        /// <summary>
        /// The same "searchEngine" group key is used by all three search engine templates, which
        /// places them together. The public setter lets a caller replace the group.
        /// </summary>
        private LocalizableValue _group = new LocalizableValue("searchEngine", "Search Engine", "tcrulegroup searchengine");
        /// <summary>
        /// Field initializers run before the constructor and use the static ekmsg, so each
        /// instance takes its messages from the request that creates it.
        /// </summary>
        private string _text = ekmsg.GetMessage("lbl visitor") + " {operator} " + ekmsg.GetMessage("lbl from search engine");
        private string _title = ekmsg.GetMessage("tcruletitle searchengine");
        /// <summary>
        /// Read from the request in progress on every use, so messages are in that request's
        /// language.
        /// </summary>
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        /// <summary>
        /// A static property with no backing field, so a new helper is made on every read and no
        /// message state is kept between requests.
        /// </summary>
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        /// <summary>
        /// Created in the constructor rather than in Fields, because Evaluate uses it even when
        /// Fields has never been read.
        /// </summary>
        private BoolOperatorField _fldOperator;
        private Dictionary<string, Field> _fields;

        public SearchEngineUsedRuleTemplate()
            : base("searchEngineUsed")
        {
            // The name "operator" is the key that Evaluate later reads from rule.Values, so the
            // two must stay the same.
            _fldOperator = new BoolOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        public override LocalizableValue Group
        {
            get { return _group; }
            set { _group = value; }
        }

        public override bool Evaluate(Rule rule)
        {
            // get rule parameters
            bool searchEngineUsed = UserContext.GetReferrer().IsFromSearchEngine;

            string strOperator = rule.Values["operator"];

            // The referrer's search-engine flag and the stored operator text go to the boolean
            // operator field, and its answer is the rule's result.
            return this._fldOperator.Evaluate(searchEngineUsed, strOperator, true);
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                // Built only on the first read and then reused for the life of the instance. The
                // dictionary is assigned before AddField runs.
                if (_fields == null)
                {
                    _fields = new Dictionary<string, Field>();
                    AddField(_fldOperator);
                }
                return _fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }

    [ExportRuleTemplateAttribute(Order = 1110)]
    public class SearchEngineTypeRuleTemplate : RuleTemplate
    {
        /// <summary>
        /// Shares the "searchEngine" group with the other two search engine templates.
        /// </summary>
        private LocalizableValue _group = new LocalizableValue("searchEngine", "Search Engine", "tcrulegroup searchengine");
        private string _text = ekmsg.GetMessage("lbl search engine type") + " {operator} {value}";
        private string _title = ekmsg.GetMessage("tcruletitle searchenginetype");
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private EnumOperatorField _fldOperator;
        private Dictionary<string, Field> _fields;

        public SearchEngineTypeRuleTemplate()
            : base("searchEngineType")
        {
            _fldOperator = new EnumOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        public override LocalizableValue Group
        {
            get { return _group; }
            set { _group = value; }
        }

        public override bool Evaluate(Rule rule)
        {
            // get rule parameters
            string strOperator = rule.Values["operator"];
            string strValue = rule.Values["value"];

            // The enum's ToString gives its member name, such as "Google". The options in Fields
            // use keys made from the same enum names, so a stored choice and the live value
            // compare as equal strings.
            string currentSearchEngine = UserContext.GetReferrer().SearchEngineType.ToString();

            return this._fldOperator.Evaluate(currentSearchEngine, strOperator, strValue);
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    AddField(this._fldOperator);
                    // Registered under the key "value", which is the key Evaluate reads. The third
                    // constructor argument is the untranslated fallback text.
                    EnumField fldValue = new EnumField(new LocalizableValue("value", ekmsg.GetMessage("generic value"), "value"));
                    // There are five fixed options, one for each listed SearchEngineType member,
                    // including Other and None. Their keys come from the enum and their labels
                    // from localized messages.
                    fldValue.Options.Add(new LocalizableValue(EkEnumeration.SearchEngineType.Google.ToString(), ekmsg.GetMessage("generic google"), "Google"));
                    fldValue.Options.Add(new LocalizableValue(EkEnumeration.SearchEngineType.Bing.ToString(), ekmsg.GetMessage("generic bing"), "Bing"));
                    fldValue.Options.Add(new LocalizableValue(EkEnumeration.SearchEngineType.Yahoo.ToString(), ekmsg.GetMessage("generic yahoo"), "Yahoo"));
                    fldValue.Options.Add(new LocalizableValue(EkEnumeration.SearchEngineType.Other.ToString(), ekmsg.GetMessage("generic other"), "Other"));
                    fldValue.Options.Add(new LocalizableValue(EkEnumeration.SearchEngineType.None.ToString(), ekmsg.GetMessage("generic none"), "None"));
                    this._fields.Add("value", fldValue);
                }
                return this._fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }

    [ExportRuleTemplateAttribute(Order = 1120)]
    public class SearchEngineKeywordsRuleTemplate : RuleTemplate
    {
        private LocalizableValue _group = new LocalizableValue("searchEngine", "Search Engine", "tcrulegroup searchengine");
        private string _text = ekmsg.GetMessage("lbl search engine keywords") + " {operator} {value}";
        private string _title = ekmsg.GetMessage("tcruletitle searchenginekeyword");
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private StringOperatorField _fldOperator;
        private Dictionary<string, Field> _fields;

        public SearchEngineKeywordsRuleTemplate()
            : base("searchEngineKeywords")
        {
            _fldOperator = new StringOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        public override LocalizableValue Group
        {
            get { return _group; }
            set { _group = value; }
        }

        public override bool Evaluate(Rule rule)
        {
            // get rule parameters
            string strOperator = rule.Values["operator"];
            string strValue = rule.Values["value"];

            // The referrer's search terms are compared as text, so the string operator decides
            // whether the match is equality, containment or some other test on the keywords.
            string currentSearchKeywords = UserContext.GetReferrer().SearchTerms;

            return this._fldOperator.Evaluate(currentSearchKeywords, strOperator, strValue);
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    AddField(this._fldOperator);
                    AddStringField("value", ekmsg.GetMessage("generic value"), "");
                }
                return this._fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }

    /// <summary>
    /// Has no Group override, so this template takes whatever group the base class supplies.
    /// </summary>
    [ExportRuleTemplateAttribute(Order = 1200)]
    public class ReferringHostRuleTemplate : RuleTemplate
    {
        private string _text = ekmsg.GetMessage("lbl referurl") + " {operator} {value}";
        private string _title = ekmsg.GetMessage("tcruletitle referurl");
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private StringOperatorField _fldOperator;
        private Dictionary<string, Field> _fields;


        public ReferringHostRuleTemplate()
            : base("referringHost")
        {
            _fldOperator = new StringOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        public override bool Evaluate(Rule rule)
        {
            // get rule parameters
            string strOperator = rule.Values["operator"];
            string strValue = rule.Values["value"];

            // UrlReferrer is null when the request has no Referer header or the header cannot be
            // parsed as a URI. The host then becomes an empty string, so the operator compares
            // against "".
            Uri referrerUri = HttpContext.Current.Request.UrlReferrer;
            // Only the host part of the referrer is used and it is lower-cased, so path and query
            // are ignored. The stored value in strValue is not lower-cased here.
            string host = referrerUri != null ? referrerUri.Host.ToLower() : "";

            return this._fldOperator.Evaluate(host, strOperator, strValue);
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    AddField(this._fldOperator);
                    AddStringField("value", ekmsg.GetMessage("generic value"), "");
                }
                return this._fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }
    #endregion

    #region Client-Side Rule Templates
    [ExportRuleTemplateAttribute(Order = 1300)]
    public class QueryStringRuleTemplate : RuleTemplate
    {
        /// <summary>
        /// The text pattern adds a {key} placeholder ahead of the operator. The Fields getter
        /// declares key, operator and value in that same order.
        /// </summary>
        private string _text = ekmsg.GetMessage("lbl url parameter") + " {key} {operator} {value}";
        private string _title = ekmsg.GetMessage("tcruletitle urlparameter");
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private StringOperatorField _fldOperator;
        private Dictionary<string, Field> _fields;

        public QueryStringRuleTemplate()
            : base("query")
        {
            _fldOperator = new StringOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        public override bool Evaluate(Rule rule)
        {
            // get rule parameters
            string strKey = rule.Values["key"];
            string strOperator = rule.Values["operator"];
            string strValue = rule.Values["value"];

            // QueryString returns null when the named parameter is absent, and that null is passed
            // to the operator field as the current value.
            string strCurrentValue = HttpContext.Current.Request.QueryString[strKey];

            return this._fldOperator.Evaluate(strCurrentValue, strOperator, strValue);
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    // Three fields are declared: the parameter name under "key", then the
                    // operator, then the expected value. Each dictionary key matches a rule.Values
                    // key read in Evaluate.
                    AddStringField("key", ekmsg.GetMessage("generic key"), "");
                    AddField(this._fldOperator);
                    AddStringField("value", ekmsg.GetMessage("generic value"), "");
                }
                return this._fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }

    [ExportRuleTemplateAttribute(Order = 1400)]
    public class CookieRuleTemplate : RuleTemplate
    {
        private string _text = ekmsg.GetMessage("lbl cookie") + " {name} {operator} {value}";
        private string _title = ekmsg.GetMessage("tcruletitle cookie");
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private StringOperatorField _fldOperator;
        private Dictionary<string, Field> _fields;

        public CookieRuleTemplate()
            : base("cookie")
        {
            _fldOperator = new StringOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        public override bool Evaluate(Rule rule)
        {
            // get rule parameters
            string strName = rule.Values["name"];
            string strOperator = rule.Values["operator"];
            string strValue = rule.Values["value"];

            HttpCookie cookie = HttpContext.Current.Request.Cookies[strName];
            // A missing cookie makes the rule false before any operator is applied, so no operator
            // choice can make an absent cookie match.
            if (cookie == null)
            {
                return false;
            }

            // The whole cookie value is compared; cookie subkeys are not split apart here.
            string strCurrentValue = cookie.Value;

            return this._fldOperator.Evaluate(strCurrentValue, strOperator, strValue);
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    AddStringField("name", ekmsg.GetMessage("generic name"), "");
                    AddField(this._fldOperator);
                    AddStringField("value", ekmsg.GetMessage("generic value"), "");
                }
                return this._fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }

    [ExportRuleTemplateAttribute(Order = 1500)]
    public class DevicesRuleTemplate : RuleTemplate
    {
        /// <summary>
        /// The text pattern has only {value}, because this rule picks one device configuration and
        /// has no operator.
        /// </summary>
        private string _text = ekmsg.GetMessage("lbl deviceconfiguration") + " {value}";
        private string _title = ekmsg.GetMessage("tcruletitle device");
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private Dictionary<string, Field> _fields;

        public DevicesRuleTemplate()
            : base("devicesConfiguration")
        {
        }

        public override bool Evaluate(Rule rule)
        {
            // Convert.ToInt64 turns a null value into 0 and throws FormatException on non-numeric
            // text. The stored value is expected to be a device configuration Id taken from the
            // option keys in Fields.
            long strValue = Convert.ToInt64(rule.Values["value"]);
            List<Device.CmsDeviceConfigurationData> contextualDevices = UserContext.GetCurrentUserDevice();

            // A visitor with no detected devices, whether the list is null or empty, never
            // matches.
            if (contextualDevices != null && contextualDevices.Count > 0)
            {
                foreach (var eachDevice in contextualDevices)
                {
                    // The rule is true if any of the visitor's detected device configurations has
                    // the chosen Id. For example, with devices [2, 5] and a stored value of "5",
                    // it returns true at the second device.
                    if (eachDevice.Id == strValue)
                        return true;
                }
                return false;
            }
            else
                return false;
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    // Reads every device configuration from the database, ordered by Name, once
                    // per instance on the first read of Fields. Options therefore reflect the
                    // configurations that exist at that moment.
                    Device.CmsDeviceConfiguration deviceConfigManager = new Device.CmsDeviceConfiguration(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                    Device.CmsDeviceConfigurationCriteria deviceConfigCrieteria = new Device.CmsDeviceConfigurationCriteria();
                    deviceConfigCrieteria.OrderByField = Device.CmsDeviceConfigurationProperty.Name;
                    List<Device.CmsDeviceConfigurationData> deviceConfigVariant = deviceConfigManager.GetList(deviceConfigCrieteria);
                    
                    // The following functionality allows to localize the UI names of the 'Content Not Targeted Here' dynamic message when using  default values.
                    // Device configuration with default name(returned from database) which need to be localized otherwise it will returned as is.
                    //   Smart Phones - Smart Phones
                    //   Generic Mobile - Generic Mobile
                    //   Generic - Generic
                    EnumField fldValue = new EnumField(new LocalizableValue("DeviceConfigurationId", ekmsg.GetMessage("generic deviceconfigurationname"), "DeviceConfigurationName"));
                    // Each option's key is the configuration Id as text, which is what Evaluate
                    // converts back with Convert.ToInt64.
                    foreach (Device.CmsDeviceConfigurationData deviceVariant in deviceConfigVariant)
                    {
                        string msgReplacement = "";
                        // Only the three built-in default names get a localized label. Any other
                        // name, including a renamed default, is shown exactly as it is stored.
                        switch (deviceVariant.Name)
                        {
                            case "Smart Phones":
                                msgReplacement = "generic smartphones";
                                break;
                            case "Generic Mobile":
                                msgReplacement = "generic mobile";
                                break;
                            case "Generic":
                                msgReplacement = "lbl generic";
                                break;
                        }
                        if (!string.IsNullOrEmpty(msgReplacement))  //if not replaced with a message(defaults), then user has chagned name.
                            fldValue.Options.Add(new LocalizableValue(deviceVariant.Id.ToString(), ekmsg.GetMessage(msgReplacement), deviceVariant.Name));
                        else
                            fldValue.Options.Add(new LocalizableValue(deviceVariant.Id.ToString(), deviceVariant.Name, deviceVariant.Name));
                    }
                    this._fields.Add("value", fldValue);
                }
                return this._fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }

    [ExportRuleTemplateAttribute(Order = 1550)]
    public class DeviceBreakpointRule : RuleTemplate
    {
        /// <summary>
        /// Text and Title here are fixed strings rather than localized messages.
        /// </summary>
        private string _text = "BreakpointConfig{value}";
        private string _title = "BreakpointConfig";
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private Dictionary<string, Field> _fields;

        public DeviceBreakpointRule()
            : base("breakpointConfiguration")
        {
        }

        public override bool Evaluate(Rule rule)
        {
            // As in the device rule, a null value becomes 0 and non-numeric text throws. A stored
            // 0 can never match, because the check below requires a positive Id.
            long strValue = Convert.ToInt64(rule.Values["value"]);
            Settings.Mobile.DeviceBreakpointData contextualBreakpoint = UserContext.GetCurrentUserDeviceBreakpoints();

            // A null breakpoint or an Id of 0 or less counts as no breakpoint and gives false.
            // Otherwise the result is plain equality: a stored "3" matches a current breakpoint
            // with Id 3.
            if (contextualBreakpoint != null && contextualBreakpoint.Id > 0)
            {
                if (strValue == contextualBreakpoint.Id)
                    return true;
                else
                    return false;
            }
            else
                return false;
        }

        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    // An empty criteria object is passed, so the list is whatever GetList returns
                    // for default criteria, in that order.
                    List<Settings.Mobile.DeviceBreakpointData> breakpoints = ObjectFactory.GetDeviceBreakpointManager().GetList(new Settings.Mobile.DeviceBreakpointCriteria());

                    // The field's own name is "BreakPointId" and its label is a fixed English
                    // string, but it is added to the dictionary under "value", the key that
                    // Evaluate reads.
                    EnumField fldValue = new EnumField(new LocalizableValue("BreakPointId", "Breakpoint Name", "BreakPointId"));
                    foreach (Settings.Mobile.DeviceBreakpointData breakpoint in breakpoints)
                    {
                        // Both the label and the fallback text are the breakpoint's stored name;
                        // the key is its Id as text.
                        fldValue.Options.Add(new LocalizableValue(breakpoint.Id.ToString(), breakpoint.Name, breakpoint.Name));
                    }
                    this._fields.Add("value", fldValue);
                }
                return this._fields;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }
    #endregion
}
