using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;
using System.Web.UI;
using Jallavik.Cms.Interfaces.Context;
using Newtonsoft.Json;
using static Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Autocomplete base control
    /// </summary>
    [ParseChildren(true)]
    [PersistChildren(false)]
    [ValidationProperty("Text")]
    public abstract class AutocompleteBase : InitializingWidgetBase, INamingContainer, ICallbackEventHandler, IValidatableControl<Autocomplete, string>, IValidatableObject, IInputFieldValue<string>, ILabelable
    {
        /// <summary>
        /// This holds Text that was assigned before the template exists, and OnInit copies it into
        /// the template.
        /// </summary>
        private string text;

        /// <summary>
        /// Initializes a new instance of the <see cref="AutocompleteBase"/> class.
        /// </summary>
        public AutocompleteBase()
        {
            Options = new AutocompleteOptions();
            ClientEvents = new AutocompleteEvents();
            SourceData = new List<AutocompleteData>();
            ValidationRules = new List<CoreValidationRules>();
        }

        /// <summary>
        /// Gets or Sets the Options to be used in the Javascript initialization.
        /// </summary>
        [Browsable(false), Bindable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal AutocompleteOptions Options { get; set; }

        /// <summary>
        /// Gets or Sets the ClientEvents to be used in the Javascript initialization.
        /// </summary>
        [Browsable(false), Bindable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal AutocompleteEvents ClientEvents { get; set; }

        /// <summary>
        /// Selector for the control.
        /// </summary>
        public override string Selector { get; set; }

        /// <summary>
        /// A collection of source data to be used in Autocomplete.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<AutocompleteData> SourceData { get; set; }

        /// <summary>
        /// A collection of validation rules to be used in Autocomplete.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public List<CoreValidationRules> ValidationRules
        {
            get;
            protected set;
        }

        /// <summary>
        /// OnInit Event
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                ICmsContextService service = ServiceFactory.CreateCmsContextService();

                // The "as" cast gives null if the loaded control is not a
                // ValidatingTemplateBase<Autocomplete>. Text, ControlToValidate and
                // LabelableControlID all fall back when it is null.
                this.ValidatingTemplate = this.Page.LoadControl(service.ServerControlTemplatePath + "/ZenteTo/Autocomplete.ascx") as ValidatingTemplateBase<Autocomplete>;

                this.Controls.Add(this.ValidatingTemplate);

                // This replays any Text set from markup or code before OnInit into the template
                // that has just loaded.
                if (this.text != null && this.ValidatingTemplate != null)
                {
                    this.ValidatingTemplate.Text = this.text;
                }

                // The rules are added after the template is in Controls, because ControlToValidate
                // reads from the template.
                RuleAdder<CoreValidationRules>.AddRules(this.ValidationRules, this.ControlToValidate, this.ValidationGroup, null);
            }

            base.OnInit(e);
        }

        /// <summary>
        /// OnPreRender
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPreRender(EventArgs e)
        {
            // A hidden control registers no scripts and emits no init block.
            if (this.Visible)
            {
                Packages.jQuery.jQueryUI.Autocomplete.Register(this);
                ThemeRoller.Register(this);
                Packages.Jallavik.CssFrameworkBase.Register(this);

                //process Source
                if (SourceData != null)
                {
                    StringBuilder sourceString = new StringBuilder();
                    List<string> sourceItems = new List<string>();
                    sourceString.Append("[");
                    foreach (AutocompleteData data in SourceData)
                    {
                        // Values and labels are JavaScript-string-encoded, so quotes or line
                        // breaks in the data cannot end the literal. For example, Value a"b
                        // becomes a\"b.
                        sourceItems.Add("{value: \"" + HttpUtility.JavaScriptStringEncode(data.Value) + "\", label: \"" + HttpUtility.JavaScriptStringEncode(data.Label) + "\"}");
                    }
                    sourceString.Append(string.Join(",", sourceItems.ToArray()));
                    sourceString.Append("]");
                    Options.Source = sourceString.ToString();
                }
                //process SourceRequest
                if (SourceRequest != null)
                {
                    StringBuilder sourceString = new StringBuilder();
                    sourceString.Append("function(request, response){" + Environment.NewLine);
                    sourceString.Append("  $jallavik.ajax({" + Environment.NewLine);
                    sourceString.Append("      url: String(window.location)," + Environment.NewLine);
                    sourceString.Append("      type: 'POST'," + Environment.NewLine);
                    sourceString.Append("      data: {");
                    sourceString.Append("          __CALLBACKID: '" + this.UniqueID + "',");
                    sourceString.Append("          __CALLBACKPARAM: request.term,");
                    sourceString.Append("          __VIEWSTATE: $jallavik('#__VIEWSTATE').attr('value')");
                    sourceString.Append("      },");
                    sourceString.Append("      success:function(data){" + Environment.NewLine);
                    // The callback response may carry other text ahead of the marker, so
                    // everything before the marker and the marker itself are cut off before the
                    // JSON is parsed. GetCallbackResult must keep writing the same prefix.
                    sourceString.Append("          var packet = 'zenteto-autocomplete-start|';");
                    sourceString.Append("          var payload = String(data);");
                    sourceString.Append("          var idx = payload.indexOf(packet);");
                    sourceString.Append("          if (idx >= 0) {");
                    sourceString.Append("              var payload = payload.substring(idx + packet.length);");
                    sourceString.Append("          }");
                    sourceString.Append("          response($jallavik.map($jallavik.parseJSON(payload), function(item){");
                    sourceString.Append("              return {" + Environment.NewLine);
                    sourceString.Append("                  label: item.Label," + Environment.NewLine);
                    sourceString.Append("                  value: item.Value" + Environment.NewLine);
                    sourceString.Append("              }" + Environment.NewLine);
                    sourceString.Append("          }));" + Environment.NewLine);
                    sourceString.Append("      }" + Environment.NewLine);
                    sourceString.Append("  });" + Environment.NewLine);
                    sourceString.Append("}" + Environment.NewLine);
                    Options.Source = sourceString.ToString();
                }

                // This ensures autocomplete always receives a source. SourceData is never null
                // after construction, so this is reached only when SourceData was set to null.
                if (String.IsNullOrEmpty(Options.Source) && SourceRequest == null)
                {
                    Options.Source = "[]";
                }

                SetInitializationScript();
            }

            base.OnPreRender(e);
        }

        /// <summary>
        /// Sets JS calls to ensure JS init scripts are added to output.
        /// </summary>
        protected override void SetInitializationScript()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("$jallavik(\"" + this.Selector + "\").autocomplete(");

            // The closing ");" is written only inside this branch. When neither options nor events
            // have JSON, the emitted text is an unclosed autocomplete( call.
            if (Options.HasJson || ClientEvents.HasJson)
            {
                stringBuilder.Append("{" + Environment.NewLine);
                if (Options.HasJson)
                {
                    stringBuilder.Append(Options.ToJsonString());
                    if (ClientEvents.HasJson) stringBuilder.Append("," + Environment.NewLine);
                }
                if (ClientEvents.HasJson) stringBuilder.Append(ClientEvents.ToJsonString() + Environment.NewLine);

                stringBuilder.Append("}");

                stringBuilder.Append(");" + Environment.NewLine);
            }

            JavaScriptResolver.RegisterJavaScriptBlock(this, stringBuilder.ToString(), true);
        }

        #region ICallbackEventHandler

        /// <summary>
        /// GetCallbackResult
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();

            // This returns the whole SourceData list, so a SourceRequest handler is expected to
            // refill SourceData for the given term. Label and Value keep their property names,
            // which matches the item.Label and item.Value used by the client script.
            return "zenteto-autocomplete-start|" + serializer.Serialize(SourceData);
        }

        /// <summary>
        /// RaiseCallbackEvent
        /// </summary>
        /// <param name="eventArgument"></param>
        public void RaiseCallbackEvent(string eventArgument)
        {
            // With no handler, SourceData is still serialized and returned unchanged.
            if (SourceRequest != null)
            {
                SourceRequest(this, new AutocompleteSourceRequestEventArgs()
                {
                    Text = eventArgument
                });
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Server-side callback whenever a source request is received by Autocomplete
        /// </summary>
        public event EventHandler<AutocompleteSourceRequestEventArgs> SourceRequest;
        #endregion

        #region validation members
        [Browsable(true), Bindable(true), Description("The name of the validation group to which this validation control belongs. The default is an empty string, which indicates that this property is not set.")]
        public string ValidationGroup
        {
            get
            {
                // An unset group is returned as an empty string, never null.
                string s = (string)this.ViewState["ValidationGroup"];
                return (s == null) ? string.Empty : s;
            }
            set
            {
                this.ViewState["ValidationGroup"] = value;
                // Before the control is on a page, the group is only stored in view state.
                if (this.Page != null)
                {
                    ValidationAPI.SetValidationGroup(this, value);
                }
            }
        }

        /// <summary>
        /// The template used for validation purposes.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new ValidatingTemplateBase<Autocomplete> ValidatingTemplate
        {
            get; set;
        }

        /// <summary>
        /// The text of the inner template.
        /// </summary>
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        public new string Text
        {
            get
            {
                // Before OnInit loads the template, the locally stored text is used.
                if (this.ValidatingTemplate == null)
                {
                    return this.text;
                }
                else
                {
                    return this.ValidatingTemplate.Text;
                }
            }

            set
            {

                if (this.ValidatingTemplate != null)
                {
                    this.ValidatingTemplate.Text = value;
                }

                // The local copy is kept even once the template exists, so a template reload in
                // OnInit can restore it.
                this.text = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public new Control ControlToValidate
        {
            get
            {
                if (this.ValidatingTemplate == null)
                {
                    return null;
                }
                else
                {
                    return this.ValidatingTemplate.ControlToValidate;
                }
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new Control Container
        {
            get
            {
                return this;
            }
        }
        #endregion

        #region IInputFieldValue<string> implementation
        public string Value
        {
            get { return this.Text; }
            set { this.Text = value; }
        }
        #endregion

        #region ILabelable implementation
        /// <summary>
        /// Gets the labelable control id.
        /// </summary>
        /// <value>
        /// The labelable control id.
        /// </value>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public string LabelableControlID
        {
            get
            {
                if (this.ValidatingTemplate == null)
                {
                    return string.Empty;
                }
                else
                {
                    return this.ValidatingTemplate.LabelableControlID;
                }
            }
        }
        #endregion
    }


    public class AutocompleteEvents : WidgetPropertiesBase
    {
        /// <summary>
        /// search - This event is triggered before a search takes place. Event.preventDefault() can be
        ///          called to cancel the search.
        /// </summary>
        [JsonProperty(PropertyName = "search")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Search
        {
            get;
            set;
        }

        /// <summary>
        /// open - This event is triggered when the suggestion menu is opened.
        /// </summary>
        [JsonProperty(PropertyName = "open")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Open
        {
            get;
            set;
        }

        /// <summary>
        /// focus - "This event is triggered when focus is moved as the result of keyboard activity. 
        ///         The focused menu item's value is available in ui.item.value. Event.preventDefault() 
        ///         can be called to prevent updating the text field with the focused menu item's 
        ///         value.
        /// </summary>
        [JsonProperty(PropertyName = "focus")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Focus
        {
            get;
            set;
        }

        /// <summary>
        /// select - This event is triggered when a value is selected from the menu. Either by clicking an 
        ///          item or using the keyboard. The menu item's value is available both in ui.item.value 
        ///          and the text fieldatt the time of the event. Event.preventDefault() can be called to 
        ///          prevent updating the text field with the selected menu item's value.
        /// </summary>
        [JsonProperty(PropertyName = "select")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Select
        {
            get;
            set;
        }

        /// <summary>
        /// close - This event is triggered after the suggestion menu is closed.
        /// </summary>
        [JsonProperty(PropertyName = "close")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Close
        {
            get;
            set;
        }

        /// <summary>
        /// change - This event is triggered when the control's value is changed. If selected item, event.ui.item
        ///          is selected item object.
        /// </summary>
        [JsonProperty(PropertyName = "change")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Change
        {
            get;
            set;
        }
    }
}
