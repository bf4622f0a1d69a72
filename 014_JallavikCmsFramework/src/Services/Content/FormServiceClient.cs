namespace Jallavik.Cms.Framework.Services.Content
{
    using System.Collections;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Interfaces.Context;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the FormService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class FormServiceClient : ServiceClient<IFormManager>, IFormManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the FormServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public FormServiceClient()
            : base("FormService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the FormServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public FormServiceClient(string authenticationToken)
            : base("FormService.svc", authenticationToken)
        {
        }

        #region Interface methods

        /// <summary>
        /// Retrieves the Forms Fields List
        /// </summary>
        /// <param name="formId">The Id of the Selected Form</param>
        /// <returns>The Field List</returns>
        public FormFieldList GetFormFieldList(long formId)
        {
            // Like every proxy call here, the connection is closed in finally even if the service
            // throws.
            try
            {
                return this.ServiceInstance.GetFormFieldList(formId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Retrieves the list of submitted forms
        /// </summary>
        /// <param name="criteria">The criteria used to get the submitted forms</param>
        /// <returns>The list of submitted form data</returns>
        public List<FormSubmittedData> GetSubmittedFormList(FormSubmittedCriteria criteria)
        {
            try
            {
                // The submitted-form query is sent without a ref parameter, so nothing on criteria
                // is updated by this call. Any paging total is not copied back.
                return this.ServiceInstance.GetSubmittedFormList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of forms based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of forms.</param>
        /// <returns>The list of forms.</returns>
        public List<FormData> GetList(FormCriteria criteria)
        {
            try
            {
                // The ref call may return a different instance. Only the total record count is
                // copied back onto the caller's criteria.
                FormCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                // If criteria or its PagingInfo is null, this throws, and the service is still
                // closed.
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of forms based on specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to get the list of forms.</param>
        /// <returns>The list of forms.</returns>
        List<FormData> IFormManager.GetListRef(ref FormCriteria criteria)
        {
            // The caller's ref variable keeps the same object, which now carries the total record
            // count.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Gets a specified form based on Id and Language
        /// </summary>
        /// <param name="formId">The unique id for the form definition.</param>
        /// <param name="langId">The language Id for the Form</param>
        /// <returns>A complete Form Object</returns>
        public FormData GetItem(long formId, long langId)
        {
            try
            {
                return this.ServiceInstance.GetItem(formId, langId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets the specified client-side form, given a form ID.
        /// </summary>
        /// <param name="FormID">The form ID.</param>
        /// <param name="LangId">The language ID.</param>
        /// <param name="clientId">The client ID.</param>
        /// <param name="uniqueId">The unique Id for the page to be used to identify a specific browser session e.g. ViewState.</param>
        /// <returns>Client-side form to display and submit to server</returns>
        public string GetFormHtmlWithValidation(long FormID, int LangId, string clientId, string uniqueId)
        {
            try
            {
                // clientId and uniqueId are forwarded unchanged. The returned HTML is whatever the
                // service builds.
                return this.ServiceInstance.GetFormHtmlWithValidation(FormID, LangId, clientId, uniqueId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// returns arraylist containing output required for drawing chart. 
        /// </summary>
        /// <param name="FormID">ID of the form</param>
        /// <returns>arraylist collection</returns>
        public ArrayList GetFormDataHistogramById(long FormID)
        {
            try
            {
                return this.ServiceInstance.GetFormDataHistogramById(FormID);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Get All Form fields which are having multiple choice extra field option checked and multiple types(enable/disable)
        /// </summary>
        /// <param name="FormID">ID of the form</param>
        /// <returns>Collection Having Form Field_Id and Type</returns>
        public Hashtable GetFormFieldQuestionsById(long FormID)
        {
            try
            {
                return this.ServiceInstance.GetFormFieldQuestionsById(FormID);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Adds the specified form data.
        /// </summary>
        /// <param name="formData">The form data.</param>
        /// <returns>The added form data.</returns>
        public FormData Add(FormData formData)
        {
            try
            {
                // Unlike the other Add proxies, this one does not copy the Id onto formData.
                // Callers must take the Id from the returned object.
                return this.ServiceInstance.Add(formData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specifed form data.
        /// </summary>
        /// <param name="formData">The form data.</param>
        /// <returns>The updated form data.</returns>
        public FormData Update(FormData formData)
        {
            try
            {
                return this.ServiceInstance.Update(formData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Delete the specified Form ID.
        /// </summary>
        /// <param name="formId">The id of the form to delete.</param>
        /// <param name="langId">The language ID.</param>
        public void Delete(long formId, int langId)
        {
            try
            {
                // A form is deleted for one language, identified by formId and langId together.
                this.ServiceInstance.Delete(formId, langId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Submits the form data to the form data table.
        /// </summary>
        /// <param name="Formid">The ID of the form that requires the data.</param>
        /// <param name="submitData">The FormSubmittedData object holding the submitted form fields with valid Name and Value.</param>
        /// <returns>Successful Submission message or error message.</returns>
        public string SubmitFormData(long Formid, FormSubmittedData submitData)
        {
            try
            {
                // The service reports success or failure as a returned message string, so callers
                // must check the text; a failed submission does not necessarily throw.
                return this.ServiceInstance.SubmitFormData(Formid, submitData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets or sets request information details including performance and auditing.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // The ICmsObject view passes through to the base class's RequestInformation.
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }

        #endregion
    }
}
