/*
 * Defines one concrete rule type for each kind of input check, and each one can produce both a
 * server-side validator object and a block of client script for the same check.
 * BuildServerSideValidator passes the rule's settings to a matching InputValidator subclass for
 * the given control. BuildClientSideValidator appends to a shared StringBuilder a rules("add",
 * ...) call on the element named by ClientID, and tags that element with its validation group
 * first. Clone builds a fresh instance and copies the type's own settings, then lets the base
 * Clone copy the shared ones. ClientID and ValidationGroup are read by every client block, and
 * CompareRule also needs UniqueID, so these must be set before script is built.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using System.Data;
using System.Resources;


namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Checks that a file name ends in one of a set of extensions. The set is kept as one
    /// comma-separated string and is split only when a validator or script is built.
    /// </summary>
    public class FileNameExtensionRule : Rule
    {
        public FileNameExtensionRule() { }
        /// <summary>
        /// ErrorMessage stays as the empty string set by the parameterless base constructor.
        /// </summary>
        public FileNameExtensionRule(string allowedExtensions) 
        {
            AllowedExtensions = allowedExtensions;
        }
        public FileNameExtensionRule(string allowedExtensions, string errorMessage)
            : base(errorMessage)
        {
            AllowedExtensions = allowedExtensions;
        }

        /// <summary>
        /// Comma-separated, for example "jpg, png,gif". Entries may carry spaces, which both the
        /// server validator and the client script trim away.
        /// </summary>
        public string AllowedExtensions { get; set; }
        /// <summary>
        /// The string is split again on every read, so a change to AllowedExtensions takes effect
        /// on the next build. A null or empty value throws, which makes both Build methods fail for
        /// a rule with no extensions. Splitting "jpg,,png" keeps the empty middle entry.
        /// </summary>
        private string[] AllowedExtensionList
        {
            get
            {
                if (string.IsNullOrEmpty(AllowedExtensions))
                {
                    throw new ArgumentNullException("FileNameExtensionRule requires the AllowedExtensions property to be specified!");
                }
                //This is comma separated.. split it
                return AllowedExtensions.Split(',');
            }
        }
        
        public override InputValidator BuildServerSideValidator(Control controlToValidate)
        {
			// The validator receives the split but untrimmed entries and does its own trimming and
			// lowercasing.
			return new FileNameExtensionValidator(controlToValidate, AllowedExtensionList, ErrorMessage);
		}

        /// <summary>
        /// Not available at design time. 
        /// </summary>
	    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
        {
			// For ClientID "f1" and group "g", this line selects "#f1", sets the group attribute
			// to "g" and opens the rules("add", call. The group is therefore on the element before
			// the rule object that follows is added.
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
            StringBuilder sbExtensions = new StringBuilder();
            // Joins the trimmed entries with "|", so " jpg, png" becomes "jpg|png". An empty entry
            // still adds a separator, so "jpg,,png" gives "jpg||png".
            foreach (string ext in AllowedExtensionList)
            {
                if (sbExtensions.Length > 0)
                {
                    sbExtensions.Append("|");
                }
                sbExtensions.Append(ext.Trim());
            }
			// The rule key and the message key both use the name accept, which pairs the message
			// with this rule inside the messages object. The other rules follow the same pattern
			// with their own keys.
			sb.AppendLine(string.Format("    accept: \"{0}\", ", sbExtensions));
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			// ErrorMessage is encoded for a double-quoted script string, so a double quote or
			// line break in the message does not end the string early.
			sb.AppendLine(string.Format("        accept: \"{0}\"",System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}

        /// <summary>
        /// The parameterless constructor leaves only AllowedExtensions to copy here. The base Clone
        /// then copies the message, IDs, group and enabled flags onto this new instance and returns
        /// it.
        /// </summary>
        public override Rule Clone()
        {
            FileNameExtensionRule toClone = new FileNameExtensionRule();
            toClone.AllowedExtensions = this.AllowedExtensions;
            return Clone(toClone);
        }
    }

	/// <summary>
	/// Letters-only check. It has no settings beyond those in the base, so its script block is a
	/// fixed flag plus the message.
	/// </summary>
	public class AlphaOnlyRule : Rule
	{
		public AlphaOnlyRule() { }
		public AlphaOnlyRule(string errorMessage)
			: base(errorMessage)
		{
		}

		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new AlphaOnlyValidator(controlToValidate, ErrorMessage);
		}

        /// <summary>
        /// Not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
        {
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			sb.AppendLine("    lettersonly: true,");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        lettersonly: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}

        /// <summary>
        /// There is nothing type-specific to copy, so the fresh instance goes straight to the base
        /// Clone.
        /// </summary>
        public override Rule Clone()
        {
            AlphaOnlyRule toClone = new AlphaOnlyRule();
            return Clone(toClone);
        }
	}

    /// <summary>
    /// Checks this control's value against another control's value in the given mode. Unlike the
    /// other rules, it adds script to two elements.
    /// </summary>
    public class CompareRule : Rule
	{
        public ValidationCompareMode CompareMode { get; set; }
        /// <summary>
        /// The server-side ID of the other control. It is turned into a client ID only when script
        /// is built.
        /// </summary>
        public string AssociatedControlID { get; set; }

        public CompareRule() { }
        /// <summary>
        /// errorMessage defaults to the empty string, the same value the parameterless base
        /// constructor would set.
        /// </summary>
        public CompareRule(ValidationCompareMode compareMode, string associatedControlID, string errorMessage = "")
            : base(errorMessage)
		{
            this.CompareMode = compareMode;
            this.AssociatedControlID = associatedControlID;
		}

        public override InputValidator BuildServerSideValidator(Control controlToValidate)
        {
            return new CompareValidator(controlToValidate, CompareMode, AssociatedControlID, ErrorMessage);
        }

        public override void BuildClientSideValidator(StringBuilder sb)
        {
            // Resolved once from this rule's UniqueID and the associated ID. It is used both as
            // the target of the second block and as the partner named in the first.
            string associatedControlClientID = ValidationUtilities.GetAssociatedValidatableControlClientID(UniqueID, AssociatedControlID);

            //Handle the current ID (Primary)
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            sb.AppendLine("    compare: {");
            // CompareMode is written as its enum member name inside quotes.
            sb.AppendLine("        compareMode: \"" + CompareMode + "\",");
            sb.AppendLine("        associatedControlID: \"" + associatedControlClientID + "\"");
            sb.AppendLine("    },");
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            sb.AppendLine(string.Format("        compare: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");

            //Handle the associated ID (Secondary)
            sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", associatedControlClientID, GetClientSideGroupValidationString()));
            sb.AppendLine("{");
            sb.AppendLine("    compare: {");
            sb.AppendLine("        compareMode: \"" + CompareMode + "\",");
            sb.AppendLine("        associatedControlID: \"" + ClientID + "\"");
            sb.AppendLine("    },");
            sb.AppendLine("    messages:");
            sb.AppendLine("    {");
            sb.AppendLine(string.Format("        compare: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
            sb.AppendLine("    }");
            sb.AppendLine("});");
        }

        /// <summary>
        /// Returns false where the base returns true, so a single control may hold more than one
        /// compare rule, for instance one per associated control.
        /// </summary>
        public override bool PreventCopiesOfThisTypeOnAControl
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Both compare settings are copied before the base Clone adds the shared ones.
        /// </summary>
        public override Rule Clone()
        {
            CompareRule toClone = new CompareRule();
            toClone.CompareMode = this.CompareMode;
            toClone.AssociatedControlID = this.AssociatedControlID;
            return Clone(toClone);
        }
    }

	/// <summary>
	/// All-uppercase check. The client key alluppercase is used for both the flag and its message.
	/// </summary>
	public class AllUppercaseRule : Rule
	{
		public AllUppercaseRule() { }
		public AllUppercaseRule(string errorMessage)
			: base(errorMessage)
		{
		}
		
		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new AllUppercaseValidator(controlToValidate, ErrorMessage);
		}

		/// <summary>
		/// Not available at design time. 
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			sb.AppendLine("    alluppercase: true,");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        alluppercase: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}
        public override Rule Clone()
        {
            AllUppercaseRule toClone = new AllUppercaseRule();
            return Clone(toClone);
        }
	}

    /// <summary>
    /// URL check. The flag and the message both go under the key url.
    /// </summary>
    public class UrlRule : Rule
	{

        public UrlRule() { }
		public UrlRule(string errorMessage)
			: base(errorMessage)
		{
		}
		
		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new UrlValidator(controlToValidate, ErrorMessage);
		}

		/// <summary>
		/// Not available at design time. 
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			sb.AppendLine("    url: true,");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        url: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}

        public override Rule Clone()
        {
            UrlRule toClone = new UrlRule();
            return Clone(toClone);
        }
	}

    /// <summary>
    /// All-lowercase check. The flag and the message both go under the key alllowercase.
    /// </summary>
    public class AllLowercaseRule : Rule
	{


		public AllLowercaseRule() { }
		public AllLowercaseRule(string errorMessage)
			: base(errorMessage)
		{
		}
		
		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new AllLowercaseValidator(controlToValidate, ErrorMessage);
		}

		/// <summary>
		/// Not available at design time. 
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			sb.AppendLine("    alllowercase: true,");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        alllowercase: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}
        public override Rule Clone()
        {
            AllLowercaseRule toClone = new AllLowercaseRule();
            return Clone(toClone);
        }
	}

    /// <summary>
    /// Digits-only check, emitted under the key digits.
    /// </summary>
    public class DigitsRule : Rule
	{
		public DigitsRule() { }
		public DigitsRule(string errorMessage)
			: base(errorMessage)
		{
		}
		
		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new DigitsValidator(controlToValidate, ErrorMessage);
		}

		/// <summary>
		/// Not available at design time. 
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			sb.AppendLine("    digits: true,");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        digits: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}

        public override Rule Clone()
        {
            DigitsRule toClone = new DigitsRule();
            return Clone(toClone);
        }
	}
 
    /// <summary>
    /// Email address check, emitted under the key email.
    /// </summary>
    public class EmailRule : Rule
	{
		public EmailRule() { }
		public EmailRule(string errorMessage)
			: base(errorMessage)
		{
		}

		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new EmailValidator(controlToValidate, ErrorMessage);
		}

		/// <summary>
		/// Not available at design time. 
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			sb.AppendLine("    email: true,");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        email: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}

        public override Rule Clone()
        {
            EmailRule toClone = new EmailRule();
            return Clone(toClone);
        }
	}
  
    /// <summary>
    /// Credit card number check, emitted under the key creditcard.
    /// </summary>
    public class CreditCardRule : Rule
	{
		public CreditCardRule() { }
		public CreditCardRule(string errorMessage)
			: base(errorMessage)
		{
		}
		
		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new CreditCardValidator(controlToValidate, ErrorMessage);
		}

        /// <summary>
        /// Not available at design time. 
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			sb.AppendLine("    creditcard: true,");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        creditcard: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}
        
        public override Rule Clone()
        {
            CreditCardRule toClone = new CreditCardRule();
            return Clone(toClone);
        }
	}

    /// <summary>
    /// Upper bound on input length. The bound goes to the server validator and is also written into
    /// the script as a bare number.
    /// </summary>
    public class MaxLengthRule : Rule
	{
        /// <summary>
        /// Private, so outside code must supply a length. Clone is its only caller here.
        /// </summary>
        private MaxLengthRule() { }
        /// <summary>
        /// ErrorMessage stays empty, because the parameterless base constructor runs.
        /// </summary>
        public MaxLengthRule(int maxLength) 
        {
            this.MaxLength = maxLength;
        }
		public MaxLengthRule(int maxLength, string errorMessage)
			: base(errorMessage)
		{
            this.MaxLength = maxLength;
		}
		public int MaxLength { get; set; }

		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new MaxLengthValidator(controlToValidate, MaxLength, ErrorMessage);
		}

		/// <summary>
		/// Not available at design time. 
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			// For MaxLength 50 this writes "    maxlength: 50," with the number unquoted.
			sb.AppendLine("    maxlength: " + MaxLength.ToString() + ",");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        maxlength: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}

        public override Rule Clone()
        {
            // The private constructor lets Clone create the copy before MaxLength is set from this
            // rule.
            MaxLengthRule toClone = new MaxLengthRule();
            toClone.MaxLength = this.MaxLength;
            return Clone(toClone);
        }
	}

    /// <summary>
    /// Lower bound on input length, built the same way as MaxLengthRule but with minlength in place
    /// of maxlength.
    /// </summary>
    public class MinLengthRule : Rule
	{
        private MinLengthRule() { }
        /// <summary>
        /// As with MaxLengthRule, this constructor leaves ErrorMessage as the empty string.
        /// </summary>
        public MinLengthRule(int minLength) 
        {
            this.MinLength = minLength;
        }
		public MinLengthRule(int minLength, string errorMessage)
			: base(errorMessage)
		{
            this.MinLength = minLength;
		}
		public int MinLength { get; set; }

		public override InputValidator BuildServerSideValidator(Control controlToValidate)
		{
			return new MinLengthValidator(controlToValidate, MinLength, ErrorMessage);
		}

		/// <summary>
		/// Not available at design time. 
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public override void BuildClientSideValidator(StringBuilder sb)
		{
			sb.AppendLine(string.Format("$jallavik(\"#{0}\"){1}.rules(\"add\",", ClientID,GetClientSideGroupValidationString()));
			sb.AppendLine("{");
			// For MinLength 3 this writes "    minlength: 3," with the number unquoted.
			sb.AppendLine("    minlength: " + MinLength.ToString() + ",");
			sb.AppendLine("    messages:");
			sb.AppendLine("    {");
			sb.AppendLine(string.Format("        minlength: \"{0}\"", System.Web.HttpUtility.JavaScriptStringEncode(ErrorMessage)));
			sb.AppendLine("    }");
			sb.AppendLine("});");
		}

        public override Rule Clone()
        {
            // Copies MinLength onto the privately constructed instance, then hands it to the base
            // Clone.
            MinLengthRule toClone = new MinLengthRule();
            toClone.MinLength = this.MinLength;
            return Clone(toClone);
        }
	}
}
