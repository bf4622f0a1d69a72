/*
 * Declares the abstract base from which every rule derives. It holds the settings shared by all
 * rules: error message, server and client IDs, validation group and the two enabled flags. Each
 * subclass supplies its own server validator, client script and Clone. Static factory methods
 * build a configured rule of each kind, setting its message, client flag and group. Apply stores
 * the final group on the rule and then passes it to ValidationAPI.AddRule for the target control.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using System.Text.RegularExpressions;
using System.Data;
using System.Resources;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Both enabled flags start true through their field initializers. The constructors set only
    /// ErrorMessage.
    /// </summary>
    public abstract class Rule : INamingContainer
    {
        /// <summary>
        /// Each override creates a new instance of its own type and copies its own settings, then
        /// calls the protected Clone below for the shared ones.
        /// </summary>
        public abstract Rule Clone();

        /// <summary>
        /// Not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public abstract InputValidator BuildServerSideValidator(Control controlToValidate);
        /// <summary>
        /// Not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public abstract void BuildClientSideValidator(StringBuilder sb);

        /// <summary>
        /// Backing fields for the two virtual enabled properties. Both start true, so a new rule
        /// checks on the server and the client unless told otherwise.
        /// </summary>
        private bool _clientValidationEnabled = true;
        private bool _serverValidationEnabled = true;
        public Rule()
        {
            // Starts as empty rather than null, so subclasses built without a message still pass a
            // string to their validators and to the script encoder.
            this.ErrorMessage = string.Empty;
        }
        public Rule(string errorMessage)
        {
            // The message is stored exactly as given, and null is not replaced here.
            this.ErrorMessage = errorMessage;
        }

        /// <summary>
        /// This method not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        protected Rule Clone(Rule rule = null) 
        {
            // Subclasses must pass the instance they created. A null argument throws
            // ArgumentNullException.
            if(rule == null)
            {
                throw new System.ArgumentNullException("Base class cannot be passed a null object!");
            }
            // Copies the shared settings onto the passed instance and returns that same instance.
            // Any type-specific settings the subclass set before the call are kept.
            rule.ClientID = ClientID;
            rule.ClientValidationEnabled = this.ClientValidationEnabled;
            rule.ErrorMessage = this.ErrorMessage;
            rule.ServerValidationEnabled = this.ServerValidationEnabled;
            rule.UniqueID = this.UniqueID;
            rule.ValidationGroup = this.ValidationGroup;
            return rule;
        }


        /// <summary>
        /// The error message (can be a pre-defined resource key)
        /// </summary>
        [Browsable(true)]
        public string ErrorMessage { get; set; }
        /// <summary>
        /// This property not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public string UniqueID { get; set; }
        /// <summary>
        /// This property not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public string ClientID { get; set; }
        /// <summary>
        /// Null is allowed here. GetClientSideGroupValidationString and Apply both turn it into the
        /// empty string.
        /// </summary>
        public virtual string ValidationGroup { get; set; }
        /// <summary>
        /// This property not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public virtual bool PreventCopiesOfThisTypeOnAControl {  get{return true;}}
        public virtual bool ClientValidationEnabled
        {
            get { return this._clientValidationEnabled; }
            set
            {
                this._clientValidationEnabled = value;
            }
        }
        public virtual bool ServerValidationEnabled
        {
            get { return this._serverValidationEnabled; }
            set
            {
                this._serverValidationEnabled = value;
            }
        }
        /// <summary>
        /// For group "orders" this returns the .attr call that sets the group attribute to
        /// "orders". A null group gives an empty attribute value, so each block that uses this
        /// fragment still carries the attribute.
        /// </summary>
        protected string GetClientSideGroupValidationString()
        {
            return ".attr(\"data-jallavik-validationgroup\", \"" + (ValidationGroup ?? string.Empty) + "\")";
        }

        #region Static Rules
        /// <summary>
        /// Each factory below passes the message to the matching constructor and sets
        /// ClientValidationEnabled and ValidationGroup through an object initializer.
        /// ServerValidationEnabled stays at its default of true, and the default group is the empty
        /// string.
        /// </summary>
        public static Rule RequiredRule(string errorMessage = "Value is required!",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new RequiredRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule NotJustWhitespaceRule(string errorMessage = "Value supplied contains only whitespace!",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new NotJustWhitespaceRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule IntegerRule(string errorMessage = "Value must be a valid integer!",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new IntegerRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule DecimalRule(string errorMessage = "Value must be a valid decimal!",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new DecimalRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule DateRule(string errorMessage = "Value must be a valid date!",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new DateRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule AllUppercaseRule(string errorMessage = "Please enter all uppercase characters.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new AllUppercaseRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule AllLowercaseRule(string errorMessage = "Please enter all lowercase characters.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new AllLowercaseRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule AlphaOnlyRule(string errorMessage = "Please enter all alphabetical characters.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new AlphaOnlyRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule CreditCardRule(string errorMessage = "Please enter a valid credit card number.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new CreditCardRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        /// <summary>
        /// Passes the handler, message, script text and contextInfo, in that order, to the
        /// CustomRule constructor. The script defaults to the empty string.
        /// </summary>
        public static Rule CustomRule(CustomRuleValidatorHandler handler, string errorMessage = "",
            string javascript = "",
            bool clientValidationEnabled = true,
            string validationGroup = "",
            string contextInfo = "")
        {
            return new CustomRule(handler, errorMessage, javascript, contextInfo) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule DigitsRule(string errorMessage = "Please enter a valid digits value.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new DigitsRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule EmailRule(string errorMessage = "Please enter a valid email address.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new EmailRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }

        public static Rule EmailListRule(string errorMessage = "Please enter valid email addresses.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new EmailListRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }

        public static Rule FileNameExtensionRule(string errorMessage = "Please enter a file with the correct accepted extension.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new FileNameExtensionRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        /// <summary>
        /// Takes a server Regex and a separate client pattern string. Unlike most factories, it has
        /// no default message.
        /// </summary>
        public static Rule RegexRule(Regex serverRegex, string clientRegex, string errorMessage,
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new RegexRule(serverRegex, clientRegex, errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        /// <summary>
        /// The length factories also require a message. The integer becomes MinLength or MaxLength
        /// unchanged.
        /// </summary>
        public static Rule MinLengthRule(int minValue, string errorMessage,
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new MinLengthRule(minValue, errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule MaxLengthRule(int maxValue, string errorMessage,
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new MaxLengthRule(maxValue, errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        public static Rule UrlRule(string errorMessage = "Please enter a valid Url.",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new UrlRule(errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        /// <summary>
        /// Keeps the empty-string message default of the CompareRule constructor.
        /// </summary>
        public static Rule CompareRule(ValidationCompareMode compareMode, string associatedControlID, string errorMessage = "",
            bool clientValidationEnabled = true,
            string validationGroup = "")
        {
            return new CompareRule(compareMode, associatedControlID, errorMessage) { ClientValidationEnabled = clientValidationEnabled, ValidationGroup = validationGroup };
        }
        #endregion

        /// <summary>
        /// Apply sets ValidationGroup when a group is passed in; otherwise the group already set
        /// (for example through a factory) is kept, with null becoming "".
        /// </summary>
        public void Apply(Control controlToValidate, string validationGroup = null)
        {
            // A rule made with group "g" keeps "g" after Apply(box), but Apply(box, "h") changes
            // it to "h".
            this.ValidationGroup = validationGroup ?? this.ValidationGroup ?? string.Empty;
            // The group is settled first, so the rule already carries it when it is handed over.
            ValidationAPI.AddRule(controlToValidate, this);
        }

    }
}
