using System;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Translates a rule into JSON format for use on the client
    /// </summary>
    public class RuleToJsonTranslator : IRuleToJsonTranslator
    {
        /// <summary>
        /// Client validation starts switched on, so a translator built without further setup emits
        /// the client script unless a caller turns it off.
        /// </summary>
        public RuleToJsonTranslator()
        {
            ClientValidationEnabled = true;
        }

        private static Object threadlock = new Object();
        private bool _isInitialized;
        public bool ClientValidationEnabled {get; set;}
        protected Page Page  {get; set;}
        protected GetRuleLookupTableHandler RuleLookupTableHandler {get; set;}

        public virtual void Initialize(Page page, GetRuleLookupTableHandler ruleLookupTableHandler)
        {
            // Later calls are ignored, even with a different page, so the first page and lookup
            // handler stay bound for the life of this instance.
            if (_isInitialized == true)
            {
                return;
            }
            if (page == null || ruleLookupTableHandler == null)
            {
                throw new ArgumentNullException();
            }
            Page = page;
            RuleLookupTableHandler = ruleLookupTableHandler;
            
            // The lock is shared by every instance because the field is static, but the flag it
            // guards belongs to this instance, so it only keeps the hook on PreRenderComplete from
            // being attached twice by racing callers on the same translator.
            lock (threadlock)
            {
                if (_isInitialized == false)
                {
                    // The flag must be set before the handler is attached, because a second
                    // Initialize call on the same instance returns early only when it sees the
                    // flag set.
                    _isInitialized = true; //Note: DO NOT DELETE THIS LINE!
                    Page.PreRenderComplete += TranslateRules;
                }
            }
        }

        /// <summary>
        /// This runs at PreRenderComplete, after controls have settled their Visible and Enabled
        /// state, which ValidationEnabled reads for each rule.
        /// </summary>
        protected virtual void TranslateRules(Object source, EventArgs e)
        {
            // The handler detaches itself first, so the script is built and registered at most
            // once for the page.
            Page.PreRenderComplete -= TranslateRules;
            SendRulesToClient(BuildClientScript());
        }

        /// <summary>
        /// Builds the client script.
        /// This generates the client object model initialization JSON (which is also used to specify validation rules).
        /// </summary>
        /// <returns>The client-side object model JSON as a string</returns>
        /// <remarks>
        /// This version is based on text concatenation.
        /// </remarks>
        protected virtual string BuildClientScript()
        {
            StringBuilder sb = new StringBuilder();
            var ruleLookupTable = RuleLookupTableHandler();

            // Client Side Rule
            // Client side Jallavik.Validator JQuery controls (one per control) are rendered, with their rules

            StringBuilder ruleList = new StringBuilder();
            bool anyRules = false;
            
            // With no lookup table, or with client validation switched off, the result is an empty
            // string, and SendRulesToClient then registers nothing.
            if (ruleLookupTable != null && ClientValidationEnabled)
            {
                foreach (var key in ruleLookupTable.Keys)
                {
                    foreach (var rule in ruleLookupTable[key])
                    {
                        if (ValidationEnabled(rule))
                        {
                            rule.BuildClientSideValidator(ruleList);
                            anyRules = true;
                        }
                    }
                }

                // The form's validate() setup is emitted only when at least one rule qualifies,
                // and it is written ahead of the rule scripts so the form is set up before they
                // run.
                if (anyRules)
                {
                    BuildClientInitializationScript(sb);
                }

                sb.Append(ruleList.ToString());
            }
            
            return sb.ToString();
        }

        /// <summary>
        /// Builds the client initialization script.
        /// This is a custom formatted, html javascript string, which gets set onload for the page
        /// </summary>
        /// <param name="sb">StringBuilder reference</param>
        protected virtual void BuildClientInitializationScript(StringBuilder sb)
        {
            // When the page has no server form, the selector targets the id "_null_form_", so the
            // script still runs but matches no element.
            sb.AppendLine("$jallavik(\"#" + ((Page.Form != null) ? Page.Form.ClientID : "_null_form_") + "\").attr(\"data-jallavik-validatingform\", \"true\")");
            sb.AppendLine("$jallavik(\"#" + ((Page.Form != null) ? Page.Form.ClientID : "_null_form_") + "\").validate(");
            sb.AppendLine("{");
            // onsubmit is false, so the plugin does not block form submission by itself;
            // validation runs only when something else invokes it.
            sb.AppendLine("    onsubmit: false,");
            sb.AppendLine("    errorClass:     \"zenteto-invalid\",");
            sb.AppendLine("    focusInvalid:   false,");
            sb.AppendLine("    validClass:     \"zenteto-valid\",");
            // The error label replaces the message placeholder whose for attribute matches the
            // input id, and it takes over the placeholder's classes and id.
            sb.AppendLine("    errorPlacement: function(label, element) {"); 
            sb.AppendLine("                        var target = $jallavik(\".zenteto-validationMessage[for='\" + element.attr(\"id\") + \"']\");");
            sb.AppendLine("                        var oldClass = target.attr(\"class\");");
            sb.AppendLine("                        var id = target.attr(\"id\");");
            sb.AppendLine("                        label.prop(\"oldClass\", oldClass);");
            //note: set the id for the new label, so you can locate and restore this label to it's target on success
            sb.AppendLine("                        label.attr(\"class\", oldClass + \" \" + label.attr(\"class\"));");
            sb.AppendLine("                        target.replaceWith(label);");
            // The id is copied only after replaceWith has taken the placeholder out of the page,
            // so the document never holds two elements with the same id.
            sb.AppendLine("                        label.attr(\"id\", id);");
            sb.AppendLine("                    },");
            sb.AppendLine("    success:        function(label) {");
            sb.AppendLine("                        if (label.prop(\"oldClass\")) { ");
            sb.AppendLine("                            label.attr(\"class\", label.prop(\"oldClass\"));"); //restore non validation related classes to label
            sb.AppendLine("                        }");
            sb.AppendLine("                    },");
            // Listeners on jallavikValidationShowErrors see the errors before the default display
            // runs.
            sb.AppendLine("    showErrors:     function(errorMap, errorList) {");
            sb.AppendLine("                        $jallavik(document).trigger('jallavikValidationShowErrors', [errorMap, errorList, this]);");
            sb.AppendLine("                        this.defaultShowErrors();");
            sb.AppendLine("                    }");
            sb.AppendLine("});");
        }

        /// <summary>
        /// Send the rules to the client
        /// </summary>
        /// <param name="rulesScript">The rules script</param>
        protected virtual void SendRulesToClient(string rulesScript)
        {
            // An empty script means there are no rules to send, so no script block is registered.
            if (rulesScript.Length == 0)
            {
                return;
            }
            JavaScriptResolver.RegisterJavaScriptBlock(Page.Form, rulesScript, true);
        }

        /// <summary>
        /// Should this rule be added to the client-side validation model/script?
        /// </summary>
        /// <param name="rule">Rule to test</param>
        /// <returns>True if the rule should be serialized</returns>
        protected bool ValidationEnabled(Rule rule)
        {
            // A rule is sent only when its own flag is set and its control can still be found on
            // the page. For a WebControl, the control must also be Visible and Enabled; any other
            // control needs only to be Visible.
            if (rule.ClientValidationEnabled)
            {
                var control = Page.FindControl(rule.UniqueID);
                if (control != null)
                {
                    WebControl c = control as WebControl;
                    if (c != null)
                    {
                        return c.Visible && c.Enabled;
                    }
                    return control.Visible;
                }
            }
            return false;
        }
    }
}
