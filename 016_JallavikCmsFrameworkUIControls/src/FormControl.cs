/*
 * Shows a CMS form selected by id, processes its submission during the same request, and can cap
 * the number of submissions per browser through a cookie named for each form. OnInit hooks
 * Page.PreRenderComplete, where the handler resolves the form id, loads the form, submits any
 * posted data, registers client scripts, and handles redirect results. The id comes from the
 * query-string parameter named by DynamicParameter, then DefaultFormId, then a posted ektformid
 * field. Render relies on the fields set by that handler, writing the form HTML, a redirect, or
 * the teaser text. A postback is recognised only when the hidden field "__ekFormState_" plus
 * ClientID posts the value "in", and the client block created in AddValidationInstance uses that
 * same field name.
 */
namespace Jallavik.Cms.Framework.UI.Controls
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Web;
    using System.Web.UI;
    using System.IO;
    using System.Collections.Generic;
    using System.Linq;
    using System.Security.Principal;
    using System.Security.Permissions;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;


    using Jallavik.Cms;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Framework;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Web control for an Jallavik smart form.
    /// </summary>
    public class FormControl : WebControl
    {
        /// <summary>
        /// Static and shared by all instances; it must be initialized before FormPackage, whose
        /// initializer builds resource paths from it.
        /// </summary>
        private static Jallavik.Cms.Interfaces.Context.ICmsContextService cmsContextService = Framework.UI.ServiceFactory.CreateCmsContextService();

        private Jallavik.Cms.Content.IFormManager formManager = Jallavik.Cms.Framework.UI.ApiServiceFactory.Get<Jallavik.Cms.Content.IFormManager>();
        

        private static ILogService log = Framework.UI.ServiceFactory.Get<ILogService>();
        
        /// <summary>
        /// Allowed submission count from the form definition; Render treats null as 0, which hides
        /// the form whenever limits are on.
        /// </summary>
        private Int32? numberOfSubmissions = null;

        private long formId;
        private bool isSubmission;
        /// <summary>
        /// Only a prefix at first. Page_PreRenderComplete appends the resolved form id, so form 42
        /// uses the cookie "JallavikFormCookie-42", and every cookie method must run after that
        /// step.
        /// </summary>
        private string cookieName = "JallavikFormCookie-";

        private FormData formData;
        private bool limitFormSubmissions;
        private int currentNumberOfSubmissions;
        /// <summary>
        /// Receives the result of SubmitFormData, which may be a "redirectactionurl|" or
        /// "redirectactionurlendresponse|" instruction, or otherwise the form's own Teaser. Render
        /// writes it when the form itself is not shown.
        /// </summary>
        private string formTeaser = string.Empty;

        #region Package

        /// <summary>
        /// Scripts and styles registered as one unit by RegisterClientResources; only requests that
        /// are not submissions load them.
        /// </summary>
        private Package FormPackage = new Package
        {
            Components = new List<UI.Component>
            {
                //Required component for some methods.
                Packages.JallavikCoreJS,
                //Javascript
                JavaScriptResolver.Create(string.Concat(cmsContextService.UIPath, "/js/Jallavik/Jallavik.OnException.js")),
                Packages.Jallavik.RegExp,
                Packages.Jallavik.StringObject,
                Packages.Jallavik.Xml,
                JavaScriptResolver.Create(string.Concat(cmsContextService.WorkareaPath, "/ContentDesigner/jallavik.smartForm.js")),
                JavaScriptResolver.Create(string.Concat(cmsContextService.WorkareaPath, "/ContentDesigner/ekxbrowser.js")),
                JavaScriptResolver.Create(string.Concat(cmsContextService.WorkareaPath, "/java/redirectlink.js")),
                JavaScriptResolver.Create(string.Concat(cmsContextService.WorkareaPath, "/java/jallavik.formblock.js")),
                //CSS
                CssResolver.Create(string.Concat(cmsContextService.WorkareaPath, "/csslib/ContentDesigner/jallavik.smartForm.css")),
                CssResolver.Create(string.Concat(cmsContextService.WorkareaPath, "/csslib/ContentDesigner/jallavik.smartForm.ie7.css")),
                CssResolver.Create(string.Concat(cmsContextService.WorkareaPath, "/csslib/ContentDesigner/jallavik.smartform.ie7.print.css"))
            }
        };

        #endregion

        #region Context

        /// <summary>
        /// Validates HttpContext.Current is not null
        /// </summary>
        private HttpContext theCurrentHttpContext
        {
            // Returns null outside a request.
            get
            {
                if (IsContextValid())
                {
                    return HttpContext.Current;
                }
                else
                {
                    return null;
                }
            }
        }

        #endregion

        #region AddValidationCode

        private HtmlForm _FormControl = null;
        /// <summary>
        /// Locates the enclosing server form on first use and caches it; AddValidationSubmit and
        /// AddSessionIdField both modify this form.
        /// </summary>
        private HtmlForm TheFormControl
        {
            get
            {
                if (_FormControl == null)
                {
                    _FormControl = Jallavik.Cms.Common.EkFunctions.FindForm(this);
                }
                return _FormControl;
            }
        }

        /// <summary>
        /// Sets a form block instance on the client.
        /// </summary>
        private void AddValidationCode()
        {
            // Runs the three steps in order. An exception in one skips the ones after it, and the
            // error is logged rather than thrown.
            try
            {
                this.AddValidationInstance();
                this.AddValidationSubmit();
                this.AddSessionIdField();
            }
            catch (Exception e)
            {
                log.WriteError(string.Format("FormControl AddValidationCode Failed: {0}.", e.Message));
            }
        }

        /// <summary>
        /// Sets a form block instance on the client.
        /// </summary>
        private void AddValidationInstance()
        {
            // Builds a client call to Jallavik.FormBlock.create. Its formStateElementName must
            // match the field name CheckForPostback reads, and smartFormContainingElementName is
            // ClientID plus "_content".
            System.Text.StringBuilder jsValidationContent = new System.Text.StringBuilder();

            jsValidationContent.AppendLine("Jallavik.FormBlock.create(");
            jsValidationContent.AppendLine("{");
            jsValidationContent.Append("    id: \"").Append(ClientID).AppendLine("\",");
            jsValidationContent.Append("    formId: \"").Append(formId).AppendLine("\",");
            jsValidationContent.Append("    isPoll: false,");
            jsValidationContent.Append("    isSmartForm: false,");
            jsValidationContent.Append("    smartFormContainingElementName: \"").Append(ClientID + "_content").AppendLine("\",");
            jsValidationContent.Append("    formStateElementName: \"").Append("__ekFormState_" + ClientID).AppendLine("\"");
            jsValidationContent.AppendLine("});");

            JavaScriptResolver.RegisterJavaScriptBlock(this, jsValidationContent.ToString(), true);
        }

        /// <summary>
        /// Registers a callback (Jallavik.FormBlock.validate) which will validate the form being submitted.
        /// </summary>
        private void AddValidationSubmit()
        {
            // Client onsubmit logic. It defers to Jallavik.Captcha when that object exists,
            // otherwise it calls Jallavik.FormBlock.validate. Whenever it lets the submit go
            // ahead, it disables the submit inputs inside .jallavik-ui-form.
            string rValJs = @"if('undefined' == typeof Jallavik){$jallavik('.jallavik-ui-form input[type=submit]').attr('disabled','disable');return true;}else{if(!!Jallavik.Captcha && !!typeof Jallavik.Captcha.SubmitValidator){return Jallavik.Captcha.IsOnPageBuilderMode();}else{if(!!Jallavik.FormBlock && !!typeof Jallavik.FormBlock.validate){if(Jallavik.FormBlock.validate(this)){$jallavik('.jallavik-ui-form input[type=submit]').attr('disabled','disable');return true;}else{return false;}}else{$jallavik('.jallavik-ui-form input[type=submit]').attr('disabled','disable');return true;}}}";

            // Appends to any existing onsubmit script instead of replacing it. The Contains check
            // keeps several FormControls on one page from adding the same script more than once.
            if (TheFormControl.Attributes["onsubmit"] != null)
            {
                string existing = TheFormControl.Attributes["onsubmit"];
                if (!existing.Contains(rValJs))
                {
                    TheFormControl.Attributes["onsubmit"] = existing + rValJs;
                }
            }
            else
            {
                TheFormControl.Attributes.Add("onsubmit", rValJs);
            }
        }

        /// <summary>
        /// Writes Session Id Field. Fixes issue with cut n pasted forms that have session ids hard coded.
        /// </summary>
        private void AddSessionIdField()
        {
            // fixes issue with cut n pasted forms that have session ids hard coded.
            try
            {
                // Runs only when session state is available. The hidden field carries the current
                // SessionID, and the client script adds it only when no element with that id
                // exists yet, so one field is kept per server form.
                if (System.Web.HttpContext.Current != null && System.Web.HttpContext.Current.Session != null)
                {
                    string id = TheFormControl.ClientID + "_sessionId";
                    string sessionFieldHtml = string.Format("<input type=\"hidden\" name=\"{0}\" id=\"{0}\" class=\"ektronsessionidfield\" value=\"{1}\" />", id, System.Web.HttpContext.Current.Session.SessionID);
                    string jsonParameters = string.Format("if($jallavik('#{0}').length == 0) $jallavik('{1}').appendTo('#{2}');", id, sessionFieldHtml, TheFormControl.ClientID);
                    JavaScriptResolver.RegisterJavaScriptBlock(this, jsonParameters, true);
                }
            }
            catch (Exception)
            { }
        }

        #endregion

        #region Control Processing Helper Methods

        /// <summary>
        /// Registers the client side Javascript and CSS for form functions.
        /// Sets form status on client.
        /// </summary>
        private void RegisterClientResources()
        {
            ((AggregatableComponent)FormPackage).Register(this, true);

            //validation code
            AddValidationCode();

            //Client Script that references client resources.
            JavaScriptResolver.RegisterJavaScriptBlock(this, "Jallavik.Controls.FormBlock.Utility.RedirectLink.init();", true);
        }

        #endregion       
   
        #region Cookies

        /// <summary>
        /// True only when the posted state field equals "in" exactly. Any exception, such as an
        /// unavailable Page or Request, counts as not submitted. The method is virtual, so
        /// subclasses can change how a submission is detected.
        /// </summary>
        protected virtual bool CheckForPostback()
        {
            bool isSubmitted = false;
            try
            {
                if ("in" == this.Page.Request.Form["__ekFormState_" + ClientID])
                {
                    isSubmitted = true;
                }
            } catch { }
            return isSubmitted;
        }

        /// <summary>
        /// Sets the response cookie to the value read from the form cookie plus one; for example, a
        /// stored count of 2 is written back as 3.
        /// </summary>
        private void IncrementNumberOfSubmissions()
        {
            theCurrentHttpContext.Response.Cookies[cookieName].Values["CurrentNumberOfSubmissions"] = (GetCurrentNumberOfSubmissions() + 1).ToString();
        }

        /// <summary>
        /// A missing value converts to 0 through Convert.ToInt32, and unparsable text is logged and
        /// also counted as 0.
        /// </summary>
        private int GetCurrentNumberOfSubmissions()
        {
            HttpCookie formCookie = GetFormCookie();
            try
            {
                return Convert.ToInt32(formCookie.Values["CurrentNumberOfSubmissions"]);
            }
            catch (Exception e)
            {
                log.WriteError(string.Format("FormControl GetCurrentNumberOfSubmissions failed:{0}.", e.Message));
                return 0;
            }
        }

        /// <summary>
        /// Returns the request cookie when it has values. Otherwise it adds a new cookie with a
        /// count of "0" to the response and returns that instance. Outside a request, or on error,
        /// it returns a new cookie that is not attached to the response, which reads as a count of
        /// 0.
        /// </summary>
        private HttpCookie GetFormCookie()
        {
            if (IsContextValid())
            {
                try
                {
                    HttpCookie cookie = theCurrentHttpContext.Request.Cookies[cookieName];

                    if (cookie != null && cookie.Values.Count > 0)
                    {
                        return cookie;
                    }

                    cookie = new HttpCookie(cookieName);
                    cookie.Values.Add("CurrentNumberOfSubmissions", "0");
                    theCurrentHttpContext.Response.Cookies.Add(cookie);

                    return theCurrentHttpContext.Response.Cookies[cookieName];
                }
                catch (Exception e)
                {
                    log.WriteError(string.Format("FormControl GetFormCookie failed:{0}.", e.Message));
                    return new HttpCookie(cookieName);
                }
            }
            else
            {
                return new HttpCookie(cookieName);
            }
        }

        #endregion


        private bool IsContextValid()
        {
            return !(System.Web.HttpContext.Current == null);
        }

        /// <summary>
        /// Errors are logged and produce an empty string, so Render then writes no form markup.
        /// </summary>
        private string GetFormWithValidation(long FormID, int langId)
        {
            try
            {
                return formManager.GetFormHtmlWithValidation(FormID, langId, this.ClientID, this.UniqueID);
            }
            catch (Exception e)
            {
                log.WriteError(string.Format("FormControl GetFormWithValidation Failed: {0}.", e.Message));
                return string.Empty;
            }
        }

        #region Control Properties

        /// <summary>
        /// Gets or sets the Default form ID
        /// The Default form ID is used unless there is a valid QueryString with an overriden Form ID.
        /// </summary>
        [Browsable(true)]
        [Bindable(false)]
        [DefaultValue(0)]
        [Category("Jallavik")]
        public Int64 DefaultFormId { get; set; }

        /// <summary>
        /// Gets or sets the QueryString parameter to read a Form ID dynamically
        /// </summary>
        /// <remarks>
        /// Set to String.Empty if you wish to always display the default FormID (static.)
        /// </remarks>
        [Browsable(true)]
        [Bindable(false)]
        [DefaultValue("None - Use Default")]
        [Personalizable()]
        [TypeConverter(typeof(FormDynamicParameterConverter))]
        [Description("Gets or sets the QueryString parameter to read a Form ID dynamically - Set to String.Empty if you wish to always display the default FormID (static.)")]
        [Category("Jallavik")]
        public string DynamicParameter { get; set; }

        #endregion

        #region Events

        /// <summary>
        /// The form work is moved to Page.PreRenderComplete, which runs after every control's
        /// PreRender and before Render, so Render can rely on the fields set there.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            this.Page.PreRenderComplete += new EventHandler(this.Page_PreRenderComplete);
            base.OnInit(e);
        }

        /// <summary>
        /// Skipped entirely for hidden controls. Any exception not caught inside, such as a
        /// non-numeric ektformid, is logged and stops the remaining steps, leaving the fields at
        /// their current values.
        /// </summary>
        private void Page_PreRenderComplete(object sender, EventArgs e)
        {
            if (this.Visible)
            {
                //Determine form ID to load.

                try
                {
                    // A query value that is present but not numeric falls back to DefaultFormId;
                    // for example, ?id=abc uses the default while ?id=15 loads form 15.
                    if (IsContextValid() && System.Web.HttpContext.Current.Request.QueryString[this.DynamicParameter] != null && System.Web.HttpContext.Current.Request.QueryString[this.DynamicParameter] != string.Empty)
                    {
                        if (!long.TryParse(System.Web.HttpContext.Current.Request.QueryString[this.DynamicParameter], out formId))
                        {
                            formId = DefaultFormId;
                        }
                    }
                    else
                    {
                        formId = DefaultFormId;

                    }

                    // Check for form id in form if formId is 0 and we are submitting
                    if (formId == 0)
                    {
                        // Only when no id was resolved and the request is a submission: posted
                        // fields are scanned for "ektformid" ignoring case, and the last match
                        // wins.
                        if (CheckForPostback())
                        {
                            FormSubmittedData formSubmittedData = System.Web.HttpContext.Current.Request.Form.ToFormSubmittedData();
                            if (formSubmittedData != null && formSubmittedData.DataItems != null && formSubmittedData.DataItems.Any())
                            {
                                foreach (Cms.FormFieldDataItem item in formSubmittedData.DataItems)
                                {
                                    if (item != null && item.FieldName.ToLower() == "ektformid")
                                    {
                                        formId = long.Parse(item.DataValue.ToString());
                                    }
                                }
                            }
                        }
                    }
                    //we will add the formID so that we have a unique cookie per instance of the form-block.
                    this.cookieName = this.cookieName + formId.ToString();

                    //Get form with form ID
                    formData = formManager.GetItem(formId, formManager.RequestInformation.ContentLanguage);

                    //Register Limits (cookie check) - if not valid formdata is not valid form element don't do additional logic
                    if ((formData.Id > 0) && (formData.LimitSubmissions == true))
                    {
                        // Limits apply only to a loaded form (Id above 0) that has
                        // LimitSubmissions set. The count read here comes from the request cookie
                        // and is the one Render compares, not the value after this request's
                        // increment.
                        this.limitFormSubmissions = true;
                        this.numberOfSubmissions = formData.AllowedNumberOfSubmissions;
                        this.currentNumberOfSubmissions = this.GetCurrentNumberOfSubmissions();
                    }

                    // isSubmission is set before submitting, so even a failed submission hides the
                    // form. The counter is incremented only when limits apply and SubmitFormData
                    // did not throw.
                    if (CheckForPostback())
                    {
                        this.isSubmission = true;
                        //submit form, get action -  The forms processor handles the pages action.
                        try
                        {
                            this.formTeaser = formManager.SubmitFormData(this.formId, HttpContext.Current.Request.Form.ToFormSubmittedData());
                            if (this.limitFormSubmissions == true)
                            {
                                this.IncrementNumberOfSubmissions();
                            }
                        }
                        catch (Exception ex)
                        {
                            log.WriteError(string.Format("FormControl SubmitFormData failed: {0}.", ex.Message));
                        }
                    }

                    // Client resources are needed only when the form will be displayed. Setting
                    // the form action to RawUrl makes the post return to the same URL, query
                    // string included, so the form id resolves the same way on submit.
                    if (!this.isSubmission)
                    {
                        try
                        {
                            this.RegisterClientResources();
                            this.Page.Form.Action = this.Page.Request.RawUrl;
                        }
                        catch (Exception ex)
                        {
                            try
                            {
                                log.WriteError(string.Format("FormControl RegisterClientResources at {0} failed: {1}.", HttpContext.Current.Request.RawUrl.ToString(), ex.Message));
                            }
                            catch
                            {
                                log.WriteError(string.Format("FormControl RegisterClientResources failed: {0}.", ex.Message));
                            }
                        }                      
                    }

                    // The URL is the text after the first '|', so "redirectactionurl|/thanks.aspx"
                    // targets /thanks.aspx. If the form's Teaser contains TellaraForwardFormData,
                    // Server.Transfer keeps the posted form; otherwise a redirect is sent without
                    // ending the response. The "|" directly after "url" keeps this test from
                    // matching the endresponse prefix.
                    if (!string.IsNullOrEmpty(this.formTeaser) && this.formTeaser.ToLower().StartsWith("redirectactionurl|"))
                    {
                        try
                        {
                            if (formData.Teaser.IndexOf("TellaraForwardFormData", StringComparison.Ordinal) > -1)
                            {
                                HttpContext.Current.Server.Transfer(formTeaser.Split('|')[1].ToString(), true);
                            }
                            else
                            {
                                HttpContext.Current.Response.ContentType = "";
                                HttpContext.Current.Response.Redirect(formTeaser.Split('|')[1].ToString(), false);
                            }
                        }
                        catch (Exception ex)
                        {
                            //If Teaser uses TellaraForward, then redirect causes a thread abort exception.
                            //In this case we need to use Server.Transfer without end response.
                            log.WriteError(" Form Redirect to an action page got an error :  " + ex.Message);
                        }
                    }

                    // This prefix always redirects without ending the response; no transfer is
                    // attempted.
                    if (!string.IsNullOrEmpty(this.formTeaser) && this.formTeaser.ToLower().StartsWith("redirectactionurlendresponse|"))
                    {
                        // If Teaser uses TellaraForward, then redirect causes a thread abort exception.
                        // In this case we need to use Server.Transfer without causing a thread abort
                        // but we do not want to return the results of the page. Typical response would
                        // be to return formTeaser in the html in the render method
                        HttpContext.Current.Response.ContentType = "";
                        HttpContext.Current.Response.Redirect(formTeaser.Split('|')[1].ToString(), false);
                    }

                    //Check if the form will complete it's action.
                    if (string.IsNullOrEmpty(this.formTeaser) && this.formData != null && this.formData.Id > 0)
                    {
                        // Used when submission returned nothing or no submission happened, so
                        // Render can show the form's Teaser once the submission limit is reached.
                        this.formTeaser = this.formData.Teaser;
                    }
                }
                catch (Exception ex)
                {
                    //Couldn't load form
                    log.WriteError(string.Format("FormControl Page_PreRenderComplete Failed: {0}.", ex.Message));
                }
            }
        }

        /// <summary>
        /// Shows the form when the request is not a submission and either limits are off or the
        /// cookie count is below the allowed count. For example, with 3 allowed and a stored count
        /// of 3, the form is hidden. Otherwise it redirects for either redirect prefix, or writes
        /// formTeaser, which may be empty.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            if (this.Visible)
            {
                try
                {
                    //Render the form if it is not a submission and the submission threshold is not passed.
                    if (this.isSubmission == false && (this.limitFormSubmissions == false || this.currentNumberOfSubmissions < (this.numberOfSubmissions ?? 0)))
                    {
                        //Write out form based on form ID
                        writer.Write(GetFormWithValidation(this.formId, this.formManager.RequestInformation.ContentLanguage));
                    }
                    else if (string.IsNullOrEmpty(this.formTeaser) == false && (this.formTeaser.ToLower().StartsWith("redirectactionurl|") || this.formTeaser.ToLower().StartsWith("redirectactionurlendresponse|")))
                    {
                        // The redirect does not end the response, so base.Render still runs
                        // afterwards.
                        HttpContext.Current.Response.ContentType = "";
                        HttpContext.Current.Response.Redirect(formTeaser.Split('|')[1].ToString(), false);
                    }
                    else
                    {
                        writer.Write(this.formTeaser);
                    }
                }
                catch (Exception e)
                {
                    log.WriteError(string.Format("FormControl Render Failed: {0}.", e.Message));
                }
            }

            base.Render(writer);
        }

        #endregion
    }
}
