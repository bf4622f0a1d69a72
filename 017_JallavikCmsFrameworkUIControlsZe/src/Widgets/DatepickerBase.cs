/*
 * Wraps a jQuery UI datepicker as an ASP.NET server control whose settings are held in a
 * DatepickerOptions object and a DatepickerEvents object, both sent to the client as JSON. OnInit
 * loads a validating template user control and registers validation rules against the input that
 * template exposes. OnPreRender registers the script and style packages, turns the DateChanged
 * event into an onSelect postback when it has subscribers, and then builds and registers the
 * initialization script. Text is kept in a private field until the template exists and in the
 * template afterwards, and Value parses and formats that text with OverrideDefaultCulture.
 * ToString(formId, ...) is a second entry point: it renders a hidden input, attaches the control
 * to the page form, and routes the client value into that input.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Interfaces.UI;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    /// <summary>
    /// Validators attached to this control read the Text property, so an empty Text is what a
    /// required rule sees as missing.
    /// </summary>
    [ValidationProperty("Text")]
    public abstract class DatepickerBase : InitializingWidgetBase, INamingContainer, System.Web.UI.IPostBackEventHandler, IValidatableControl<Datepicker, DateTime>, IValidatableObject, IInputFieldValue<DateTime>, ILabelable, IDatepicker
    {
        /// <summary>
        /// Set only by the ShowAnim setter; OnPreRender adds the jQuery UI effects package only
        /// when it is true.
        /// </summary>
        private bool loadEffects;
        private ValidatingTemplateBase<Datepicker> validatingTemplate;
        /// <summary>
        /// Holds a value assigned before the template is loaded; the Text getter later moves it
        /// into the template.
        /// </summary>
        private string text;

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public CultureChangedDelegate CultureChangedHandler { get; set; }
        /// <summary>
        /// Captures the culture of the thread that creates the control; later changes to the thread
        /// culture do not affect this instance.
        /// </summary>
        private System.Globalization.CultureInfo cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture;

        /// <summary>
        /// Options and ClientEvents are created here so that every wrapper property below can read
        /// or write them without a null check.
        /// </summary>
        public DatepickerBase()
        {
            this.Enabled = true;
            this.DisplayMode = MarkupMode.Default;
            this.Options = new DatepickerOptions();
            this.ClientEvents = new DatepickerEvents();
            this.ValidationRules = new List<CoreValidationRules>();
        }

        public override bool Enabled
        {
            get;
            set;
        }

        public override string Selector
        {
            get;
            set;
        }

        public MarkupMode DisplayMode { get; set; }

        /// <summary>
        /// This property and the similar ones below only write through to Options, so their values
        /// reach the browser solely through the JSON emitted by SetInitializationScript.
        /// </summary>
        public bool DisplayChangeMonth
        {
            get
            {
                return this.Options.ChangeMonth;
            }

            set
            {
                this.Options.ChangeMonth = value;
            }
        }

        public bool DisplayChangeYear
        {
            get
            {
                return this.Options.ChangeYear;
            }

            set
            {
                this.Options.ChangeYear = value;
            }
        }

        public string MinDate
        {
            get
            {
                return this.Options.MinDate;
            }

            set
            {
                this.Options.MinDate = value;
            }
        }

        public string MaxDate
        {
            get
            {
                return this.Options.MaxDate;
            }

            set
            {
                this.Options.MaxDate = value;
            }
        }

        public int NumberOfMonths
        {
            get
            {
                return this.Options.NumberOfMonths;
            }

            set
            {
                this.Options.NumberOfMonths = value;
            }
        }

        public string ErrorMessage { get; set; }

        /// <summary>
        /// This culture drives Value parsing and formatting, the client dateFormat, the culture
        /// script package and the Options.Culture name; the setter also passes the new culture to
        /// CultureChangedHandler when one is set.
        /// </summary>
        public virtual System.Globalization.CultureInfo OverrideDefaultCulture
        {
            get
            {
                return cultureInfo;
            }

            set
            {
                cultureInfo = value;

                if (CultureChangedHandler != null)
                    CultureChangedHandler(value);
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Bindable(false)]
        internal DatepickerOptions Options { get; set; }

        public bool ShowWeek
        {
            get
            {
                return this.Options.ShowWeek;
            }

            set
            {
                this.Options.ShowWeek = value;
            }
        }

        /// <summary>
        /// The setter stores the lower-cased enum name, so Both becomes "both"; the getter parses
        /// case-insensitively to map it back.
        /// </summary>
        public ShowOnOptions ShowOn
        {
            get
            {
                return (ShowOnOptions)Enum.Parse(typeof(ShowOnOptions), this.Options.ShowOn, true);
            }

            set
            {
                this.Options.ShowOn = value.ToString().ToLower();
            }
        }

        public string ButtonImage
        {
            get
            {
                return this.Options.ButtonImage;
            }

            set
            {
                this.Options.ButtonImage = value;
            }
        }

        public bool ButtonImageOnly
        {
            get
            {
                return this.Options.ButtonImageOnly;
            }

            set
            {
                this.Options.ButtonImageOnly = value;
            }
        }

        /// <summary>
        /// The getter maps an empty stored value back to none. The setter stores an empty string
        /// for none and the enum name for every other value. Only the entries after fadeIn, for
        /// example bounce, set loadEffects, which pulls in the effects package.
        /// </summary>
        public ShowAnimOptions ShowAnim
        {
            get
            {
                if (String.IsNullOrEmpty(this.Options.ShowAnim))
                {
                    return ShowAnimOptions.none;
                }

                return (ShowAnimOptions)Enum.Parse(typeof(ShowAnimOptions), this.Options.ShowAnim, true);
            }

            set
            {
                switch (value)
                {
                    case ShowAnimOptions.none:
                        this.Options.ShowAnim = "";
                        this.loadEffects = false;
                        break;

                    case ShowAnimOptions.show:
                    case ShowAnimOptions.slideDown:
                    case ShowAnimOptions.fadeIn:
                        this.loadEffects = false;
                        this.Options.ShowAnim = value.ToString();
                        break;

                    default:
                        this.loadEffects = true;
                        this.Options.ShowAnim = value.ToString();
                        break;
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        internal DatepickerEvents ClientEvents { get; set; }

        /// <summary>
        /// Gets a collection of <see cref="CoreValidationRules" /> objects.
        /// </summary>
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<CoreValidationRules> ValidationRules { get; protected set; }

        /// <summary>
        /// When true, the onSelect postback runs client validation for ValidationGroup, and
        /// RaisePostBackEvent calls Page.Validate before raising DateChanged.
        /// </summary>
        public bool CausesValidation { get; set; }

        /// <summary>
        /// Having any subscriber makes OnPreRender wire a postback into the client onSelect
        /// handler.
        /// </summary>
        public event EventHandler<DateChangedEventArgs> DateChanged;

        /// <summary>
        /// Skipped in design mode. The template must be added and assigned before AddRules runs,
        /// because ControlToValidate is read from the template and is null until then.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                ICmsContextService cmsContext = ServiceFactory.CreateCmsContextService();
                this.ValidatingTemplate = this.Page.LoadControl(cmsContext.ServerControlTemplatePath + "/ZenteTo/Datepicker.ascx") as ValidatingTemplateBase<Datepicker>;
                // ErrorMessage is copied only here, so changing ErrorMessage after OnInit does not
                // reach the template.
                IErrorMessage eTemplate = this.ValidatingTemplate as IErrorMessage;

                if (eTemplate != null)
                {
                    eTemplate.ErrorMessage = this.ErrorMessage;
                }
                this.Controls.Add(this.ValidatingTemplate);
                RuleAdder<CoreValidationRules>.AddRules(this.ValidationRules, this.ControlToValidate, this.ValidationGroup);

            }
            base.OnInit(e);
        }

        protected override void OnPreRender(EventArgs e)
        {
            // Hidden controls register neither packages nor script.
            if (this.Visible)
            {
                Package package = new Package();
                package.Components.Add(Packages.jQuery.jQueryUI.Datepicker);
                package.Components.Add(CultureMethods.RegisterCulture(cultureInfo));
                package.Components.Add(Packages.jQuery.jQueryUI.ThemeRoller);
                package.Components.Add(Packages.Jallavik.CssFrameworkBase);

                // Effects are loaded only for animations that need them; see the ShowAnim setter.
                if (this.loadEffects)
                {
                    package.Components.Add(Packages.jQuery.jQueryUI.Effects.All);
                }

                package.Register(this, true);
                // The existing OnSelect text is used as statements in the new function body,
                // followed by the postback call. For example, "log();" becomes "function(dateText,
                // inst){log();" plus the postback reference and a closing brace.
                if (this.DateChanged != null)
                {
                    ClientScriptManager cs = this.Page.ClientScript;
                    PostBackOptions postBackOptions = new PostBackOptions(this);
                    if (this.CausesValidation)
                    {
                        postBackOptions.PerformValidation = true;
                        postBackOptions.ValidationGroup = this.ValidationGroup;
                    }
                    string postbackReference = this.ClientEvents.OnSelect + cs.GetPostBackEventReference(postBackOptions);

                    System.Text.StringBuilder onSelectEvent = new System.Text.StringBuilder();
                    onSelectEvent.Append("function(dateText, inst){");
                    onSelectEvent.Append(postbackReference);
                    onSelectEvent.Append("}");
                    this.ClientEvents.OnSelect = onSelectEvent.ToString();
                }
                // Runs after the OnSelect rewrite so that the serialized client events include the
                // postback handler.
                this.SetInitializationScript();
            }
            base.OnPreRender(e);
        }

        /// <summary>
        /// Sets the initialization script based on the given parameters
        /// If an inline datepicker is set then it will remove the associate input and set the value with the
        /// inline datepicker. It will also hide the button so that it always show the calendar.
        ///
        /// There is also the widget options and the available methods that are passed in the JavaScript
        /// of the page after postback.
        /// </summary>
        protected override void SetInitializationScript()
        {
            var sb = new System.Text.StringBuilder();
            // ConstrainInput is forced off after this; see the note below.
            this.Options.Culture = OverrideDefaultCulture.Name;

            // for web edit the constrainout should always be false it calls the update of the flyout content field when an element has changed this is
            // triggered off the onSelect function, if this is not set to false then the onSelect function is not triggered.
            this.Options.ConstrainInput = false;

            // Culture names for which the client dateFormat is derived from the .NET short date
            // pattern; for any other culture, DateFormat keeps whatever value it already has.
            List<string> cultureCodes = new List<string>
            {
                "af",
                "ar",
                "az",
                "be",
                "bg",
                "bs",
                "ca",
                "cs",
                "cy-GB",
                "da",
                "de-DE",
                "de",
                "el",
                "en-AU",
                "en-CA",
                "en-GB",
                "en-NZ",
                "es-ES",
                "es",
                "et",
                "eu",
                "fa",
                "fi",
                "fo",
                "fr-CA",
                "fr-CH",
                "fr-FR",
                "fr",
                "gl",
                "he",
                "hi",
                "hr",
                "hu",
                "hy",
                "id",
                "is",
                "it-CH",
                "it-IT",
                "it",
                "ja",
                "ka",
                "kk",
                "km",
                "ko",
                "ky",
                "lb",
                "lt",
                "lv",
                "mk",
                "ml",
                "ms",
                "nb",
                "nl-BE",
                "nl-NL",
                "nl",
                "no",
                "pl",
                "pt-BR",
                "pt",
                "rm",
                "ro",
                "ru",
                "sk",
                "sl",
                "sq",
                "sr",
                "sv",
                "ta",
                "th",
                "tr",
                "uk",
                "vi",
                "zh-CN",
                "zh-HK",
                "zh-TW"
            };

            // The match is exact on the full name and ignores case, so a culture absent from the
            // list, such as "en-US", does not fall back to its neutral "en".
            if (cultureCodes.Exists(c => c.Equals(OverrideDefaultCulture.Name, StringComparison.OrdinalIgnoreCase)))
            {
                // Converts a .NET pattern to jQuery UI tokens, where yy is a four-digit year and
                // mm is a numeric month. For example, "dd/MM/yyyy" becomes "dd/mm/yy".
                this.Options.DateFormat = OverrideDefaultCulture
                    .DateTimeFormat
                    .ShortDatePattern
                    .Replace("yyyy", "yy")
                    .Replace("M", "m");
            }

            // An inline calendar has no input of its own, so altField makes it write the chosen
            // date into the template's input; this needs the template loaded by OnInit.
            if (this.DisplayMode == MarkupMode.Inline)
            {
                this.Options.AltField = "#" + this.ControlToValidate.ClientID;
            }

            // TokenID is set only by ToString(formId, ...). The widget is then moved after the
            // hidden input and writes into it, which replaces any inline altField set above.
            if (!string.IsNullOrEmpty(this.TokenID))
            {
                sb.Append("$jallavik(\"" + this.Selector + "\").closest(\".zenteto-datepicker\")");
                sb.Append(".insertAfter(\"#" + this.TokenID + "\")");
                this.Options.AltField = "#" + this.TokenID;
            }

            // Ends the insertAfter chain; when there is no TokenID, this emits an empty statement.
            sb.Append(";" + Environment.NewLine);
            sb.Append("$jallavik(\"" + this.Selector + "\").datepicker(");

            // The options object is written only if either part has JSON, and the comma appears
            // only when both parts are present.
            if (this.Options.HasJson || this.ClientEvents.HasJson)
            {
                sb.Append("{" + Environment.NewLine);

                if (this.Options.HasJson)
                {
                    sb.Append(this.Options.ToJsonString());

                    if (this.ClientEvents.HasJson)
                    {
                        sb.Append("," + Environment.NewLine);
                    }
                }

                if (this.ClientEvents.HasJson)
                {
                    sb.Append(this.ClientEvents.ToJsonString() + Environment.NewLine);
                }

                sb.Append("}");
            }

            sb.Append(");" + Environment.NewLine);

            // The invariant "dd-MM-yyyy" and the client "dd-mm-yy" describe the same layout, so
            // parsing does not depend on either culture. An empty Text yields DateTime.MinValue
            // here.
            string date = this.Value.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture);
            sb.Append("var parsedDate = $.datepicker.parseDate('dd-mm-yy', '" + date + "');" + Environment.NewLine);

            // setDate runs only when there is text, and it also hides a preceding in-field label
            // so that the label does not overlap the value.
            if (!string.IsNullOrEmpty(this.Text))
            {
                sb.Append("$jallavik(\"" + this.Selector + "\").datepicker('setDate', parsedDate).prev('label.inFieldLabel').hide();" + Environment.NewLine);
            }

            JavaScriptResolver.RegisterJavaScriptBlock(this, sb.ToString(), true);
        }

        /// <summary>
        /// Gets or sets the data-val-validationGroup attribute which will define just what validation group a specific input component will fall under.
        /// </summary>
        [Browsable(true)]
        [Description("The name of the validation group to which this validation control belongs. The default is an empty string, which indicates that this property is not set.")]
        [Bindable(true)]
        public string ValidationGroup
        {
            get
            {
                // A null entry in ViewState is reported as an empty string, which is the default
                // group.
                string str = (string)this.ViewState["ValidationGroup"];
                if (str != null)
                {
                    return str;
                }

                return string.Empty;
            }
            set
            {
                this.ViewState["ValidationGroup"] = value;
                // Without a Page, the group is stored only in ViewState and ValidationAPI is not
                // told.
                if (this.Page != null)
                {
                    ValidationAPI.SetValidationGroup(this, value);
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public ValidatingTemplateBase<Datepicker> ValidatingTemplate
        {
            get
            {
                return this.validatingTemplate;
            }

            set
            {
                this.validatingTemplate = value;
            }
        }

        private string TokenID { get; set; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        public string Text
        {
            get
            {
                // Moves a value set before OnInit into the template on first read and clears the
                // field, so it is copied only once. For example, Text = "x" before the template
                // exists is moved when Text is next read after loading.
                if (this.ValidatingTemplate != null
                    && string.IsNullOrEmpty(this.ValidatingTemplate.Text)
                    && !string.IsNullOrEmpty(this.text))
                {
                    this.ValidatingTemplate.Text = this.text;
                    this.text = string.Empty;
                }
                return this.ValidatingTemplate == null
                    ? this.text
                    : this.ValidatingTemplate.Text;
            }
            set
            {
                // Writes to both stores, so the value survives even if the template is loaded
                // later.
                if (this.ValidatingTemplate != null)
                {
                    this.ValidatingTemplate.Text = value;
                }
                this.text = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public System.Web.UI.Control ControlToValidate
        {
            get
            {
                // Null until OnInit, or ToStringOptions via the form, has loaded the template.
                return this.ValidatingTemplate == null
                    ? null
                    : this.ValidatingTemplate.ControlToValidate;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public System.Web.UI.Control Container
        {
            get { return this; }
        }

        public DateTime Value
        {
            get
            {
                // Returns DateTime.MinValue when Text is empty or cannot be parsed with
                // OverrideDefaultCulture.
                DateTime date = DateTime.MinValue;

                if (!string.IsNullOrEmpty(this.Text)
                    && DateTime.TryParse(
                        this.Text,
                        this.OverrideDefaultCulture,
                        System.Globalization.DateTimeStyles.None,
                        out date))
                {
                    return date;
                }

                return DateTime.MinValue;
            }
            set
            {
                // Uses the short date pattern of OverrideDefaultCulture, so the value reads back
                // correctly only while that culture stays the same.
                this.Text = value.ToString("d", this.OverrideDefaultCulture);
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public string LabelableControlID
        {
            get
            {
                return this.ValidatingTemplate == null
                    ? string.Empty
                    : this.ValidatingTemplate.LabelableControlID;
            }
        }

        public void RaisePostBackEvent(string eventArgument)
        {
            // Validation runs first so that DateChanged handlers can check Page.IsValid; the event
            // carries the raw Text, not the parsed Value.
            if (this.CausesValidation)
            {
                this.Page.Validate(this.ValidationGroup);
            }

            if (this.DateChanged != null)
            {
                this.DateChanged(this, new DateChangedEventArgs(this.Text));
            }
        }

        /// <summary>
        /// Allows the dialogs to write the datepicker to a string instead of building it with an actual output writer
        /// </summary>
        /// <param name="formId">The ClientID of the form the datepicker is in</param>
        /// <param name="date">The date value to place in the datepicker</param>
        public string ToString(string formId, DateTime date, bool isRequired, bool enabled, DateTime minDate, DateTime maxDate)
        {
            // DateTime.MinValue means "no limit"; the limits use the short date of
            // OverrideDefaultCulture, matching the client dateFormat.
            if (minDate != DateTime.MinValue)
            {
                this.Options.MinDate = minDate.ToString("d", this.OverrideDefaultCulture);
            }
            if (maxDate != DateTime.MinValue)
            {
                this.Options.MaxDate = maxDate.ToString("d", this.OverrideDefaultCulture);
            }

            // Tells SetInitializationScript to bind the widget to the hidden input rendered below.
            this.TokenID = formId;
            Page page = HttpContext.Current.Handler as Page;

            // If the page's control collection cannot change right now, adding to the form and
            // setting the value wait for the page's PreRender; the markup is still returned
            // immediately in both cases.
            if (page.Controls.IsReadOnly)
            {
                page.PreRender += delegate
                {
                    this.ToStringOptions(date, isRequired, enabled);
                };
            }
            else
            {
                this.ToStringOptions(date, isRequired, enabled);
            }

            // Formatted with OverrideDefaultCulture's short date, the same form that Value expects
            // when parsing.
            string value = date.ToString("d", this.OverrideDefaultCulture);
            return "<input type=\"hidden\" id=\"" + this.TokenID + "\" name=\"" + this.TokenID + "\" value=\"" + value + "\" />";
        }

        /// <summary>
        /// Sets this date picker's culture to the passed in value
        /// </summary>
        /// <param name="cultureId">The LCID of the culture to set this object to.</param>
        public void SetCulture(int cultureId)
        {
            // Goes through the OverrideDefaultCulture setter, so CultureChangedHandler is
            // notified.
            this.OverrideDefaultCulture = new System.Globalization.CultureInfo(cultureId);
        }

        /// <summary>
        /// Sets the value of this datepicker object.
        /// </summary>
        /// <param name="value">The value to set the date to. Should be a parsable date.</param>
        public void SetValue(string value)
        {
            DateTime result = DateTime.MinValue;
            if (!string.IsNullOrEmpty(value))
            {
                // Tries the control's culture first and then the fixed LCID 1033 culture; a null,
                // empty or unparsable string leaves Value unchanged.
                if (DateTime.TryParse(value, OverrideDefaultCulture, System.Globalization.DateTimeStyles.None, out result))
                {
                    this.Value = result;
                    return;
                }

                if (DateTime.TryParse(value, new System.Globalization.CultureInfo(1033), System.Globalization.DateTimeStyles.None, out result))
                {
                    this.Value = result;
                }
            }
        }

        private void ToStringOptions(DateTime date, bool isRequired, bool enabled)
        {
            // Adding the control to the form lets ASP.NET run its lifecycle up to the form's
            // stage, which loads the template that ControlToValidate comes from, before the
            // required rule is attached.
            HtmlForm form = EkFunctions.FindForm(HttpContext.Current.Handler as Page);
            if (form != null)
            {
                //// Add this validator to the page so that the validation happens properly.
                form.Controls.Add(this);
                if (isRequired)
                {
                    ValidationAPI.AddRule(this.ControlToValidate, new RequiredRule());
                }
            }

            // DateTime.MinValue means no date, so Text is left empty; other dates use the
            // culture's short date pattern.
            this.Text = date == DateTime.MinValue
                ? string.Empty
                : date.ToString(OverrideDefaultCulture.DateTimeFormat.ShortDatePattern, OverrideDefaultCulture);

            this.Enabled = enabled;
        }

        /// <summary>
        /// The signature invoked by the OverrideDefaultCulture setter with the newly assigned
        /// culture.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public delegate void CultureChangedDelegate(System.Globalization.CultureInfo cultureInfo);

        /// <summary>
        /// Inline makes SetInitializationScript point altField at the template's input.
        /// </summary>
        public enum MarkupMode
        {
            Default,
            Inline
        }

        /// <summary>
        /// none, show, slideDown and fadeIn need no effects package; every later entry loads it.
        /// </summary>
        public enum ShowAnimOptions
        {
            none,
            show,
            slideDown,
            fadeIn,
            blind,
            bounce,
            clip,
            drop,
            fold,
            highlight,
            pulsate,
            scale,
            slide
        }

        /// <summary>
        /// Stored lower-cased in Options.ShowOn.
        /// </summary>
        public enum ShowOnOptions
        {
            Focus,
            Button,
            Both
        }
    }
}
