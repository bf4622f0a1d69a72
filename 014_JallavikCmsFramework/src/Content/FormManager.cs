using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Content
{
    /// <summary>
    /// Contains all the methods needed to perform CRUD actions on Forms
    /// </summary>
    public class FormManager : CmsApi<FormManager>
    {
        #region Properties

        /// <summary>
        /// Lazily created and cached per instance.
        /// </summary>
        private IFormManager _formService = null;

        /// <summary>
        /// Gets the manager for item-specific tasks such as Add, Update, Delete, etc...
        /// </summary>
        protected IFormManager FormService
        {
            get
            {
                if (_formService == null)
                {
                    // Created from RequestInformation at first access.
                    _formService = ObjectFactory.GetForm(RequestInformation);
                }
                return _formService;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the FormManager Class
        /// </summary>
        public FormManager()
            : base()
        {
        }

        /// <summary>
        /// Alternative constructor for the FormManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public FormManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD

        /// <summary>
        /// Gets all of the fields associated with the form.
        /// </summary>
        /// <param name="formId">Form ID</param>
        /// <returns>FormFieldList</returns>
        public FormFieldList GetFormFieldList(long formId)
        {
            try
            {
                // Returns the field list for one form id; an unknown id is handled by the service.
                return FormService.GetFormFieldList(formId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets list of submitted form.
        /// </summary>
        /// <param name="criteria">The value of type FormSubmittedCriteria</param>
        /// <returns>Form submitted data list</returns>
        public List<FormSubmittedData> GetSubmittedFormList(FormSubmittedCriteria criteria)
        {
            try
            {
                // The criteria are forwarded unchanged.
                return FormService.GetSubmittedFormList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Form objects based on a set of sorting and filter criteria
        /// </summary>
        /// <param name="criteria">The value of type FormCriteria</param>
        public List<FormData> GetList(FormCriteria criteria)
        {
            try
            {
                return FormService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        ///  Gets an existing Form
        /// </summary>
        /// <param name="formId">Long data type that is the Id of the content needed</param>
        /// <param name="langId">Long data type that is the language Id.</param>
        /// <returns>Returns a FormData object with the information populated within</returns>
        public FormData GetItem(long formId, long langId)
        {
            try
            {
                // langId is a long here, while Delete takes an int; values are passed through
                // without conversion.
                return FormService.GetItem(formId, langId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Adds new Content
        /// </summary>
        /// <param name="formData">A FormData object with the information needed for
        /// the creation of a new content</param>
        /// <returns>Value of type FormData containing information for the new Form</returns>
        public FormData Add(FormData formData)
        {
            try
            {
                // The created form comes from the service's return value.
                return FormService.Add(formData);
            }
            catch (Exception ex)
            {
                // Logged before the exception propagates.
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Updates an existing Form
        /// </summary>
        /// <param name="formData">A FormData object with the information needed for the update of the
        /// content</param>
        public FormData Update(FormData formData)
        { 
            try
            {
                return FormService.Update(formData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Form
        /// </summary>
        /// <param name="formId">a Long data type that is the Id of the content to delete</param>
        /// <param name="langId">a int data type that is the language Id.</param>
        public void Delete(long formId, int langId)
        {
            try
            {
                // Only the given language version is named in this call; what happens to other
                // languages is decided by the service.
                FormService.Delete(formId, langId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
    }
}
