/*
 * Renders and processes CMS forms: public calls read, add, update or delete forms through a lazily
 * built data layer, while the validated-HTML path loads one form, escapes its title fields,
 * chooses between an editable smart-form view and the form's response view, and wraps the result
 * in markup and script keyed to the hosting control's client id. The rendering methods share state
 * through instance fields (_formdata, _Item, the cached field list and the client and unique ids),
 * so _GetFormHtmlWithValidation has to run LoadForm and set those ids before any builder reads
 * them. Submissions go through SubmitFormData, which stores the posted data and then turns the
 * form's teaser into plain HTML, a report, an XSLT result or a pipe-prefixed redirect instruction.
 * XSLT work funnels through one helper that fills in default parameters such as device names, base
 * URL, language and user culture.
 */
using System;
using System.Configuration;
using System.Collections;
using System.Collections.Specialized;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Xsl;
using System.Text.RegularExpressions;

using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Core.Content.DataIO;

using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Dal;
using System.Xml.Linq;
using Jallavik.Cms.Contracts.Forms;
using Jallavik.Cms.BusinessObjects.Content;

namespace Jallavik.Cms.BusinessObjects.Content
{
    /// <summary>
    /// Form manager built on the request-scoped CMS business object. An instance is stateful: the
    /// render path keeps the loaded form, its escaped content item, the field cache and the control
    /// ids in fields, so renders on one instance run one after another, each call to
    /// _GetFormHtmlWithValidation resetting _formdata and overwriting the ids.
    /// </summary>
    public class FormManager : Jallavik.Cms.CmsBusinessObject, Jallavik.Cms.Content.IFormManager
    {
        /// <summary>
        /// Module helper built at construction from the global request-information provider, not
        /// from this object's RequestInformation. Several methods replace it with a fresh instance
        /// before use, and the private rendering helpers reuse whichever instance was assigned
        /// last.
        /// </summary>
        Jallavik.Cms.Modules.EkModule _ekmodule = new Jallavik.Cms.Modules.EkModule(Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

        /// <summary>
        /// Backing fields for the content API and the form data layer, created on first use by the
        /// properties below.
        /// </summary>
        private Jallavik.Cms.Content.EkContent _ekContentInstance = null;
        private FormDal _dalInstance = null;
        /// <summary>
        /// Form loaded by LoadForm for the current render. WrapResponse, DefineFormContent and the
        /// display builders read its Id, LanguageId, StoreDataTo and Html, so it has to be set
        /// before them.
        /// </summary>
        private FormData _formdata = null;

        //internalContentBase
        private ContentBase _Item = null;

        #region " SmartForm and Fillable Forms generating fields"

        /// <summary>
        /// Cache key pair for m_Fields: the first is the form id requested for the current render,
        /// the second the id whose fields m_Fields currently holds. UpdateFields reloads only when
        /// they differ, and a requested id of zero means no fields.
        /// </summary>
        private long m_ReqFieldsForFormID = 0;
        private long m_FieldsForFormID = 0;
        /// <summary>
        /// Field definitions built by FormFieldFactory from the form's field list; null when no
        /// form is requested or the last load failed.
        /// </summary>
        private List<FormFieldItem> m_Fields = null;
        private string _SmartFormContainingElementName = string.Empty;
        private string _FormIdElementName = string.Empty;
        private string _FormStateElementName = string.Empty;
        #endregion

        /// <summary>
        /// Private parameterless constructor, so outside code has to supply request information
        /// through the public constructor.
        /// </summary>
        private FormManager()
        { }
        #region Ctor

        /// <summary>
        /// Only hands request information to the base object; the content API and data layer are
        /// created later, on first access.
        /// </summary>
        public FormManager(Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        /// <summary>
        /// Creates the content API on first access and reuses it afterwards. Throws
        /// InvalidObjectException when RequestInformation is null, so no content call can run
        /// without request context.
        /// </summary>
        private Jallavik.Cms.Content.EkContent EkContentInstance
        {
            get
            {
                if (null == _ekContentInstance)
                {
                    if (null == RequestInformation)
                    {
                        throw (new Common.InvalidObjectException("RequestInformation property must be set before using class."));
                    }
                    _ekContentInstance = new Jallavik.Cms.Content.EkContent(RequestInformation);
                }
                return _ekContentInstance;
            }
        }
        /// <summary>
        /// Same lazy pattern as EkContentInstance for the form data layer; every public read, add
        /// and update goes through this single instance.
        /// </summary>
        private FormDal FormDal
        {
            get
            {
                if (null == _dalInstance)
                {
                    if (null == RequestInformation)
                    {
                        throw (new Common.InvalidObjectException("RequestInformation property must be set before using class."));
                    }
                    _dalInstance = new FormDal(RequestInformation);
                }
                return _dalInstance;
            }
        }

        #endregion

        #region Public Methods

        #region GetFormFieldList
        /// <summary>
        /// 
        ///       This method retrieves fields of a smart form.
        /// 
        /// </summary>
        /// <param name="formId">
        /// Required
        /// ID of the form whose fields we are looking for.         
        /// </param>
        /// <returns>
        /// Required
        /// FormFieldList
        /// </returns>
        public FormFieldList GetFormFieldList(long formId)
        {
            // Field retrieval is delegated to the content API on every call; unlike the m_Fields
            // cache used while rendering, nothing is kept here.
            return EkContentInstance.GetFormFieldList(formId);
        }
        #endregion
        #region GetSubmittedFormList

        /// <summary>
        /// 
        ///       This method retrieves data for various fields of a form.
        /// 
        /// </summary>
        /// <param name="criteria">
        /// Required
        /// FormSubmittedCriteria - Item, Form ID and Language. 
        /// Depending on the item, the operation would return criteria/loginid/id.        
        /// </param>
        /// <returns>
        /// Required
        /// FormSubmittedData
        /// </returns>
        public List<FormSubmittedData> GetSubmittedFormList(Common.FormSubmittedCriteria criteria)
        {
            // Straight delegation to the data layer; the criteria object alone decides which
            // submissions come back.
            return FormDal.GetSubmittedFormList(criteria);
        }
        #endregion
        #region GetItem

        /// <summary>
        ///       Gets the data for a Form given the form id.
        /// </summary>
        /// <param name="formId">
        /// Required 
        /// type: Long
        /// </param>
        /// <param name="langId">
        /// Required
        /// type: Int
        /// </param> 
        /// <returns>
        /// Required
        /// FormData.
        /// </returns>
        public FormData GetItem(long formId, long langId)
        {

            // No check is made on the ids here; the data layer receives formId and langId
            // unchanged.
            return FormDal.GetItem(formId, langId);
        }
        #endregion
        #region GetList

        /// <summary>
        /// This method retrieves a list of form data given a FormCriteria object.
        /// </summary>
        /// <param name="criteria">Required - FormCriteria object with Filter and LanguageID set.</param>
        /// <returns>Required - A List of FormData.</returns>
        public List<FormData> GetList(FormCriteria criteria)
        {
            // Straight delegation with the caller's criteria; no filtering or sorting is added.
            return FormDal.GetList(criteria);
        }
        /// <summary>
        /// Explicit interface member: the criteria reference is handed to GetList by value and
        /// never reassigned, so the caller's variable keeps its original object.
        /// </summary>
        List<FormData> Jallavik.Cms.Content.IFormManager.GetListRef(ref FormCriteria criteria)
        {
            return this.GetList(criteria);
        }

        #endregion

        #region GetFormHtmlWithValidation
        /// <summary>
        /// Retrieves HTML for a given form including server and client-side validation.
        /// </summary>
        /// <param name="FormID">Required, type: Long - form ID to be retrieved</param>
        /// <param name="langId">Required, type: Int - content language</param>
        /// <param name="clientId">Required, type: String - client control id (ContentBlock.ClientID)</param>
        /// <param name="uniqueId">Required, type: String - server control unique id (ContentBlock.UniqueID)</param>
        /// <returns>form html</returns>
        /// <remarks>This method is called from the ValidationFormBlock control.</remarks>
        public string GetFormHtmlWithValidation(long FormID, int langId, string clientId, string uniqueId)
        {
            // Thin public wrapper; all per-render state (form data, content item, ids) is set up
            // inside the private method.
            return _GetFormHtmlWithValidation(FormID, langId, clientId, uniqueId);
        }
        #endregion

        #region GetFormDataHistogramById
        public System.Collections.ArrayList GetFormDataHistogramById(long FormID)
        {
            // Replaces the shared _ekmodule with one bound to this object's request information,
            // so later helpers that reuse _ekmodule work with this instance.
            _ekmodule = new Jallavik.Cms.Modules.EkModule(RequestInformation);
            return (_ekmodule.GetFormDataHistogramById(FormID));
        }


        #endregion
        #region GetFormFieldQuestionsById
        /// <summary>
        /// To Get Form Field Questions By ID.
        /// </summary>
        /// <param name="FormID"></param>
        /// <returns></returns>
        public Hashtable GetFormFieldQuestionsById(long FormID)
        {
            // Like the histogram call, this swaps in a new module bound to this object's request
            // information before the lookup.
            _ekmodule = new Jallavik.Cms.Modules.EkModule(RequestInformation);
            return (_ekmodule.GetFormFieldQuestionsById(FormID));
        }

        #endregion

        #region Add
        /// <summary>
        ///       This method Adds a new form.
        /// </summary>
        /// <param name="formData">Required - Object having the details of the form</param>
        public FormData Add(FormData formData)
        {
            Log.WriteStartMethod();
            // Validation runs before the try block, so a validation exception leaves the method
            // without the end-of-method log; only the data-layer call is bracketed by try/finally.
            this.ValidateDataObject<ContentBaseData>(formData);
            try
            {
                return FormDal.Add(formData);

            }
            finally
            {
                Log.WriteEndMethod();
            }

        }
        #endregion

        #region Update
        /// <summary>
        /// This method will update form information.
        /// </summary>
        /// <param name="formData">Required - Object having the details of the form</param>
        public FormData Update(FormData formData)
        {
            Log.WriteStartMethod();
            this.ValidateDataObject<ContentBaseData>(formData);

            try
            {
                return FormDal.Update(formData);

            }
            finally
            {
                Log.WriteEndMethod();
            }

        }
        #endregion

        #region Delete

        /// <summary>
        ///       This method deletes a all form data(fields + submitted data) .
        /// </summary>        
        /// <param name="formId">
        /// Required
        /// Id of the form
        /// </param>
        /// <param name="langId">
        /// Required
        /// Content language of the form
        /// </param>
        public void Delete(long formId, int langId)
        {
            Log.WriteStartMethod();
            try
            {
                // Delete parameters go to the content delete in a keyed Visual Basic collection.
                // ContentID is always present; LangID is added only for a positive langId, so 0 or
                // a negative value leaves the language out of the request.
                Microsoft.VisualBasic.Collection param = new Microsoft.VisualBasic.Collection();
                param.Add(formId, "ContentID");
                if (langId > 0)
                {
                    param.Add(langId, "LangID");
                }
                Content.DeleteContentv2_0(param);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }
        #endregion


        #region SubmitFormData
        /// <summary>
        /// Post Back method to store the submitted form data
        /// </summary>
        /// <param name="Formid">Required - postback argument containing form id</param>
        /// <param name="submitData">Required - Information entered by the user</param>
        /// <returns>A string containing the response</returns>
        public string SubmitFormData(long Formid, FormSubmittedData submitData)
        {
            Log.WriteStartMethod();
            try
            {
                // Filled by SubmitFormFieldData through its ref parameter and then handed to
                // DisplayFormResponse as the XML data for stylesheet-based teasers.
                string Response = null;
                // Know content language of the form
                _ekmodule = new Jallavik.Cms.Modules.EkModule(RequestInformation);
                // The form is read in the request's current content language. SubmitFormFieldData
                // also receives form_data by ref, so the teaser used for the response comes from
                // whatever object it holds after that call.
                FormData form_data = GetItem(Formid, RequestInformation.ContentLanguage);
                _ekmodule.SubmitFormFieldData(Formid, submitData, true, ref Response, ref form_data);
                // The result may be plain HTML, a transformed report, or a string starting with
                // "redirectactionUrl|" or "redirectactionUrlEndResponse|" that the caller has to
                // split on the pipe to perform the redirect.
                return DisplayFormResponse(form_data.Teaser, Response, Formid, form_data);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion
        #endregion

        #region Private methods
        /// <summary>
        /// client ID for the form to be processed
        /// </summary>
        private string clientId { get; set; }
        /// <summary>
        /// unique ID for the form to be processed
        /// </summary>
        private string uniqueId { get; set; }
        /// <summary>
        /// form post back data, if the request was supposed to process a form's submission
        /// </summary>
        private NameValueCollection FormPostBackData { get; set; }

        /// <summary>
        /// variable prefix for the Smart Form instance
        /// </summary>
        private string SmartFormContainingElementName
        {
            get
            {
                // Built from clientId on each read, so it follows the latest id set by
                // _GetFormHtmlWithValidation. Example: clientId "cb1" gives "cb1_content", the id
                // of the wrapping div that the SmartForm script is created on.
                return (this.clientId + "_content");
            }
        }

        /// <summary>
        /// name of the hidden field holding the form ID
        /// </summary>
        private string FormIdElementName
        {
            get
            {
                // Example: clientId "cb1" gives "__ekFormId_cb1"; WrapResponse and
                // DefineFormContent write a hidden input with this id and name holding the form
                // id.
                return ("__ekFormId_" + this.clientId);
            }
        }

        /// <summary>
        /// name of the hidden field holding the mouse over/out state
        /// </summary>
        private string FormStateElementName
        {
            get
            {
                // Example: "__ekFormState_cb1"; DefineFormContent writes a hidden input with this
                // name starting at "out", and the container's mouse handlers pass this name to
                // setState with "in" or "out".
                return ("__ekFormState_" + this.clientId);
            }
        }

        /// <summary>
        /// internal method for returning validated form html
        /// </summary>
        /// <param name="FormID"></param>
        /// <param name="langId"></param>
        /// <param name="clientId"></param>
        /// <param name="uniqueId"></param>
        /// <returns></returns>
        private string _GetFormHtmlWithValidation(long FormID, int langId, string clientId, string uniqueId)
        {
            Log.WriteMessage("Begin GetFormHtmlWithValidation.", LogLevel.Trace);

            // Clearing _formdata first means LoadForm's result alone decides what the builders
            // see, even when this instance rendered another form earlier.
            this._formdata = null;

            //get FormData, Fields, and display results
            LoadForm(FormID);

            //Normalize '&' as '&amp;' in form elements, such as:
            //  Title, Comment, and QuickLink
            NormalizeBase(ref _Item);

           
            // Setting the requested id here is what makes UpdateFields load the field list; its
            // cache compares this value with the id it loaded last.
            m_ReqFieldsForFormID = FormID;

            // Both ids are stored before rendering because WrapResponse, DefineFormContent and
            // AddInitSmartForm read them through the element-name properties.
            this.clientId = clientId;
            this.uniqueId = uniqueId;

            // A form id of zero or below returns an empty string, though LoadForm and
            // NormalizeBase have already run for it.
            if (FormID > 0)
            {
                return (GetFormHtmlWithValidation(FormID));
            }
            return (string.Empty);
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// get form
        /// </summary>
        /// <param name="FormID"></param>
        private void LoadForm(long FormID)
        {

            // Fetches the form with its validation rules in the request's content language and
            // copies it into a ContentBase item that NormalizeBase and the rendering checks use.
            // When nothing comes back, _Item becomes an empty ContentBase and _formdata stays
            // null.
            Log.WriteMessage("Begin LoadForm.", LogLevel.Trace);

            ContentResult item = null;

            //get FormData, Fields, and display results
            Log.WriteMessage("Begin EkModule.GetFormWithValidation.", LogLevel.Trace);
            // The module here is built from the global request-information provider and replaces
            // _ekmodule, so the later submission counts and prefill calls in this render use this
            // instance.
            _ekmodule = new Jallavik.Cms.Modules.EkModule(Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            _formdata = _ekmodule.GetFormWithValidation(FormID, RequestInformation.ContentLanguage);
            Log.WriteMessage("Finish EkModule.GetFormWithValidation.", LogLevel.Trace);

            if (null != _formdata)
            {
                Log.WriteMessage("EkModule.GetFormWithValidation returned FormData.", LogLevel.Trace);

                item = new ContentResult();
                item.Item = new ContentBase();

                item.Item.FolderId = _formdata.FolderId;
                // Property copies that might throw, such as the dates, sit in empty catches so one
                // bad value does not stop the copy; the item keeps its default for that property.
                try { item.Item.DateModified = _formdata.DateModified; }
                catch { }
                item.Item.Id = _formdata.Id;
                item.Item.Title = _formdata.Title;
                item.Item.QuickLink = _formdata.Quicklink;
                item.Item.Teaser = _formdata.Teaser;

                // The item's Html is not the stored form HTML but its output through
                // DesignToForm.xslt; GetFormHtmlWithValidation searches this transformed markup
                // for the design markers and the choices div.
                item.Item.Html = _ekmodule.XSLTransform(_formdata.Html, RequestInformationManager.MapPath(RequestInformation.ApplicationPath + "ContentDesigner/DesignToForm.xslt"), true, false, null);

                if (_formdata.GoLiveDate.HasValue)
                {
                    try { item.Item.StartDate = _formdata.GoLiveDate.Value; }
                    catch { }
                }
                if (_formdata.ExpireDate != null)
                {
                    try { item.Item.EndDate = _formdata.ExpireDate; }
                    catch { }
                }
                item.Item.UserId = _formdata.UserId;
                item.Item.LastEditorFname = _formdata.EditorFirstName;
                item.Item.LastEditorLname = _formdata.EditorLastName;
                item.Item.HyperLink = _formdata.HyperLink;
                item.Item.DisplayStartDate = _formdata.DisplayGoLive;
                item.Item.ContentStatus = _formdata.Status;
                // Language comes from the request, not from the form, even though the form data
                // carries a LanguageId of its own.
                item.Item.Language = RequestInformation.ContentLanguage;
                item.Item.DisplayDateModified = _formdata.DisplayLastEditDate;
                item.Item.DisplayEndDate = _formdata.DisplayEndDate;
                item.Item.EndDateAction = _formdata.EndDateActionType;
                item.Item.Comment = _formdata.Comment;
                item.Item.Image = _formdata.Image;

                _Item = item.Item;
            }
            else
            {
                Log.WriteMessage("EkModule.GetFormWithValidation did not return FormData for FormID: " + FormID.ToString() + ".", LogLevel.Trace);
                _Item = new ContentBase();
            }
            Log.WriteMessage("Finish LoadForm.", LogLevel.Trace);
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="item"></param>
        private void NormalizeBase(ref ContentBase item)
        {
            // Escapes Title, Comment and QuickLink and rebuilds HyperLink from the escaped
            // QuickLink and Title. Example: Title "Q&A" and QuickLink "a.aspx?x=1&y=2" give <a
            // href="a.aspx?x=1&amp;y=2">Q&amp;A</a>. If a value is null, NormalizeXml throws and
            // the error is logged; fields already processed keep their new values and the rest
            // stay unchanged.
            Log.WriteMessage("Begin NormalizeBase.", LogLevel.Trace);
            try
            {
                item.Title = NormalizeXml(item.Title);
                item.Comment = NormalizeXml(item.Comment);
                item.QuickLink = NormalizeXml(item.QuickLink);
                item.HyperLink = "<a href=\"" + item.QuickLink + "\">" + item.Title + "</a>";
            }
            catch (Exception ex)
            {
                Jallavik.Cms.Instrumentation.Log.WriteError(string.Format("Normalize base failed:{0}.", ex.Message));
            }
            Log.WriteMessage("Finish NormalizeBase.", LogLevel.Trace);
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        private string NormalizeXml(string input)
        {
            // Escapes a bare '&' by inserting "amp;" after it, leaving the entities &amp; &quot;
            // &apos; &lt; &gt; and &#39; as they are. Example: "A & B &amp; C" becomes "A &amp; B
            // &amp; C". Skipping four characters after the insert moves i onto the ';' of the new
            // "&amp;", so the same ampersand is never escaped twice. Input must not be null.
            for (int i = 0; i < input.Length; i++)
            {
                // Only an '&' starts an entity check; every other character is left for the
                // replacements after the loop.
                if (input[i] == char.Parse("&"))
                {
                    string sub6 = "";
                    string sub5 = "";
                    string sub4 = "";
                    // Each candidate prefix is cut only when enough characters remain, so near the
                    // end of the string the longer candidates stay empty and cannot match.
                    // Example: "a&lt" has no room for "&lt;", so its '&' is escaped to give
                    // "a&amp;lt".
                    if ((i + 6) <= input.Length)
                    {
                        sub6 = input.Substring(i, 6);
                    }
                    if ((i + 5) <= input.Length)
                    {
                        sub5 = input.Substring(i, 5);
                    }
                    if ((i + 4) <= input.Length)
                    {
                        sub4 = input.Substring(i, 4);
                    }
                    if (!(
                            (sub5 == "&amp;") ||
                            (sub6 == "&quot;") ||
                            (sub6 == "&apos;") ||
                            (sub4 == "&lt;") ||
                            (sub4 == "&gt;") ||
                            (sub5 == "&#39;")
                        )
                    )
                    {
                        input = input.Insert(i + 1, "amp;");
                        i = i + (4);
                    }

                 }
            }
            // These replacements run after the ampersand pass on purpose. If they ran first, the
            // '&' of each "&lt;" they add would still pass the entity check, but any later change
            // to that check would double-escape them.
            input = input.Replace("<", "&lt;");
            input = input.Replace(">", "&gt;");
            input = input.Replace("\"", "&quot;");
            // Apostrophes become the numeric &#39; form, one of the entities the ampersand pass
            // already leaves alone.
            input = input.Replace("'", "&#39;");

            return (input);
        }

        #region UpdateFields

        //***********************************************
        // Method: UpdateFields
        // Description: Retrieves the request form field I
        // Parameters: Form ID
        // Returns: Request data Fields:
        //***********************************************
        private void UpdateFields(long FormId)
        {
            Log.WriteMessage("Begin UpdateFields.", LogLevel.Trace);
            try
            {
                // A requested id of zero clears the field list. Otherwise the list is rebuilt only
                // when the requested id differs from the id last loaded. Example: two renders of
                // form 42 on one instance load fields once; a later render of 43 reloads them.
                if (m_ReqFieldsForFormID != 0)
                {
                    if (m_ReqFieldsForFormID != m_FieldsForFormID)
                    {
                        // The list is loaded for the FormId argument while the cache key is
                        // m_ReqFieldsForFormID; the only caller sets both to the same id.
                        FormFieldList flst = GetFormFieldList(FormId);
                        m_Fields = FormFieldFactory.CreateFieldsProperty(flst);
                    }
                }
                else
                {
                    m_Fields = null;
                }
                m_FieldsForFormID = m_ReqFieldsForFormID;
            }
            catch (Exception ex)
            {
                // On failure both the list and the loaded id are reset, so the next call with the
                // same id tries the load again instead of trusting a half-built cache.
                m_Fields = null;
                m_FieldsForFormID = 0;
                Log.WriteMessage(string.Format("UpdateFields failed: {0}.  Setting Fields to null.", ex.Message), LogLevel.Trace);
            }
            Log.WriteMessage("Finish UpdateFields.", LogLevel.Trace);
        }
        #endregion

        #region GetFormHtmlWithValidation

        //***********************************************
        // Method: GetFormHtmlWithValidation
        // Description: Create a Fillable html form
        // Parameters: Form ID
        // Returns: Html Form
        //***********************************************


        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integation
        /// </summary>
        /// <param name="FormID"></param>
        /// <returns></returns>
        private string GetFormHtmlWithValidation(long FormID)
        {
            // Chooses how to render the loaded form. Markup without design markers goes through
            // CallApiFormBlock; design markup is shown as an editable smart form unless a
            // logged-in user has reached the form's submission limit, in which case
            // CallApiFormBlock renders instead. Needs LoadForm to have filled _formdata and _Item;
            // exceptions are logged and rethrown.
            Log.WriteMessage("Begin GetFormHtmlWithValidation, type: string, for FormID: " + FormID.ToString() + ".", LogLevel.Trace);
            try
            {
                string responseValue = string.Empty;
                UpdateFields(FormID);

                // Prefill items and the field list are both derived from the cached m_Fields that
                // UpdateFields settled on the line above.
                FormFieldDataItem[] pfd = FormFieldFactory.CreateDataItems(m_Fields);
                FormFieldList fl = FormFieldFactory.CreateFormFieldList(m_Fields);

                FormRequestData fd = new FormRequestData();
                fd.Id = FormID;
                fd.IsPoll = false;                              // Poll
                fd.Language = _formdata.LanguageId;             // lang type
                fd.PostBackType = EkEnumeration.DefaultOrBool.Default; // Dont show postback if data is null or zero
                fd.PreFillFielddata = pfd;                      // Pre-filled data
                fd.SearchHighlightParam = null;                 // Search Hightlight Tag          
                // FormPostBackData is assigned only in ecmFormBlock, so on a fresh instance this
                // is null.
                fd.PostBackData = FormPostBackData;             // Post Data from the user
                // With TagRequired false, BuildPreScriptForForm and BuildPostScriptForForm emit no
                // <form> element, so the output carries no form tag of its own.
                fd.TagRequired = false;                         // Form tag - DO not show the Html form tag
                fd.FieldList = fl;                              // Form Field List

                // The leading space matches each marker as a class token or attribute inside the
                // markup. Markup with neither marker skips the data-store and limit logic
                // entirely.
                if (-1 == _Item.Html.IndexOf(" design_") && -1 == _Item.Html.IndexOf(" ektdesignns_"))
                {
                    responseValue = CallApiFormBlock(fd);
                }

                else
                {
                    Log.WriteMessage("Begin determining data store: DB or Email.", LogLevel.Trace);
                    
                    long datarows = 0;
                    bool autofill = _formdata.Autofill;
                    long limit = 0;
                    // StoreDataTo names the data store and may carry a submission limit after
                    // ",$". Example: "db,$5" means database storage with a limit of 5.
                    string to = _formdata.StoreDataTo;

                    // Submissions are counted only for a logged-in user (UserId above zero) on a
                    // form whose store text contains "db" or "both"; anyone else keeps datarows at
                    // 0 and gets no autofill. Autofill stays on only when enabled and the user has
                    // at least one earlier submission.
                    if ((to.IndexOf("db") > -1 || to.IndexOf("both") > -1) && RequestInformation.UserId > 0)
                    {
                        string id = "";
                        // The choices div's id, when found, is passed with the form id to the
                        // submission count; without a match an empty string is passed.
                        Match m = Regex.Match(_Item.Html, "<div class=\"design_choices\"[^>]* id=\"([^\"]+)\"");
                        if (m.Success) id = m.Groups[1].Value;
                        datarows = _ekmodule.GetFormSubmissionCountById(FormID, id);
                        autofill = autofill && datarows > 0;
                    }
                    else
                    {
                        autofill = false;
                        string fid = fd.Id.ToString();
                        if (_formdata.PollRevision.Length > 0)
                            fid = fid + "_" + _formdata.PollRevision.ToString();
                    }

                    // The pattern needs one character before ",$" and captures the digits after
                    // it. Example: "both,$3" gives limit 3; a missing limit, or digits too large
                    // for a long, leaves 0, which means no limit.
                    Match limitMatch = Regex.Match(to, "[\\w\\W]\\,\\$(\\d+)", RegexOptions.IgnoreCase);
                    if (limitMatch.Success)
                        long.TryParse(limitMatch.Groups[1].Value, out limit);

                    bool overridePasswordBoolean = false;

                    // overridePasswordBoolean is false, so the limit alone decides. Example: limit
                    // 3 with datarows 2 shows the form; datarows 3 goes to CallApiFormBlock, whose
                    // ecmFormBlock repeats its own count and check. Anonymous users always reach
                    // the form branch because datarows stays 0.
                    if ((datarows < limit || limit == 0) && !overridePasswordBoolean)
                    {
                        fd.AutoFill = autofill;
                        responseValue = DisplayFormContentItem(fd, _formdata);
                        // The rendered form is then wrapped in the smart-form container with its
                        // state inputs and init script.
                        responseValue = DefineFormContent(responseValue);
                    }
                    else
                    {
                        responseValue = CallApiFormBlock(fd);
                    }

                    Log.WriteMessage("Finish determining data store: DB or Email.", LogLevel.Trace);
                }

                return (responseValue);
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
                throw ex;
            }
            finally
            {
                Log.WriteMessage("Finish GetFormHtmlWithValidation.", LogLevel.Trace);
            }
        }

        /// <summary>
        /// all functions that displaying and processing form are done in this function
        /// (ported to 8.5 from ecmFormBlock src/Cms/ContentDesignerWithValidationOnForm.cs
        /// as part of the composite form repository Integration
        /// )
        /// </summary>
        /// <param name="request"></param>
        /// <param name="data"></param>
        /// <param name="WrapToolbar"></param>
        /// <returns></returns>
        private string ecmFormBlock(FormRequestData request, FormData data = null, bool WrapToolbar = true)
        {
            // Renders a form through the form-block path: it reads the submission limit and
            // autofill setting from the form, counts the current user's submissions, and returns
            // either the fillable form or the form's response once the limit is reached. Any
            // exception becomes the returned text, and the request content language is put back to
            // its entry value in finally.
            string response = "";
            string PostBackData = "";
            long datarows = 0;
            string Teaser = "";
            int limit = 0;
            bool autofill = false;
            // Entry language, restored in finally because the body switches
            // RequestInformation.ContentLanguage to the form's own language.
            int lang = RequestInformation.ContentLanguage;
            try
            {
                // Section creates a new RequestInformationManager
                // Initializes the base Url, API properties, and language for proper form block
                // functionality
                RequestInformationManager RequestMan = new RequestInformationManager();
                Common.EkRequestInformation RequestInfo = RequestMan.GetRequestInformation();

                Log.WriteMessage("Begin RequestInformationManager.InitEcm.", LogLevel.Trace);
                RequestMan.InitEcm();
                Log.WriteMessage("Finish RequestInformationManager.InitEcm.", LogLevel.Trace);

                // Get Form Data not provided
                if (data == null)
                {
                    Log.WriteMessage("FormData null, begin EkModule.GetFormWithValidation.", LogLevel.Trace);
                    // Runs only when the caller passes no data; CallApiFormBlock passes _formdata,
                    // so this happens when that field is null.
                    data = _ekmodule.GetFormWithValidation(request.Id, request.Language);
                    Log.WriteMessage("FormData null, finish EkModule.GetFormWithValidation.", LogLevel.Trace);
                }

                // Set lang id now that we have it
                if (data != null)
                    RequestInformation.ContentLanguage = data.LanguageId;

                // Indicate on the page that preview mode is on
                if (RequestInfo != null)
                {
                    if (RequestInfo.PreviewMode)
                    {
                        // Preview mode is only ever switched on here; a request without preview
                        // leaves RequestInformation.PreviewMode as it was.
                        RequestInformation.PreviewMode = true;
                    }
                }

                // Data from user
                FormPostBackData = request.PostBackData;
                FormFieldList fl = request.FieldList; // not used?
                FormFieldDataItem[] pfd = request.PreFillFielddata; // not used?
                string FieldPost = request.FieldPost; // not used?
                
                // Data store
                string to = data.StoreDataTo;
                
                // Submission limit
                int commaIndex = to.IndexOf(",$");
                // Everything after ",$" is parsed as the limit. Example: "db,$10" gives commaIndex
                // 2 and limit 10. Text that is not a whole number makes Convert.ToInt32 throw, and
                // the catch returns the exception message as the response.
                if (commaIndex > -1)
                    limit = Convert.ToInt32(to.Substring(commaIndex + 2));

                // Autofill
                autofill = data.Autofill;
                // The non-short-circuit | evaluates IsEmailOrDb twice; its result has to be
                // exactly "db" or "both" for counting to happen.
                if ((_ekmodule.IsEmailOrDb(to) == "db" | _ekmodule.IsEmailOrDb(to) == "both"))
                {
                    if (RequestInformation.UserId > 0)
                    {
                        string id = "";
                        Match m = null;
                        // Unlike GetFormHtmlWithValidation, this searches the stored form HTML for
                        // an ektdesignns_choices element, as data.Html has not been run through
                        // DesignToForm.xslt.
                        m = Regex.Match(data.Html, "<ektdesignns_choices[^>]* id=\"([^\"]+)\"");
                        if (m.Success)
                            id = m.Groups[1].Value;
                        Log.WriteMessage("Begin EkModule.GetFormSubmissionCountById.", LogLevel.Trace);
                        datarows = _ekmodule.GetFormSubmissionCountById(request.Id, id);
                        Log.WriteMessage("Finish EkModule.GetFormSubmissionCountById.", LogLevel.Trace);
                        // Autofill survives only with at least one earlier submission; the & here
                        // is a plain boolean and of both sides.
                        autofill = autofill & datarows > 0;

                        Log.WriteMessage(string.Format("Autofill value: {0}", autofill.ToString()), LogLevel.Trace);
                    }
                    else
                    {
                        autofill = false;
                    }
                }
                else
                {
                    autofill = false;
                }

                // Submission limit not reached or no submission limit
                if (datarows < limit | limit == 0)
                {
                    request.AutoFill = autofill;
                    Log.WriteMessage("Still under submission limit, begin DisplayFormContentItem.", LogLevel.Trace);
                    response = DisplayFormContentItem(request, data);
                    Log.WriteMessage("Still under submission limit, finish DisplayFormContentItem.", LogLevel.Trace);
                    
                }
                // Submission limit reached
                else
                {
                    Teaser = data.Teaser;
                    Log.WriteMessage("Met submission limit, begin DisplayFormResponse.", LogLevel.Trace);
                    // PostBackData is still the empty string from the start of the method, so a
                    // stylesheet teaser is applied to empty XML data.
                    response = DisplayFormResponse(Teaser, PostBackData, request.Id, data);
                    Log.WriteMessage("Met submission limit, finish DisplayFormResponse.", LogLevel.Trace);
                }
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
                // Errors surface in the page as the exception message instead of propagating to
                // the caller.
                response = ex.Message;
            }
            finally
            {
                if (lang != RequestInformation.ContentLanguage)
                    RequestInformation.ContentLanguage = lang;
            }
            return response;
        }

        #region DisplayFormResponse

        //***********************************************
        // Method: DisplayFormResponse
        // Description: Displays the response when form
        //              submission limit is met
        // Parameters: Form ID
        // Returns: Request Status (error)
        //***********************************************
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="Teaser"></param>
        /// <param name="XmlData"></param>
        /// <param name="FormId"></param>
        /// <returns></returns>
        private string DisplayFormResponse(string Teaser, string XmlData, long FormId = 0, FormData form_data = null)
        {
            // Turns a form's teaser into what the visitor sees after submitting or at the limit. A
            // teaser with a <RedirectionLink element is parsed as XML and its first <a> decides: a
            // report link builds poll or chart output, a link with no target or _self yields a
            // redirect instruction, any other target returns the teaser with its links tagged.
            // Other teasers are transformed with XmlData when they hold a design package or
            // stylesheet, or returned unchanged.
            string Response = null;
            try
            {
                if (Teaser.IndexOf("<RedirectionLink") > -1)
                {

                    string Spam = "";
                    System.Xml.XmlDocument teaser_xml = new System.Xml.XmlDocument();
                    System.Xml.XmlNode a_node = null;
                    System.Xml.XmlAttribute display_target = null;
                    string target_str = "";
                    string ActionUrl = null;
                    System.Xml.Xsl.XsltArgumentList XsltArgs = new System.Xml.Xsl.XsltArgumentList();
                    try
                    {
                        // The whole teaser has to be well-formed XML; an XmlException jumps to the
                        // catch below, which records the message as an error attribute on the
                        // links.
                        teaser_xml.LoadXml(Teaser);
                        // First <a> anywhere in the teaser; its target attribute picks the branch,
                        // and a missing target is kept as an empty string in target_str.
                        a_node = teaser_xml.SelectSingleNode("//a[1]");
                        display_target = a_node.Attributes["target"];
                        if (display_target == null)
                            target_str = "";
                        else
                            target_str = display_target.Value;

                        // Report teasers are split by target: _blank links to a new-window poll
                        // report, _self renders the report inline. Any other target falls through
                        // to the redirect checks below.
                        if (Teaser.IndexOf("TellaraReportFormData") > -1)
                        {
                            if ("_blank" == display_target.Value.ToLower())
                            {
                                // Example: application path "/cms/", form 5, language 1033 and
                                // link id "1" give
                                // "/cms/poll.aspx?id=5&LangType=1033&display_type=1&display_target=_blank";
                                // the teaser's poll.aspx is replaced with this URL, the redirect
                                // script is appended, and a thank-you paragraph with a View Result
                                // link goes in front.
                                ActionUrl = RequestInformation.ApplicationPath + "poll.aspx?id=" + FormId + "&LangType=" + RequestInformation.ContentLanguage + "&display_type=" + a_node.Attributes["id"].Value + "&display_target=" + target_str.Trim();
                                Response = Teaser.Replace("poll.aspx", ActionUrl);
                                // Every "<a" occurrence in the response gets the id attribute, not
                                // only the first link.
                                Response = Response.Replace("<a", "<a id=\"RedirectionLink\"");
                                Response = Response +
                                    "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + RequestInformation.ApplicationPath +
                                    "java/redirectlink.js\"></script>\r\n";
                                Response = "<p>Thank you for your submission.</p><p><a href=\"" + ActionUrl + "&showreport=true\" alt=\"View Result\" target=\"_blank\">View Result</a></p>" + Response;
                                return Response;
                            }
                            else if ("_self" == display_target.Value.ToLower())
                            {
                                object fd = null;
                                System.Collections.ArrayList FormFieldDataArray = null;
                                System.Collections.Hashtable FormFieldQuestionHash = null;
                                long noSubmissions = 0;
                                string Url = "";
                                // The XmlData argument is discarded here; the report builds its
                                // own XML from the form's submissions.
                                XmlData = "";
                                noSubmissions = _ekmodule.GetFormSubmissionsByFormId(FormId);
                                // Form data passed by the caller is used when present, saving a
                                // second fetch by id.
                                if (form_data == null)
                                    fd = _ekmodule.GetFormById(FormId);
                                else
                                    fd = form_data;
                                // The link's id must parse as an integer. A grouped report gets a
                                // chart URL with "&amp;" already escaped, because it goes into
                                // XML. Other report types load the histogram and question data
                                // instead.
                                if ((int)EkEnumeration.CMSFormReportType.GroupedReport == int.Parse(a_node.Attributes["id"].Value))
                                {
                                    Url = RequestInformation.ApplicationPath + "chart.aspx?form_page=form_page&amp;grpdisplay=" + a_node.Attributes["id"].Value + "&amp;responses=" + noSubmissions + "&amp;showAxis=false&amp;formid=" + FormId;
                                }
                                else
                                {
                                    FormFieldDataArray = _ekmodule.GetFormDataHistogramById(FormId);
                                    FormFieldQuestionHash = _ekmodule.GetFormFieldQuestionsById(FormId);

                                }
                                // For a grouped report the histogram and question collections stay
                                // null and only the chart URL is passed; other report types pass
                                // the collections and an empty URL.
                                XmlData = _ekmodule.CreateHistogramFormDataXml(fd, Convert.ToInt32(noSubmissions), FormFieldDataArray, FormFieldQuestionHash, Url);
                                XsltArgs = new System.Xml.Xsl.XsltArgumentList();
                                XsltArgs.AddParam("displayType", string.Empty, a_node.Attributes["id"].Value);
                                XsltArgs.AddParam("appPath", string.Empty, RequestInformation.ApplicationPath);
                                try
                                {
                                    // The refresh script comes first, then the report HTML from
                                    // the histogram stylesheet with the display type and
                                    // application path as parameters. A transform failure replaces
                                    // the whole response, script included, with the error message.
                                    Response = _ekmodule.InsertRefreshReportJS("reporttarget=1");
                                    Response += XSLTransform(XmlData,
                                                        RequestInformationManager.MapPath(RequestInformation.ApplicationPath + "/controls/forms/HistogramReportPoll.xslt"), true, false, XsltArgs, true, false);
                                }
                                catch (Exception ex)
                                {
                                    Response = ex.Message;
                                    Log.WriteMessage(string.Format("DisplayFormResponse failed: {0}", ex.Message), LogLevel.Trace);
                                }

                                return Response;
                            }
                        }
                        // No target, an empty target or _self means redirect to the link's href;
                        // the same variable is reused to hold the href attribute.
                        if (display_target == null || string.IsNullOrEmpty(display_target.Value) || "_self" == display_target.Value.ToLower())
                        {
                            display_target = a_node.Attributes["href"];

                            string orgUrl = display_target.Value;
                            // A "linkit.aspx?" link is prefixed with the application path when
                            // that path is not already in it. Example: "linkit.aspx?id=3" with
                            // path "/cms/" becomes "/cms/linkit.aspx?id=3". The non-short-circuit
                            // & evaluates both tests.
                            if (orgUrl.IndexOf(RequestInformation.ApplicationPath) == -1 & orgUrl.IndexOf("linkit.aspx?") == 0)
                                orgUrl = RequestInformation.ApplicationPath + orgUrl;
                            // Gives a site-relative path for .aspx URLs on this site, the absolute
                            // URL for .aspx URLs elsewhere, and an empty string for anything else,
                            // which selects the plain redirect further down.
                            ActionUrl = QualifyUrlForServerTransfer(orgUrl);
                            if ((ActionUrl.Length) > 0)
                            {
                                try
                                {
                                    ActionUrl = GetValidUrlFromActionURL(ActionUrl);
                                    // The caller receives "redirectactionUrl|" followed by the URL
                                    // after alias lookup and has to split on the pipe to redirect.
                                    return String.Format(("redirectactionUrl|" + ActionUrl));
                                }
                                catch (System.Threading.ThreadAbortException ex) // do not catch Redirect exception
                                {
                                    Log.WriteMessage(string.Format("DisplayFormResponse failed: {0}", ex.Message), LogLevel.Trace);
                                    return "";
                                }
                                catch (Exception ex)
                                {
                                    // On failure the original href is used with the error appended
                                    // as a TransferError query value. Example: "done.aspx?a=1"
                                    // becomes "done.aspx?a=1&TransferError=..." and "done.aspx"
                                    // becomes "done.aspx?TransferError=...". A '?' at index 0
                                    // counts as absent.
                                    ActionUrl = display_target.Value;
                                    if (ActionUrl.IndexOf("?") >= 1)
                                        ActionUrl = ActionUrl + "&";
                                    else
                                        ActionUrl = ActionUrl + "?";
                                    ActionUrl = ActionUrl + "TransferError=" + System.Web.HttpUtility.UrlEncode(ex.Message);

                                    Log.WriteMessage(string.Format("DisplayFormResponse failed: {0}", ex.Message), LogLevel.Trace);
                                    return String.Format(("redirectactionUrlEndResponse|" + ActionUrl));
                                }
                            }
                            else
                            {
                                // Non-.aspx links skip the alias lookup and are returned as
                                // written under the EndResponse prefix.
                                return String.Format(("redirectactionUrlEndResponse|" + display_target.Value));
                            }
                        }
                    }
                    catch (System.Xml.XmlException ex)
                    {
                        // The encoded message becomes an error attribute on the links, so the
                        // parse failure shows up in the page markup.
                        Spam = " error=\"" + EkFunctions.HtmlEncode(ex.Message) + "\"";
                        Log.WriteMessage(string.Format("DisplayFormResponse failed: {0}", ex.Message), LogLevel.Trace);
                    }
                    finally
                    {
                        display_target = null;
                        a_node = null;
                        teaser_xml = null;
                    }
                    // Reached when the link's target is neither empty nor _self and no report
                    // branch returned, and after an XML parse error.
                    Response = Teaser.Replace("<a", "<a id=\"RedirectionLink\"" + Spam);
                    return Response;
                }
                else
                {
                    string XsltDoc = null;

                    // A design package view is first unpacked into a stylesheet; the second call
                    // passes that stylesheet as text (XsltAsFile false) and applies it to the
                    // submitted data XML.
                    if (Teaser.IndexOf("<ektdesignpackage_view") > -1)
                    {
                        XsltDoc = XSLTransform(Teaser, RequestInformationManager.MapPath(RequestInformation.ApplicationPath + "ContentDesigner/unpackagePresentation.xslt"), true, false, null, true, false);
                        Response = XSLTransform(XmlData, XsltDoc, false, false, null, true, false);
                        return Response;
                    }
                    else if (Teaser.IndexOf("<xsl:stylesheet") > -1)
                    {
                        // A teaser that is itself a stylesheet is applied directly to the data
                        // XML.
                        Response = XSLTransform(XmlData, Teaser, false, false, null, true, false);
                        return Response;
                    }
                    else
                    {
                        // Plain HTML teasers come back unchanged.
                        return Teaser;
                    }
                }
            }
            catch (System.Threading.ThreadAbortException ex) // do not catch Redirect exception
            {
                // A thread abort is logged and yields an empty string; any other error below
                // yields its message as the response.
                Log.WriteMessage(string.Format("DisplayFormResponse failed: {0}", ex.Message), LogLevel.Trace);
                return "";
            }
            catch (Exception ex)
            {
                Log.WriteMessage(string.Format("DisplayFormResponse failed: {0}", ex.Message), LogLevel.Trace);
                return ex.Message;
            }
        }

        private string GetValidUrlFromActionURL(string actionURL)
        {
            string returnUrl = actionURL;
            String aliasName = String.Empty;
            try
            {
                // Only URLs starting with "http" in any case or containing a slash are looked up;
                // a bare name such as "page.aspx", a trailing slash (empty last segment), no
                // match, or an error returns the input unchanged.
                if (actionURL.ToLower().StartsWith("http") || actionURL.Contains("/"))
                    aliasName = actionURL.Split('/')[actionURL.Split('/').Length - 1].ToString();
                if (!String.IsNullOrEmpty(aliasName))
                {
                    AliasMappingDal aliasDal = new AliasMappingDal(RequestInformation);
                    AliasCriteria criteria = new AliasCriteria();
                    criteria.AddFilter(AliasProperty.AliasName, CriteriaFilterOperator.EqualTo, aliasName);
                    List<AliasData> aliasResult = aliasDal.GetList(criteria);
                    // When several aliases share the name, the first one returned wins.
                    if (aliasResult != null && aliasResult.FirstOrDefault() != null)
                    {
                        returnUrl = aliasResult[0].TargetURL;
                        if (!String.IsNullOrEmpty(returnUrl) && returnUrl.StartsWith("/") && RequestInformation.SitePath == "/")
                            return returnUrl;
                        else
                            returnUrl = RequestInformation.SitePath + returnUrl.TrimStart('/');
                    }
                }
            }
            catch (Exception ex)
            {
                Jallavik.Cms.Instrumentation.Log.WriteMessage(string.Format("Form Redirect to an action page failed: GetValidUrlFromAliasName:  {0}", ex.Message), LogLevel.Trace);                
            }
            return returnUrl;
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="URL"></param>
        /// <returns></returns>
        private string QualifyUrlForServerTransfer(string URL)
        {
            string uRL = "";
            string rootURL = null;
            try
            {
                // Only URLs ending in .aspx, or containing ".aspx?" after the first character, are
                // qualified, ignoring case; anything else returns the empty string set above. The
                // URL and the site path are both made absolute so they can be compared by prefix.
                if (URL.EndsWith(".aspx", StringComparison.OrdinalIgnoreCase) || URL.IndexOf(".aspx?", StringComparison.OrdinalIgnoreCase) >= 1)
                {
                    uRL = FullyQualifyURL(URL);
                    rootURL = FullyQualifyURL(RequestInformation.SitePath);
                    if (uRL.StartsWith(rootURL, StringComparison.OrdinalIgnoreCase))
                    {
                        uRL = uRL.Remove(0, FullyQualifyURL("/").Length - 1);
                    }
                }
            }
            catch (Exception ex)
            {
                Jallavik.Cms.Instrumentation.Log.WriteError(ex);
                // Any error is logged and reported to the caller as the empty string, the same
                // value used for non-.aspx URLs.
                return string.Empty;
            }
            return uRL;
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="URL"></param>
        /// <returns></returns>
        private string FullyQualifyURL(string URL)
        {
            try
            {
                string hprefix = null;
                string hport = null;

                // The scheme is https only when HttpsProtocol equals "on" in any case; every other
                // value gives http.
                if ("on" == RequestInformation.HttpsProtocol.ToLower())
                {
                    hprefix = "https://";
                }
                else
                {
                    hprefix = "http://";
                }

                if (RequestInformation.HostPort != "80")
                {
                    hport = ":" + RequestInformation.HostPort;
                }
                else
                {
                    hport = "";
                }

                return EkFunctions.QualifyURL(hprefix + RequestInformation.HostUrl + hport, URL);
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return "";
        }
        #endregion


        #region CallApiFormBlock

        //***********************************************
        // Method: CallApiFormBlock
        // Description: Call the Object instead of API for form block
        // Parameters: Request property object
        // Returns: Html Block
        //***********************************************

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="req"></param>
        /// <returns></returns>
        private string CallApiFormBlock(FormRequestData req)
        {
            Log.WriteMessage("Begin CallApiFormBlock.", LogLevel.Trace);
            Log.WriteMessage("Begin ecmFormBlock.", LogLevel.Trace);
            // Passes the loaded _formdata so ecmFormBlock skips its own fetch. Its result, form or
            // response, is then wrapped with the container div and the form-id input.
            string apiReturn = ecmFormBlock(req, _formdata, false);
            Log.WriteMessage("Finish ecmFormBlock.", LogLevel.Trace);
            Log.WriteMessage("Begin WrapResponse.", LogLevel.Trace);
            apiReturn = WrapResponse(apiReturn);
            Log.WriteMessage("Finish WrapResponse.", LogLevel.Trace);
            Log.WriteMessage("Finish CallApiFormBlock.", LogLevel.Trace);
            return apiReturn;
        }
        #endregion

        #region WrapResponse

        //***********************************************
        // Method: WrapResponse
        // Description: Wraps the inner block content in with mearking form blocks
        // Parameters: HTML Content
        // Returns: Wrapped (updated) HTML Content
        //***********************************************
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="html"></param>
        /// <returns></returns>
        private string WrapResponse(string html)
        {
            // Create a string builder to wrap the content
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // add in a containing element for JS processing
            // add in a hidden input field to track a given block's form ID
            sb.Append("<div id=\"")
                .Append(this.SmartFormContainingElementName)
                .AppendLine("\">");
            // The hidden input shares its id and name, so the form id is sent under "__ekFormId_"
            // plus the client id when its enclosing form posts. Reads _formdata.Id, so a loaded
            // form is required.
            sb.Append("<input type=\"hidden\" id=\"")
                .Append(this.FormIdElementName)
                .Append("\" name=\"")
                .Append(this.FormIdElementName)
                .Append("\" value=\"")
                .Append(this._formdata.Id.ToString())
                .AppendLine("\" />");
            // Unlike DefineFormContent, this wrapper adds no script, classes or state input.
            sb.Append(html);
            sb.AppendLine("</div>");

            // return Wrapped Content
            return sb.ToString();
        }
        #endregion

        #region DefineFormContent

        //***********************************************
        // Method: DefineForContent
        // Description: Wraps the form content for Smart Form processing
        // Parameters: Form Content
        // Returns: Wrapped form content
        //***********************************************
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="FormContent"></param>
        /// <returns></returns>
        private string DefineFormContent(string FormContent)
        {
            // create a string builder to wrap up the content
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // add Javascript to handle WYSIWYG smart form use
            sb.AppendLine("<script type=\"text/javascript\">" + AddInitSmartForm() + "</script>");

            // add in a containing element for JS processing
            sb.Append("<div id=\"")
                .Append(this.SmartFormContainingElementName)
                .Append("\"");
            // contentEditable="false" turns off in-place editing for the container; the design
            // classes go on the same div that the init script creates the SmartForm on.
            sb.Append(" class=\"design_content design_mode_entry jallavik-ui-form\" contentEditable=\"false\"");
            // Mouse handlers call Jallavik.FormBlock.setState with the state input's name and "in"
            // or "out", each inside try/catch so a missing script object raises no page error.
            sb.Append(" onmouseover=\"try{ Jallavik.FormBlock.setState('")
                .Append(this.FormStateElementName)
                .Append("', 'in') }catch(ex){}\"");
            sb.Append(" onmouseout=\"try{ Jallavik.FormBlock.setState('")
                .Append(this.FormStateElementName)
                .Append("', 'out') }catch(ex){}\"");
            sb.AppendLine(">");

            // add in a hidden input field to track a given block's form ID
            sb.Append("<input type=\"hidden\" id=\"")
                .Append(this.FormIdElementName)
                .Append("\" name=\"")
                .Append(this.FormIdElementName)
                .Append("\" value=\"")
                .Append(this._formdata.Id.ToString())
                .AppendLine("\" />");

            // add a tracking input field to handle on mouse over/out for the Smart Form
            sb.Append("<input type=\"hidden\" id=\"")
                .Append(this.FormStateElementName)
                .Append("\" name=\"")
                .Append(this.FormStateElementName)
                .AppendLine("\" value=\"out\" />");

            // add in Form content and close div
            sb.Append(FormContent);
            sb.AppendLine("</div>");

            // add all this content into the Html for processing
            string response = sb.ToString();

            // return wrapped content
            return (response);
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <returns></returns>
        private string AddInitSmartForm()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // Builds a ready handler that creates a SmartForm on the container div, registers it
            // in Jallavik.SmartForm.instances under the server control's unique id and calls its
            // onload. Paths come from the application path; example: "/cms/" gives srcPath
            // "/cms/ContentDesigner/". Errors while creating the instance are shown in an alert.
            sb.AppendLine("Jallavik.ready(function(event, eventName){");

            sb.AppendLine("var settings = ");
            sb.Append("{   srcPath: \"").Append(RequestInformation.ApplicationPath).AppendLine("ContentDesigner/\"");
            sb.Append(",   skinPath: \"").Append(RequestInformation.ApplicationPath).AppendLine("csslib/ContentDesigner/\"");
            sb.Append(",   editorSkinPath: \"").Append(RequestInformation.ApplicationPath).AppendLine("csslib/Editor/\"");
            // Language is written as a bare JavaScript number, the request's content language id.
            sb.Append(",   langType: ").AppendLine(RequestInformation.ContentLanguage.ToString());
            sb.AppendLine("};");

            sb.AppendLine("try {");
            sb.Append("    var sf = Jallavik.SmartForm.create(\"")
                .Append(this.SmartFormContainingElementName)
                .AppendLine("\", settings);");
            sb.Append("    Jallavik.SmartForm.instances[\"")
                .Append(this.uniqueId)
                .AppendLine("\"] = sf;");
            sb.AppendLine("    if (sf) sf.onload();");
            sb.AppendLine("} catch (ex) {");
            sb.AppendLine("    alert('Error initializing smart form: ' + ex.message);");
            // Closes the catch block, the callback function and the Jallavik.ready call in one
            // line.
            sb.AppendLine("};});");

            return (sb.ToString());
        }
        #endregion

        #region DisplayFormContentItem

        //***********************************************
        // Method: DisplayFormContentItem
        // Description: Displays the form when
        //              the submission limit is not met.
        // Parameters: Request data object
        // Returns: Html Block
        //***********************************************
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="request"></param>
        /// <param name="data"></param>
        /// <returns></returns>
        private string DisplayFormContentItem(FormRequestData request, FormData data)
        {
            // Builds the fillable form: hidden fields and optional form tag, the form HTML
            // (prefilled when autofill, prefill data or a field list is present) with calendars
            // converted, the closing tag, and finally the validation script. Errors are logged and
            // rethrown.
            Log.WriteMessage("Begin DisplayFormContentItem.", LogLevel.Trace);
            string Response = null;
            System.Text.StringBuilder Html = new System.Text.StringBuilder();
            FormFieldList fieldlist = null;
            FormFieldDataItem[] response = null;
            bool autofill = false;
            try
            {
                Html = new System.Text.StringBuilder();
                fieldlist = request.FieldList;
                response = request.PreFillFielddata;
                string fieldData = request.FieldPost;
                autofill = request.AutoFill;

                if (data != null)
                {
                    // Prefill runs when any of the three sources is present; otherwise the stored
                    // form HTML only gets the calendar and attribute processing.
                    if (autofill || response != null || fieldlist != null)
                    {
                        string xml = null;
                        // Autofill without explicit prefill data loads the user's last submission
                        // as XML. Every other case serializes one synthetic submission dated now
                        // in UTC, with user 0 and FormDataID -1, holding the prefill items or a
                        // new one-element array.
                        if (autofill & response == null)
                        {
                            xml = _ekmodule.GetLastSubmittedFormDataXml(request.Id, fieldlist);
                        }
                        else
                        {
                            FormSubmittedData[] fsd = new FormSubmittedData[1];
                            fsd[0] = new FormSubmittedData();
                            FormSubmittedData submit = fsd[0];
                            submit.DateSubmitted = System.DateTime.UtcNow;
                            if (response != null)
                            {
                                submit.DataItems = response;
                            }
                            else
                            {
                                submit.DataItems = new FormFieldDataItem[1];
                            }
                            submit.UserId = 0;
                            submit.FormDataID = -1;
                            xml = _ekmodule.SerializeFormData(data, fsd, fieldlist);
                        }
                        // The field-list flag adds the fieldlistXPath parameter to the prefill
                        // transform.
                        Response = PrefillFormWithFieldData(data.Html, xml, fieldlist != null);
                        Response = ProcessFormHtmlForOutput(Response);
                    }
                    else
                    {
                        Response = ProcessFormHtmlForOutput(data.Html);
                    }

                    // Clearing the builder before appending keeps the output order pre-script,
                    // form, post-script.
                    Html.Length = 0;
                    Html.Append(BuildPreScriptForForm(request, data));
                    Html.Append(Response);
                    Html.Append(BuildPostScriptForForm(request));
                }

                // The validation script goes after the form markup; it defines EkFmValidate, which
                // the optional form tag's onsubmit calls.
                Html.Append(BuildValidationScriptForForm(data.Validation));

                Log.WriteMessage("Finish DisplayFormContentItem.", LogLevel.Trace);
                return (Html.ToString());
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
                throw ex;
            }
        }
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="request"></param>
        /// <param name="data"></param>
        /// <returns></returns>
        private string BuildPreScriptForForm(FormRequestData request, FormData data)
        {
            Log.WriteMessage("Begin BuildPreScriptForForm.", LogLevel.Trace);
            StringBuilder scriptStr = null;
            string formId = "";
            scriptStr = new StringBuilder();
            scriptStr.Length = 0;
            formId = request.Id.ToString();
            // A <form> element named "myform" plus the id is written only when TagRequired is set,
            // wired to EkFmValidate on submit. Example: form 12 gives id and name "myform12".
            if (request.TagRequired)
            {
                scriptStr.Append("<form id=\"myform" + formId.ToString() + "\" name=\"myform" + formId.ToString() + "\" action=\"#\"  onsubmit=\"return EkFmValidate(this);\" method=\"post\">\r\n");
            }
            // The ApplicationAPI input always holds "postback" and is named after the form id, for
            // example "ApplicationAPI12".
            scriptStr.Append("<input type=\"hidden\" id=\"ApplicationAPI" + formId.ToString() + "\" name=\"ApplicationAPI" + formId.ToString() + "\" value=\"postback\" />\r\n");
            scriptStr.Append(BuildDefaultHiddenFields(data));
            Log.WriteMessage("Finish BuildPreScriptForForm.", LogLevel.Trace);
            return scriptStr.ToString();
        }
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="request"></param>
        /// <returns></returns>
        private string BuildPostScriptForForm(FormRequestData request)
        {
            string postBackForm = string.Empty;
            // Closes the form tag only when BuildPreScriptForForm opened one, tested on the same
            // flag.
            if (request.TagRequired)
            {
                postBackForm = "</form>";
            }
            return postBackForm;
        }
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string BuildDefaultHiddenFields(FormData data)
        {
            Log.WriteMessage("Begin BuildDefaultHiddenFields.", LogLevel.Trace);
            long formId = 0;
            string formTitle = "";
            string formDescription = "";
            // Defaults used when data is null: id 0, empty title, description and date, and the
            // site's default content language.
            int langId = RequestInformation.DefaultContentLanguage;
            string publishDate = "";

            if (data != null)
            {
                formId = data.Id;
                formTitle = data.Title;
                formDescription = data.Description;
                langId = data.LanguageId;
                publishDate = data.LastEditDate;
            }
            System.Text.StringBuilder scriptStr = new System.Text.StringBuilder();
            scriptStr.Length = 0;
            // Five hidden inputs carry the form's id, title, description, language and last edit
            // date under fixed Tellara-prefixed names.
            scriptStr.Append("<input type=\"hidden\" name=\"TellaraFormId\" value=\"" + formId + "\" />\r\n");
            scriptStr.Append("<input type=\"hidden\" name=\"TellaraFormTitle\" value=\"" + formTitle + "\" />\r\n");
            scriptStr.Append("<input type=\"hidden\" name=\"TellaraFormDescription\" value=\"" + formDescription + "\" />\r\n");
            scriptStr.Append("<input type=\"hidden\" name=\"TellaraFormLang\" value=\"" + langId + "\" />\r\n");
            scriptStr.Append("<input type=\"hidden\" name=\"TellaraFormPublishDate\" value=\"" + publishDate + "\" />\r\n");
            Log.WriteMessage("Finish BuildDefaultHiddenFields.", LogLevel.Trace);
            return (scriptStr.ToString());
        }
        
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="rules"></param>
        /// <returns></returns>
        private string BuildValidationScriptForForm(FormValidationData[] rules)
        {
            Log.WriteMessage("Begin BuildValidationScriptForForm.", LogLevel.Trace);
            // Empty or missing rules are only logged; the method still emits EkFmValidate, which
            // then hands submission to the smart form's handler.
            if (rules == null || rules.Count() == 0)
            {
                Log.WriteMessage("BuildValidationScriptForForm: FormValidationData empty or null.", LogLevel.Trace);
            }
            long id = 0;
            int i = 0;
            object type = null;
            object jsCall = null;
            object errMsg = null;
            string minVal = null;
            string maxVal = null;
            StringBuilder sctipStr = null;
            sctipStr = new StringBuilder();
            #region
            if (rules != null && rules.Length != 0)
            {
                // validation.js is included only when rules exist, as only the rule loop in the
                // generated script calls isDigit and the range checks.
                sctipStr.AppendLine("<script language=\"JavaScript1.1\" type=\"text/javascript\" src=\"" + RequestInformation.ApplicationPath + "java/validation.js\"></script>");
            }
            sctipStr.Append("<script type=\"text/javascript\" language=\"javascript\">\r\n<!-- \r\n");

            if (rules != null)
            {
                string jsStr = "";
                for (i = 0; i <= rules.Length - 1; i++)
                {
                    id = rules[i].Id;
                    type = rules[i].Type;
                    minVal = rules[i].MinVal;
                    maxVal = rules[i].MaxVal;
                    jsCall = rules[i].JsCall;
                    errMsg = rules[i].Message;

                    // Rule types are compared as strings: "2" range, "4" date range, "9" character
                    // count; any other type uses the rule's own JsCall text.
                    string typeStr = Convert.ToString(type);
                    if ((typeStr == "2"))
                    {
                        jsStr = "isRange";
                    }
                    else if ((typeStr == "4"))
                    {
                        jsStr = "isDateRange";
                    }
                    else if ((typeStr == "9"))
                    {
                        jsStr = "isValidNumCharacters";
                    }
                    if ((typeStr == "2") || (typeStr == "4") || (typeStr == "9"))
                    {
                        // Range-type rules with both bounds blank fall back to JsCall. Example:
                        // rule 7 of type 2 with min "1" and max "10" writes var ekv_min7='1';var
                        // ekv_max7='10';var ekv_js7='isRange(e.value,ekv_min7,ekv_max7)';. MinVal
                        // and MaxVal have to be non-null for these types because Trim is called on
                        // them.
                        if (!(String.IsNullOrEmpty(minVal.Trim()) && String.IsNullOrEmpty(maxVal.Trim())))
                        {
                            // Values are put into single-quoted JS strings, with backslashes,
                            // quotes and line breaks escaped.
                            sctipStr.Append("var ekv_min" + id + "='" + EscapeJsString(minVal) + "';");
                            sctipStr.Append("var ekv_max" + id + "='" + EscapeJsString(maxVal) + "';");
                            sctipStr.Append("var ekv_js" + id + "='" + jsStr + "(e.value,ekv_min" + id + ",ekv_max" + id + ")';\r\n");
                        }
                        else
                        {
                            sctipStr.Append("var ekv_js" + id + "='" + jsCall + "';\r\n");
                        }
                    }
                    else
                    {
                        sctipStr.Append("var ekv_js" + id + "='" + jsCall + "';\r\n");
                    }
                    // Every rule also gets an ekv_err variable with its escaped message; the
                    // shared id ties it to elements whose ekv attribute holds the same number.
                    sctipStr.Append("var ekv_err" + id + "='" + EscapeJsString(Convert.ToString(errMsg)) + "';\r\n");
                }
            }
            sctipStr.AppendLine("function EkFmValidate(formObj) {");
            sctipStr.AppendLine("\tvar strError=''; var e=null;");
            if (rules != null && rules.Length != 0)
            {
                // The generated loop checks each form element with a numeric ekv attribute: it
                // looks up ekv_js plus that number, evaluates the expression text it holds with e
                // as the element, and stops at the first failure with that rule's message.
                // Example: ekv="7" evaluates isRange(e.value,ekv_min7,ekv_max7).
                sctipStr.Append("\tfor (var i=0; i < formObj.elements.length; i++){\r\n");
                sctipStr.Append("\t\te = formObj.elements[i];\r\n");
                sctipStr.Append("\t\tif (e.getAttribute('ekv')){\r\n");
                sctipStr.Append("\t\t\tif (isDigit(e.getAttribute('ekv'))){\r\n");
                sctipStr.Append("\t\t\t\tvar retVal = eval((eval('ekv_js'+e.getAttribute('ekv'))));\r\n");
                sctipStr.Append("\t\t\t\tif (!retVal){\r\n");
                sctipStr.Append("\t\t\t\t\tstrError += eval('ekv_err'+e.getAttribute('ekv'));\r\n");
                sctipStr.Append("\t\t\t\t\tbreak; \r\n");
                sctipStr.Append("\t\t\t\t}\r\n");
                sctipStr.Append("\t\t\t}\r\n");
                sctipStr.Append("\t\t}\r\n");
                sctipStr.Append("\t}\r\n");
            }
            else
            {
                // Without rules, submission is handed to Jallavik.SmartForm.onsubmitForm when that
                // function exists, and its return value ends the check.
                sctipStr.AppendLine("if (\"object\" == typeof Jallavik && Jallavik && Jallavik.SmartForm && \"function\" == typeof Jallavik.SmartForm.onsubmitForm) {");
                sctipStr.AppendLine("    return Jallavik.SmartForm.onsubmitForm(formObj);");
                sctipStr.AppendLine("}");
            }
            // Design-level validation runs only when no rule failed; the element it returns
            // supplies the error text through its title.
            sctipStr.AppendLine("if (strError=='' && 'function' == typeof design_validateHtmlForm) {");
            sctipStr.AppendLine(" e = design_validateHtmlForm(formObj);");
            sctipStr.AppendLine(" if (e) { strError = e.title; }");
            sctipStr.AppendLine("}");
            sctipStr.AppendLine("\tif (strError==''){return true;}");
            sctipStr.AppendLine("\telse {");
            sctipStr.AppendLine("\t\talert(strError);");
            // On error the message is alerted, then the failing element e is scrolled into view
            // and focused, first asking design_canElementReceiveFocus when that helper exists.
            sctipStr.AppendLine("\t\tif ('function' == typeof e.scrollIntoView || 'object' == typeof e.scrollIntoView) e.scrollIntoView();");
            sctipStr.AppendLine("\t\tif ('function' == typeof design_canElementReceiveFocus) {");
            sctipStr.AppendLine("         if (design_canElementReceiveFocus(e)) e.focus();");
            sctipStr.AppendLine("     } else { e.focus(); }");
            sctipStr.AppendLine("\t\treturn false;");
            sctipStr.AppendLine("\t}");
            sctipStr.AppendLine("}");
            sctipStr.AppendLine("// --> ");

            sctipStr.AppendLine("</script>");
            #endregion
            Log.WriteMessage("Finish BuildValidationScriptForForm.", LogLevel.Trace);
            return sctipStr.ToString();

        }

        private static string EscapeJsString(string value)
        {
            if (value == null)
                return string.Empty;
            // Backslashes are doubled first so the escapes added afterwards are not doubled again.
            // Example: it's\ becomes it\'s\\ and a line break becomes \n. Null becomes an empty
            // string.
            return value.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n");
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="FormHtml"></param>
        /// <param name="DataXml"></param>
        /// <param name="UseFieldList"></param>
        /// <returns></returns>
        private string PrefillFormWithFieldData(string FormHtml, string DataXml, bool UseFieldList = false)
        {
            Log.WriteMessage("Begin PrefillFormWithFieldData", LogLevel.Trace);
            string ResultXml = "";
            string XsltDoc = "";
            XsltArgumentList resultParam = new XsltArgumentList();
            resultParam = new XsltArgumentList();
            // Both transforms share this argument list: the data root is the first SubmittedData's
            // Data element under Form, and the fieldlist path is added only when a field list was
            // supplied.
            resultParam.AddParam("rootXPath", string.Empty, "/Form/SubmittedData[1]/Data");
            resultParam.AddParam("PrefillDataXslt", string.Empty, "true");
            if (UseFieldList)
            {
                resultParam.AddParam("fieldlistXPath", string.Empty, "/Form/ektdesignpackage_list/fieldlist");
            }

            try
            {
                // Two-step transform: DesignToEntryXSLT.xslt turns the form HTML into a
                // stylesheet, which is then applied to the data XML. An empty form or empty data
                // returns the form HTML unchanged; an error returns its message in place of the
                // markup.
                if ((FormHtml.Length > 0) & (DataXml.Length > 0))
                {
                    XsltDoc = EkFunctions.XSLTransform(FormHtml, RequestInformationManager.MapPath(RequestInformation.ApplicationPath + "ContentDesigner/DesignToEntryXSLT.xslt"), true, false, resultParam, true, null);
                    // This second call goes through the local XSLTransform with secureOverride
                    // set, which also adds the default parameters to resultParam when they are
                    // missing.
                    ResultXml = XSLTransform(DataXml, XsltDoc, false, false, resultParam, false, true);
                }
                else
                {
                    ResultXml = FormHtml;
                }
            }
            catch (Exception ex)
            {
                ResultXml = ex.Message;
                Log.WriteMessage(string.Format("PrefillFormWithFieldData failed: {0}", ex.Message), LogLevel.Trace);
            }
            Log.WriteMessage("Finish PrefillFormWithFieldData", LogLevel.Trace);
            return ResultXml;
        }

        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="XmlDoc"></param>
        /// <param name="XsltDoc"></param>
        /// <param name="XsltAsFile"></param>
        /// <param name="XmlAsFile"></param>
        /// <param name="XsltArgs"></param>
        /// <param name="ReturnExceptionMessage"></param>
        /// <param name="secureOverride"></param>
        /// <returns></returns>
        private string XSLTransform(string XmlDoc, string XsltDoc, bool XsltAsFile, bool XmlAsFile, XsltArgumentList XsltArgs, bool ReturnExceptionMessage, bool secureOverride)
        {
            Log.WriteMessage("Begin XSLTransform", LogLevel.Trace);
            string htmlOut = "";

            // The caller's argument list is used directly, so defaults added below stay in it
            // after the call; a null list is replaced by a new Jallavik.Cms.Xslt.ArgumentList.
            // Each default is added only when that parameter is missing, so caller values win.
            XsltArgumentList argList = XsltArgs;
            if (XsltArgs == null)
                argList = new Jallavik.Cms.Xslt.ArgumentList();

            // deviceConfiguration becomes a node set of Name elements under one root, one per
            // device of the current user, or a single Name holding the default device model when
            // there are none.
            if (argList.GetParam("deviceConfiguration", string.Empty) == null)
            {
                System.Xml.XmlDocument xDoc = new System.Xml.XmlDocument();
                System.Xml.XmlElement rootElement = null;
                System.Xml.XmlElement nameNode = null;
                System.Xml.XmlText nameValue = null;
                List<Jallavik.Cms.Device.CmsDeviceConfigurationData> devices = null;

                // set up xml to select devices with xpath
                rootElement = xDoc.CreateElement("root");
                xDoc.AppendChild(rootElement);
                devices = UserContext.GetCurrentUserDevice();
                if (devices != null && devices.Count > 0)
                {
                    foreach (Jallavik.Cms.Device.CmsDeviceConfigurationData data in devices)
                    {
                        nameNode = xDoc.CreateElement("Name");
                        nameValue = xDoc.CreateTextNode(data.Name);
                        nameNode.AppendChild(nameValue);
                        rootElement.AppendChild(nameNode);
                    }
                }
                else
                {
                    nameNode = xDoc.CreateElement("Name");
                    nameValue = xDoc.CreateTextNode(Common.EkEnumeration.DefaultDeviceModels.Default.ToString());
                    nameNode.AppendChild(nameValue);
                    rootElement.AppendChild(nameNode);
                }

                // finally, add XML to XSLT args
                System.Xml.XPath.XPathNavigator nav = xDoc.CreateNavigator();
                System.Xml.XPath.XPathNodeIterator it = null;
                it = nav.Select("/*/Name");
                argList.AddParam("deviceConfiguration", string.Empty, it);
            }

            if (argList.GetParam("baseURL", string.Empty) == null)
            {
                // baseURL is the qualified empty path: scheme, host and, for ports other than 80,
                // the port.
                argList.AddParam("baseURL", string.Empty, this.FullyQualifyURL(""));
            }

            if (argList.GetParam("workareaPath", string.Empty) == null)
            {
                argList.AddParam("workareaPath", string.Empty, RequestInformation.ApplicationPath);
            }

            if (argList.GetParam("LangType", string.Empty) == null)
            {
                argList.AddParam("LangType", string.Empty, Convert.ToString(RequestInformation.ContentLanguage));
            }

            if (argList.GetParam("userId", string.Empty) == null)
            {
                argList.AddParam("userId", string.Empty, RequestInformation.UserId);
            }

            if (argList.GetParam("userTimeZone", string.Empty) == null)
            {
                string ut = RequestInformation.UserTimeZone;
                // Only an empty string falls back to the server's standard time zone name; a null
                // value is passed on unchanged.
                if (ut == string.Empty)
                {
                    ut = System.TimeZone.CurrentTimeZone.StandardName;
                }
                argList.AddParam("userTimeZone", string.Empty, ut);
            }

            if (argList.GetParam("userCulture", string.Empty) == null)
            {
                argList.AddParam("userCulture", string.Empty, RequestInformation.UserCulture);
            }
            try
            {
                // Errors from the transform are logged and rethrown; ReturnExceptionMessage is
                // passed on to EkXml, which handles how failures come back.
                htmlOut = EkXml.XSLTransform(XmlDoc, XsltDoc, XsltAsFile, XmlAsFile, argList, ReturnExceptionMessage, null, RequestInformation.ApplicationPath, secureOverride);
            }
            catch (Exception ex)
            {
                Log.WriteMessage(string.Format("XSLTranform failed: {0}", ex.Message), LogLevel.Trace);
                throw ex;
            }
            Log.WriteMessage("Finish XSLTransform", LogLevel.Trace);
            return htmlOut;
        }
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="strHtml"></param>
        /// <returns></returns>
        private string ProcessFormHtmlForOutput(string strHtml)
        {
            Log.WriteMessage("Begin ProcessFormHtmlForOutput", LogLevel.Trace);
            System.Text.StringBuilder html = new System.Text.StringBuilder();

            string calendar_str = null;

            // Walks the HTML once, copying text between calendar elements and replacing each
            // <ektdesignns_calendar>...</ektdesignns_calendar> with date selector markup from
            // EkDTSelector. n is the copy position: it jumps past each converted element, and the
            // last pass, finding no further calendar, copies the rest.
            int n = 0;
            int startIndex = 0;
            int endIndex = 0;
            bool inc_dtp_script = false;
            Jallavik.Cms.Contracts.Forms.EkDTSelector dt_obj = null;
            n = 0;
            do
            {
                // Find next calendar element
                startIndex = strHtml.IndexOf("<ektdesignns_calendar", n);
                if (startIndex >= 0)
                {
                    // Copy html from after last calendar
                    html.Append(strHtml.Substring(n, startIndex - n));
                    //' Copy old calendar html to new calendar html
                    endIndex = strHtml.IndexOf("</ektdesignns_calendar>", startIndex);
                    if (endIndex >= 0)
                    {
                        endIndex = endIndex + "</ektdesignns_calendar>".Length;
                        System.DateTime targetDate = DateTime.MinValue;
                        System.Text.StringBuilder newAttrs = new System.Text.StringBuilder();
                        dt_obj = new Jallavik.Cms.Contracts.Forms.EkDTSelector(RequestInformation);
                        try
                        {
                            // Only the calendar element itself is read as XML; its name attribute
                            // becomes the selector's form element, and the listed attributes are
                            // carried into SpanAttributes in a fixed order.
                            System.Xml.XmlTextReader xt = new System.Xml.XmlTextReader(new System.IO.StringReader(strHtml.Substring(startIndex, endIndex - startIndex)));
                            xt.MoveToContent();
                            if (xt.MoveToAttribute("name") && xt.ReadAttributeValue())
                            {
                                dt_obj.formElement = Convert.ToString(xt.Value);
                            }
                            if (xt.MoveToAttribute("ektdesignns_name") && xt.ReadAttributeValue())
                            {
                                newAttrs.Append(XmlAttribute("ektdesignns_name", Convert.ToString(xt.Value)));
                            }
                            if (xt.MoveToAttribute("ektdesignns_nodetype") && xt.ReadAttributeValue())
                            {
                                newAttrs.Append(XmlAttribute("ektdesignns_nodetype", Convert.ToString(xt.Value)));
                            }
                            // datavalue wins over value and is written as both datavalue and
                            // value. A non-empty value has to parse as a date, or
                            // Convert.ToDateTime throws and the empty catch stops reading, so
                            // title, validation, onblur and the invalid message are dropped for
                            // that element while earlier attributes are kept.
                            if (xt.MoveToAttribute("datavalue") && xt.ReadAttributeValue())
                            {
                                if (xt.Value.Length > 0)
                                {
                                    targetDate = Convert.ToDateTime(xt.Value);
                                }
                                newAttrs.Append(XmlAttribute("datavalue", Convert.ToString(xt.Value)));
                                newAttrs.Append(XmlAttribute("value", Convert.ToString(xt.Value)));
                            }
                            else if (xt.MoveToAttribute("value") && xt.ReadAttributeValue())
                            {
                                if (xt.Value.Length > 0)
                                {
                                    targetDate = Convert.ToDateTime(xt.Value);
                                }
                                newAttrs.Append(XmlAttribute("value", Convert.ToString(xt.Value)));
                            }
                            if (xt.MoveToAttribute("title") && xt.ReadAttributeValue())
                            {
                                newAttrs.Append(XmlAttribute("title", Convert.ToString(xt.Value)));
                            }
                            if (xt.MoveToAttribute("ektdesignns_validation") && xt.ReadAttributeValue())
                            {
                                newAttrs.Append(XmlAttribute("ektdesignns_validation", Convert.ToString(xt.Value)));
                            }
                            if (xt.MoveToAttribute("onblur") && xt.ReadAttributeValue())
                            {
                                newAttrs.Append(XmlAttribute("onblur", Convert.ToString(xt.Value)));
                            }
                            if (xt.MoveToAttribute("ektdesignns_invalidmsg") && xt.ReadAttributeValue())
                            {
                                newAttrs.Append(XmlAttribute("ektdesignns_invalidmsg", Convert.ToString(xt.Value)));
                            }
                        }
                        catch (Exception)
                        {
                        }
                        // The selector is built even when reading failed, with DateTime.MinValue
                        // as the date if none parsed.
                        dt_obj.SpanAttributes = newAttrs.ToString();
                        dt_obj.targetDate = targetDate;
                        calendar_str = dt_obj.displayCultureDate(true, "", "");
                        html.Append(calendar_str);
                        inc_dtp_script = true;
                        n = endIndex;
                    }
                    else
                    {
                        // An opening tag without a closing tag is not converted; the search
                        // resumes one character later.
                        n = startIndex + 1;
                    }
                }
                else
                {
                    html.Append(strHtml.Substring(n));
                }
            } while (!(-1 == startIndex));
            // Designer editing attributes are removed from the whole output, converted calendars
            // included.
            html.Replace("contenteditable=\"true\"", "");
            html.Replace("unselectable=\"off\"", "");
            if (inc_dtp_script)
            {
                // The calendar script is prepended once, only when at least one calendar was
                // converted.
                html.Insert(0, "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + RequestInformation.ApplicationPath + "java/internCalendarDisplayFuncs.js\"></script>\r\n");
            }
            Log.WriteMessage("Finish ProcessFormHtmlForOutput", LogLevel.Trace);
            // Every call to openDTselector( in the output is renamed to openDatepickerselector(.
            return html.ToString().Replace("openDTselector(", "openDatepickerselector(");
        }
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="Value"></param>
        /// <returns></returns>
        private string XmlAttribute(string Name, string Value)
        {
            // Example: ("title", "Due") gives  title="Due" with a leading space, so attributes can
            // be appended one after another.
            return " " + Name + "=" + QuotedValue(Value);
        }
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="Value"></param>
        /// <returns></returns>
        private string QuotedValue(string Value)
        {
            // A value already starting and ending with a quote character is returned as is, even
            // if the two quotes differ. Otherwise: no double quote wraps it in double quotes;
            // double quotes alone wrap it in single quotes; both kinds turn each double quote into
            // a single quote and wrap in double quotes. Example: He said "it's" becomes "He said
            // 'it's'". An empty value becomes "".
            if (Value.Length == 0 || !IsQuote(Value.Substring(0, 1)) || !IsQuote(Value.Substring(Value.Length - 1, 1)))
            {
                //need quotes around value
                if (Value.Contains("\""))
                {
                    if (Value.Contains("'"))
                    {
                        return ("\"" + Value.Replace("\"", "'") + "\"");
                    }
                    else
                    {
                        return ("'" + Value + "'");
                    }
                }
                else
                {
                    return ("\"" + Value + "\"");
                }
            }
            else
            {
                return (Value);
            }
        }
        /// <summary>
        /// Derived from _GetFormHtmlWithValidationENT(long FormID, int langId, string clientId, string uniqueId) in old SmartFormFillableGeneratingXsltFields.Generic.cs
        /// as part of repository integration
        /// </summary>
        /// <param name="Character"></param>
        /// <returns></returns>
        private bool IsQuote(string Character)
        {
            // Compares a one-character string with both quote characters; longer strings never
            // match.
            return ((Character == "\"") || (Character == "'"));
        }
        #endregion
        #endregion
    }
    #endregion
}
